Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web
Imports Xunit

' The full report and the audit log over HTTP against the site "bash start.sh web" started, on
' audit rows of their own (days long past, changes "by t10"); the snapshot, which takes its order
' from the board, in-process behind the board's licence check.
Public Class ReportPagesTests

    ' Adds audit rows "yyyy/MM/dd HH:mm Status" (";" between them) for strName.
    Private Shared Sub Audit(ByVal strName As String, ByVal strRows As String)
        For Each strRow As String In strRows.Split(";"c)
            WebSite.Sql("StaffTracker.mdb", "INSERT INTO tblAudit (strName, strLocation, strLastChangeBy) VALUES (?, ?, ?)", strName, strRow.Substring(17), strRow.Substring(0, 16) & ":00 by t10 (127.0.0.1)")
        Next
    End Sub

    Private Shared Sub ClearAudit()
        WebSite.Sql("StaffTracker.mdb", "DELETE FROM tblAudit WHERE strLastChangeBy LIKE '% by t10 %'")
    End Sub

    ' The full report for the criteria (dates yyyy-MM-dd, times HH:mm, a user's name or "", a
    ' department or ""), as text.
    Private Shared Function Report(ByVal strFrom As String, ByVal strTo As String, ByVal strTimeFrom As String, ByVal strTimeTo As String, ByVal strUser As String, ByVal strDepartment As String) As String
        Dim site As WebSite = New WebSite().LogIn("admin", "admin").Open("wfrmReportFull.aspx")
        site.Fill("calDateFrom", strFrom).Fill("calDateTo", strTo).Fill("tmeFrom", strTimeFrom).Fill("tmeTo", strTimeTo)
        If strUser <> "" Then site.Fill("cboUser", strUser)
        If strDepartment <> "" Then site.Fill("cboDepartment", strDepartment)
        site.Click("btnGenerate")
        Return Regex.Replace(HttpUtility.HtmlDecode(Regex.Replace(site.Html, "<[^>]*>", " ")), "\s+", " ")
    End Function

    ' The times other than 0:00 of a person or a summary ("% Summary": all), e.g. "In 6:00, Out 2:00".
    Private Shared Function Times(ByVal strReport As String, ByVal strWho As String) As String
        Dim strPart As String = Regex.Match(strReport, Regex.Escape(strWho) & " (.*?)(?=Department :|$)").Groups(1).Value
        Return String.Join(", ", From m As Match In Regex.Matches(strPart, "(In|Out|Meeting|Gone for Day|Do not Disturb|Logged Out|Other) (\d+:\d\d) ") Where m.Groups(2).Value <> "0:00" Select m.Groups(1).Value & " " & m.Groups(2).Value)
    End Function

    ' Two people of two departments through one day; each department, then all, summed up.
    <Fact>
    Public Sub FullReport()
        Try
            Audit("Alice Walker", "2001/02/13 08:30 In;2001/02/13 10:00 Meeting;2001/02/13 11:30 In;2001/02/13 16:00 Out")
            Audit("Carol Jones", "2001/02/13 09:00 In;2001/02/13 12:00 Out;2001/02/13 13:00 In;2001/02/13 17:00 Gone for Day")

            Dim strReport As String = Report("2001-02-13", "2001-02-13", "08:00", "18:00", "", "")
            Assert.Contains(", 08:00 - 18:00, All Users, All Departments", strReport)
            Assert.Equal("In 6:00, Out 2:00, Meeting 1:30", Times(strReport, "Alice Walker"))
            Assert.Equal("In 6:00, Out 2:00, Meeting 1:30", Times(strReport, "Department : Administration Summary"))
            Assert.Equal("In 7:00, Out 1:00", Times(strReport, "Carol Jones"))
            Assert.Equal("In 13:00, Out 3:00, Meeting 1:30", Times(strReport, "% Summary"))

            strReport = Report("2001-02-13", "2001-02-13", "08:00", "18:00", "", "Sales")
            Assert.Contains(", All Users, Sales", strReport)
            Assert.DoesNotContain("Alice Walker", strReport)
            Assert.Equal("In 7:00, Out 1:00", Times(strReport, "Carol Jones"))

            strReport = Report("2001-02-14", "2001-02-14", "08:00", "18:00", "", "")
            Assert.DoesNotContain("Department :", strReport)
            Assert.Contains(" Summary In 0:00 0.0% Out 0:00 0.0%", strReport)
        Finally
            ClearAudit()
        End Try
    End Sub

    ' The rules the report's times rest on: the days and the window of the day (both ends in), a
    ' status runs until the next change on the same day or else to the window's end, where Gone for
    ' Day and Logged Out count no time; the days are not read month first.
    <Theory>
    <InlineData("2001/02/03 09:00 In;2001/03/02 09:00 Out", "2001-02-03", "2001-02-03", "08:00", "18:00", "In 9:00")>
    <InlineData("2001/02/13 07:59 Out;2001/02/13 08:00 In;2001/02/13 17:00 Meeting;2001/02/13 17:01 Out", "2001-02-13", "2001-02-13", "08:00", "17:00", "In 9:00")>
    <InlineData("2001/02/13 08:00 In;2001/02/13 16:30 Logged Out", "2001-02-13", "2001-02-13", "08:00", "18:00", "In 8:30")>
    <InlineData("2001/02/13 08:00 In;2001/02/13 16:30 Working from home", "2001-02-13", "2001-02-13", "08:00", "18:00", "In 8:30, Other 1:30")>
    <InlineData("2001/02/13 17:00 In;2001/02/14 09:00 Out", "2001-02-13", "2001-02-14", "08:00", "18:00", "In 1:00, Out 9:00")>
    Public Sub FullReport_DateAndTimeRules(ByVal strRows As String, ByVal strFrom As String, ByVal strTo As String, ByVal strTimeFrom As String, ByVal strTimeTo As String, ByVal strTimes As String)
        Try
            Audit("Carol Jones", strRows)

            Assert.Equal(strTimes, Times(Report(strFrom, strTo, strTimeFrom, strTimeTo, "Carol Jones", ""), "Carol Jones"))
        Finally
            ClearAudit()
        End Try
    End Sub

    ' The audit log sorted by name, by status and by date (each a second time the other way), and
    ' exported in its order to Data/AuditLog-yyyyMMdd.txt.
    <Fact>
    Public Sub AuditLog()
        Dim strFile As String = WebSite.SiteDir() & "Data/AuditLog-" & Format(Now, "yyyyMMdd") & ".txt"
        Try
            Audit("t10 Ann", "2001/02/03 09:00 Out")
            Audit("t10 Bob", "2001/02/03 08:00 In")
            Audit("t10 Cat", "2001/02/03 10:00 Meeting")
            Dim site As WebSite = New WebSite().LogIn("admin", "admin").Open("wfrmViewAuditLog.aspx")
            Assert.Equal("Cat Ann Bob", Names(site.Html))

            Assert.Equal("Ann Bob Cat", Names(site.Click("Button1").Html))
            Assert.Equal("Cat Bob Ann", Names(site.Click("Button1").Html))
            Assert.Equal("Bob Cat Ann", Names(site.Click("Button2").Html))
            Assert.Equal("Cat Ann Bob", Names(site.Click("Button3").Html))
            Assert.Equal("Bob Ann Cat", Names(site.Click("Button3").Html))

            site.Click("btnExport")
            Assert.Contains("Audit Log has been successfully exported to", site.Html)
            Assert.Equal("Bob Ann Cat", Names(File.ReadAllText(strFile)))
            Assert.Contains("t10 Ann" & vbTab & "Out" & vbTab & "2001/02/03 09:00:00 by t10 (127.0.0.1)", File.ReadAllLines(strFile))
        Finally
            ClearAudit()
            File.Delete(strFile)
        End Try
    End Sub

    Private Shared Function Names(ByVal strText As String) As String
        Return String.Join(" ", From m As Match In Regex.Matches(strText, "t10 (\w+)") Select m.Groups(1).Value)
    End Function

    ' The snapshot of the board, in the board's order (here the Name column's, descending).
    <Fact>
    Public Sub Snapshot()
        WebSite.Hosted(Sub(a)
                           Dim site As WebSite = BoardTests.Board(New WebSite(True).LogIn("admin", "admin")).Click("Name")
                           site.PostBack("MenuLink1", "reportCurrentSnapshot")

                           site.Open("wfrmReportSnapshot.aspx")
                           Dim strLines() As String = (From m As Match In Regex.Matches(site.Html, "<p>(.*?)</p>") Select Regex.Replace(HttpUtility.HtmlDecode(m.Groups(1).Value), "\s+", " ").Trim()).ToArray()
                           Assert.Equal({"Carol Jones", "Bob Smith", "Alice Walker"}, strLines.Select(Function(s) Regex.Match(s, "Carol Jones|Bob Smith|Alice Walker").Value))
                           Assert.EndsWith(" 203 Sales", strLines(0))
                       End Sub)
    End Sub

End Class
