Imports System.Web
Imports System.Web.UI
Imports StaffTracker.WEB
Imports Xunit

' System, security and user settings, registration, other sites and about: in-process on the
' private copy, opened by URL as the loader opens them after the menu.
Public Class SettingsPagesTests

    ''' <summary>
    ''' Fills strValue through modMain.gIniRead and returns it. strValue starts as Nothing, so the
    ''' refusal tests can use Assert.Null to show that a key was never written. Setting in
    ''' StaffPagesTests starts from "" instead.
    ''' </summary>
    Private Shared Function Ini(ByVal strSection As String, ByVal strKey As String) As String
        Dim strValue As String = Nothing
        modMain.gIniRead(strSection, strKey, strValue)
        Return strValue
    End Function

    ''' <summary>
    ''' The exit URL is kept in the INI file, while the other four choices are kept in tblSystem.
    ''' Both stores are checked, and then the page is opened again to show that it reads the values
    ''' back into the same controls.
    ''' </summary>
    <Fact>
    Public Sub SystemSettings_SaveAndReload()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin")
                           Try
                               site.Open("wfrmMaintainSystemSettings.aspx")
                               ' The drop-downs are filled with option values ("3", "4"), and
                               ' these are the values the page stores and shows again on reload.
                               site.Fill("txtExitURL", "http://intranet.example/").Fill("ddlPromptForUpdate", "3")
                               site.Fill("rblForceDueBackTime", "Yes").Fill("chkAuditRecords", "on").Fill("ddlAuditPeriod", "4")
                               site.Click("btnUpdate")

                               Assert.Equal("http://intranet.example/", Ini("System", "ExitURL"))
                               ' The four tblSystem columns are joined with '|' so one query
                               ' checks them all. "Yes" and a ticked box are both stored as -1, so
                               ' the expected row reads 3, -1, -1, 4.
                               Assert.Equal("3|-1|-1|4", WebSite.Sql("StaffTrackerSystem.mdb", "SELECT intPromptDelay || '|' || bolForceDueBack || '|' || bolAuditUsers || '|' || intAuditMaxAge FROM tblSystem"))
                               site.Open("wfrmMaintainSystemSettings.aspx")
                               Assert.Equal({"http://intranet.example/", "3", "Yes", "on", "4"}, _
                                   {site.Field("txtExitURL"), site.Field("ddlPromptForUpdate"), site.Field("rblForceDueBackTime"), site.Field("chkAuditRecords"), site.Field("ddlAuditPeriod")})
                           Finally
                               ' Puts back the exit URL and the tblSystem values the other tests
                               ' start from (2, 0, -1, 1), even when an assertion failed.
                               modMain.gIniWrite("System", "ExitURL", "")
                               WebSite.Sql("StaffTrackerSystem.mdb", "UPDATE tblSystem SET intPromptDelay = 2, bolForceDueBack = 0, bolAuditUsers = -1, intAuditMaxAge = 1")
                           End Try
                       End Sub)
    End Sub

    ''' <summary>
    ''' Logs in as bsmith with an empty password. GridSize and ViewPhoneExt are written before the
    ''' page opens and are not on the form, so the seven-value check shows that saving the five form
    ''' fields leaves those two keys as they were.
    ''' </summary>
    <Fact>
    Public Sub UserSettings_SaveAndReload()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = New WebSite(True).LogIn("bsmith", "")
                           modMain.gIniWrite("User Settings - bsmith", "GridSize", "Large")
                           modMain.gIniWrite("User Settings - bsmith", "ViewPhoneExt", "Yes")
                           Try
                               site.Open("wfrmMaintainUserSettings.aspx")
                               site.Fill("ddlExitStatus", "Gone for Day").Fill("ddlSortColumn", "5").Fill("rblMenuBar", "menubar=yes")
                               site.Fill("cboTimeZone", "(GMT +10:00) Hobart").Fill("cboDepartment", "Sales")
                               site.Click("btnUpdate")
                               ' Checks that the update returned HTTP 200 before the INI is read.
                               Assert.Equal(200, site.Status)

                               ' All seven keys go into one array, so a failure shows every stored
                               ' value at once.
                               Assert.Equal({"Gone for Day", "5", "menubar=yes", "(GMT +10:00) Hobart", "Sales", "Large", "Yes"}, _
                                   {Ini("User Settings - bsmith", "DefaultExitStatus"), Ini("User Settings - bsmith", "DefaultSortColumn"), Ini("User Settings - bsmith", "MenuBar"), Ini("User Settings - bsmith", "TimeZone"), Ini("User Settings - bsmith", "DefaultDepartment"), Ini("User Settings - bsmith", "GridSize"), Ini("User Settings - bsmith", "ViewPhoneExt")})
                               site.Open("wfrmMaintainUserSettings.aspx")
                               Assert.Equal({"Gone for Day", "5", "menubar=yes", "(GMT +10:00) Hobart", "Sales"}, _
                                   {site.Field("ddlExitStatus"), site.Field("ddlSortColumn"), site.Field("rblMenuBar"), site.Field("cboTimeZone"), site.Field("cboDepartment")})
                           Finally
                               ' Writes "" to every key the test touched, including the two it
                               ' seeded.
                               For Each strKey As String In {"DefaultExitStatus", "DefaultSortColumn", "MenuBar", "TimeZone", "DefaultDepartment", "GridSize", "ViewPhoneExt"}
                                   modMain.gIniWrite("User Settings - bsmith", strKey, "")
                               Next
                           End Try
                       End Sub)
    End Sub

    ' The account is tried before it is saved; the LogonUser stand-in refuses every account.
    <Fact>
    Public Sub Security_Impersonate_RefusedLogon_SavesNothing()
        ' After the refusal message, Impersonate is still unwritten (Nothing), so a refused
        ' account leaves no part of the setting behind.
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin")
                           site.Open("wfrmMaintainSecurity.aspx")
                           site.Fill("rblImpersonate", "yes").Fill("txtDomain", "OFFICE").Fill("txtUser", "tracker").Fill("txtPassword", "secret")
                           site.Click("btnUpdate")

                           Assert.Contains("unable to log on with that domain, user name and password", site.Html)
                           Assert.Null(Ini("ASPSecurity", "Impersonate"))
                       End Sub)
    End Sub

    ''' <summary>
    ''' With impersonation set to "no", the form is saved. Domain, user and password go under the
    ''' e-prefixed keys, and the reopened page shows all of them except the password.
    ''' </summary>
    <Fact>
    Public Sub Security_NoImpersonation_SavedEncryptedAndShown()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin")
                           Try
                               site.Open("wfrmMaintainSecurity.aspx")
                               site.Fill("rblImpersonate", "no").Fill("txtDomain", "OFFICE").Fill("txtUser", "tracker").Fill("txtPassword", "secret")
                               site.Click("btnUpdate")

                               Assert.Equal("no", Ini("ASPSecurity", "Impersonate"))
                               ' The stored ePassword is not the typed text: it has to go through
                               ' mfDecryptString and then mfExtractEncText before it reads
                               ' "secret".
                               Assert.Equal("secret", modMain.mfExtractEncText(modMain.mfDecryptString(Ini("ASPSecurity", "ePassword"), 131)))
                               site.Open("wfrmMaintainSecurity.aspx")
                               ' The password box comes back empty, so the saved password is not
                               ' put into the page.
                               Assert.Equal({"no", "OFFICE", "tracker", ""}, {site.Field("rblImpersonate"), site.Field("txtDomain"), site.Field("txtUser"), site.Field("txtPassword")})
                           Finally
                               ' Clears all four ASPSecurity keys so later tests see no security
                               ' settings.
                               For Each strKey As String In {"Impersonate", "eDomain", "eUser", "ePassword"}
                                   modMain.gIniWrite("ASPSecurity", strKey, "")
                               Next
                           End Try
                       End Sub)
    End Sub

    ''' <summary>
    ''' A refused code must change neither the in-memory Cust_Name nor the tblRego row.
    ''' </summary>
    <Fact>
    Public Sub Registration_WrongCodes_RefusedAndNothingSaved()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin")
                           site.Open("wfrmRego.aspx")
                           site.Fill("Text1", "New Name Pty Ltd").Fill("txtRegoNo", "WLOC12345").Fill("Text6", "0123456789ABCDEF")
                           site.Click("Button1")

                           Assert.Contains("The authorisation code entered was not verified correctly.", site.Html)
                           Assert.Equal("Example Pty Ltd", modMain.Cust_Name)
                           ' IFNULL turns a NULL RegoNo into "", so the expected row ends with a
                           ' bare "|".
                           Assert.Equal("Example Pty Ltd|", WebSite.Sql("StaffTrackerSystem.mdb", "SELECT Cust_Name || '|' || IFNULL(RegoNo, '') FROM tblRego"))

                           ' Only the registration number changes here, and the other boxes keep
                           ' what was filled before, so the page answers with the unknown-number
                           ' message.
                           site.Fill("txtRegoNo", "ABC123").Click("Button1")
                           Assert.Contains("Unknown registration number.", site.Html)
                       End Sub)
    End Sub

    ' Behind the licence check (msWriteRego runs once the codes are verified): an empty address
    ' line 2 or phone is stored empty, so the details read back are the ones just verified.
    <Fact>
    Public Sub Registration_Verified_EmptyLinesReadBackEmpty()
        ' The OnPage hook makes the opened wfrmRego write its registration with two lines blanked,
        ' as the verified branch would. modMain.Main then reloads the globals from tblRego, and
        ' the blanked fields must come back empty while Cust_Fax keeps its value.
        WebSite.Hosted(Sub(a)
                           WebSite.OnPage = AddressOf WriteRegoWithEmptyLines
                           Try
                               Dim site As WebSite = New WebSite(True).LogIn("admin", "admin").Open("wfrmRego.aspx")
                               ' The hook is removed as soon as the one page has been opened, so
                               ' no later page is changed. Finally removes it again in case Open
                               ' threw.
                               WebSite.OnPage = Nothing

                               Assert.True(modMain.Main())
                               Assert.Equal({"", "", "08 8000 0001"}, {modMain.Cust_Add2, modMain.Cust_Phone, modMain.Cust_Fax})
                           Finally
                               WebSite.OnPage = Nothing
                               ' Restores the two tblRego columns. The second Main call then
                               ' reloads the globals from the restored row for the tests that
                               ' follow.
                               WebSite.Sql("StaffTrackerSystem.mdb", "UPDATE tblRego SET Cust_Add2 = 'Adelaide SA 5000', Cust_Phone = '08 8000 0000'")
                               modMain.Main()
                           End Try
                       End Sub)
    End Sub

    ''' <summary>
    ''' Any page that is not a wfrmRego is left alone. On a wfrmRego, the Load handler blanks
    ''' Cust_Add2 and Cust_Phone just before msWriteRego stores the registration.
    ''' </summary>
    Private Shared Sub WriteRegoWithEmptyLines(ByVal page As Page)
        If Not TypeOf page Is wfrmRego Then Exit Sub
        AddHandler page.Load, Sub(sender, e)
                                  modMain.Cust_Add2 = ""
                                  modMain.Cust_Phone = ""
                                  CType(page, wfrmRego).msWriteRego()
                              End Sub
    End Sub

    ''' <summary>
    ''' The "&gt;" and "&lt;" around the version make it match the whole text of an element, not
    ''' part of a longer number.
    ''' </summary>
    <Fact>
    Public Sub About_ShowsVersionAndCustomer()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin").Open("wfrmAbout.aspx")

                           Assert.Contains(">2.2.9<", site.Html)
                           Assert.Contains("Licensed to: Example Pty Ltd", site.Html)
                       End Sub)
    End Sub

    ' A path that is not a StaffTracker.mdb is saved empty.
    <Fact>
    Public Sub OtherSites_SaveAndReload()
        ' The first row's path ends in StaffTracker.mdb, so it is saved as slot #0 with its alias
        ' and auto-connect "1". The second row's path does not, so slot #1's path and title stay
        ' unwritten (Nothing), and its box comes back empty on reload.
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin")
                           Try
                               site.Open("wfrmMaintainConnectOtherSite.aspx")
                               site.Fill("txtSite1", "/srv/head office/StaffTracker.mdb").Fill("txtAlias1", "Head Office").Fill("CheckBox1", "on")
                               site.Fill("txtSite2", "/srv/branch/notes.txt").Fill("txtAlias2", "Branch")
                               site.Click("btnSave")

                               Assert.Equal({"/srv/head office/StaffTracker.mdb", "Head Office", "1", Nothing, Nothing}, _
                                   {Ini("System-wide Settings", "ExternalSite #0"), Ini("System-wide Settings", "ExternalSiteTitle #0"), Ini("System-wide Settings", "ExternalSiteAutoConnect #0"), Ini("System-wide Settings", "ExternalSite #1"), Ini("System-wide Settings", "ExternalSiteTitle #1")})
                               site.Open("wfrmMaintainConnectOtherSite.aspx")
                               ' The INI holds "1" for auto-connect, but the reloaded page shows
                               ' the box as "on".
                               Assert.Equal({"/srv/head office/StaffTracker.mdb", "Head Office", "on", ""}, {site.Field("txtSite1"), site.Field("txtAlias1"), site.Field("CheckBox1"), site.Field("txtSite2")})
                           Finally
                               ' Resets slot #0's path and sets its auto-connect back to "0".
                               modMain.gIniWrite("System-wide Settings", "ExternalSite #0", "")
                               modMain.gIniWrite("System-wide Settings", "ExternalSiteAutoConnect #0", "0")
                           End Try
                       End Sub)
    End Sub

    ' Link to an existing installation: the file box holds the full path of the other INI file.
    <Fact>
    Public Sub DatabaseLink_AnotherStaffTrackerIni_SavedAndTheLogInOpens()
        ' Copies the site's INI file to the temp folder under the name Staff Tracker.ini. An
        ' upload of web.config is refused and AlternateINI stays unwritten. The copy is then
        ' accepted, and the page opens login.aspx.
        WebSite.Hosted(Sub(a)
                           Dim strIni As String = IO.Path.GetTempPath() & "Staff Tracker.ini"
                           IO.File.Copy(HttpRuntime.AppDomainAppPath & "Data/Staff Tracker.ini", strIni, True)
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin")
                           Try
                               ' FillFile gives the file box a full path. web.config exists but is
                               ' not a Staff Tracker INI file, so it is refused.
                               site.Open("wfrmMaintainDatabaseLink.aspx").FillFile("File1", HttpRuntime.AppDomainAppPath & "web.config").Click("btnSave2")
                               Assert.Contains("That is not a valid Staff Tracker.ini file.", site.Html)
                               Assert.Null(Ini("Options", "AlternateINI"))

                               site.FillFile("File1", strIni).Click("btnSave2")
                               Assert.Equal(strIni, Ini("Options", "AlternateINI"))
                               Assert.Contains("window.open('login.aspx'", site.Html)
                           Finally
                               ' Points modMain.giniPath back at the site's own INI and clears
                               ' AlternateINI, so later INI reads and writes use the site's own
                               ' file.
                               modMain.giniPath = HttpRuntime.AppDomainAppPath & "Data/Staff Tracker.ini"
                               modMain.gIniWrite("Options", "AlternateINI", "")
                           End Try
                       End Sub)
    End Sub

    ' Before log-in a link is saved only while the configuration stops the log-in.
    <Fact>
    Public Sub DatabaseLink_BeforeLogIn_SavedOnlyWhenTheLogInCannotStart()
        ' No LogIn here. With a working configuration, the upload still opens login.aspx but saves
        ' nothing. Only once AlternateINI names a missing file, so the log-in cannot start, is the
        ' same upload saved.
        WebSite.Hosted(Sub(a)
                           Dim strIni As String = IO.Path.GetTempPath() & "Staff Tracker.ini"
                           IO.File.Copy(HttpRuntime.AppDomainAppPath & "Data/Staff Tracker.ini", strIni, True)
                           Dim site As WebSite = New WebSite(True)
                           Try
                               site.Open("wfrmMaintainDatabaseLink.aspx").FillFile("File1", strIni).Click("btnSave2")
                               Assert.Contains("window.open('login.aspx'", site.Html)
                               ' Appending "" makes Nothing and "" count alike, so either one
                               ' passes as "not saved".
                               Assert.Equal("", Ini("Options", "AlternateINI") & "")

                               ' The ".gone" suffix names a file the test never creates, which
                               ' stops the configuration from starting a log-in.
                               modMain.gIniWrite("Options", "AlternateINI", strIni & ".gone")
                               site.Open("wfrmMaintainDatabaseLink.aspx").FillFile("File1", strIni).Click("btnSave2")
                               Assert.Equal(strIni, Ini("Options", "AlternateINI"))
                           Finally
                               ' Same reset as the test above: the site's own INI path comes back
                               ' and AlternateINI is cleared.
                               modMain.giniPath = HttpRuntime.AppDomainAppPath & "Data/Staff Tracker.ini"
                               modMain.gIniWrite("Options", "AlternateINI", "")
                           End Try
                       End Sub)
    End Sub

    ' In a real run the seed's registration fails the check: the board closes, sends no row and opens the error page.
    <Fact>
    Public Sub OtherSiteBoard_RealRun_RefusedByTheLicenceCheck()
        ' The view parameter is the URL-encoded full path of the site's own StaffTracker.mdb. With
        ' no hook, the seed registration fails the check, so the reply only opens
        ' wfrmErrorMsg.aspx, sends no staff cell, and leaves the message E160006 for that page.
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin")
                           site.Open("wfrmViewGrid.aspx?view=" & HttpUtility.UrlEncode(HttpRuntime.AppDomainAppPath & "Data/StaffTracker.mdb") & "&title=Head+Office")

                           Assert.Contains("window.open('wfrmErrorMsg.aspx'", site.Html)
                           Assert.DoesNotContain(">Alice Walker</td>", site.Html)
                           Assert.Contains("invalid registration details (E160006)", site.Open("wfrmErrorMsg.aspx").Html)
                       End Sub)
    End Sub

    ''' <summary>
    ''' PassedViewGridCheck stands in for the passing branch. DefaultDepartment "All Staff" makes
    ''' every row appear, and the title carries the title parameter and the user. No btnGridName
    ''' means the board cannot be changed.
    ''' </summary>
    <Fact>
    Public Sub OtherSiteBoard_BehindTheCheck_ShowsThatSitesBoardReadOnly()
        WebSite.Hosted(Sub(a)
                           WebSite.OnPage = AddressOf PassedViewGridCheck
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin")
                           modMain.gIniWrite("User Settings - admin", "DefaultDepartment", "All Staff")
                           site.Open("wfrmViewGrid.aspx?view=" & HttpUtility.UrlEncode(HttpRuntime.AppDomainAppPath & "Data/StaffTracker.mdb") & "&title=Head+Office")

                           Assert.Contains("<TITLE>Head Office : (admin)</TITLE>", site.Html)
                           Assert.Contains(">Alice Walker</td>", site.Html)
                           Assert.DoesNotContain("btnGridName", site.Html)
                           site.Click("Name")
                           ' The hook sorted by name ascending, so after the click the later name
                           ' in the alphabet must come before the earlier one. This shows the Name
                           ' header reversed the order.
                           Assert.InRange(site.Html.IndexOf(">Carol Jones</td>"), 0, site.Html.IndexOf(">Alice Walker</td>"))
                       End Sub)
    End Sub

    ' The state the passing branch of wfrmViewGrid's licence check leaves: the validrego mark and
    ' the default sort (by name).
    Private Shared Sub PassedViewGridCheck(ByVal page As Page)
        ' Acts only on the first request. On a postback the values come back from the page's own
        ' view state, so setting them again would undo a sort the user chose.
        If Not TypeOf page Is wfrmViewGrid Then Exit Sub
        AddHandler page.InitComplete, Sub(sender, e)
                                          If Not page.IsPostBack Then
                                              WebSite.ViewStateOf(page)("validrego") = "True"
                                              WebSite.ViewStateOf(page)("currentsort") = "Name"
                                              WebSite.ViewStateOf(page)("sortOrder") = "strName ASC"
                                          End If
                                      End Sub
    End Sub

End Class
