Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PhyFileBLL

        Public Function GetPhyFolderName(ByVal physlno As Integer, ByVal value2 As String) As Object
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

    End Class

End Namespace
