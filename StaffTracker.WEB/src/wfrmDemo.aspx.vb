' Shows either a registration reminder or a demo welcome, chosen by the session flag otherExpired.
' Page_Init checks for a login and, on the first request only, runs Main and resets a seconds
' counter. Page_Load then fills the labels on every request. In the expired case, Continue is
' enabled only once that counter reaches the days in use plus 30, and Continue leads to the main
' menu.
Imports System.Web
Imports System.Environment
Public Class wfrmDemo
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents btnContinue As System.Web.UI.WebControls.Button
    Protected WithEvents lblText1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblText2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblText4 As System.Web.UI.WebControls.Label
    Protected WithEvents lblText3 As System.Web.UI.WebControls.Label

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        If Session("username") = "" Then
            Server.Transfer("wfrmLoadLogin.aspx")
        Else

            If Not IsPostBack Then
                If Not Main() Then
                    ' wfrmErrorMsg reads txtWarn from the session. The False argument clears the
                    ' form and query string collections for the transfer.
                    Session.Add("txtWarn", gstrErrorMsg)
                    Server.Transfer("wfrmErrorMsg.aspx", False)
                    Exit Sub
                End If

                lblText1.Style.Add("TEXT-ALIGN", "center")
                lblText2.Style.Add("TEXT-ALIGN", "center")
                lblText3.Style.Add("TEXT-ALIGN", "center")
                lblText4.Style.Add("TEXT-ALIGN", "center")
                ' Reset only on a fresh load, so the countdown restarts whenever the page is
                ' opened anew.
                Session("numseconds") = 0
            End If

            Response.Write("<TITLE>" & "Staff Tracker.WEB : Registration Reminder" & " (" & Session("username") & ")</TITLE>")

        End If

    End Sub

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Session("otherExpired") = True Then
            lblText1.Text = "You have been using " & "Staff Tracker.WEB" & " for " & Session("otherDaysInUse") & " days."
            lblText2.Text = "Please register this product."
            ' With 10 days in use, the threshold is 40. Requests show 40, 35, … 5 seconds left,
            ' and the ninth request sees 40 and enables Continue.
            If Session("numseconds") >= (Session("otherDaysInUse") + 30) Then
                btnContinue.Enabled = True
                lblText3.Text = ""
            Else
                lblText3.Text = "Demo version will start in #" & (Session("otherDaysInUse") + 30) - Session("numseconds") & " seconds."
            End If

            ' The counter rises by 5 per request, whatever time has actually passed.
            Session("numseconds") = Session("numseconds") + 5

        Else
            lblText1.Text = "Welcome to the Demonstration Version of " & "Staff Tracker.WEB" & ". This version is in no way feature crippled."
            lblText2.Text = "However after " & Cust_NagDays & " days of use we will display a reminder screen indicating that you must register this"
            lblText3.Text = "product if you want to continue using it. Example Software contact details can be found in the Help/About Window."
            ' Days left is Cust_NagDays minus days in use, so 30 and 12 give 18.
            lblText4.Text = "This is day " & Session("otherDaysInUse") & " of your demo license, you have " & (Cust_NagDays - Session("otherDaysInUse")) & " days left before you will be required to register."
            btnContinue.Enabled = True
        End If
    End Sub

    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        msTransferToMainMenu(Me)
    End Sub

End Class
