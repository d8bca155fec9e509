Namespace ASP

    ''' <summary>
    ''' The site's application class (Global.asax), the type of the page's ApplicationInstance.
    ''' </summary>
    Public Class global_asax
        Inherits System.Web.HttpApplication

    End Class

End Namespace
