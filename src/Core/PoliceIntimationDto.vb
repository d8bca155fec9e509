Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' The police intimation that LoadPoliceIntimation fills; PIdate is Date.MinValue when
    ''' unrecorded, PIPtAge is whole years as text, and PIPtCmo is the doctor's name or "".
    ''' </summary>
    Public Class PoliceIntimationDto

        Public Property PIdata1 As String
        Public Property PIdata2 As String
        Public Property PIdate As Date
        Public Property PIoption As String
        Public Property PIPtAddr1 As String
        Public Property PIPtAddr2 As String
        Public Property PIPtAddr3 As String
        Public Property PIPtAge As String
        Public Property PIPtCmo As String
        Public Property PIPtInjCause As String
        Public Property PIPtName As String
        Public Property PIPtPhno As String
        Public Property PIrefno As String
        Public Property PIto As String
    End Class

End Namespace
