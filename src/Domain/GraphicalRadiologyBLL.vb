Namespace Cylaza.Sysatro.CAS.Domain

    Public Class GraphicalRadiologyBLL

        Public Function GetSavedData(ByVal pt_no As String, ByVal visitNo As String, ByVal doCode As String, ByVal value4 As Object) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

    End Class

End Namespace
