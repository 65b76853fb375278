Imports System.Web
Imports Xunit

' Log-in (login.aspx), the demo reminder and the start-up error page. Over HTTP against the site
' "bash start.sh web" started (the shipped data is a demo installation); the jobs that need other
' data run in-process on the private copy.
Public Class LoginTests

    <Fact>
    Public Sub LogIn_WrongPassword_AsksAgain()
        Dim site As WebSite = New WebSite().LogIn("admin", "wrong")

        Assert.Contains("Invalid login, please retry.", site.Html)
        Assert.Equal("login.aspx", site.Path)
    End Sub

    <Fact>
    Public Sub LogIn_UnknownStaffID_AsksAgain()
        Dim site As WebSite = New WebSite().LogIn("nobody", "admin")

        Assert.Contains("Unknown user, please retry.", site.Html)
        Assert.Equal("login.aspx", site.Path)
    End Sub

    ' The password is compared trimmed and ignoring case, and only when [Employment Type] is "1".
    <Theory>
    <InlineData("admin", " ADMIN ")>
    <InlineData("bsmith", "anything")>
    Public Sub LogIn_PasswordRules_LetTheUserIn(ByVal strStaffID As String, ByVal strPassword As String)
        Dim site As WebSite = New WebSite().LogIn(strStaffID, strPassword)

        Assert.Contains("Registration Reminder (" & strStaffID & ")", site.Html)
    End Sub

    ' Logs in to a demo installation (tblRego IsDemo, NagDays 30) whose staff records are days old;
    ' the records get their own dates back after the log-in.
    Private Shared Function LogInToDemo(ByVal intDays As Integer) As WebSite
        WebSite.Sql("StaffTrackerSystem.mdb", "UPDATE tblRego SET IsDemo = -1, NagDays = 30")
        WebSite.Sql("StaffTrackerSystem.mdb", "CREATE TABLE zzCreated AS SELECT lngStaffId, [Creation Date] AS d FROM tblStaff")
        WebSite.Sql("StaffTrackerSystem.mdb", "UPDATE tblStaff SET [Creation Date] = ?", Now.AddDays(-intDays))
        Try
            Return New WebSite(True).LogIn("admin", "admin")
        Finally
            WebSite.Sql("StaffTrackerSystem.mdb", "UPDATE tblStaff SET [Creation Date] = (SELECT d FROM zzCreated WHERE zzCreated.lngStaffId = tblStaff.lngStaffId)")
            WebSite.Sql("StaffTrackerSystem.mdb", "DROP TABLE zzCreated")
        End Try
    End Function

    <Fact>
    Public Sub DemoReminder_InTheTrial_ContinueOpensTheMainMenu()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = LogInToDemo(12)

                           Assert.Contains("This is day 12 of your demo license, you have 18 days left", site.Html)
                           site.Click("btnContinue")
                           Assert.Contains("url='wfrmMainMenu.aspx?t='", site.Html)

                           ' The main menu stops at its licence check: the seed holds no valid registration.
                           site.Open("wfrmMainMenu.aspx?t=" & Format(Now, "HH:mm"))
                           Assert.Contains("Staff Tracker.WEB detected invalid registration details (E20006).", site.Html)
                       End Sub)
    End Sub

    ' Past the trial the Continue button waits days + 30 seconds, 5 seconds a request.
    <Fact>
    Public Sub DemoReminder_PastTheTrial_CountsDown()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = LogInToDemo(40)

                           Assert.Contains("You have been using Staff Tracker.WEB for 40 days.", site.Html)
                           Assert.Contains("Demo version will start in #70 seconds.", site.Html)
                           Assert.Matches("disabled=""disabled""[^>]*id=""btnContinue""", site.Html)
                           Assert.Contains("document.forms[0].submit()", site.Html)

                           site.PostBack("")
                           Assert.Contains("Demo version will start in #65 seconds.", site.Html)
                       End Sub)
    End Sub

    <Fact>
    Public Sub StartError_IniMissing_ShowsOnTheErrorPage()
        WebSite.Hosted(Sub(a)
                           Dim strIni As String = HttpRuntime.AppDomainAppPath & "Data/Staff Tracker.ini"
                           IO.File.Move(strIni, strIni & ".away")
                           Try
                               Dim site As WebSite = New WebSite(True).Open("login.aspx")

                               Assert.Equal("wfrmErrorMsg.aspx", site.Path)
                               Assert.Contains("Staff Tracker.ini' could not be found.", site.Html)
                           Finally
                               IO.File.Move(strIni & ".away", strIni)
                           End Try
                       End Sub)
    End Sub

End Class
