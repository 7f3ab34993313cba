Public Class Global_asax
    Inherits HttpApplication

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)

        ' An empty MaintenanceModeUserID leaves maintenance off.
        Application("MaintenanceModeUserID") = ConfigurationManager.AppSettings("MaintenanceModeUserID")
        Application("MaintenanceModeTerminate") = ConfigurationManager.AppSettings("MaintenanceModeTerminate")

    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)

        ' The front web server signs the user in and hands the account name on as REMOTE_USER;
        ' signing in counts as activity.
        Session("UserID") = Request.ServerVariables("REMOTE_USER")
        Session("LastActiveSessionTime") = DateTime.Now
        Session("PassiveNode") = CBool(ConfigurationManager.AppSettings("PassiveNode"))

    End Sub

End Class
