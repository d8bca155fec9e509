Namespace Cylaza.Sysatro.CAS.Domain

    Public Class OperationNotesBLL

        Public Function GetAnaesthesiaRecord(ByVal pt_no As String, ByVal anCode As Long, ByVal doCode As String, ByVal iPNO As String, ByVal visitNo As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function GetAnaesthesiaRecordDetails(ByVal value1 As String, ByVal anCode As Long) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function GetAnasthesiaMonitoring(ByVal anCode As Object, ByVal value2 As Integer) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

    End Class

End Namespace
