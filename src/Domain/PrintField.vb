Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' One column of a print table: the field it shows (Id, e.g. MedicineName), its heading, whether
    ''' it is shown, and the CSS of its heading and item cells.
    ''' </summary>
    Public Class PrintField

        Public Property HeaderStyle As String = ""
        Public Property Id As String = ""
        Public Property ItemStyle As String = ""
        Public Property Title As String = ""
        Public Property Visible As Boolean = True
    End Class

End Namespace
