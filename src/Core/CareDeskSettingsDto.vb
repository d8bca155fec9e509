Namespace Cylaza.Sysatro.CAS.Core

    Public Class CareDeskSettingsDto

    End Class

End Namespace
