Namespace Cylaza.Sysatro.CAS.Domain

    Public Class DischargeSummaryBLL

#Region "Methods"
        ''' <summary>
        ''' The admission's latest discharge summary (DS_SLNO, DS_DATE, OthAdvice...). A clinical
        ''' visit, transfer serial or doctor, when given, keeps only the matching summaries.
        ''' </summary>
        Public Function GetDischargeSummary(ByVal strIPNo As String, ByVal strCvSlno As String, ByVal strTrSlno As String, ByVal strDoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT * FROM DISCHARGE_SUMMARY WHERE IP_NO = @p0 AND (@p1 = '' OR CV_SLNO = @p1) AND (@p2 = '' OR TR_SLNO = @p2) " &
                                      "AND (@p3 = '' OR DO_CODE = @p3) ORDER BY DS_DATE DESC, DS_SLNO DESC LIMIT 1",
                                      strIPNo & "", strCvSlno & "", strTrSlno & "", strDoCode & "")
        End Function
#End Region

        Public Function Loadfile(ByVal pT_NO As String, ByVal dsslno As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

    End Class

End Namespace
