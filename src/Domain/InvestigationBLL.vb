Namespace Cylaza.Sysatro.CAS.Domain

    Public Class InvestigationBLL

        Public Function GetMRIRequest(ByVal pt_no As String, ByVal doCode As String, ByVal visitNo As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetMRIStudies(ByVal mR_SLNO As Object) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function LoadConsent(ByVal pT_NO As String, ByVal visitNo As String, ByVal docode As String, ByVal consentcode As Object) As DataTable
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

        Public Function LoadConsentProcedures(ByVal consentcode As Object, ByVal type2 As String) As DataTable
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

        Public Function LoadDischargeInvgst(ByVal iPNo As String, ByVal doCode As String) As DataTable
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

        Public Function LoadElectroNeurophysiology(ByVal pT_NO As String, ByVal strvisitno As String, ByVal dOCODE As String, ByVal encode As String) As DataTable
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

        Public Function LoadInvestigations(ByVal value1 As Object, ByVal value2 As Integer, ByVal doCode As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

    End Class

End Namespace
