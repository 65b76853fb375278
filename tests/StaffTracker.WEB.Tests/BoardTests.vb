Imports System.Text.RegularExpressions
Imports System.Web
Imports StaffTracker.WEB
Imports Xunit

' The main board (wfrmMainMenu): in-process on the private copy, behind its licence check.
Public Class BoardTests

    ' The board of a logged-in user, opened as the log-in's loader opens it, behind the licence
    ' check. The user's clock reads noon unless given, so that due-back guesses never run past
    ' midnight.
    Friend Shared Function Board(ByVal site As WebSite, Optional ByVal strClock As String = "12:00") As WebSite
        WebSite.OnPage = AddressOf WebSite.PassedCheck
        Return site.Open("wfrmMainMenu.aspx?t=" & strClock)
    End Function

    ' The board's rows: status, name, phone, location, due back, comments, last change by.
    Private Shared Function Rows(ByVal strHtml As String) As List(Of String())
        Dim colRows As New List(Of String())
        For Each m As Match In Regex.Matches(strHtml, "<tr><td width=""110px"" bgcolor=[^>]*>([^<]*)</td>\s*<td><input[^>]*value=""([^""]*)""[^>]*/></td>\s*<td>([^<]*)</td>\s*<td>([^<]*)</td>\s*<td><a[^>]*>([^<]*)</a></td>\s*<td>([^<]*)</td>\s*<td>([^<]*)</td></tr>")
            colRows.Add((From g As Group In m.Groups.Cast(Of Group)().Skip(1) Select HttpUtility.HtmlDecode(g.Value)).ToArray())
        Next
        Return colRows
    End Function

    <Fact>
    Public Sub Board_ShowsEveryonesStatus()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = Board(New WebSite(True).LogIn("admin", "admin"))

                           Assert.Contains("<TITLE>Staff Tracker.WEB : (admin)</TITLE>", site.Html)
                           Assert.Contains("My Status (In from ", site.Html)
                           Dim colRows As List(Of String()) = Rows(site.Html)
                           Assert.Subset(colRows.Select(Function(r) r(1)).ToHashSet(), New HashSet(Of String)({"Alice Walker", "Bob Smith", "Carol Jones"}))
                           Assert.Equal({"In", "Alice Walker", "201", "Administration"}, colRows.First(Function(r) r(1) = "Alice Walker").Take(4))
                       End Sub)
    End Sub

    <Fact>
    Public Sub DepartmentTab_ShowsThatDepartmentOnly()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin")
                           modMain.gIniWrite("User Settings - admin", "OtherDepartments1", "Sales")
                           Try
                               Board(site).Click("Sales")
                               Assert.All(Rows(site.Html), Sub(r) Assert.Equal("Sales", r(3)))
                               Assert.Contains("Bob Smith", Rows(site.Html).Select(Function(r) r(1)))

                               site.Click("All Staff")
                               Assert.Contains("Alice Walker", Rows(site.Html).Select(Function(r) r(1)))
                           Finally
                               modMain.gIniWrite("User Settings - admin", "OtherDepartments1", "")
                           End Try
                       End Sub)
    End Sub

    ' The first click on a header sorts by its column descending and marks it; Location and Status
    ' then sort by name.
    <Fact>
    Public Sub SortByEachColumn()
        WebSite.Hosted(Sub(a)
                           WebSite.Sql("StaffTracker.mdb", "UPDATE tblLocation SET strLocation = 'Out', strDueBack = '03:00 PM', strComments = 'Lunch' WHERE strF2 = 'bsmith'")
                           WebSite.Sql("StaffTracker.mdb", "UPDATE tblLocation SET strLocation = 'Meeting', strDueBack = '11:00 AM', strComments = 'Budget' WHERE strF2 = 'cjones'")
                           ' The user's clock is the server's, so due-backs show as stored.
                           Dim site As WebSite = Board(New WebSite(True).LogIn("admin", "admin"), Format(Now, "HH:mm"))
                           Dim strHeaders() As String = {"Status", "Name", "Phone", "Location", "Due Back", "Comments", "Last Change By"}

                           For i As Integer = 0 To strHeaders.Length - 1
                               site.Click(strHeaders(i))

                               Assert.Contains("src=""Images/SORTDES.bmp"" alt=""" & strHeaders(i) & """", site.Html)
                               Dim strColumn() As String = Rows(site.Html).Select(Function(r) r(i)).ToArray()
                               Assert.True(strColumn.Length >= 3)
                               Assert.Equal(strColumn.OrderByDescending(Function(s) s, StringComparer.OrdinalIgnoreCase), strColumn)
                           Next
                           site.Click("Location")
                           Assert.Contains("src=""Images/SORTASC.bmp"" alt=""Location""", site.Html)
                           Dim strSales() As String = Rows(site.Html).Where(Function(r) r(3) = "Sales").Select(Function(r) r(1)).ToArray()
                           Assert.Equal(strSales.OrderBy(Function(s) s, StringComparer.OrdinalIgnoreCase), strSales)
                       End Sub)
    End Sub

    ' Each status with comments: the user's tblLocation row (strF1: the due-back as the user chose
    ' it) and, with auditing on, the audit log's last entry for the user.
    <Theory>
    <InlineData("optButton0", "In")>
    <InlineData("optButton1", "Out")>
    <InlineData("optButton4", "Gone for Day")>
    <InlineData("optButton5", "Working from home")>
    Public Sub SetMyStatus_WithComments(ByVal strOption As String, ByVal strStatus As String)
        WebSite.Hosted(Sub(a)
                           WebSite.Sql("StaffTrackerSystem.mdb", "UPDATE tblSystem SET bolAuditUsers = -1")
                           Dim site As WebSite = Board(New WebSite(True).LogIn("admin", "admin"))

                           site.Choose(a(0))
                           If a(0) = "optButton5" Then site.Fill("cboBox", a(1))
                           Dim strDueBack As String = site.Field("txtDueBack")
                           site.Fill("txtComments", "Back at two").Click("btnUpdate")

                           Assert.Contains("My Status (" & a(1) & " from ", site.Html)
                           Assert.Equal(a(1), WebSite.Sql("StaffTracker.mdb", "SELECT strLocation FROM tblLocation WHERE strF2 = 'admin'"))
                           Assert.Equal("Back at two", WebSite.Sql("StaffTracker.mdb", "SELECT strComments FROM tblLocation WHERE strF2 = 'admin'"))
                           Assert.Equal(strDueBack, Split(WebSite.Sql("StaffTracker.mdb", "SELECT strF1 FROM tblLocation WHERE strF2 = 'admin'"), " - ")(0))
                           Assert.Equal(a(1), WebSite.Sql("StaffTracker.mdb", "SELECT strLocation FROM tblAudit WHERE strName = 'Alice Walker' ORDER BY lngId DESC LIMIT 1"))
                       End Sub, strOption, strStatus)
    End Sub

    ' The due-back is stored in server time and shown in the user's: with the user's clock 90
    ' minutes off the server's (never across midnight), a refresh keeps the chosen slot, and
    ' Update without a change keeps the stored value.
    <Fact>
    Public Sub DueBack_UserClockOffTheServers_StaysAsChosen()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = Board(New WebSite(True).LogIn("admin", "admin"), Format(Now.AddMinutes(If(Now.Hour < 12, 90, -90)), "HH:mm"))
                           site.Choose("optButton1")
                           Dim strDueBack As String = site.Field("txtDueBack")
                           site.Click("btnUpdate")
                           Dim objStored As Object = WebSite.Sql("StaffTracker.mdb", "SELECT strDueBack FROM tblLocation WHERE strF2 = 'admin'")

                           site.PostBack("")
                           Assert.Equal(strDueBack, site.Field("txtDueBack"))
                           site.Click("btnUpdate")
                           Assert.Equal(objStored, WebSite.Sql("StaffTracker.mdb", "SELECT strDueBack FROM tblLocation WHERE strF2 = 'admin'"))
                       End Sub)
    End Sub

    ' A due-back picked from the list is checked against the user's clock, not the server's: with
    ' the user's clock 90 minutes off the server's (never across midnight), a slot ahead of the
    ' user's time stays chosen and one behind it is replaced by a guess.
    <Fact>
    Public Sub DueBack_PickedOnTheUsersClock_PastSlotReplaced()
        WebSite.Hosted(Sub(a)
                           Dim dteUser As Date = Now.AddMinutes(If(Now.Hour < 12, 90, -90))
                           Dim site As WebSite = Board(New WebSite(True).LogIn("admin", "admin"), Format(dteUser, "HH:mm"))
                           Dim strSlots() As String = Regex.Matches(Regex.Match(site.Html, "<select[^>]*txtDueBack[\s\S]*?</select>").Value, "<option[^>]*>([^<]*)</option>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
                           Dim strAhead As String = strSlots(dteUser.AddMinutes(45).Hour * 4 + dteUser.AddMinutes(45).Minute \ 15)
                           Dim strBehind As String = strSlots(dteUser.AddMinutes(-30).Hour * 4 + dteUser.AddMinutes(-30).Minute \ 15)
                           site.Choose("optButton1")

                           site.Fill("txtDueBack", strAhead).PostBack("txtDueBack")
                           Assert.Equal(strAhead, site.Field("txtDueBack"))
                           site.Fill("txtDueBack", strBehind).PostBack("txtDueBack")
                           Assert.NotEqual(strBehind, site.Field("txtDueBack"))
                       End Sub)
    End Sub

    ' A colleague asked for in "Notify when in" is announced once: the alert's timer is cleared.
    <Fact>
    Public Sub NotifyWhenIn_AlertShownOnce()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = Board(New WebSite(True).LogIn("admin", "admin"))
                           WebSite.Sql("StaffTracker.mdb", "UPDATE tblLocation SET strLocation = 'In' WHERE strF2 = 'bsmith'")
                           WebSite.OnPage = Sub(p) p.Session("notify_bsmith") = True

                           site.PostBack("")
                           Assert.Matches("var (\w+) = window\.setInterval\(""nf\(\)"", 1000\);[\s\S]*alert\('The following people are now in: Bob Smith'\);\s*window\.clearInterval\(\1\);", site.Html)
                       End Sub)
    End Sub

    ' A stored Logged Out (a forced log-out, or the user's own from another window) is shown as it
    ' is when the board refreshes.
    <Fact>
    Public Sub LoggedOutElsewhere_BoardRefreshShowsIt()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = Board(New WebSite(True).LogIn("admin", "admin"))
                           WebSite.Sql("StaffTracker.mdb", "UPDATE tblLocation SET strLocation = 'Logged Out' WHERE strF2 = 'admin'")

                           site.PostBack("")
                           Assert.Equal(200, site.Status)
                           Assert.Equal("Logged Out", site.Field("cboBox"))
                       End Sub)
    End Sub

    ' A stored due-back in the hour after midnight, which the 12-hour list shows as 00, is
    ' selected when the board reloads the user's row.
    <Fact>
    Public Sub DueBack_AfterMidnight_ReloadedIntoTheList()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = Board(New WebSite(True).LogIn("admin", "admin"), Format(Now, "HH:mm"))
                           WebSite.Sql("StaffTracker.mdb", "UPDATE tblLocation SET strLocation = 'Out', strDueBack = '00:30 AM' WHERE strF2 = 'admin'")
                           site.PostBack("")
                           Assert.Equal("00:30 AM", site.Field("txtDueBack"))
                       End Sub)
    End Sub

    ' The board refreshes itself at the interval of the user's RefreshRate setting (3: 5 minutes).
    <Fact>
    Public Sub AutoRefresh_FollowsTheRefreshRateSetting()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin")
                           modMain.gIniWrite("User Settings - admin", "RefreshRate", "3")
                           Try
                               Assert.Contains("window.setInterval(""myfunc()"", 300000);", Board(site).Html)
                           Finally
                               modMain.gIniWrite("User Settings - admin", "RefreshRate", "")
                           End Try
                       End Sub)
    End Sub

    ' Out, Meeting and Do Not Disturb need a due-back: choosing one only fills in a guess and warns.
    <Fact>
    Public Sub SetMyStatus_OutWithoutDueBack_WarnsAndKeepsTheRow()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = Board(New WebSite(True).LogIn("admin", "admin"))

                           site.Choose("optButton1")

                           Assert.Contains("Please enter a due back time", site.Html)
                           Assert.Equal("In", WebSite.Sql("StaffTracker.mdb", "SELECT strLocation FROM tblLocation WHERE strF2 = 'admin'"))
                       End Sub)
    End Sub

    ' After the prompt delay (hours, tblSystem) the board asks the user to confirm the status.
    <Fact>
    Public Sub PromptToConfirmMyStatus()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = Board(New WebSite(True).LogIn("admin", "admin"))
                           WebSite.OnPage = Sub(p) p.Session("userlastprompt") = Format(Now.AddDays(-2), "yyyy/MM/dd HH:mm:ss")

                           site.PostBack("")
                           Assert.Contains("window.open('wfrmExit.aspx'", site.Html)

                           site.Open("wfrmExit.aspx")
                           Assert.Contains("Confirm Your Current Status (admin)", site.Html)
                           site.Click("btnUpdate")
                           Assert.Contains("url='wfrmMainMenu.aspx?t='", site.Html)
                       End Sub)
    End Sub

    ' Each menu item opens its page (the page file exists) as the board does; premium items only
    ' with the premium option registered.
    <Theory>
    <InlineData("fileQuit", "wfrmExit.aspx", "False")>
    <InlineData("fileConnectOtherSite", "wfrmMaintainConnectOtherSite.aspx", "True")>
    <InlineData("reportCurrentSnapshot", "wfrmReportSnapshot.aspx", "False")>
    <InlineData("reportFullReport", "wfrmReportFull.aspx", "False")>
    <InlineData("messagesView", "wfrmViewMessage.aspx", "False")>
    <InlineData("messagesSend", "wfrmSendMessage.aspx", "False")>
    <InlineData("usersChangeUser", "wfrmExit.aspx", "False")>
    <InlineData("usersNotifyWhenIn", "wfrmNotifyWhenIn.aspx", "False")>
    <InlineData("usersCreate", "wfrmMaintainStaff.aspx", "False")>
    <InlineData("usersEdit", "wfrmListStaff.aspx", "False")>
    <InlineData("usersChangePassword", "wfrmMaintainStaff.aspx", "False")>
    <InlineData("usersForceLogout", "wfrmForceLogout.aspx", "False")>
    <InlineData("usersModifyOther", "wfrmExit.aspx", "False")>
    <InlineData("usersViewAuditLog", "wfrmViewAuditLog.aspx", "False")>
    <InlineData("usersImportExport", "wfrmImportExport.aspx", "False")>
    <InlineData("tabCreate", "wfrmMaintainDepartment.aspx", "False")>
    <InlineData("tabCreateEdit", "wfrmListDepartment.aspx", "False")>
    <InlineData("tabOrder", "wfrmOrderRemoveDepartment.aspx", "True")>
    <InlineData("tabRemove", "wfrmOrderRemoveDepartment.aspx", "True")>
    <InlineData("tabView", "wfrmOrderRemoveDepartment.aspx", "True")>
    <InlineData("optionsRego", "wfrmRego.aspx", "False")>
    <InlineData("optionsSystemSettings", "wfrmMaintainSystemSettings.aspx", "False")>
    <InlineData("optionsUserSettings", "wfrmMaintainUserSettings.aspx", "False")>
    <InlineData("helpAbout", "wfrmAbout.aspx", "False")>
    <InlineData("helpIndex", "Help/INDEX.HTM", "False")>
    Public Sub MenuItem_OpensItsPage(ByVal strTarget As String, ByVal strPage As String, ByVal strPremium As String)
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = Board(New WebSite(True).LogIn("admin", "admin"))
                           modMain.gbolPremiumOk = CBool(a(2))
                           Try
                               site.PostBack("MenuLink1", a(0))
                           Finally
                               modMain.gbolPremiumOk = False
                           End Try

                           Assert.Contains("window.open('" & a(1) & "'", site.Html)
                           Assert.True(IO.File.Exists(HttpRuntime.AppDomainAppPath & a(1)), a(1))
                       End Sub, strTarget, strPage, strPremium)
    End Sub

    <Fact>
    Public Sub MenuItem_PremiumWithoutThePremiumOption_IsRefused()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = Board(New WebSite(True).LogIn("admin", "admin"))

                           site.PostBack("MenuLink1", "tabView")

                           Assert.Contains("only available to registered users who have the Premium Option enabled", site.Html)
                           Assert.Contains("function fullscreen(url)", site.Html)
                       End Sub)
    End Sub

End Class
