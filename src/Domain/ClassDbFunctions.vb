Namespace Cylaza.Sysatro.CAS.Domain

    Public Class ClassDbFunctions

        Public Function ConvertToDate(ByVal fdate As String, ByVal fromdate As Date, ByVal value3 As String) As Boolean
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetDateString(ByVal bMD_COLL As Date, ByVal value2 As String) As Object
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

    End Class

End Namespace
