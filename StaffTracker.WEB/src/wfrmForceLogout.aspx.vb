Option Strict Off
Option Explicit On
Imports System.Data.Oledb
Public Class wfrmForceLogout
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents btnProceed As System.Web.UI.WebControls.Button
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Anyone without a session user name is sent to the login page, so the handlers below can
    ''' assume that Session("username") is set.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'check if dealing with a 'guest' user
        If Session("username") = "" Then
            'not a user, so send to login page
            Server.Transfer("wfrmLoadLogin.aspx")
        Else
            ' The browser title shows the signed-in user, so it is clear which account is forcing
            ' the log-outs.
            Response.Write("<TITLE>Staff Tracker.WEB : Force User Log-out (" & Session("username") & ")</TITLE>")
        End If
    End Sub

    ''' <summary>
    ''' Leaves the page without changing any data by returning to the main menu.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        msTransferToMainMenu(Me)
    End Sub

    ''' <summary>
    ''' Walks every other staff member, sends each one a message, and changes their location to
    ''' "Logged Out" if they currently hold an active status.
    ''' </summary>
    Private Sub btnProceed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProceed.Click
        ' OleConn2 reads staff from the gstrDatabaseName database, and OleConn1 writes messages
        ' and reads locations in the ContFN database. OleConn3 is opened separately for each
        ' status update, while OleDRead2 is still open on OleConn1.
        Dim OleConn1, OleConn2 As New OleDbConnection
        Dim OleConn3 As New OleDbConnection
        Try
            Dim OleDRead1, OleDRead2 As OleDbDataReader
            Dim OleDComm1 As OleDbCommand
            Dim OleDComm2 As OleDbCommand

            Main()

            OleConn1.ConnectionString = gfGetDBConnectionString(ContFN)
            OleConn1.Open()
            OleConn2.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            OleConn2.Open()

            ' The current user's session name is compared with [Staff ID], so the user who starts
            ' the forced log-out is left out of it.
            OleDComm1 = New OleDbCommand("SELECT [Staff ID], strFirstName, Surname FROM tblStaff WHERE [Staff ID] <> ? ORDER BY [Staff ID]", OleConn2)
            OleDComm1.Parameters.Add(New OleDbParameter("?", Convert.ToString(Session("username"))))
            OleDRead1 = OleDComm1.ExecuteReader()
            While OleDRead1.Read()
                Dim newComm As OleDbCommand
                ' Every staff row gets one message, whatever their status. The timestamp is server
                ' time, not shifted by TIMEZONE_DIF, and is embedded as an Access #MM/dd/yyyy
                ' HH:mm:ss# literal. The message body is the single character Chr(255).
                newComm = New OleDbCommand("INSERT INTO tblMessage (dteWhen, strNameTo, strNameFrom, strMessage) VALUES (#" & Format(Now, "MM/dd/yyyy HH:mm:ss") & "#, ?, ?, '" & Chr(255) & "')", OleConn1)
                newComm.Parameters.Add(New OleDbParameter("?", getDBFieldString(OleDRead1, 0).Trim))
                newComm.Parameters.Add(New OleDbParameter("?", Convert.ToString(Session("userfullname"))))
                newComm.ExecuteNonQuery()
                ' tblLocation rows are matched to staff through strF2 holding the Staff ID; if no
                ' row matches, the staff member only gets the message.
                OleDComm2 = New OleDbCommand("SELECT strLocation, strName FROM tblLocation WHERE strF2=?", OleConn1)
                OleDComm2.Parameters.Add(New OleDbParameter("?", getDBFieldString(OleDRead1, 0).Trim))
                OleDRead2 = OleDComm2.ExecuteReader
                If OleDRead2.Read Then
                    Dim strTest As String = LCase(getDBFieldString(OleDRead2, 0).Trim)
                    ' The status is trimmed and lower-cased before it is compared, so " Gone For
                    ' Day" matches. Any status outside these six, such as an existing "Logged
                    ' Out", is left alone and no audit row is written.
                    If (strTest = "in") Or (strTest = "out") Or (strTest = "meeting") Or (strTest = "do not disturb") Or (strTest = "gone for day") Or (strTest = "break") Then
                        'Not logged out already
                        OleConn3.ConnectionString = gfGetDBConnectionString(ContFN)
                        OleConn3.Open()
                        OleDComm2 = New OleDbCommand("UPDATE tblLocation SET strLocation = 'Logged Out', strLastChangeBy=?, strComments = '' WHERE strF2=?", OleConn3)
                        ' Writes the change as "<shifted time> by <user> (<client IP>)". For
                        ' example, a TIMEZONE_DIF of 60 records the server time plus one hour.
                        OleDComm2.Parameters.Add(New OleDbParameter("?", Format(Now.AddMinutes(Session("TIMEZONE_DIF")), conDATEFORMAT) & " by " & Convert.ToString(Session("username")) & " (" & Request.UserHostAddress & ")"))
                        OleDComm2.Parameters.Add(New OleDbParameter("?", getDBFieldString(OleDRead1, 0).Trim))
                        OleDComm2.ExecuteNonQuery()
                        ' The audit uses the display name from tblLocation.strName and needs
                        ' OleConn3 to be open, so it must come before the Close below.
                        msUpdateAudit("Logged Out", Session("username"), getDBFieldString(OleDRead2, 1).Trim, True, OleConn3)
                        OleConn3.Close()
                        OleConn3.Dispose()
                    End If
                End If
                ' The location reader is closed on every pass so that OleConn1 is free for the
                ' next INSERT and SELECT.
                OleDRead2.Close()
            End While
            OleDRead1.Close()
            OleConn2.Close()
            OleConn2.Dispose()
            OleConn1.Close()
            OleConn1.Dispose()
            ' Disabling the button stops the same batch from being sent again from this rendered
            ' page.
            btnProceed.Enabled = False
        Catch ex As Exception
            ' Any failure in the loop closes the open connections and sends the user to the
            ' warning page with code E140001.
            OleConn3.Close()
            OleConn2.Close()
            OleConn1.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E140001).<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one tblAudit row with the user's name, the new location and who made the change,
    ''' using the connection the caller has already opened.
    ''' </summary>
    Public Sub msUpdateAudit(ByVal strOpt As String, ByVal strBy As String, ByVal strUsersName As String, ByVal bolUpdateStatus As Boolean, ByVal OleConn As oledb.oledbconnection)
        On Error GoTo HandleErrors
        ' When gbolAuditUsers is off, nothing is written and the method returns at once.
        If gbolAuditUsers Then
            Dim newAudit As New OleDbCommand("INSERT INTO tblAudit ([strName], [strLocation], [strLastChangeBy]) VALUES (?, ?, ?)", OleConn)
            newAudit.Parameters.Add(New OleDbParameter("?", strUsersName))
            newAudit.Parameters.Add(New OleDbParameter("?", strOpt))
            newAudit.Parameters.Add(New OleDbParameter("?", Format(Now.AddMinutes(Session("TIMEZONE_DIF")), conDATEFORMAT) & " by " & Trim(strBy) & " (" & Request.UserHostAddress & ")"))
            newAudit.ExecuteNonQuery()
        End If
        Exit Sub

' A failed insert leaves its own warning code, E140002, and transfers away, so the caller's
' remaining statements do not run.
HandleErrors:
        Session.Add("txtWarn", "Staff Tracker.WEB was unable to update the 'tblAudit' table (E140002).<p>")
        Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
    End Sub

End Class
