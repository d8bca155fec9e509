Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PrintTableList

        Public Function GetPrintTable(ByVal value1 As String) As PrintTable
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

        Public Property PrintTables As String
    End Class

End Namespace
