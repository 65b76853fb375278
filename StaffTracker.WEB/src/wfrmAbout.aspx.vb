Imports System.Web
Imports System.Environment
Public Class wfrmAbout
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblRego1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblRego2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents lblDate As System.Web.UI.WebControls.Label
    Protected WithEvents image1 As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblVersion As System.Web.UI.WebControls.Label
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents LinkButton1 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A missing session item also compares equal to an empty string in VB. Server.Transfer
        ' then ends this page's processing.
        If Session("username") = "" Then
            Server.Transfer("wfrmLoadLogin.aspx")
        Else
            Label7.Style.Add("TEXT-ALIGN", "center")
            LinkButton1.Style.Add("TEXT-ALIGN", "center")
            lblRego1.Text = "© 2001-2004 Example Software Company"
            lblRego2.Text = "Licensed to: " & Cust_Name
            lblDate.Text = mfGetExeDate()
            lblVersion.Text = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart
            ' Goes into the response ahead of the rendered page markup, so the page title carries
            ' the user name.
            Response.Write("<TITLE>" & "Staff Tracker.WEB : About" & " (" & Session("username") & ")</TITLE>")
        End If
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        msTransferToMainMenu(Me)
    End Sub

    Private Sub LinkButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkButton1.Click
        ' The script runs in the browser when this postback's response loads, so the current page
        ' stays open.
        Response.Write("<script>window.open('http://www.vendor.example', '_blank');</script>")
    End Sub

End Class
