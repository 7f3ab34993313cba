' Talks HTTP to the site that ./test starts at 127.0.0.1:PORT from the copy SITE, whose settings make
' admin the maintenance user, MaintenanceModeTerminate 5 minutes and the session timeout 1 minute.
Public Class SessionStatusTests

    ' A browser signed in as one stand-in account: it keeps the session cookie and posts the page's form back.
    Private Class SignedIn
        ''' <summary>
        ''' Each SignedIn has its own HttpClient and so its own cookies, which keeps one account's
        ''' session apart from another's.
        ''' </summary>
        Private ReadOnly Client As New HttpClient With {.BaseAddress = New Uri("http://127.0.0.1:" & Environment.GetEnvironmentVariable("PORT") & "/")}
        Public Html As String

        Public Sub New(account As String)
            ' Basic credentials send the account name as both user name and password.
            Client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Basic", Convert.ToBase64String(Text.Encoding.ASCII.GetBytes(account & ":" & account)))
            Html = Client.GetStringAsync("sessionstatus.aspx").Result
        End Sub

        ' Posts the form as __doPostBack(target, '') does.
        Public Function Post(target As String) As String
            Dim fields As New Dictionary(Of String, String) From {{"__EVENTTARGET", target}, {"__EVENTARGUMENT", ""}}
            ' Copies __VIEWSTATE, fields such as __VIEWSTATEGENERATOR and __EVENTVALIDATION from
            ' the latest page so the postback passes validation; the pattern expects the
            ' attributes in name, id, value order.
            For Each m As Match In Regex.Matches(Html, "name=""(__VIEWSTATE\w*|__EVENTVALIDATION)"" id=""\w+"" value=""([^""]*)""")
                fields(m.Groups(1).Value) = m.Groups(2).Value
            Next
            Dim answer = Client.PostAsync("sessionstatus.aspx", New FormUrlEncodedContent(fields)).Result
            ' Html is replaced by the reply, so the next Post carries the newest page state; a
            ' non-success status throws.
            Html = answer.EnsureSuccessStatusCode().Content.ReadAsStringAsync().Result
            Return Html
        End Function
    End Class

    Private Shared Function Sql(query As String) As String
        ' Runs the sqlite3 command-line tool on the site's database with the query as one
        ' argument, so several statements separated by semicolons run in order.
        Dim sqlite = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("sqlite3", {Environment.GetEnvironmentVariable("SITE") & "/App_Data/sessionstatus.db", query}) With {.RedirectStandardOutput = True})
        ' Output is read before waiting so the process can't stall on a full pipe; Trim drops the
        ' trailing newline so single values compare directly.
        Dim output = sqlite.StandardOutput.ReadToEnd().Trim()
        sqlite.WaitForExit()
        Return output
    End Function

    Private Shared Function TimerState(html As String, timer As String) As String
        ' Takes the flag and interval from the timer's client-side settings, e.g.
        ' {"enabled":true,"interval":15000,"uniqueID":"Timer1"} gives "true 15000".
        Return Regex.Match(html, "\{""enabled"":(\w+),""interval"":(\d+),""uniqueID"":""" & timer & """\}").Result("$1 $2")
    End Function

    <Fact>
    Public Sub PageRendersTheFormWithItsTimersForASignedInUser()
        Dim html = New SignedIn("bob").Html
        Assert.Contains("<form method=""post"" action=""sessionstatus.aspx"" id=""form1"">", html)
        Assert.Contains("PageRequestManager._initialize('RadScriptManager1'", html)
        Assert.Contains("_updateControls([], ['Timer1','Timer2','Timer3'], [], 3600)", html)
        ' On first render Timer1 fires every 15 s and Timer2 every 30 s, while Timer3 is off.
        Assert.Equal({"true 15000", "true 30000", "false 60000"}, {TimerState(html, "Timer1"), TimerState(html, "Timer2"), TimerState(html, "Timer3")})
    End Sub

    <Fact>
    Public Sub HeadCarriesTheStoredStyling()
        Sql("DELETE FROM SystemSettings; INSERT INTO SystemSettings (CSSStyling) VALUES ('body { color: #123456; }');")
        ' Line feeds become spaces because . in the pattern does not match them.
        Assert.Matches("<head[^>]*>.*<style type=""text/css"">body \{ color: #123456; \}</style>.*</head>", New SignedIn("bob").Html.Replace(vbLf, " "))
    End Sub

    <Fact>
    Public Sub PinAndUnpinStoreMenuPinned()
        Sql("INSERT OR REPLACE INTO UserAccounts (UserID) VALUES ('bob');")
        Dim bob As New SignedIn("bob")
        bob.Post("PinButton")
        Assert.Equal("True", Sql("SELECT MenuPinned FROM UserAccounts WHERE UserID = 'bob';"))
        bob.Post("UnpinButton")
        Assert.Equal("False", Sql("SELECT MenuPinned FROM UserAccounts WHERE UserID = 'bob';"))
    End Sub

    <Fact>
    Public Sub NavTabButtonsStoreSelectedNavTab()
        Sql("INSERT OR REPLACE INTO UserAccounts (UserID) VALUES ('admin');")
        Dim admin As New SignedIn("admin")
        For Each selected In {"0", "1", "2"}
            ' The loop value is the index of the button and also the SelectedNavTab value it
            ' should store.
            admin.Post({"PasswordsNavTabButton", "HostsNavTabButton", "AdminNavTabButton"}(CInt(selected)))
            Assert.Equal(selected, Sql("SELECT SelectedNavTab FROM UserAccounts WHERE UserID = 'admin';"))
        Next
    End Sub

    <Fact>
    Public Sub Timer1KeepsANewSessionAndStopsTheMaintenanceUsersTimers()
        Dim html = New SignedIn("bob").Post("Timer1")
        Assert.DoesNotContain("SessionEnded('')", html)
        Assert.Equal("true 60000", TimerState(html, "Timer1"))

        html = New SignedIn("admin").Post("Timer1")
        Assert.DoesNotContain("SessionEnded('')", html)
        ' For admin, the maintenance user, all three timers come back disabled.
        Assert.Equal({"false 60000", "false 30000", "false 60000"}, {TimerState(html, "Timer1"), TimerState(html, "Timer2"), TimerState(html, "Timer3")})
    End Sub

    <Fact>
    Public Sub Timer1EndsASessionInactiveForTheTimeout()
        Dim bob As New SignedIn("bob")
        Threading.Thread.Sleep(35000)
        Assert.DoesNotContain("SessionEnded('')", bob.Post("Timer1"))
        ' 35 + 27 = 62 seconds since sign-in exceeds the one-minute timeout, but only 27 seconds
        ' have passed since the earlier Timer1 post, so the test expects a Timer1 postback not to
        ' count as activity.
        Threading.Thread.Sleep(27000)
        Dim html = bob.Post("Timer1")
        Assert.Contains("SessionEnded('')", html)
        Assert.Equal({"false 60000", "false 30000", "false 60000"}, {TimerState(html, "Timer1"), TimerState(html, "Timer2"), TimerState(html, "Timer3")})
    End Sub

    <Fact>
    Public Sub Timer2WarnsOtherUsersOfMaintenanceAndArmsTimer3()
        Dim html = New SignedIn("bob").Post("Timer2")
        Assert.Contains("top.openMyRadWindow('/help/maintenancewarning.aspx', 615, 300);", html)
        ' Timer2 turns itself off after one warning and starts Timer3 with
        ' MaintenanceModeTerminate's 5 minutes, 300000 ms.
        Assert.Equal({"false 30000", "true 300000"}, {TimerState(html, "Timer2"), TimerState(html, "Timer3")})

        html = New SignedIn("admin").Post("Timer2")
        Assert.DoesNotContain("maintenancewarning", html)
        Assert.Equal("true 30000", TimerState(html, "Timer2"))
    End Sub

    <Fact>
    Public Sub Timer3EndsTheSession()
        Dim bob As New SignedIn("bob")
        bob.Post("Timer2")
        ' Posting Timer3 straight away, without waiting out its interval, ends the session.
        Assert.Contains("SessionEnded('')", bob.Post("Timer3"))
    End Sub

End Class
