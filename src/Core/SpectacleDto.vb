Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' Declares no members; an instance holds no data of its own.
    ''' </summary>
    Public Class SpectacleDto

    End Class

End Namespace
