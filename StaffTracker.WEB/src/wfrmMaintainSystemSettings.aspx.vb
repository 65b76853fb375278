Imports System.Diagnostics
Imports System.Reflection
Imports eworld.UI
Imports System.IO
Imports System.Data.OleDb
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.ComponentModel

''' <summary>
''' Reads the tblSystem options and the exit URL and settings-file path into globals and ViewState,
''' shows them, writes them back on Update, and can point the application at another Staff
''' Tracker.ini.
''' </summary>
Public Class wfrmSystemSettings
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents lblWarn As System.Web.UI.WebControls.Label
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents pnlExitSettings As System.Web.UI.WebControls.Panel
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents pnlLookFeel As System.Web.UI.WebControls.Panel
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    Protected WithEvents Panel2 As System.Web.UI.WebControls.Panel
    Protected WithEvents cpnl1 As eworld.UI.CollapsablePanel
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblPath As System.Web.UI.WebControls.Label
    Protected WithEvents File1 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents btnAddOther As System.Web.UI.WebControls.Button
    Protected WithEvents btnEditOther As System.Web.UI.WebControls.Button
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents txtDatabaseVersion As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSystemDescription As System.Web.UI.WebControls.TextBox
    Protected WithEvents Panel3 As System.Web.UI.WebControls.Panel
    Protected WithEvents Label12 As System.Web.UI.WebControls.Label
    Protected WithEvents Panel4 As System.Web.UI.WebControls.Panel
    Protected WithEvents Label14 As System.Web.UI.WebControls.Label
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents cpnl2 As eworld.UI.CollapsablePanel
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents txtExitURL As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label9 As System.Web.UI.WebControls.Label
    Protected WithEvents Label10 As System.Web.UI.WebControls.Label
    Protected WithEvents Label11 As System.Web.UI.WebControls.Label
    Protected WithEvents Label13 As System.Web.UI.WebControls.Label
    Protected WithEvents ddlPromptForUpdate As System.Web.UI.WebControls.DropDownList
    Protected WithEvents rblForceDueBackTime As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents ddlAuditPeriod As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkAuditRecords As System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnSecurity As System.Web.UI.WebControls.Button

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        ' Checked on every request; a missing session value is Nothing, equal to "", and is also
        ' sent to login.
        If Session("username") = "" Then
            Server.Transfer("wfrmLoadLogin.aspx")
        Else
            If Not Me.IsPostBack Then       'Page was not posted back to the server. First time load.
                cpnl2.Style.Add("LEFT", "16px")
                lblWarn.Style.Add("TEXT-ALIGN", "center") 'Horizontal Centering
                Label7.Style.Add("TEXT-ALIGN", "center") 'Horizontal Centering
                Label8.Style.Add("TEXT-ALIGN", "center") 'Horizontal Centering
                Label12.Style.Add("TEXT-ALIGN", "center") 'Horizontal Centering
                Label14.Style.Add("TEXT-ALIGN", "center") 'Horizontal Centering

                ' msReadSettings must run first: it fills the globals and ViewState that
                ' msLoadPage copies into the controls, and on a read failure it transfers away so
                ' msLoadPage never runs.
                msReadSettings(Session("username"))
                msLoadPage()
            End If

            Response.Write("<TITLE>Staff Tracker.WEB : System Settings" & " (" & Session("username") & ")</TITLE>")
        End If
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Each Cancel press closes one open panel, cpnl1 before cpnl2; only a press with both
        ' closed leaves the page.
        If Not cpnl1.Collapsed Then
            cpnl1.Collapsed = True
        ElseIf Not cpnl2.Collapsed Then
            cpnl2.Collapsed = True
        Else
            msTransferToMainMenu(Me)
        End If
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        ViewState("gbolStaffTracker_ExitURL") = txtExitURL.Text

        msWriteSettings(Session("username"))
    End Sub

    Private Sub btnAddOther_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddOther.Click
        ' These session values are set before the transfer so the page transferred to can read
        ' them; each button sets its own form name and size, 580 by 170 here.
        Session("otherpopup") = "true"
        Session("otherxwidth") = 580
        Session("otherxheight") = 170
        Session("otherFormName") = "wfrmMaintainOtherStatus.aspx"
        ' Only the Add button sets statusoption; Edit leaves whatever value an earlier Add stored.
        Session("statusoption") = "add"
        ' Passing False clears the posted form and query string before the transfer.
        Server.Transfer("wfrmLoadOther.aspx", False)
    End Sub

    Private Sub btnEditOther_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditOther.Click
        Session("otherpopup") = "true"
        Session("otherxwidth") = 610
        Session("otherxheight") = 430
        Session("otherFormName") = "wfrmListOtherStatus.aspx"
        Server.Transfer("wfrmLoadOther.aspx", False)
    End Sub

    Private Sub btnSecurity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSecurity.Click
        Session("otherpopup") = "true"
        Session("otherxwidth") = 720
        Session("otherxheight") = 590
        Session("otherFormName") = "wfrmMaintainSecurity.aspx"
        Server.Transfer("wfrmLoadOther.aspx", False)
    End Sub

#Region " Custom methods "
    ''' <summary>
    ''' Copies the globals and ViewState filled by msReadSettings into the controls.
    ''' </summary>
    Private Sub msLoadPage()
        ' Builds major.minor.build from the file version of this assembly, for example 2.1.0; the
        ' revision part is dropped.
        txtDatabaseVersion.Text = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileMajorPart _
                    & "." & FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileMinorPart _
                    & "." & FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileBuildPart

        txtSystemDescription.Text = "Staff Tracker.WEB"
        txtExitURL.Text = ViewState("gbolStaffTracker_ExitURL")

        ' The alternate file, when set, is shown in place of giniPath; msWriteSettings compares
        ' File1 against this label to decide whether a new link was chosen.
        If Trim(gstrAlternateINI) = "" Then
            lblPath.Text = giniPath
        Else
            lblPath.Text = gstrAlternateINI
        End If

        ' The stored number is used directly as the list position, and msWriteSettings stores
        ' SelectedIndex back, so the item order fixes each number's meaning and the value must be
        ' below the item count.
        Me.ddlPromptForUpdate.SelectedIndex = gintPromptDelay

        If (gbolForceDueBack) Then
            ' Items(0) stands for True; msWriteSettings stores Items(0).Selected, so the order of
            ' the two items must stay as it is.
            Me.rblForceDueBackTime.Items(0).Selected = True
        Else
            Me.rblForceDueBackTime.Items(1).Selected = True
        End If

        If (gbolAuditUsers) Then
            Me.chkAuditRecords.Checked = True
        Else
            Me.chkAuditRecords.Checked = False
        End If

        ' Like the prompt delay, the stored age is a list position, not a count of days or months.
        Me.ddlAuditPeriod.SelectedIndex = gintAuditMaxAge

    End Sub

    ''' <summary>
    ''' Fills ViewState and the globals from the settings file and the first tblSystem row; any
    ''' failure ends the request on the warning page.
    ''' </summary>
    Private Sub msReadSettings(ByVal strCurrentOpId As String)
        Dim errObj As OleDbException
        Dim rdrUsers As OleDbDataReader
        Dim conUsers As New OleDbConnection
        Dim cmdGlobals As New OleDbCommand
        Dim bolErrorOccurred As Boolean

        bolErrorOccurred = False

        ' The value read lands in ViewState so msLoadPage can put it in txtExitURL.
        gIniRead("System", "ExitURL", ViewState("gbolStaffTracker_ExitURL"))

        ' Read here so msLoadPage can choose the path shown in lblPath.
        gIniRead("Options", "AlternateINI", gstrAlternateINI)

        '-----------------------------
        ' READ Globals
        '-----------------------------
        Try 'Attempt to read config settings file
            conUsers.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            conUsers.Open()
            ' The query has no filter; only the first row returned is used, and an empty table
            ' counts as a failure.
            cmdGlobals.CommandText = "SELECT [intPromptDelay], [bolForceDueBack], [bolAuditUsers], [intAuditMaxAge] FROM tblSystem"
            cmdGlobals.Connection = conUsers
            rdrUsers = cmdGlobals.ExecuteReader

            If (rdrUsers.Read()) Then
                'store config setting in collection
                gintPromptDelay = rdrUsers.GetInt32(0)
                gbolForceDueBack = getDBFieldBool(rdrUsers, 1)
                gbolAuditUsers = getDBFieldBool(rdrUsers, 2)
                gintAuditMaxAge = rdrUsers.GetInt16(3)
            Else
                bolErrorOccurred = True
            End If

            conUsers.Dispose()
        Catch errObj

            bolErrorOccurred = True
        Finally
            conUsers.Dispose()
        End Try

        ' Checked after Finally, so the connection is disposed before the transfer; E120001 marks
        ' a read failure, E120002 a write failure.
        If bolErrorOccurred Then
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E120001).<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End If
    End Sub

    ''' <summary>
    ''' Saves the exit URL and the tblSystem options, then either links to another settings file or
    ''' returns to the menu.
    ''' </summary>
    Private Sub msWriteSettings(ByVal strCurrentOpId As String)
        Dim errObj As OleDbException
        Dim cmdUpDate As OleDbCommand
        Dim tmpConnection As New OleDbConnection
        Dim bolErrorOccurred As Boolean
        Dim bDatabaseLinked As Boolean

        bolErrorOccurred = False
        bDatabaseLinked = False

        Try
            tmpConnection.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            tmpConnection.Open()

            ' The exit URL is written before the database update, so it stays saved even if the
            ' update then fails.
            gIniWrite("System", "ExitURL", txtExitURL.Text.Trim)

            ' The numbers are list positions and the flags become the text True or False through
            ' CStr; with no WHERE clause every tblSystem row receives them.
            cmdUpDate = New OleDbCommand("UPDATE tblSystem SET [intPromptDelay]=" _
                                            + CStr(ddlPromptForUpdate.SelectedIndex) + " , [bolForceDueBack]=" + CStr(rblForceDueBackTime.Items(0).Selected) _
                                            + ", [bolAuditUsers]=" + CStr(Me.chkAuditRecords.Checked) + ", [intAuditMaxAge]=" + CStr(ddlAuditPeriod.SelectedIndex) _
                                            , tmpConnection)
            cmdUpDate.ExecuteNonQuery()

            tmpConnection.Dispose()

        Catch errObj

            bolErrorOccurred = True
        Finally
            tmpConnection.Dispose()
        End Try

        If bolErrorOccurred Then
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E120002).<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        Else
            'User chose to link to an existing installation
            If Trim(File1.Value) <> "" And LCase(Trim(Me.lblPath.Text)) <> LCase(Trim(File1.Value)) Then
                bDatabaseLinked = msNewDatabaseLink()
                ' On a failed link the settings above are already saved; the page stays open with
                ' cpnl2 closed and the message msNewDatabaseLink put in lblWarn.
                If Not bDatabaseLinked Then
                    cpnl2.Collapsed = True
                    Exit Sub
                End If
            End If

            ' After a successful link the user is sent to login, since settings now come from the
            ' chosen file.
            If bDatabaseLinked Then
                Server.Transfer("wfrmLoadLogin.aspx")
            Else
                msTransferToMainMenu(Me)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the chosen file exists and ends in staff tracker.ini; otherwise it
    ''' leaves a message in lblWarn and changes nothing.
    ''' </summary>
    Private Function msNewDatabaseLink() As Boolean
        Dim bolLinked As Boolean
        Dim strTemp As String
        ' Lower-cased and trimmed, so the checks below ignore case and surrounding spaces.
        strTemp = LCase(Trim(File1.Value))

        bolLinked = False

        lblWarn.Visible = True

        If strTemp = "" Then
            lblWarn.Text = "Database Link: You have not chosen to link to an existing Staff Tracker installation. Press Browse to locate the Staff Tracker.ini file."

        ElseIf Not gfFileExists(strTemp) Then
            lblWarn.Text = "Database Link: That file doest not exist. Press Browse to locate the Staff Tracker.ini file."

        ElseIf Right(strTemp, 17) <> "staff tracker.ini" Then
            lblWarn.Text = "Database Link: That is not a valid Staff Tracker.ini file."

        Else
            bolLinked = True

            lblWarn.Visible = False

            ' giniPath is set to the Data\Staff Tracker.ini under WEB_DIR before the AlternateINI
            ' entry is written.
            giniPath = WEB_DIR & "Data\Staff Tracker.ini"

            gfImpersonate(False, "", "", "")
            ' The path is stored lower-cased and trimmed, the same form compared with lblPath in
            ' msWriteSettings.
            gIniWrite("Options", "AlternateINI", LCase(Trim(File1.Value)))
        End If

        Return bolLinked

    End Function
#End Region

End Class
