' A page that is polled by three AJAX timers to decide when the user's session has ended and to
' warn other users when maintenance mode is on. Timer1 checks inactivity and Timer2 watches for
' maintenance mode. When that fires, Timer2 arms Timer3 as a countdown to a forced session end.
' OpenSessionEndedWindow is the shared end point: it queues the browser-side SessionEnded call and
' stops all three timers. The pin and navigation-tab buttons store the user's choice in session
' and pass it to the user store.
Imports System.Web
Imports System.Web.UI


Public Class sessionstatus
    Inherits Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents litHead As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents RadCodeBlock1 As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager
    Protected WithEvents Timer1 As Global.System.Web.UI.Timer
    Protected WithEvents Timer2 As Global.System.Web.UI.Timer
    Protected WithEvents Timer3 As Global.System.Web.UI.Timer
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents DummyLinkControl As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents PinButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents UnpinButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents PasswordsNavTabButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents HostsNavTabButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents AdminNavTabButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global_asax
        Get
            Return CType(Context.ApplicationInstance, Global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Page.IsPostBack = False Then
            ' Styling is written only on the first request, since AJAX timer postbacks keep the
            ' literal's view state.
            litHead.Text = Environment.NewLine & Passwordstate.Common.ReturnCSSStyling()
        End If
    End Sub

    Protected Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' After the first quick check at 15 seconds, later checks run once a minute.
        If Timer1.Interval = 15000 Then
            Timer1.Interval = 60000
        End If

        Dim ts As TimeSpan

        ' The user who switched on maintenance mode stops being polled, so that user is never
        ' timed out or warned.
        If Application("MaintenanceModeUserID") <> "" And Application("MaintenanceModeUserID") = Session("UserID") Then

            ' Timers need to be disabled as well

            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False

            ' We want to put a high timeout on the sessions, otherwise the LastActiveSessionTime won't be updated during maintenance work
            Session("InactivityTimeout") = 1440
            ' Session.Timeout is in minutes, so 1440 keeps the session alive for a whole day.
            Session.Timeout = Session("InactivityTimeout")

        Else

            If Session("LastActiveSessionTime") IsNot Nothing Then

                ' Idle time is measured from the last recorded activity, not from this tick.
                ts = DateTime.Now.Subtract(Session("LastActiveSessionTime"))

                ' Got to compare Session against Total Seconds, which isn't a perfect science, due to timing between the 2 events, but serves our purposes
                If CInt(ts.TotalSeconds) >= Session.Timeout * 60 Then
                    OpenSessionEndedWindow()
                End If

            Else

                ' With no activity time recorded, the session is treated as already ended.
                OpenSessionEndedWindow()

            End If

        End If

    End Sub

    Protected Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick

        If Application("MaintenanceModeUserID") <> "" And Application("MaintenanceModeUserID") <> Session("UserID") Then

            ' MaintenanceModeTerminate is in minutes. A value of 5 gives a 300000 ms countdown
            ' before Timer3 ends the session.
            Timer3.Interval = Application("MaintenanceModeTerminate") * 60000
            Timer3.Enabled = True
            ' Turning Timer2 off means the warning appears only once.
            Timer2.Enabled = False

            Dim maintenanceWarningWindow As String = "top.openMyRadWindow('/help/maintenancewarning.aspx', 615, 300);"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "javascriptFunction", maintenanceWarningWindow, True)

        End If

    End Sub

    Protected Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick

        OpenSessionEndedWindow()

    End Sub

    Public Sub OpenSessionEndedWindow()

        Dim sessionEndWindow As String = "SessionEnded('');"
        ' This uses the same script key as the maintenance warning. If both are registered in one
        ' request, only the first script is kept.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "javascriptFunction", sessionEndWindow, True)

        ' All timers stop so no further polling postbacks run after the session is declared over.
        Timer3.Enabled = False
        Timer2.Enabled = False
        Timer1.Enabled = False

    End Sub

    Protected Sub PinButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PinButton.Click

        Session("MenuPinned") = True
        Passwordstate.User.UpdateMenuPinnedStatus(Session("UserID"), "True")

    End Sub

    Protected Sub UnpinButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UnpinButton.Click

        Session("MenuPinned") = False
        Passwordstate.User.UpdateMenuPinnedStatus(Session("UserID"), "False")

    End Sub

    Private Sub PasswordsNavTabButton_Click(sender As Object, e As EventArgs) Handles PasswordsNavTabButton.Click

        Session("SelectedNavTab") = "0"

        ' The session value changes on every node, but the stored preference is written only when
        ' PassiveNode is False.
        If Session("PassiveNode") = False Then
            Passwordstate.User.UpdateSelectedNavTab("0", HttpContext.Current.Session("UserID"))
        End If

    End Sub

    Private Sub HostsNavTabButton_Click(sender As Object, e As EventArgs) Handles HostsNavTabButton.Click

        Session("SelectedNavTab") = "1"

        If Session("PassiveNode") = False Then
            Passwordstate.User.UpdateSelectedNavTab("1", HttpContext.Current.Session("UserID"))
        End If

    End Sub

    Private Sub AdminNavTabButton_Click(sender As Object, e As EventArgs) Handles AdminNavTabButton.Click

        Session("SelectedNavTab") = "2"

        If Session("PassiveNode") = False Then
            Passwordstate.User.UpdateSelectedNavTab("2", HttpContext.Current.Session("UserID"))
        End If

    End Sub

End Class
