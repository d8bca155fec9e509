Namespace Cylaza.Sysatro.CAS.Domain

    Public Class MicroBiologyBLL

        Public Function GetSpecimens(ByVal pdCode As String, ByVal pt_No As String, ByVal iPNo As String, ByVal prslno As String, ByVal value5 As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

    End Class

End Namespace
