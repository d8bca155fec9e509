Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' The print tables that a template defines (GenFunction.GetPrintTable); none when the
    ''' template leaves the layout to the print.
    ''' </summary>
    Public Class PrintTableList

        ''' <summary>
        ''' The table of the given name, or Nothing when the template defines none of that name.
        ''' </summary>
        Public Function GetPrintTable(ByVal strName As String) As PrintTable
            Return PrintTables.FirstOrDefault(Function(objTable) objTable.Name = strName)
        End Function

        Public Property PrintTables As New List(Of PrintTable)
    End Class

End Namespace
