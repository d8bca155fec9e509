Namespace Cylaza.Sysatro.CAS.Domain

    Public Class ImmunizationBLL

        Public Function LoadImmunization(ByVal pT_NO As String, ByVal value2 As String, ByVal value3 As Boolean, ByVal value4 As Boolean, ByVal value5 As String, ByVal value6 As String) As DataTable
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

    End Class

End Namespace
