''' <summary>
''' Lets a signed-in user send a text message to another staff member by storing it as a row in
''' tblMessage. On the first request Page_Init calls msExecuteQuery, which fills cboUser with every
''' staff member except the current user. btnSave_Click validates the message, inserts the row
''' stamped with the server's current time and then goes to the main menu. Both database paths share
''' OleDbConnection1 and, on an OleDbException, leave a coded warning in Session and transfer to
''' wfrmLoadhtmlWarn.aspx.
''' </summary>
Public Class wfrmSendMessage
    Inherits System.Web.UI.Page
    Protected WithEvents cboUser As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection
    Protected WithEvents txtMessage As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents txtContact As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblWarn As System.Web.UI.WebControls.Label

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OleDbConnection1 = New System.Data.OleDb.OleDbConnection()
    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        'Put user code to initialize the page here
        If Not Page.IsPostBack Then
            Me.lblWarn.Style.Add("TEXT-ALIGN", "center")
            ' The list is filled only on the first request; on postbacks cboUser keeps its items
            ' through view state, so SelectedValue still resolves in btnSave_Click.
            msExecuteQuery()
        End If
        ' This runs on every request, postbacks included, so the title always shows the session
        ' username.
        Response.Write("<TITLE>Staff Tracker.WEB : Send Message (" & Session("username") & ")</TITLE>")
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

    End Sub

    Private Sub msExecuteQuery()

        Try
            'open the database connection
            Me.OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            Me.OleDbConnection1.Open()

            'making the SQL string
            Dim oCmd As OleDb.OleDbCommand
            ' The WHERE clause drops the row whose Staff ID equals Session("username"), so users
            ' cannot pick themselves.
            oCmd = New OleDb.OleDbCommand( _
                "SELECT [strFirstName], [Surname], [Staff ID] " & _
                "FROM tblStaff " & _
                "WHERE [Staff ID] <> ? " & _
                "ORDER BY [strFirstName], [Surname]" _
                , Me.OleDbConnection1)
            ' OleDb parameters bind by position to each "?", not by name.
            oCmd.Parameters.AddWithValue("@StaffID", Convert.ToString(Session("username")))
            Dim objRowReader As OleDb.OleDbDataReader

            'execute the sql statement
            objRowReader = oCmd.ExecuteReader()

            While objRowReader.Read()
                Dim objItem As New ListItem
                ' Each item shows "FirstName Surname" but carries Staff ID as its value, so the
                ' insert stores the ID in strNameTo.
                objItem.Text = getDBFieldString(objRowReader, 0) & " " & _
                               getDBFieldString(objRowReader, 1)
                objItem.Value = getDBFieldString(objRowReader, 2)
                Me.cboUser.Items.Add(objItem)
            End While
            ' With no other staff there is nobody to message, so Save is disabled.
            If Me.cboUser.Items.Count < 1 Then
                Me.btnSave.Enabled = False
            End If

            Me.OleDbConnection1.Close()

        Catch DBErr As OleDb.OleDbException
            Me.OleDbConnection1.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E60001).<p>")
            ' Server.Transfer ends this request, so nothing after the Try block runs.
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        msTransferToMainMenu(Me)

    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Me.lblWarn.Visible = False
        ' Only a completely empty box is rejected; a message of spaces is accepted.
        If Me.txtMessage.Text = "" Then
            'Missing info.
            Me.lblWarn.Text = "You must enter a message to send."
            Me.lblWarn.Visible = True
            Exit Sub
        End If

        Try
            'write the record to the database
            Me.OleDbConnection1.ConnectionString = gfGetDBConnectionString(ContFN)
            Me.OleDbConnection1.Open()

            'creating the sql write command
            Dim oCmd As OleDb.OleDbCommand
            oCmd = New OleDb.OleDbCommand( _
                "INSERT INTO tblMessage " & _
                        "(dteWhen, strNameTo, strNameFrom, strMessage, strReturnNo) " & _
                "VALUES (#" & Format(Now(), "MM/dd/yyyy HH:mm:ss") & "#, ?, ?, ?, ?)" _
                , Me.OleDbConnection1)
            ' These must stay in the same order as the columns listed in the INSERT.
            oCmd.Parameters.AddWithValue("@strNameTo", Me.cboUser.SelectedValue)
            oCmd.Parameters.AddWithValue("@strNameFrom", Convert.ToString(Session("userfullname")))
            oCmd.Parameters.AddWithValue("@strMessage", Me.txtMessage.Text)
            oCmd.Parameters.AddWithValue("@strReturnNo", Me.txtContact.Text)

            'write the record to the database
            oCmd.ExecuteNonQuery()
            Me.OleDbConnection1.Close()

        Catch DBErr As OleDb.OleDbException
            Me.OleDbConnection1.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E60002).<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try
        ' This line is reached only after a successful insert, because a failure transfers to the
        ' warning page first.
        msTransferToMainMenu(Me)
    End Sub
End Class
