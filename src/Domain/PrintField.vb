Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PrintField

        Public Property HeaderStyle As String
        Public Property Id As String
        Public Property ItemStyle As String
        Public Property Title As String
        Public Property Visible As String
    End Class

End Namespace
