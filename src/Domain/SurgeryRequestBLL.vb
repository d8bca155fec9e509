Namespace Cylaza.Sysatro.CAS.Domain

    Public Class SurgeryRequestBLL

        Public Function GetSurgeryDeclarationDetails(ByVal pT_NO As String, ByVal date2 As Date, ByVal docode As String, ByVal tbSlno As String) As DataTable
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

        Public Function GetSurgeryDescription(ByVal pT_NO As String, ByVal date2 As Date, ByVal docode As String, ByVal tbSlno As String) As DataTable
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

        Public Function GetSurgeryDiagnosis(ByVal srSlno As String, ByVal srCode As String) As DataTable
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

        Public Function GetSurgeryRequestDetails(ByVal srSlno As String) As DataTable
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

    End Class

End Namespace
