Namespace Cylaza.Sysatro.CAS.Domain

    Public Class DischargeSummaryBLL

        Public Function GetDischargeSummary(ByVal iPNO As String, ByVal cVSLNO As String, ByVal tRSLNo As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

#Region "Files"
        ''' <summary>
        ''' The scanned documents attached to one of the patient's discharge summaries: PFILEID,
        ''' FTPFILENAME, DESCRIPTION and DOCDATE (null when unknown).
        ''' </summary>
        Public Function Loadfile(ByVal strPtNo As String, ByVal strDsSlNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT PFILEID, PT_NO, DSSLNO, FTPFILENAME, DESCRIPTION, DOCDATE FROM PATIENT_FILE " &
                                      "WHERE PT_NO = @p0 AND DSSLNO = @p1 ORDER BY PFILEID", strPtNo & "", strDsSlNo & "")
        End Function
#End Region

    End Class

End Namespace
