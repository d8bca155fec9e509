Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' A patient's insurance; each field starts as "", so an unset one is empty, not Nothing.
    ''' </summary>
    Public Class InsuranceDto
        Public Property InsuranceName As String = ""
        Public Property PolicyNumber As String = ""
        Public Property InsuranceMemberID As String = ""
    End Class

End Namespace
