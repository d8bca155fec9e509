Namespace Cylaza.Sysatro.CAS.Domain

    Public Class InfertilityBLL

        Public Function GetInfertilityData(ByVal pt_no As String, ByVal visitNo As String, ByVal opn_key As String, ByVal doCode As String) As DataTable
            Throw New NotImplementedException("Specialty clinics (issue 7)")
        End Function

        Public Function GetInfertilityDatabyDate(ByVal pt_no As String, ByVal startDate As Date, ByVal endDate As Date, ByVal doCode As String) As DataTable
            Throw New NotImplementedException("Specialty clinics (issue 7)")
        End Function

    End Class

End Namespace
