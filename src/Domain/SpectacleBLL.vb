Namespace Cylaza.Sysatro.CAS.Domain

    Public Class SpectacleBLL

        Public Function GetSpectaclePrescriptionforprint(ByVal ptno As String, ByVal vscslno As String, ByVal docode As String, ByVal value4 As Integer) As DataTable
            Throw New NotImplementedException("Specialty clinics (issue 7)")
        End Function

    End Class

End Namespace
