Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' Declares no members, so an instance carries no data.
    ''' </summary>
    Public Class DrCommissionDto

    End Class

End Namespace
