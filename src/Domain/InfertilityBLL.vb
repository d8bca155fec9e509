Namespace Cylaza.Sysatro.CAS.Domain

    Public Class InfertilityBLL

#Region "Methods"
        ''' <summary>
        ''' The infertility record of a patient's visit (INFERTILITY_RECORD), with the visit date as
        ''' VSD_DATE. A consultation key or a doctor, when given, keeps only the matching record.
        ''' </summary>
        Public Function GetInfertilityData(ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strOpnKey As String, ByVal strDoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT I.*, C.PT_NO, C.VISIT_SLNO, C.DO_CODE, C.VISIT_DATE AS VSD_DATE FROM INFERTILITY_RECORD I JOIN OP_CONSULTATION C ON C.OPN_KEY = I.OPN_KEY " &
                                      "WHERE C.PT_NO = @p0 AND C.VISIT_SLNO = @p1 AND (@p2 = '' OR C.OPN_KEY = @p2) AND (@p3 = '' OR C.DO_CODE = @p3) " &
                                      "ORDER BY C.VISIT_DATE, C.OPN_KEY", strPtNo & "", strVisitNo & "", strOpnKey & "", strDoCode & "")
        End Function

        ''' <summary>
        ''' A patient's infertility records of the visits between two days, the oldest first; every
        ''' visit when both days are Date.MinValue. A doctor, when given, keeps only that doctor's.
        ''' </summary>
        Public Function GetInfertilityDatabyDate(ByVal strPtNo As String, ByVal dtStart As Date, ByVal dtEnd As Date, ByVal strDoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Dim strStart As String = If(dtStart = Date.MinValue, "", dtStart.ToString("yyyy-MM-dd"))
            Dim strEnd As String = If(dtEnd = Date.MinValue, "", dtEnd.ToString("yyyy-MM-dd"))
            Return objDb.GetDataTable("SELECT I.*, C.PT_NO, C.VISIT_SLNO, C.DO_CODE, C.VISIT_DATE AS VSD_DATE FROM INFERTILITY_RECORD I JOIN OP_CONSULTATION C ON C.OPN_KEY = I.OPN_KEY " &
                                      "WHERE C.PT_NO = @p0 AND (@p1 = '' OR date(C.VISIT_DATE) >= @p1) AND (@p2 = '' OR date(C.VISIT_DATE) <= @p2) " &
                                      "AND (@p3 = '' OR C.DO_CODE = @p3) ORDER BY C.VISIT_DATE, C.OPN_KEY", strPtNo & "", strStart, strEnd, strDoCode & "")
        End Function
#End Region

    End Class

End Namespace
