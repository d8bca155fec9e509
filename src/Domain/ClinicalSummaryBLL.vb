Namespace Cylaza.Sysatro.CAS.Domain

    Public Class ClinicalSummaryBLL

        Public Function ClinicalSummaryTemplate() As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function GetClinicalSummary(ByVal iPNo As String, ByVal doCode As String, ByVal pt_no As String, ByVal cvSlno As String, ByVal opnKey As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function GetSurgeryDetails(ByVal iPNo As String, ByVal pt_no As String, ByVal doCode As String, ByVal value4 As String, ByVal value5 As Object) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

    End Class

End Namespace
