Namespace Cylaza.Sysatro.CAS.Domain

    Public Class DiagnosisBLL

        Public Function LoadDiagnosis(ByVal pT_NO As String, ByVal opnKey As String, ByVal value3 As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

    End Class

End Namespace
