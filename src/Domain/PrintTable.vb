Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' The layout of one table of a print, read from its template: its name, the CSS of the
    ''' table, of its heading and item rows and of their cells, and its columns in order.
    ''' </summary>
    Public Class PrintTable

        Public Property Name As String = ""
        Public Property Fields As New List(Of PrintField)
        Public Property HeaderDefaultCellStyle As String = ""
        Public Property HeaderRowStyle As String = ""
        Public Property ItemDefaultCellStyle As String = ""
        Public Property ItemRowStyle As String = ""
        Public Property TableStyle As String = ""
    End Class

End Namespace
