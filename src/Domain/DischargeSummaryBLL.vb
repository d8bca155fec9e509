Namespace Cylaza.Sysatro.CAS.Domain

    Public Class DischargeSummaryBLL

        Public Function GetDischargeSummary(ByVal iPNO As String, ByVal cVSLNO As String, ByVal tRSLNo As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function Loadfile(ByVal pT_NO As String, ByVal dsslno As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

    End Class

End Namespace
