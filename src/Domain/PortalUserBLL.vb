Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PortalUserBLL

        Public Function GetMobAppSettings() As DataTable
            Throw New NotImplementedException("a later issue")
        End Function

        Public Function GetPortalSettings(ByVal hoCode As String) As DataTable
            Throw New NotImplementedException("a later issue")
        End Function

    End Class

End Namespace
