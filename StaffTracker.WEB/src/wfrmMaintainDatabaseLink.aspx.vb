Imports System.Data.OleDB

Public Class wfrmMaintainDatabaseLink
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents btnSave2 As System.Web.UI.WebControls.Button
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents Image1 As System.Web.UI.WebControls.Image
    Protected WithEvents File1 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents lblPath As System.Web.UI.WebControls.Label
    Protected WithEvents btnCancel2 As System.Web.UI.WebControls.Button
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents lblText2 As System.Web.UI.WebControls.Label

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        'Put user code to initialize the page here
        If IsPostBack = False Then
            lblText2.Style.Add("TEXT-ALIGN", "center")
            Label6.Style.Add("TEXT-ALIGN", "center")

            'Bad config in that it points to an .ini that doesnt exist. Staff Tracker.WEB will now only read in the 
            'Options section of this file so we can find an alternate .ini file.

            giniPath = Request.ServerVariables("APPL_PHYSICAL_PATH") & "Data\Staff Tracker.ini"
            If gfFileExists(giniPath) = False Then
                gstrErrorMsg = "The master system configure file '" & giniPath & _
                "' could not be found. Staff Tracker.WEB is unable to start up without this file."

                Session.Add("txtWarn", gstrErrorMsg)
                Server.Transfer("wfrmErrorMsg.aspx", False)
                Exit Sub
            End If

            'now open .ini to see if there is an alternate .ini file
            Call gIniRead("Options", "AlternateINI", gstrAlternateINI)
            If Trim(gstrAlternateINI) = "" Then
                lblPath.Text = giniPath
            Else
                lblPath.Text = gstrAlternateINI
            End If
            lblText2.Text = "To link to an existing Staff Tracker installation, click on the Browse button, or enter the UNC path " & _
            "to the Staff Tracker.ini file and then click on the Save button."
        End If
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

#End Region

    Private Sub btnCancel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnCancel2.Click
        If Session("username") = "" Then
            Server.Transfer("wfrmLoadLogin.aspx")
        Else
            Call msTransferToMainMenu(Me)
        End If

    End Sub

    Private Sub btnSave2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnSave2.Click

        'new to save the .ini to use
        Dim strNewINILocation As String

        'before log-in a link is saved only while the configuration keeps the log-in from starting (as login.aspx starts)
        If Session("username") = "" Then
            WEB_DIR = Request.ServerVariables("APPL_PHYSICAL_PATH")
            If Main() Then
                Server.Transfer("wfrmLoadLogin.aspx")
            End If
        End If

        strNewINILocation = File1.Value
        If strNewINILocation = "" Then
            lblText2.Text = "You have not chosen to link to an existing Staff Tracker installation. Press Browse to locate the Staff Tracker.ini file."
            Exit Sub
        End If

        If gfFileExists(strNewINILocation) = False Then
            lblText2.Text = "That file doest not exist. Press Browse to locate the Staff Tracker.ini file."
            Exit Sub
        End If
        If LCase(Right(strNewINILocation, 17)) <> "staff tracker.ini" Then
            lblText2.Text = "That is not a valid Staff Tracker.ini file."
            Exit Sub
        End If

        'so valid ini file entered

        'write .ini to save save
        'if ok, transfer to login

        lblText2.Text = "Saving new link."
        giniPath = WEB_DIR & "Data\Staff Tracker.ini"
        Call gfImpersonate(False, "", "", "")
        Call gIniWrite("Options", "AlternateINI", strNewINILocation)
        'if ok, open login.aspx

        Server.Transfer("wfrmLoadLogin.aspx")

    End Sub

End Class
