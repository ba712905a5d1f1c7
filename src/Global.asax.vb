Namespace ASP

    ' The application class: bin/App_global.asax.compiled registers it for /global.asax.
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class

End Namespace
