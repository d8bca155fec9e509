Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' The nursing desk: nursing assessments and notes of a visit, the emergency discharge
    ''' summary, and the hospital's emergency phone number.
    ''' </summary>
    Public Class CareDeskBLL

#Region "Nursing assessments"
        ''' <summary>
        ''' The summary that the assessment screen saved for the patient's latest matching nursing
        ''' assessment (markup), or "" when there is none. The approving doctor, consultation key,
        ''' hospital, module, visit number, visit day (dd/MM/yyyy) and the screen it was entered
        ''' from narrow the search when given; strFromPrint does not.
        ''' </summary>
        Public Function EMR_NursesAssessment(ByVal strPtNo As String, ByVal strDoCode As String, ByVal strOpnKey As String, ByVal strHoCode As String, ByVal strModule As String, ByVal strVisitNo As String, ByVal strVisitDate As String, ByVal strEntryFrom As String, ByVal strFromPrint As String) As String
            Dim objDb As New DatabaseManager
            Dim objGen As New GenFunction
            Dim dtVisit As Date
            Dim strVisitDay As String = ""
            If objGen.ConvertToDate(strVisitDate, dtVisit, "dd/MM/yyyy") Then strVisitDay = dtVisit.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            Dim dtAssessment As DataTable = objDb.GetDataTable("SELECT NA_SLNO, NA_SUMMARY FROM NURSE_ASSESSMENT WHERE PT_NO = @p0 AND (@p1 = '' OR DO_CODE = @p1) " &
                                                               "AND (@p2 = '' OR OPN_KEY = @p2) AND (@p3 = '' OR HO_CODE = @p3) AND (@p4 = '' OR NA_TYPE = @p4) " &
                                                               "AND (@p5 = '' OR VISIT_NO = @p5) AND (@p6 = '' OR date(NA_DATE) = @p6) AND (@p7 = '' OR NA_ENTRYFROM = @p7) " &
                                                               "ORDER BY NA_DATE DESC, NA_SLNO DESC LIMIT 1",
                                                               strPtNo & "", strDoCode & "", strOpnKey & "", strHoCode & "", strModule & "", strVisitNo & "", strVisitDay, strEntryFrom & "")
            If dtAssessment.Rows.Count = 0 Then Return ""
            Return dtAssessment.Rows(0)("NA_SUMMARY") & ""
        End Function

        ''' <summary>
        ''' The nursing notes of the patient's visit with the patient's arrival time (NA_SLNO,
        ''' NA_TYPE, NAD_ARRIVALTIME), the latest first.
        ''' </summary>
        Public Function GetLastNurseNotes(ByVal strPtNo As String, ByVal strVisitNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT NA_SLNO, NA_TYPE, NA_DATE, NAD_ARRIVALTIME FROM NURSE_ASSESSMENT WHERE PT_NO = @p0 AND VISIT_NO = @p1 " &
                                      "ORDER BY NA_DATE DESC, NA_SLNO DESC", strPtNo & "", strVisitNo & "")
        End Function

        ''' <summary>
        ''' The nursing notes of one module (e.g. 'ERASSESSMENT') of the patient's visit, the
        ''' latest (the highest NA_SLNO) first.
        ''' </summary>
        Public Function GetNurseNotes(ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strModule As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT NA_SLNO, NA_TYPE, NA_DATE, NAD_ARRIVALTIME FROM NURSE_ASSESSMENT WHERE PT_NO = @p0 AND VISIT_NO = @p1 AND NA_TYPE = @p2 " &
                                      "ORDER BY NA_SLNO DESC", strPtNo & "", strVisitNo & "", strModule & "")
        End Function
#End Region

#Region "Emergency discharge"
        ''' <summary>
        ''' The hospital's name (MHC_DESC) and its emergency phone number (PHNO, from its settings).
        ''' </summary>
        Public Function GetEmergencyPhno(ByVal strHoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT H.HO_CODE, H.MHC_DESC, S.HSC_EMERGENCYPHONE AS PHNO FROM HOSPITAL H LEFT JOIN HOSPITAL_SETTINGS S ON S.HO_CODE = H.HO_CODE " &
                                      "WHERE H.HO_CODE = @p0", strHoCode & "")
        End Function

        ''' <summary>
        ''' The discharge summary of the patient's emergency visit (the ODC_* columns). A doctor or
        ''' hospital, when given, keeps it only when it matches.
        ''' </summary>
        Public Function loadERDischargeSummary(ByVal strDoCode As String, ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strHoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT * FROM ER_DISCHARGE_SUMMARY WHERE PT_NO = @p1 AND VISIT_NO = @p2 AND (@p0 = '' OR DO_CODE = @p0) " &
                                      "AND (@p3 = '' OR HO_CODE = @p3) ORDER BY ODC_SLNO DESC LIMIT 1", strDoCode & "", strPtNo & "", strVisitNo & "", strHoCode & "")
        End Function
#End Region

    End Class

End Namespace
