Namespace Cylaza.Sysatro.CAS.Domain

    Public Class CANewRegistrationBLL

        Public Function GetDoctors(ByVal value1 As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

    End Class

End Namespace
