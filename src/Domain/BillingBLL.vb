Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Declares no members; an instance offers no methods of its own.
    ''' </summary>
    Public Class BillingBLL

    End Class

End Namespace
