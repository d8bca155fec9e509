Namespace Cylaza.Sysatro.CAS.Domain

    Public Class CertificateBLL

        Public Function LoadCertificate(ByVal certID As String) As DataTable
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

    End Class

End Namespace
