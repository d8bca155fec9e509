Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPInvestigationBLL

    End Class

End Namespace
