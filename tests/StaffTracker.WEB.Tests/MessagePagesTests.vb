Imports System.Text.RegularExpressions
Imports Xunit

' Messages, notify-when-in and force log-out. Sending and reading run over HTTP against the site
' "bash start.sh web" started; what acts on the other users or shows on the board runs in-process.
Public Class MessagePagesTests

    ' The name of the button btnID in the Repeater row that shows strRowText.
    Private Shared Function RowButton(ByVal strHtml As String, ByVal strRowText As String, ByVal strID As String) As String
        ' Finds the escaped row text, then lazily scans forward without crossing a "</tr>", so the
        ' match stays in that row. It captures the first name attribute ending in "$" plus the ID.
        ' Singleline lets "." cross line breaks. For "Carol Jones" and "btnNotify" it returns
        ' Carol's button name, or "" when nothing matches.
        Return Regex.Match(strHtml, Regex.Escape(strRowText) & "(?:(?!</tr>).)*?name=""([^""]*\$" & strID & ")""", RegexOptions.Singleline).Groups(1).Value
    End Function

    ' bsmith writes to admin (an empty message is refused); admin's message list shows it, and its
    ' Delete button deletes it.
    <Fact>
    Public Sub SendMessage_ThenReadAndDeleteIt()
        ' This runs over HTTP against the shared site. The Finally removes every message starting
        ' "t10 ", even after a failure, so no rows are left behind.
        Dim site As WebSite = New WebSite().LogIn("bsmith", "").Open("wfrmSendMessage.aspx")
        Try
            ' With no message text, btnSave is refused and nothing is stored.
            site.Fill("cboUser", "admin").Click("btnSave")
            Assert.Contains(">You must enter a message to send.</span>", site.Html)

            ' The "t10 " prefix marks this test's rows, so the LIKE cleanup touches nothing else.
            site.Fill("txtMessage", "t10 Call the bank").Fill("txtContact", "0400 111 222").Click("btnSave")
            Assert.Contains("wfrmMainMenu.aspx", site.Html)
            Assert.Equal("admin|0400 111 222", WebSite.Sql("StaffTracker.mdb", "SELECT strNameTo || '|' || strReturnNo FROM tblMessage WHERE strMessage = 't10 Call the bank'"))
            ' dteWhen is set when the message is sent, so it must fall within the last five
            ' minutes.
            Assert.InRange(CDate(WebSite.Sql("StaffTracker.mdb", "SELECT dteWhen FROM tblMessage WHERE strMessage = 't10 Call the bank'")), Now.AddMinutes(-5), Now)

            ' The reader is a separate WebSite, a second session logged in as admin.
            Dim reader As WebSite = New WebSite().LogIn("admin", "admin").Open("wfrmViewMessage.aspx")
            Assert.Contains(">t10 Call the bank</td><td width=""110"">0400 111 222</td>", reader.Html)
            reader.Click(RowButton(reader.Html, "t10 Call the bank", "btnDelete"))
            Assert.DoesNotContain("t10 Call the bank", reader.Html)
            Assert.Null(WebSite.Sql("StaffTracker.mdb", "SELECT 1 FROM tblMessage WHERE strMessage LIKE 't10 %'"))
        Finally
            WebSite.Sql("StaffTracker.mdb", "DELETE FROM tblMessage WHERE strMessage LIKE 't10 %'")
        End Try
    End Sub

    ' Carol is watched for; once she is In the board says so, once.
    <Fact>
    Public Sub NotifyWhenIn()
        WebSite.Hosted(Sub(a)
                           ' Carol's current status is kept so the Finally can put it back,
                           ' passing it as a parameter even when it is NULL.
                           Dim site As WebSite = New WebSite(True).LogIn("admin", "admin").Open("wfrmNotifyWhenIn.aspx")
                           Dim objStatus As Object = WebSite.Sql("StaffTracker.mdb", "SELECT strLocation FROM tblLocation WHERE strF2 = 'cjones'")
                           Try
                               ' Clicking her btnNotify turns only her row to "Yes". Bob stays
                               ' "No" until btnSave stores the choice.
                               site.Click(RowButton(site.Html, "Carol Jones", "btnNotify"))
                               Assert.Matches("Carol Jones</td>\s*<td><input[^>]*value=""Yes""", site.Html)
                               Assert.Matches("Bob Smith</td>\s*<td><input[^>]*value=""No""", site.Html)
                               site.Click("btnSave")

                               ' Her status is changed directly in the database. The first board
                               ' load announces it and the second does not, so the notice is shown
                               ' once.
                               WebSite.Sql("StaffTracker.mdb", "UPDATE tblLocation SET strLocation = 'In' WHERE strF2 = 'cjones'")
                               Assert.Contains("alert('The following people are now in: Carol Jones')", BoardTests.Board(site).Html)
                               Assert.DoesNotContain("are now in", BoardTests.Board(site).Html)
                           Finally
                               WebSite.Sql("StaffTracker.mdb", "UPDATE tblLocation SET strLocation = ? WHERE strF2 = 'cjones'", objStatus)
                           End Try
                       End Sub)
    End Sub

    ' Everyone else who is logged in (has a status) is logged out and sent the Chr(255) order to
    ' leave, which their message list leaves out.
    <Fact>
    Public Sub ForceLogout()
        WebSite.Hosted(Sub(a)
                           Dim objStatus As Object = WebSite.Sql("StaffTracker.mdb", "SELECT strLocation FROM tblLocation WHERE strF2 = 'cjones'")
                           ' Carol is given a status so she counts as logged in. Turning on
                           ' bolAuditUsers makes the log-out also write a tblAudit row.
                           WebSite.Sql("StaffTracker.mdb", "UPDATE tblLocation SET strLocation = 'Meeting' WHERE strF2 = 'cjones'")
                           WebSite.Sql("StaffTrackerSystem.mdb", "UPDATE tblSystem SET bolAuditUsers = -1")
                           Try
                               Dim site As WebSite = New WebSite(True).LogIn("admin", "admin").Open("wfrmForceLogout.aspx").Click("btnProceed")

                               ' After a log-out has run, btnProceed comes back disabled.
                               Assert.Matches("disabled=""disabled""[^>]*id=""btnProceed""", site.Html)
                               Assert.Equal("Logged Out", WebSite.Sql("StaffTracker.mdb", "SELECT strLocation FROM tblLocation WHERE strF2 = 'cjones'"))
                               ' strLastChangeBy is stamped as a year/month/day time followed by
                               ' "by admin (".
                               Assert.Matches("^\d{4}/\d\d/\d\d \d\d:\d\d:\d\d by admin \(", WebSite.Sql("StaffTracker.mdb", "SELECT strLastChangeBy FROM tblLocation WHERE strF2 = 'cjones'"))
                               Assert.Equal("Logged Out", WebSite.Sql("StaffTracker.mdb", "SELECT strLocation FROM tblAudit WHERE strName = 'Carol Jones' ORDER BY lngId DESC LIMIT 1"))
                               ' Selecting from an ordered subquery makes group_concat's order
                               ' fixed. Only bsmith and cjones get the Chr(255) message; admin,
                               ' who forced the log-out, does not.
                               Assert.Equal("bsmith cjones", WebSite.Sql("StaffTracker.mdb", "SELECT group_concat(strNameTo, ' ') FROM (SELECT strNameTo FROM tblMessage WHERE strMessage = ? ORDER BY strNameTo)", ChrW(255).ToString()))

                               ' Carol's own message list leaves out the Chr(255) message and
                               ' shows none.
                               Assert.Contains(">You have no messages.</span>", New WebSite(True).LogIn("cjones", "").Open("wfrmViewMessage.aspx").Html)
                           Finally
                               WebSite.Sql("StaffTracker.mdb", "DELETE FROM tblMessage WHERE strMessage = ?", ChrW(255).ToString())
                               WebSite.Sql("StaffTracker.mdb", "UPDATE tblLocation SET strLocation = ? WHERE strF2 = 'cjones'", objStatus)
                           End Try
                       End Sub)
    End Sub

End Class
