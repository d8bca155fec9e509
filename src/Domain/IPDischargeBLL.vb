Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPDischargeBLL

        Public Function GetDischargeMedicineMultiDosageDt(ByVal ip_No As Object, ByVal ds_slno As Object, ByVal itemcode As Object) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function GetDischargeMedicines(ByVal iPNo As String, ByVal pT_NO As String, ByVal ds_slno As Long, ByVal value4 As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function GetIpDischargeSummaryDt(ByVal iPNo As String, ByVal pT_NO As String, ByVal ds_slno As Long, ByVal value4 As String, ByVal value5 As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function LoadDischargeDiagnosis(ByVal pt_No As String, ByVal ds_slno As Long, ByVal value3 As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function LoadOtherAdvice(ByVal iPNO As String, ByVal ds_slno As Long) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

    End Class

End Namespace
