Namespace Cylaza.Sysatro.CAS.Domain

    Public Class AllergiesBLL

        Public Function RetrieveAsDt(ByVal pT_NO As String, ByVal value2 As Integer, ByVal value3 As String) As DataTable
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

    End Class

End Namespace
