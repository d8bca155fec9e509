Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPVitalSignsBLL

        Public Function GetIPPatientVitals(ByVal iPNO As String, ByVal value2 As Object, ByVal value3 As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

    End Class

End Namespace
