Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' An inpatient consultation (a doctor's round on an admission): its key, under which the
    ''' round's doctor's orders are kept, and the free-text advice written in it.
    ''' </summary>
    Public Class IPConsultDto
        Public Property OpnKey As Long
        Public Property IPOthrAdvice As String = ""
    End Class

End Namespace
