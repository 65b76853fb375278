Imports System.IO
Imports System.Text.RegularExpressions
Imports StaffTracker.WEB
Imports Xunit

' Staff, departments, other statuses and import/export: over HTTP against the site "bash start.sh
' web" started, each page opened after the list page or menu item that sets its Session choice.
' What the main menu opens (change my password, the premium department tabs) runs in-process, behind
' the board's licence check.
Public Class StaffPagesTests

    ' The staff list's New button opens the staff page; the new staff member is listed, then opened
    ' from the list to be changed (the password kept, never sent to the browser) and deleted (after a
    ' confirmation), by Staff ID: another staff member of that name keeps his status.
    <Fact>
    Public Sub Staff_AddEditDelete()
        ' The list's New button must be clicked before the staff page is opened, because it sets
        ' the Session choice the page works from. The same holds for clicking a Staff ID in the
        ' list to edit it.
        Dim site As WebSite = New WebSite().LogIn("admin", "admin")
        Try
            site.Open("wfrmListStaff.aspx").Click("btnNew")
            site.Open("wfrmMaintainStaff.aspx").Fill("txtStaffID", "t8staff").Fill("cboTitle", "Mr").Fill("txtFirstName", "Dan").Fill("txtLastName", "Brown")
            site.Fill("cboDepartment", "Sales").Fill("txtPhone", "204").Fill("chkPasswordForWeb", "on").Fill("txtPassword", "t8pass").Click("btnUpdate")

            Assert.Contains("window.open('wfrmListStaff.aspx'", site.Html)
            ' One '|'-joined query checks the whole row. The expected string shows the department
            ' in the column named Phone Number, the extension in Position, and the web password
            ' stored as typed.
            Assert.Equal("t8pass|Mr|Brown|Dan|Sales|204|1", WebSite.Sql("StaffTrackerSystem.mdb", "SELECT [Password] || '|' || Title || '|' || Surname || '|' || strFirstName || '|' || [Phone Number] || '|' || Position || '|' || [Employment Type] FROM tblStaff WHERE [Staff ID] = 't8staff'"))
            ' Adding a staff member also creates a tblLocation row, found by strF2 = Staff ID. It
            ' has status Unknown, the name "first last", the department in strPhone and the
            ' extension in strPhoneExt.
            Assert.Equal("Unknown|Dan Brown|Sales|204", WebSite.Sql("StaffTracker.mdb", "SELECT strLocation || '|' || strName || '|' || strPhone || '|' || strPhoneExt FROM tblLocation WHERE strF2 = 't8staff'"))
            Assert.Contains("<td>Dan Brown</td><td>Sales</td><td>204</td>", site.Open("wfrmListStaff.aspx").Html)

            site.Click("t8staff")
            ' The reopened page shows sixteen asterisks in place of the password. The next check
            ' decodes the base64 __VIEWSTATE to make sure the real password is not hidden there
            ' either.
            Assert.Equal("****************", site.Open("wfrmMaintainStaff.aspx").Field("txtPassword"))
            Assert.DoesNotContain("t8pass", site.Html & Text.Encoding.UTF8.GetString(Convert.FromBase64String(site.Field("__VIEWSTATE"))))
            ' The asterisks are posted back unchanged, yet the stored password stays t8pass, so
            ' the placeholder is never saved as a password.
            site.Fill("txtPhone", "205").Click("btnUpdate")
            Assert.DoesNotContain("unable to continue", site.Html)
            Assert.Equal("t8pass|205", WebSite.Sql("StaffTrackerSystem.mdb", "SELECT [Password] || '|' || Position FROM tblStaff WHERE [Staff ID] = 't8staff'"))
            Assert.Equal("205", WebSite.Sql("StaffTracker.mdb", "SELECT strPhoneExt FROM tblLocation WHERE strF2 = 't8staff'"))

            ' Adds a second row with the same name but another strF2 and status In. After the
            ' delete it must still read In, which shows the delete goes by Staff ID, not by name.
            WebSite.Sql("StaffTracker.mdb", "INSERT INTO tblLocation (strLocation, strName, strF2) VALUES ('In', 'Dan Brown', 't8other')")
            site.Open("wfrmListStaff.aspx").Click("t8staff")
            site.Open("wfrmMaintainStaff.aspx").Click("btnDelete")
            Assert.Contains("Please click on the Confirm Deletion button to delete the staff record.", site.Html)
            site.Click("btnConfirmDelete")
            Assert.DoesNotContain("t8staff", site.Open("wfrmListStaff.aspx").Html)
            Assert.Null(WebSite.Sql("StaffTrackerSystem.mdb", "SELECT 1 FROM tblStaff WHERE [Staff ID] = 't8staff'"))
            Assert.Null(WebSite.Sql("StaffTracker.mdb", "SELECT 1 FROM tblLocation WHERE strF2 = 't8staff'"))
            Assert.Equal("In", WebSite.Sql("StaffTracker.mdb", "SELECT strLocation FROM tblLocation WHERE strF2 = 't8other'"))
        Finally
            ' Removes both test rows whichever step failed.
            WebSite.Sql("StaffTrackerSystem.mdb", "DELETE FROM tblStaff WHERE [Staff ID] = 't8staff'")
            WebSite.Sql("StaffTracker.mdb", "DELETE FROM tblLocation WHERE strF2 IN ('t8staff', 't8other')")
        End Try
    End Sub

    ' Names and IDs compare without regard to case, as in Jet.
    <Theory>
    <InlineData("", "Dan", "Brown", Nothing, "Please enter a Staff ID.")>
    <InlineData("BSMITH", "Dan", "Brown", Nothing, "That Staff ID already exists.")>
    <InlineData("t8staff", "carol", "JONES", Nothing, "That Staff Member (first name, surname) already exists.")>
    <InlineData("t8staff", "Dan", "", Nothing, "You must enter a Last Name for this staff member.")>
    <InlineData("t8staff", "Dan", "Brown", "on", "A password is required for web access.")>
    Public Sub Staff_AddWithAMistake_IsRefused(ByVal strID As String, ByVal strFirst As String, ByVal strLast As String, ByVal strWeb As String, ByVal strWarning As String)
        ' Each case fills only the ID, the two names and the web check box. They cover an empty
        ' ID, an existing ID in other case, an existing name pair in other case, a missing last
        ' name, and web access without a password. The warning must appear as a span's text, and
        ' no t8staff row may result.
        Dim site As WebSite = New WebSite().LogIn("admin", "admin")
        site.Open("wfrmListStaff.aspx").Click("btnNew")

        site.Open("wfrmMaintainStaff.aspx").Fill("txtStaffID", strID).Fill("txtFirstName", strFirst).Fill("txtLastName", strLast).Fill("chkPasswordForWeb", strWeb).Click("btnUpdate")

        Assert.Contains(">" & strWarning & "</span>", site.Html)
        Assert.Null(WebSite.Sql("StaffTrackerSystem.mdb", "SELECT 1 FROM tblStaff WHERE [Staff ID] = 't8staff'"))
    End Sub

    ' The menu's Change Password: only the password changes; cleared (the clear button) it is
    ' refused while the user needs one for the web.
    <Fact>
    Public Sub ChangeMyPassword()
        ' The menu postback usersChangePassword opens the staff page for the logged-in user. The
        ' first name typed as Eve is not saved: the row keeps its seed first name, and only the
        ' password changes.
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = BoardTests.Board(New WebSite(True).LogIn("admin", "admin"))
                           Try
                               site.PostBack("MenuLink1", "usersChangePassword")
                               ' The clear button empties the password box on the server. The next
                               ' update is refused because this user needs a password for the web.
                               site.Open("wfrmMaintainStaff.aspx").Fill("txtFirstName", "Eve").Click("btnClearPassword")
                               Assert.Equal("", site.Field("txtPassword"))

                               site.Click("btnUpdate")
                               Assert.Contains(">A password is required for web access.</span>", site.Html)

                               site.Fill("txtPassword", "n3w").Click("btnUpdate")
                               Assert.Contains("wfrmMainMenu.aspx", site.Html)
                               Assert.Equal("n3w|Alice", WebSite.Sql("StaffTrackerSystem.mdb", "SELECT [Password] || '|' || strFirstName FROM tblStaff WHERE [Staff ID] = 'admin'"))
                           Finally
                               ' Restores the admin password so that later LogIn("admin", "admin")
                               ' calls still work.
                               WebSite.Sql("StaffTrackerSystem.mdb", "UPDATE tblStaff SET [Password] = 'admin' WHERE [Staff ID] = 'admin'")
                           End Try
                       End Sub)
    End Sub

    ' Departments and other statuses: added from their list, renamed, then deleted after a
    ' confirmation.
    <Theory>
    <InlineData("wfrmListDepartment.aspx", "wfrmMaintainDepartment.aspx", "txtDepartmentName", "SELECT COUNT(*) FROM tblDepartment WHERE strDepartmentName = ?")>
    <InlineData("wfrmListOtherStatus.aspx", "wfrmMaintainOtherStatus.aspx", "txtStatusName", "SELECT COUNT(*) FROM tblOther WHERE strOtherName = ?")>
    Public Sub NamedRecord_AddRenameDelete(ByVal strList As String, ByVal strPage As String, ByVal strField As String, ByVal strCount As String)
        ' Runs the same add, rename and delete steps for departments and other statuses. strCount
        ' takes the name as its ? parameter, and its COUNT comes back as a Long, hence 1L and 0L.
        ' After a rename the old name counts 0, and the list carries the new one as a value
        ' attribute.
        Dim site As WebSite = New WebSite().LogIn("admin", "admin")
        Try
            site.Open(strList).Click("btnNew")
            site.Open(strPage).Fill(strField, "t8 Support").Click("btnUpdate")
            Assert.Equal(1L, WebSite.Sql("StaffTrackerSystem.mdb", strCount, "t8 Support"))

            site.Open(strList).Click("t8 Support")
            site.Open(strPage).Fill(strField, "t8 Help Desk").Click("btnUpdate")
            Assert.Equal(0L, WebSite.Sql("StaffTrackerSystem.mdb", strCount, "t8 Support"))
            Assert.Contains("value=""t8 Help Desk""", site.Open(strList).Html)

            site.Click("t8 Help Desk")
            site.Open(strPage).Click("btnDelete").Click("btnConfirmDelete")
            Assert.DoesNotContain("t8 Help Desk", site.Open(strList).Html)
            Assert.Equal(0L, WebSite.Sql("StaffTrackerSystem.mdb", strCount, "t8 Help Desk"))
        Finally
            ' Every name used starts with "t8 ", so both deletes clean up after either case.
            WebSite.Sql("StaffTrackerSystem.mdb", "DELETE FROM tblDepartment WHERE strDepartmentName LIKE 't8 %'")
            WebSite.Sql("StaffTrackerSystem.mdb", "DELETE FROM tblOther WHERE strOtherName LIKE 't8 %'")
        End Try
    End Sub

    ''' <summary>
    ''' Cases: a name of one space counts as empty for a department, and an existing name typed in
    ''' other case is refused for both tables. Path shows the browser is still on the maintenance
    ''' page and did not go back to the list.
    ''' </summary>
    <Theory>
    <InlineData("wfrmListDepartment.aspx", "wfrmMaintainDepartment.aspx", "txtDepartmentName", " ", "You must enter a Department Name for this Department.")>
    <InlineData("wfrmListDepartment.aspx", "wfrmMaintainDepartment.aspx", "txtDepartmentName", "SALES", "That Department Name already exists.")>
    <InlineData("wfrmListOtherStatus.aspx", "wfrmMaintainOtherStatus.aspx", "txtStatusName", "", "You must enter a name for this Other Status.")>
    <InlineData("wfrmListOtherStatus.aspx", "wfrmMaintainOtherStatus.aspx", "txtStatusName", "working from HOME", "That other status name already exists.")>
    Public Sub NamedRecord_AddWithAMistake_IsRefused(ByVal strList As String, ByVal strPage As String, ByVal strField As String, ByVal strName As String, ByVal strWarning As String)
        Dim site As WebSite = New WebSite().LogIn("admin", "admin")
        site.Open(strList).Click("btnNew")

        site.Open(strPage).Fill(strField, strName).Click("btnUpdate")

        Assert.Contains(">" & strWarning & "</span>", site.Html)
        Assert.Equal(strPage, site.Path)
    End Sub

    ' The premium department tabs (the menu's items with the premium option registered): a tab is
    ' added to the first free one of the user's six settings and removed again.
    <Fact>
    Public Sub DepartmentTab_AddRemove()
        ' gbolPremiumOk turns on the department tab items. The board is reopened before each menu
        ' postback, because each choice (tabRemove, tabOrder) sets what wfrmOrderRemoveDepartment
        ' does. With no tabs set, Remove has nothing to offer. Order puts Sales in
        ' OtherDepartments1, the first free of the six, and then stops offering it; Remove clears
        ' it again.
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin")
                           modMain.gbolPremiumOk = True
                           Try
                               BoardTests.Board(site).PostBack("MenuLink1", "tabRemove")
                               Assert.Contains(">There are no more Departments to remove.</span>", site.Open("wfrmOrderRemoveDepartment.aspx").Html)

                               BoardTests.Board(site).PostBack("MenuLink1", "tabOrder")
                               site.Open("wfrmOrderRemoveDepartment.aspx").Fill("cboDepartment", "Sales").Click("btnUpdate")
                               Assert.Equal("Sales", Setting("OtherDepartments1"))

                               BoardTests.Board(site).PostBack("MenuLink1", "tabOrder")
                               Assert.DoesNotContain(">Sales</option>", site.Open("wfrmOrderRemoveDepartment.aspx").Html)

                               BoardTests.Board(site).PostBack("MenuLink1", "tabRemove")
                               site.Open("wfrmOrderRemoveDepartment.aspx").Fill("cboDepartment", "Sales").Click("btnUpdate")
                               Assert.Equal("", Setting("OtherDepartments1"))
                           Finally
                               ' Turns the premium flag off and empties OtherDepartments1 whatever
                               ' happened.
                               modMain.gbolPremiumOk = False
                               modMain.gIniWrite("User Settings - admin", "OtherDepartments1", "")
                           End Try
                       End Sub)
    End Sub

    ' View: the board then shows the chosen department only.
    <Fact>
    Public Sub DepartmentTab_View()
        ' The premium flag is turned off before the board is checked, so the board still shows
        ' only the chosen department with the flag off.
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin")
                           modMain.gbolPremiumOk = True
                           Try
                               BoardTests.Board(site).PostBack("MenuLink1", "tabView")
                               site.Open("wfrmOrderRemoveDepartment.aspx").Fill("cboDepartment", "Sales").Click("btnUpdate")
                           Finally
                               modMain.gbolPremiumOk = False
                           End Try

                           BoardTests.Board(site)
                           Assert.Contains("Carol Jones", site.Html)
                           Assert.DoesNotContain("Alice Walker", site.Html)
                       End Sub)
    End Sub

    ''' <summary>
    ''' Starts from "" and appends "", so a key gIniRead leaves as Nothing reads as "".
    ''' </summary>
    Private Shared Function Setting(ByVal strKey As String) As String
        Dim strValue As String = ""
        modMain.gIniRead("User Settings - admin", strKey, strValue)
        Return strValue & ""
    End Function

    ' Staff are exported to a new file in Data/ only.
    <Fact>
    Public Sub ExportStaff()
        ' The export name is taken relative to Data/. The first line is the header, and each staff
        ' row follows in that column order. Exporting to the same name again is refused, and a
        ' name with "../" is refused without any file appearing one folder up.
        Dim strFile As String = WebSite.SiteDir() & "Data/t8export.csv"
        Dim site As WebSite = New WebSite().LogIn("admin", "admin").Open("wfrmImportExport.aspx")
        Try
            site.Fill("txtExportFileName", "t8export.csv").Click("btnExport")

            Assert.Matches("Export was completed successfully. \d+ staff records exported.", site.Html)
            Dim strLines() As String = File.ReadAllLines(strFile)
            Assert.Equal("Staff ID,Title,Surname,Firstname,Department,PhoneExt", strLines(0))
            Assert.Contains("cjones,Ms,Jones,Carol,Sales,203", strLines)

            site.Click("btnExport")
            Assert.Contains(">That file already exists.</span>", site.Html)
            site.Fill("txtExportFileName", "../t8export.csv").Click("btnExport")
            Assert.Contains(">Invalid export file name.</span>", site.Html)
            Assert.False(File.Exists(WebSite.SiteDir() & "t8export.csv"))
        Finally
            File.Delete(strFile)
        End Try
    End Sub

    ' Staff are imported from a file in Data/ (a blank line passed over); a Staff ID already there is
    ' left alone unless Overwrite is ticked.
    <Fact>
    Public Sub ImportStaff()
        ' The file ends with a blank line, which the import passes over, so it imports exactly 1
        ' record. A name that does not exist is refused first. Import creates the same tblStaff
        ' and tblLocation rows as the staff page, with status Unknown.
        Dim strFile As String = WebSite.SiteDir() & "Data/t8import.csv"
        File.WriteAllLines(strFile, {"Staff ID,Title,Surname,Firstname,Department,PhoneExt", "t8import,Ms,Hill,Emma,Administration,206", ""})
        Dim site As WebSite = New WebSite().LogIn("admin", "admin").Open("wfrmImportExport.aspx")
        Try
            site.Fill("txtImportFileName", "t8import.none").Click("btnImport")
            Assert.Contains(">That file does not exist.</span>", site.Html)

            site.Fill("txtImportFileName", "t8import.csv").Click("btnImport")
            Assert.Contains(">Import was completed successfully. 1 staff records imported.</span>", site.Html)
            Assert.Equal("Ms|Hill|Emma|Administration|206", WebSite.Sql("StaffTrackerSystem.mdb", "SELECT Title || '|' || Surname || '|' || strFirstName || '|' || [Phone Number] || '|' || Position FROM tblStaff WHERE [Staff ID] = 't8import'"))
            Assert.Equal("Unknown|Emma Hill|Administration|206", WebSite.Sql("StaffTracker.mdb", "SELECT strLocation || '|' || strName || '|' || strPhone || '|' || strPhoneExt FROM tblLocation WHERE strF2 = 't8import'"))

            ' The rewritten file has no header line, yet with Overwrite its one line is imported.
            ' So a line is not skipped just for being first, and the existing ID is what gives 0
            ' on the plain import.
            File.WriteAllLines(strFile, {"t8import,Dr,Hill,Emma,Sales,207"})
            ' Clicking without Fill reuses the file name still in the box.
            site.Click("btnImport")
            Assert.Contains(">Import was completed successfully. 0 staff records imported.</span>", site.Html)
            site.Fill("chkOverwrite", "on").Click("btnImport")
            Assert.Contains(">Import was completed successfully. 1 staff records imported.</span>", site.Html)
            Assert.Equal("Dr|Sales|207", WebSite.Sql("StaffTrackerSystem.mdb", "SELECT Title || '|' || [Phone Number] || '|' || Position FROM tblStaff WHERE [Staff ID] = 't8import'"))
        Finally
            ' Deletes the file and both rows for t8import, even if an assertion failed.
            File.Delete(strFile)
            WebSite.Sql("StaffTrackerSystem.mdb", "DELETE FROM tblStaff WHERE [Staff ID] = 't8import'")
            WebSite.Sql("StaffTracker.mdb", "DELETE FROM tblLocation WHERE strF2 = 't8import'")
        End Try
    End Sub

End Class
