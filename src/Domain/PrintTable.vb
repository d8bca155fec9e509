Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PrintTable

        Public Property Fields As New List(Of PrintField)
        Public Property HeaderDefaultCellStyle As String
        Public Property HeaderRowStyle As String
        Public Property ItemDefaultCellStyle As String
        Public Property ItemRowStyle As String
        Public Property TableStyle As String
    End Class

End Namespace
