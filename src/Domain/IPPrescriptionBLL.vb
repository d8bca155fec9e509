Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPPrescriptionBLL

        Public Function LoadLastPrescriptions(ByVal pT_NO As String, ByVal iPNo As String, ByVal value3 As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function LoadMultiDosage(ByVal value1 As Integer, ByVal iPNo As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function LoadPrescription(ByVal value1 As Integer, ByVal iPNo As String, ByVal value3 As String, ByVal value4 As String, ByVal value5 As String, ByVal value6 As String, ByVal value7 As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function LoadPreviousPrescription(ByVal pt_no As String, ByVal docode As String, ByVal value3 As Integer, ByVal ipNo As String, ByVal value5 As Boolean) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

    End Class

End Namespace
