Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PatientFileBLL

        Public Function Loadfile(ByVal pT_NO As String, ByVal physlno As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

    End Class

End Namespace
