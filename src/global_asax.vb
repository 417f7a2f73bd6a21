Namespace ASP

    ' The application class that the page's designer file names; the host needs no Global.asax for it.
    Public Class global_asax
        Inherits HttpApplication
    End Class

End Namespace
