Namespace Cylaza.Sysatro.CAS.Domain

    Public Class GynecologyBLL

        Public Function GetGynacData(ByVal ptno As String, ByVal visitno As String, ByVal opnkey As String, ByVal docode As String) As DataTable
            Throw New NotImplementedException("Specialty clinics (issue 7)")
        End Function

        Public Function GetGynacDataByDate(ByVal ptno As String, ByVal fromDat As Date, ByVal toDate As Date, ByVal docode As String) As DataTable
            Throw New NotImplementedException("Specialty clinics (issue 7)")
        End Function

        Public Function GetMarritalstatus(ByVal mS_CODE As String) As Object
            Throw New NotImplementedException("Specialty clinics (issue 7)")
        End Function

    End Class

End Namespace
