Namespace Cylaza.Sysatro.CAS.Domain

    Public Class MenuBLL

        Public Function GetUserMenuData(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String, ByVal value4 As String, ByVal value5 As String, ByVal value6 As String) As DataTable
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

    End Class

End Namespace
