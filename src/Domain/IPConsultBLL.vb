Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPConsultBLL

        Public Function Get_IPAdmissDetails(ByVal iPNo As String) As DataTable
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

        Public Function GetIPConsultation(ByVal iPNo As String, ByVal pt_no As String, ByVal doCode As String, ByVal dateVal As Date, ByVal cVSLNO As String, ByVal tRSLNo As String, ByVal value7 As Object) As IPConsultDto
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

    End Class

End Namespace
