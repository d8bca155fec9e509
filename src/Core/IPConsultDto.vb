Namespace Cylaza.Sysatro.CAS.Core

    Public Class IPConsultDto

        Public Property IPOthrAdvice As String
        Public Property OpnKey As String
    End Class

End Namespace
