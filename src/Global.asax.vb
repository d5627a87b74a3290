Public Class Global_asax
    Inherits HttpApplication

    ' The larger program's log-in sets the outlet; this site works for the one that Web.config names.
    Sub Session_Start(sender As Object, e As EventArgs)
        Session("OutletCode") = ConfigurationManager.AppSettings("OutletCode")
    End Sub
End Class
