Namespace Cylaza.Sysatro.CAS.Domain

    Public Class AntenatalBLL

#Region "Methods"
        ''' <summary>
        ''' The check-ups of a patient's pregnancies (ANTENATAL_COURSE), in date order, AC_DATE written
        ''' dd/MM/yyyy: of the pregnancy first noted in consultation iStartOpnKey, or of every pregnancy
        ''' when it is 0. strActive "Y" keeps the entries that stand, "N" those struck out, "" both.
        ''' </summary>
        Public Function LoadAntenatalCourse(ByVal iStartOpnKey As Integer, ByVal strPtNo As String, ByVal strActive As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT AC_SLNO, PT_NO, AC_STARTOPNKEY, strftime('%d/%m/%Y', AC_DATE) AS AC_DATE, AC_WEIGHT, AC_BP, ACC_COMPLAINTS, AC_GESTAGEU, AC_GESTAGE, " &
                                      "AC_FUNDALHT, AC_URINESUG, AC_HB, AC_PRESENTN, AC_FH, ACC_LIQUORSTATE, AC_ODEMAFT, AND_RETVISIT, AC_SIGN, AC_HRISK, AC_COMM, AC_ACTIVE " &
                                      "FROM ANTENATAL_COURSE WHERE PT_NO = @p0 AND (@p1 = 0 OR AC_STARTOPNKEY = @p1) AND (@p2 = '' OR AC_ACTIVE = @p2) " &
                                      "ORDER BY ANTENATAL_COURSE.AC_DATE, AC_SLNO", strPtNo & "", iStartOpnKey, strActive & "")
        End Function

        ''' <summary>
        ''' Antenatal notes (ANTENATAL_NOTE) with their consultation's patient (PT_NO), doctor
        ''' (DO_CODE), visit (IP_NO) and date (ANT_DATE), the oldest first; AND_PHYEXAMDATE, US_DATE and
        ''' AND_PELVICASESDATE written dd/MM/yyyy. The note of consultation iOpnKey, or every note when
        ''' it is 0; a patient, a doctor and days (Date.MinValue: no bound) keep only the matching ones.
        ''' No caller gives strMode; the rows do not depend on it.
        ''' </summary>
        Public Function LoadAntenatalNotes(ByVal iOpnKey As Integer, ByVal strPtNo As String, ByVal strDoCode As String, ByVal dtFrom As Date, ByVal dtTo As Date, Optional ByVal strMode As String = Nothing) As DataTable
            Dim objDb As New DatabaseManager
            Dim strFrom As String = If(dtFrom = Date.MinValue, "", dtFrom.ToString("yyyy-MM-dd"))
            Dim strTo As String = If(dtTo = Date.MinValue, "", dtTo.ToString("yyyy-MM-dd"))
            Return objDb.GetDataTable("SELECT N.*, C.PT_NO, C.DO_CODE, C.VISIT_SLNO AS IP_NO, C.VISIT_DATE AS ANT_DATE, strftime('%d/%m/%Y', N.PHYEXAM_DATE) AS AND_PHYEXAMDATE, " &
                                      "strftime('%d/%m/%Y', N.USG_DATE) AS US_DATE, strftime('%d/%m/%Y', N.PELVICASSESS_DATE) AS AND_PELVICASESDATE " &
                                      "FROM ANTENATAL_NOTE N JOIN OP_CONSULTATION C ON C.OPN_KEY = N.OPN_KEY " &
                                      "WHERE (@p0 = 0 OR N.OPN_KEY = @p0) AND (@p1 = '' OR C.PT_NO = @p1) AND (@p2 = '' OR C.DO_CODE = @p2) " &
                                      "AND (@p3 = '' OR date(C.VISIT_DATE) >= @p3) AND (@p4 = '' OR date(C.VISIT_DATE) <= @p4) ORDER BY C.VISIT_DATE, N.OPN_KEY",
                                      iOpnKey, strPtNo & "", strDoCode & "", strFrom, strTo)
        End Function

        ''' <summary>
        ''' The results noted for a patient's obstetric record (OBSTETRIC_REMARK), in date order,
        ''' ORD_Date written dd/MM/yyyy: those of the note of consultation iOpnKey, or all when it is 0.
        ''' </summary>
        Public Function LoadObstetricsRemarks(ByVal iOpnKey As Integer, ByVal strPtNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT ORD_SLNO, PT_NO, OPN_KEY, strftime('%d/%m/%Y', ORD_DATE) AS ORD_Date, ORC_BloodGroup, ORC_Haemoglobin, ORC_Urine, ORC_RBS, ORC_GCT, ORC_GTT, " &
                                      "ORC_HBSAG, ORC_HIV, ORC_VRDL, ORC_TSH, ORC_Platelet, ORC_HCV, ORC_HBA1C, ORC_FBS, ORC_PPBS FROM OBSTETRIC_REMARK " &
                                      "WHERE PT_NO = @p0 AND (@p1 = 0 OR OPN_KEY = @p1) ORDER BY OBSTETRIC_REMARK.ORD_DATE, ORD_SLNO", strPtNo & "", iOpnKey)
        End Function

        ''' <summary>
        ''' The check-ups that stand of the pregnancy first noted in consultation iStartOpnKey (of every
        ''' pregnancy when it is 0), as LoadAntenatalCourse gives them.
        ''' </summary>
        Public Function LoadPrevCourseDetails(ByVal iStartOpnKey As Integer, ByVal strPtNo As String) As DataTable
            Return LoadAntenatalCourse(iStartOpnKey, strPtNo, "Y")
        End Function

        ''' <summary>
        ''' A patient's earlier pregnancies (PREV_PREGNANCY) in year order: those recorded in the note
        ''' of consultation iOpnKey, or in any note when it is 0, and in notes of the days between
        ''' objFrom and objTo (Nothing or Date.MinValue: no bound). The rows do not depend on strCallFrom.
        ''' </summary>
        Public Function LoadPrevPregnancyDetails(ByVal iOpnKey As Integer, ByVal strPtNo As String, ByVal strCallFrom As String, ByVal objFrom As Object, ByVal objTo As Object) As DataTable
            Dim objDb As New DatabaseManager
            Dim strFrom As String = If(objFrom Is Nothing OrElse CDate(objFrom) = Date.MinValue, "", CDate(objFrom).ToString("yyyy-MM-dd"))
            Dim strTo As String = If(objTo Is Nothing OrElse CDate(objTo) = Date.MinValue, "", CDate(objTo).ToString("yyyy-MM-dd"))
            Return objDb.GetDataTable("SELECT P.* FROM PREV_PREGNANCY P JOIN OP_CONSULTATION C ON C.OPN_KEY = P.OPN_KEY " &
                                      "WHERE P.PT_NO = @p0 AND (@p1 = 0 OR P.OPN_KEY = @p1) AND (@p2 = '' OR date(C.VISIT_DATE) >= @p2) " &
                                      "AND (@p3 = '' OR date(C.VISIT_DATE) <= @p3) ORDER BY P.PP_YEAR, P.PP_SLNO", strPtNo & "", iOpnKey, strFrom, strTo)
        End Function
#End Region

    End Class

End Namespace
