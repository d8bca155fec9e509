Namespace Cylaza.Sysatro.CAS.Domain

    Public Class UserProfileBLL

        Public Function GetDatatable(ByVal givenBy As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

    End Class

End Namespace
