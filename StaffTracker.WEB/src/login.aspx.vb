Imports System.Data.OleDb
Imports System.Web
Public Class wfrmLogin
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents txtStaffID As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblWarn As System.Web.UI.WebControls.Label
    Protected WithEvents btnLogin As System.Web.UI.WebControls.Button

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        ' This is where the application starts: the site folder, the INI file and the databases.
        WEB_DIR = Request.ServerVariables("APPL_PHYSICAL_PATH")
        If Not Main() Then
            Session.Add("txtWarn", gstrErrorMsg)
            Server.Transfer("wfrmErrorMsg.aspx", False)
        End If
    End Sub

#End Region

    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        Dim connUsers As New OleDbConnection
        Dim commUsers As New OleDbCommand
        Dim dbrUsers As OleDbDataReader
        Dim bolLoginOK As Boolean = False

        Try
            connUsers.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            connUsers.Open()
            commUsers.CommandText = "SELECT [Staff ID], [Password], [Supervisor Rights], [ModifyOther], [Employment Type] FROM tblStaff WHERE [Staff ID] = ?"
            commUsers.Parameters.Add(New OleDbParameter("@StaffID", txtStaffID.Text.Trim))
            commUsers.Connection = connUsers
            dbrUsers = commUsers.ExecuteReader()
            If dbrUsers.Read() Then
                ' [Employment Type] "1" means a password is required; it is compared trimmed and
                ' ignoring case, as the GPRS log-in does.
                If getDBFieldString(dbrUsers, 4) <> "1" Or Trim(LCase(txtPassword.Text)) = Trim(LCase(getDBFieldString(dbrUsers, 1))) Then
                    bolLoginOK = True
                    Session("username") = getDBFieldString(dbrUsers, 0).Trim
                    Session("usersuperrights") = getDBFieldBool(dbrUsers, 2)
                    Session("usermodifyother") = getDBFieldBool(dbrUsers, 3)
                    Session("loggingin") = "true"
                Else
                    lblWarn.Text = "Invalid login, please retry."
                End If
            Else
                lblWarn.Text = "Unknown user, please retry."
            End If
            dbrUsers.Close()
            connUsers.Close()

            If bolLoginOK AndAlso Cust_IsDemo Then
                Session("otherDaysInUse") = mfDaysInUse()
                Session("otherExpired") = (Session("otherDaysInUse") > Cust_NagDays)
            End If
        Catch exLogin As OleDbException
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to read the staff details.")
            Server.Transfer("wfrmErrorMsg.aspx", False)
        End Try

        If bolLoginOK Then
            ' A demo installation shows its reminder first; its Continue button opens the main menu.
            If Cust_IsDemo Then
                Server.Transfer("wfrmDemo.aspx", False)
            End If
            msTransferToMainMenu(Me)
        End If
    End Sub

    ''' <summary>
    ''' Days since the earliest staff record was created, which is taken as the day of installation.
    ''' </summary>
    Private Function mfDaysInUse() As Long
        Dim connUsers As New OleDbConnection
        Dim commUsers As New OleDbCommand
        Dim dbrUsers As OleDbDataReader
        Dim dteFirst As Date = Now

        connUsers.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
        connUsers.Open()
        commUsers.CommandText = "SELECT [Creation Date] FROM tblStaff"
        commUsers.Connection = connUsers
        dbrUsers = commUsers.ExecuteReader()
        While dbrUsers.Read()
            If Not dbrUsers.IsDBNull(0) AndAlso dbrUsers.GetDateTime(0) < dteFirst Then
                dteFirst = dbrUsers.GetDateTime(0)
            End If
        End While
        dbrUsers.Close()
        connUsers.Close()
        mfDaysInUse = DateDiff(DateInterval.Day, dteFirst, Now)
    End Function

End Class
