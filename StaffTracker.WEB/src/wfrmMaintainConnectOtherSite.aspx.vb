Option Strict Off
Option Explicit On 
Imports System.Web
Imports System.Web.Services
''' <summary>
''' Lets a logged-in user view and edit six external site entries, each made of a path, a display
''' title and an auto-connect flag. These are stored as "System-wide Settings" values under
''' "ExternalSite #n", "ExternalSiteTitle #n" and "ExternalSiteAutoConnect #n", where n runs from 0
''' to 5. Page_Load fills the six textbox pairs and checkboxes from those settings on the first
''' request, and msSave writes them back when Save is clicked before the user returns to the main
''' menu. The six open buttons share one handler, which picks a row by the button's CommandName and
''' writes a script that opens a grid window for that row's path. Paths not ending in
''' "stafftracker.mdb" are neither opened nor kept.
''' </summary>
Public Class wfrmMaintainConnectOtherSite
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Site textboxes hold the paths; the control suffix is one higher than the settings index, so
    ''' txtSite1 is "ExternalSite #0".
    ''' </summary>
    Protected WithEvents txtSite1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSite2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSite3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSite4 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSite5 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSite6 As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' File inputs are only enabled here, for users with super rights; this class never reads their
    ''' content.
    ''' </summary>
    Protected WithEvents File1 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Each checkbox shows the auto-connect flag of the row with the same suffix.
    ''' </summary>
    Protected WithEvents CheckBox1 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents CheckBox2 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents CheckBox3 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents CheckBox4 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents CheckBox5 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents CheckBox6 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents File2 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents File3 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents File4 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents File5 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents File6 As System.Web.UI.HtmlControls.HtmlInputFile
    ''' <summary>
    ''' All six open buttons go to Button1_Click, which tells them apart by CommandName "1" to "6".
    ''' </summary>
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents Button2 As System.Web.UI.WebControls.Button
    Protected WithEvents Button3 As System.Web.UI.WebControls.Button
    Protected WithEvents Button4 As System.Web.UI.WebControls.Button
    Protected WithEvents Button5 As System.Web.UI.WebControls.Button
    Protected WithEvents Button6 As System.Web.UI.WebControls.Button
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents Label9 As System.Web.UI.WebControls.Label
    Protected WithEvents Label10 As System.Web.UI.WebControls.Label
    Protected WithEvents Label11 As System.Web.UI.WebControls.Label
    Protected WithEvents Label12 As System.Web.UI.WebControls.Label
    Protected WithEvents Label13 As System.Web.UI.WebControls.Label
    Protected WithEvents Label14 As System.Web.UI.WebControls.Label
    Protected WithEvents Label15 As System.Web.UI.WebControls.Label
    Protected WithEvents txtAlias1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAlias2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAlias3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAlias4 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAlias5 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAlias6 As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Returns to the main menu without writing any settings.
    ''' </summary>
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Without a username in the session the user is sent to login; otherwise settings are loaded
    ''' on the first request only and the window title is written.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("username") = "" Then
            Server.Transfer("wfrmLoadLogin.aspx")
        Else
            Dim fResult As Boolean
            Dim iIndex As Integer
            Dim sSite As String
            Dim sAlias As String

            ' On postbacks the controls keep their posted values, so the user's edits are not
            ' overwritten by the stored settings before the click handlers run.
            If Not IsPostBack Then
                'Do initialization
                Label7.Style.Add("TEXT-ALIGN", "center")

                Call Main()
                Call gfImpersonate(False, "", "", "")

                For iIndex = 0 To 5
                    ' If a site key cannot be read, the title is not read either and both boxes
                    ' are blank; for example, a missing "ExternalSite #2" empties txtSite3 and
                    ' txtAlias3.
                    If Not gIniRead("System-wide Settings", "ExternalSite #" & iIndex, sSite) Then
                        sSite = ""
                        sAlias = ""
                    Else
                        If Not gIniRead("System-wide Settings", "ExternalSiteTitle #" & iIndex, sAlias) Then
                            sAlias = ""
                        End If
                    End If

                    ' Index 0 fills the controls with suffix 1, up to index 5 for suffix 6.
                    Select Case iIndex
                        Case 0
                            txtSite1.Text = sSite
                            txtAlias1.Text = sAlias
                        Case 1
                            txtSite2.Text = sSite
                            txtAlias2.Text = sAlias
                        Case 2
                            txtSite3.Text = sSite
                            txtAlias3.Text = sAlias
                        Case 3
                            txtSite4.Text = sSite
                            txtAlias4.Text = sAlias
                        Case 4
                            txtSite5.Text = sSite
                            txtAlias5.Text = sAlias
                        Case 5
                            txtSite6.Text = sSite
                            txtAlias6.Text = sAlias
                    End Select

                    ' sSite is reused here for the flag text; only the exact string "1" checks the
                    ' box, so "0", "true", " 1" or a missing key all leave it unchecked.
                    If Not gIniRead("System-wide Settings", "ExternalSiteAutoConnect #" & iIndex, sSite) Then
                        sSite = "0"
                    End If
                    If sSite = "1" Then
                        fResult = True
                    Else
                        fResult = False
                    End If
                    Select Case iIndex
                        Case 0
                            CheckBox1.Checked = fResult
                        Case 1
                            CheckBox2.Checked = fResult
                        Case 2
                            CheckBox3.Checked = fResult
                        Case 3
                            CheckBox4.Checked = fResult
                        Case 4
                            CheckBox5.Checked = fResult
                        Case 5
                            CheckBox6.Checked = fResult
                    End Select
                Next

                ' Site, title and file inputs are enabled only when usersuperrights is True;
                ' otherwise they keep the state set in the page markup, and the checkboxes are
                ' never changed here.
                If Session("usersuperrights") = True Then
                    txtSite1.Enabled = True
                    File1.Disabled = False
                    txtAlias1.Enabled = True
                    txtSite2.Enabled = True
                    File2.Disabled = False
                    txtAlias2.Enabled = True
                    txtSite3.Enabled = True
                    File3.Disabled = False
                    txtAlias3.Enabled = True
                    txtSite4.Enabled = True
                    File4.Disabled = False
                    txtAlias4.Enabled = True
                    txtSite5.Enabled = True
                    File5.Disabled = False
                    txtAlias5.Enabled = True
                    txtSite6.Enabled = True
                    File6.Disabled = False
                    txtAlias6.Enabled = True
                End If
            End If

            ' Written on every request, postbacks included, because it sits outside the IsPostBack
            ' test.
            Response.Write("<TITLE>Staff Tracker.WEB : Connect Other Site (" & Session("username") & ")</TITLE>")
        End If
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Call msTransferToMainMenu(Me)
    End Sub

    ''' <summary>
    ''' Reads the site and title of the clicked row and, if the path is accepted, writes a script
    ''' that opens the grid page in a new window.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click, Button2.Click, Button3.Click, Button4.Click, Button5.Click, Button6.Click
        Dim sSite As String = ""
        Dim sAlias As String = ""
        ' The cast fails if sender is not a Button; only the six open buttons are wired to this
        ' handler.
        Dim sCommand As String = CType(sender, System.Web.UI.WebControls.Button).CommandName

        ' A CommandName outside "1" to "6" leaves both strings empty, and the suffix test below
        ' then rejects them.
        If sCommand = "1" Then
            sSite = txtSite1.Text
            sAlias = txtAlias1.Text
        ElseIf sCommand = "2" Then
            sSite = txtSite2.Text
            sAlias = txtAlias2.Text
        ElseIf sCommand = "3" Then
            sSite = txtSite3.Text
            sAlias = txtAlias3.Text
        ElseIf sCommand = "4" Then
            sSite = txtSite4.Text
            sAlias = txtAlias4.Text
        ElseIf sCommand = "5" Then
            sSite = txtSite5.Text
            sAlias = txtAlias5.Text
        ElseIf sCommand = "6" Then
            sSite = txtSite6.Text
            sAlias = txtAlias6.Text
        End If

        ' The test is case-insensitive but runs on the untrimmed text, so
        ' "C:\Data\StaffTracker.MDB" is accepted while the same path with a trailing space is
        ' ignored and nothing opens.
        If Right(LCase(sSite), 16) <> "stafftracker.mdb" Then
            sSite = ""
        Else
            If sSite.Trim <> "" Then
                ' The path and title are URL-encoded before going into the query string as view
                ' and title. The window is 780 by 546 at offset 5000,5000, and Session("menubar")
                ' is placed as-is into the window feature list.
                sSite = Server.UrlEncode(sSite.Trim)
                Response.Write("<script language=""javascript"">xwidth=780;xheight=546;xleft=5000;xtop=5000;window.open('wfrmViewGrid.aspx?view=" & _
                               sSite.Trim & "&title=" & Server.UrlEncode(sAlias.Trim) & "', '_blank', """ & _
                               "directories=no, " & Session("menubar") & ", resizable=no, scrollbars=no, toolbar=no height=" & _
                               """ + xheight + "" width="" + xwidth + "" top="" + xtop + "" left="" + xleft, false); " & _
                               "</script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Settings are written before the transfer, because the transfer ends processing of this page.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        msSave()
        Call msTransferToMainMenu(Me)
    End Sub

    ''' <summary>
    ''' Writes all three settings for each of the six rows on every save, overwriting the earlier
    ''' values with what the form now holds.
    ''' </summary>
    Private Sub msSave()
        Dim fResult As Boolean
        Dim iIndex As Integer
        Dim sSite As String
        Dim sAlias As String

        ' Makes the same call as Page_Load before touching settings.
        Call gfImpersonate(False, "", "", "")

        For iIndex = 0 To 5
            Select Case iIndex
                Case 0
                    sSite = txtSite1.Text
                    sAlias = txtAlias1.Text
                Case 1
                    sSite = txtSite2.Text
                    sAlias = txtAlias2.Text
                Case 2
                    sSite = txtSite3.Text
                    sAlias = txtAlias3.Text
                Case 3
                    sSite = txtSite4.Text
                    sAlias = txtAlias4.Text
                Case 4
                    sSite = txtSite5.Text
                    sAlias = txtAlias5.Text
                Case 5
                    sSite = txtSite6.Text
                    sAlias = txtAlias6.Text
            End Select

            ' A rejected path clears both site and title for that row, so saving erases it. For
            ' example, "C:\x\other.mdb", or "C:\x\stafftracker.mdb " with a trailing space, is
            ' stored as two empty strings.
            If Right(LCase(sSite), 16) <> "stafftracker.mdb" Then
                sSite = ""
                sAlias = ""
            End If

            ' Values are trimmed only when written; the suffix test above saw the untrimmed text.
            Call gIniWrite("System-wide Settings", "ExternalSite #" & iIndex, sSite.Trim)
            Call gIniWrite("System-wide Settings", "ExternalSiteTitle #" & iIndex, sAlias.Trim)

            Select Case iIndex
                Case 0
                    fResult = CheckBox1.Checked
                Case 1
                    fResult = CheckBox2.Checked
                Case 2
                    fResult = CheckBox3.Checked
                Case 3
                    fResult = CheckBox4.Checked
                Case 4
                    fResult = CheckBox5.Checked
                Case 5
                    fResult = CheckBox6.Checked
            End Select
            ' The flag becomes "1" only when the box is checked and the row's site survived
            ' validation. A checked box on a blank or rejected row saves "0", so it shows
            ' unchecked on the next load.
            If fResult Then
                If sSite.Trim <> "" Then
                    sSite = "1"
                Else
                    sSite = "0"
                End If
            Else
                sSite = "0"
            End If
            ' Stored as "1" or "0", matching the exact "1" test in Page_Load.
            Call gIniWrite("System-wide Settings", "ExternalSiteAutoConnect #" & iIndex, sSite)
        Next
    End Sub
End Class
