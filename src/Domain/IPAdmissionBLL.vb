Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPAdmissionBLL

        Public Function Getdata(ByVal pT_NO As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

    End Class

End Namespace
