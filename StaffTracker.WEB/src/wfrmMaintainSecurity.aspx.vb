''' <summary>
''' Lets a logged-in user choose whether an account is to be impersonated and stores that choice,
''' with the account's domain, user name and password, in the ASPSecurity section of the settings
''' file. On first load msLoadPage sets the radio list and decrypts the stored domain and user into
''' the text boxes. Update tests the account through gfImpersonate before msWriteSettings encrypts
''' and saves it. Update and Cancel both return to the main menu, and a request without a session
''' user name goes to the login page instead.
''' </summary>
Public Class wfrmMaintainSecurity
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents lblWarn As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents rblImpersonate As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents txtDomain As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtUser As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        ' This runs on every request, postbacks included; a missing session value is Nothing,
        ' which compares equal to "", so it is sent to login as well.
        If Session("username") = "" Then
            Server.Transfer("wfrmLoadLogin.aspx")
        Else
            ' Loading only on first display keeps the user's posted edits on a postback from being
            ' replaced by the stored values.
            If Not Me.IsPostBack Then       'Page was not posted back to the server. First time load.
                lblWarn.Style.Add("TEXT-ALIGN", "center") 'Horizontal Centering
                Label1.Style.Add("TEXT-ALIGN", "center") 'Horizontal Centering

                msLoadPage()
            End If

            ' Written during Init, so the title tag is output ahead of the rendered page markup.
            Response.Write("<TITLE>Staff Tracker.WEB : Security Settings" & " (" & Session("username") & ")</TITLE>")
        End If
    End Sub

#End Region

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        msTransferToMainMenu(Me)
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        ' The account is tried before it is saved: every database connection logs on with it
        If rblImpersonate.Items(0).Selected Then
            ' Domain and user are trimmed here and the password is not, the same as in
            ' msWriteSettings, so the account tested is exactly the one stored.
            If Not gfImpersonate(True, txtDomain.Text.Trim, txtUser.Text.Trim, txtPassword.Text) Then
                lblWarn.Visible = True
                lblWarn.Text = "Security: Staff Tracker.WEB was unable to log on with that domain, user name and password. The security settings have not been saved."
                Exit Sub
            End If
        End If

        msWriteSettings()
        msTransferToMainMenu(Me)
    End Sub

#Region " Custom methods "
    Private Sub msLoadPage()
        Dim strValue As String

        gIniRead("ASPSecurity", "Impersonate", strValue)
        ' LCase lets "Yes" or "YES" match; any other stored value, empty or absent, selects the
        ' second item. The value written back is SelectedValue, so the first item's Value must
        ' read as "yes" for a saved choice to reload.
        If LCase(strValue) = "yes" Then
            rblImpersonate.Items(0).Selected = True
        Else
            rblImpersonate.Items(1).Selected = True
        End If

        ' The password is not shown
        gIniRead("ASPSecurity", "eDomain", strValue)
        ' The number given to mfDecryptString must equal the one given to mfEncryptString for the
        ' same entry (129 for eDomain, 130 for eUser); an empty entry leaves the box blank.
        If strValue <> "" Then txtDomain.Text = mfExtractEncText(mfDecryptString(strValue, 129))

        gIniRead("ASPSecurity", "eUser", strValue)
        If strValue <> "" Then txtUser.Text = mfExtractEncText(mfDecryptString(strValue, 130))
    End Sub

    Private Sub msWriteSettings()
        'impersonate
        gfImpersonate(False, "", "", "")

        gIniWrite("ASPSecurity", "Impersonate", rblImpersonate.SelectedValue)
        gIniWrite("ASPSecurity", "eDomain", mfEncryptString(txtDomain.Text.Trim, 129))
        gIniWrite("ASPSecurity", "eUser", mfEncryptString(txtUser.Text.Trim, 130))
        ' txtPassword is never filled on load, so an Update without retyping the password stores
        ' the encrypted empty text in place of the old password.
        gIniWrite("ASPSecurity", "ePassword", mfEncryptString(txtPassword.Text, 131))
    End Sub
#End Region

End Class
