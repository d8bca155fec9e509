Namespace Cylaza.Sysatro.CAS.Domain

    Public Class VitalsBLL

        Public Function RetrieveByVisitDate(ByVal pt_no As String, ByVal value2 As Object, ByVal value3 As Object, ByVal visitNo As String, ByVal value5 As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

    End Class

End Namespace
