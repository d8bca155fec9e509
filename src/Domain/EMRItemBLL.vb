Namespace Cylaza.Sysatro.CAS.Domain

    Public Class EMRItemBLL

        Public Function LoadCompExam(ByVal value1 As Long, ByVal value2 As String, ByVal value3 As String, ByVal value4 As String, ByVal value5 As String, ByVal value6 As String, ByVal value7 As Integer) As DataTable
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

    End Class

End Namespace
