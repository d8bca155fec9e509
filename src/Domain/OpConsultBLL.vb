Namespace Cylaza.Sysatro.CAS.Domain

    Public Class OpConsultBLL

        Public Function GetAdmissionHistory(ByVal pt_No As String, ByVal iP_NO As String, ByVal strpatienttype As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function GetHeightAndWeightDetails(ByVal value1 As Object, ByVal value2 As Object, ByVal value3 As Object) As DataTable
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

        Public Function GetOpConsultation(ByVal visitNo As String, Optional ByVal pt_no As String = Nothing, Optional ByVal doCode As String = Nothing, Optional ByVal value4 As String = Nothing) As OpConsultDto
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

        Public Function GetSavedPatientImages(ByVal pt_No As String, ByVal visitNo As String, ByVal iPNo As String, ByVal doCode As String, ByVal value5 As Integer) As DataTable
            Throw New NotImplementedException("Specialty clinics (issue 7)")
        End Function

    End Class

End Namespace
