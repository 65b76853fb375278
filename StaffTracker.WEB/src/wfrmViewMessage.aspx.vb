Imports System.Data.OleDb

''' <summary>
''' Lists the messages sent to the signed-in user and deletes them one at a time. The Chr(255) rows
''' wfrmForceLogout writes are orders to leave, not messages: the main menu acts on them, so they
''' are left out here.
''' </summary>
Public Class wfrmViewMessage
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OleDbConnection1 = New System.Data.OleDb.OleDbConnection()
        Me.OleDbSelectCommand1 = New System.Data.OleDb.OleDbCommand()
        Me.OleDbDataAdapter1 = New System.Data.OleDb.OleDbDataAdapter()
        Me.DataSet1 = New System.Data.DataSet()
        Me.OleDbDataAdapter1.SelectCommand = Me.OleDbSelectCommand1
    End Sub
    Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection
    Protected WithEvents OleDbSelectCommand1 As System.Data.OleDb.OleDbCommand
    Protected WithEvents OleDbDataAdapter1 As System.Data.OleDb.OleDbDataAdapter
    Protected WithEvents DataSet1 As System.Data.DataSet
    Protected WithEvents DataGrid As System.Web.UI.WebControls.Repeater
    Protected WithEvents lblWarn As System.Web.UI.WebControls.Label
    Protected WithEvents btnClose As System.Web.UI.WebControls.Button

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        Response.Write("<TITLE>Staff Tracker.WEB : View Messages (" & Session("username") & ")</TITLE>")
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("username") = "" Then Server.Transfer("wfrmLoadLogin.aspx") : Return
        If IsPostBack = False Then msExecuteQuery()
    End Sub

    Private Sub msExecuteQuery()
        Try
            OleDbConnection1.ConnectionString = gfGetDBConnectionString(ContFN)
            OleDbConnection1.Open()

            OleDbDataAdapter1.SelectCommand.Connection = OleDbConnection1
            OleDbDataAdapter1.SelectCommand.CommandText = "SELECT lngId, dteWhen, strNameFrom, strMessage, strReturnNo FROM tblMessage WHERE strNameTo = ? AND strMessage <> ? ORDER BY dteWhen DESC"
            OleDbDataAdapter1.SelectCommand.Parameters.Add(New OleDbParameter("@nameto", Session("username") & ""))
            OleDbDataAdapter1.SelectCommand.Parameters.Add(New OleDbParameter("@message", CStr(Chr(&HFF))))
            DataSet1.Clear()
            OleDbDataAdapter1.Fill(DataSet1)
            OleDbConnection1.Close()

            DataGrid.DataSource = DataSet1
            DataGrid.DataBind()
            lblWarn.Visible = (DataGrid.Items.Count = 0)

        Catch DBErr As OleDbException
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E60003).<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        msTransferToMainMenu(Me)
    End Sub

    ''' <summary>
    ''' A row's Delete button (wired in the markup); its CommandName is the message's lngId.
    ''' </summary>
    Public Sub msGridClick(ByVal sender As Object, ByVal e As System.EventArgs)
        OleDbConnection1.ConnectionString = gfGetDBConnectionString(ContFN)
        OleDbConnection1.Open()
        Dim cmdDelete As New OleDbCommand("DELETE FROM tblMessage WHERE lngId = ?", OleDbConnection1)
        cmdDelete.Parameters.Add(New OleDbParameter("@lngId", CInt(CType(sender, Button).CommandName)))
        cmdDelete.ExecuteNonQuery()
        OleDbConnection1.Close()
        msExecuteQuery()
    End Sub

End Class
