Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' The nursing desk settings of a hospital.
    ''' </summary>
    Public Class CareDeskSettingsDto
        Public Property HoCode As String = ""
        Public Property AssessmentApproval As Boolean
    End Class

End Namespace
