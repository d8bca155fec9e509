Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PrescriptionBLL

        Public Function GetToken(ByVal doCode As String, ByVal pT_NO As String, ByVal value3 As Object) As String
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

        Public Function LoadERInfusions(ByVal opnKey As Integer) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function LoadERMedications(ByVal opnKey As Integer) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function LoadMultiDosage(ByVal value1 As Object, ByVal value2 As String, ByVal prescRegLang As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

        Public Function LoadPrescription(ByVal opnKey As Object, ByVal prescRegLang As String, ByVal value3 As String, ByVal value4 As String, ByVal value5 As String) As DataTable
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

    End Class

End Namespace
