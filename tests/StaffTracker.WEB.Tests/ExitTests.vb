Imports StaffTracker.WEB
Imports Xunit

' The exit page (wfrmExit) as the board opens it: in-process on the private copy.
Public Class ExitTests

    ''' <summary>
    ''' Reads one column of the tblLocation row whose strF2 matches the staff ID. The ID goes in as
    ''' a query parameter, but strColumn is joined into the SQL text, so callers pass only fixed
    ''' column names such as strLocation, strF1 or strComments.
    ''' </summary>
    Private Shared Function Location(ByVal strStaffID As String, ByVal strColumn As String) As String
        Return WebSite.Sql("StaffTracker.mdb", "SELECT " & strColumn & " FROM tblLocation WHERE strF2 = ?", strStaffID)
    End Function

    ''' <summary>
    ''' With PromptOnExit set, the fileQuit menu postback opens the exit page in a window instead of
    ''' leaving at once. The preselected radio button then follows DefaultExitStatus: "Out" gives
    ''' optButton1 here, and "Gone for Day" gives optButton4 in the next test.
    ''' </summary>
    <Fact>
    Public Sub Quit_WithTheDefaultExitStatus()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin")
                           ' Both settings are written before the board postback, so the quit is
                           ' handled with PromptOnExit and DefaultExitStatus as this test needs
                           ' them.
                           modMain.gIniWrite("User Settings - admin", "PromptOnExit", "True")
                           modMain.gIniWrite("User Settings - admin", "DefaultExitStatus", "Out")
                           BoardTests.Board(site).PostBack("MenuLink1", "fileQuit")
                           Assert.Contains("window.open('wfrmExit.aspx'", site.Html)

                           site.Open("wfrmExit.aspx")
                           Assert.Contains("Staff Tracker.WEB : Exit (admin)", site.Html)
                           Assert.Equal("optButton1", site.Field("Status"))
                           ' The due-back box arrives filled in. Its value is kept so it can be
                           ' matched against strF1 after the update.
                           Dim strDueBack As String = site.Field("txtDueBack")
                           Assert.NotEqual("", strDueBack)
                           Assert.DoesNotContain("Please enter a due back time", site.Html)
                           site.Click("btnUpdate")

                           ' Quitting ends at the log-in page. The chosen status is stored in
                           ' tblLocation, and strF1 starts with the due-back text followed by " -
                           ' ".
                           Assert.Contains("window.open('login.aspx'", site.Html)
                           Assert.Equal("Out", Location("admin", "strLocation"))
                           Assert.StartsWith(strDueBack & " - ", Location("admin", "strF1"))
                       End Sub)
    End Sub

    ' The exit page takes the user's default exit status from the user settings itself, so it is
    ' chosen even when the board has not been opened in the session.
    <Fact>
    Public Sub ExitPage_ChoosesTheUsersDefaultExitStatus()
        ' The page reads DefaultExitStatus itself. The board is never opened here, yet "Gone for
        ' Day" still selects optButton4.
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin")
                           modMain.gIniWrite("User Settings - admin", "DefaultExitStatus", "Gone for Day")
                           ' The Finally puts DefaultExitStatus back to "Out", the value the quit
                           ' test expects, even when an assertion fails.
                           Try
                               site.Open("wfrmExit.aspx")

                               Assert.Equal("optButton4", site.Field("Status"))
                           Finally
                               modMain.gIniWrite("User Settings - admin", "DefaultExitStatus", "Out")
                           End Try
                       End Sub)
    End Sub

    ' Changing user goes back to the log-in, not to the exit address, and keeps the session.
    <Fact>
    Public Sub ChangeUser()
        ' ExitURL is set, yet after btnUpdate the page still goes to login.aspx. The Finally
        ' clears ExitURL again for the other tests.
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin")
                           modMain.gIniWrite("User Settings - admin", "PromptOnExit", "True")
                           modMain.gIniWrite("System", "ExitURL", "http://www.example.com/")
                           Try
                               BoardTests.Board(site).PostBack("MenuLink1", "usersChangeUser")
                               site.Open("wfrmExit.aspx").Click("btnUpdate")
                               Assert.Contains("window.open('login.aspx'", site.Html)
                           Finally
                               modMain.gIniWrite("System", "ExitURL", "")
                           End Try

                           ' Logging in as bsmith on the same WebSite keeps its session, and the
                           ' board title then names bsmith.
                           BoardTests.Board(site.LogIn("bsmith", ""))
                           Assert.Contains("<TITLE>Staff Tracker.WEB : (bsmith)</TITLE>", site.Html)
                       End Sub)
    End Sub

    ''' <summary>
    ''' As admin, clicking a person's name on the board opens the exit page in its other-user form,
    ''' with that user already chosen in cboUser. optButton2 is stored as "Meeting", and the
    ''' comments box goes to strComments.
    ''' </summary>
    <Fact>
    Public Sub UpdateAnotherUsersStatus()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = BoardTests.Board(New WebSite(True).LogIn("admin", "admin"))

                           site.Click("Bob Smith")
                           Assert.Contains("window.open('wfrmExit.aspx'", site.Html)
                           site.Open("wfrmExit.aspx")
                           Assert.Contains("Update Status of Other User (admin)", site.Html)
                           Assert.Equal("bsmith", site.Field("cboUser"))
                           site.Choose("optButton2")
                           ' The due-back value is read after optButton2 is chosen, so it is the
                           ' value the form posts.
                           Dim strDueBack As String = site.Field("txtDueBack")
                           site.Fill("txtComments", "Room 4").Click("btnUpdate")

                           ' Updating someone else returns to the main menu, not to the log-in
                           ' page, because admin stays logged in.
                           Assert.Contains("url='wfrmMainMenu.aspx?t='", site.Html)
                           Assert.Equal("Meeting", Location("bsmith", "strLocation"))
                           Assert.Equal("Room 4", Location("bsmith", "strComments"))
                           Assert.StartsWith(strDueBack & " - ", Location("bsmith", "strF1"))
                       End Sub)
    End Sub

    ''' <summary>
    ''' For bsmith, clicking a name does not open the exit page. The usersModifyOther menu item
    ''' answers with the refusal text instead.
    ''' </summary>
    <Fact>
    Public Sub UpdateAnotherUsersStatus_WithoutTheRight_IsRefused()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = BoardTests.Board(New WebSite(True).LogIn("bsmith", ""))

                           site.Click("Alice Walker")
                           Assert.DoesNotContain("wfrmExit.aspx", site.Html)

                           site.PostBack("MenuLink1", "usersModifyOther")
                           Assert.Contains("You are not authorised to modify the status of another user.", site.Html)
                       End Sub)
    End Sub

End Class
