Namespace Cylaza.Sysatro.CAS.Domain

    Public Class ReferenceBLL

        Public Function GetReferenceItems(ByVal pT_NO As String, ByVal dOCODE As String, ByVal value3 As Object, ByVal value4 As String, ByVal cmodule As String, ByVal vrqSlno As String, ByVal value7 As String) As DataTable
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

    End Class

End Namespace
