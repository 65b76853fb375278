''' <summary>
''' Lists every row of tblStaff, ordered by Staff ID, in a Repeater, and opens the staff maintenance
''' form through wfrmLoadOther.aspx for adding or editing. Its designer code builds only a select
''' command and an adapter. Page_Load points these at the opened connection, then fills and binds
''' DataSet1 on every request. Both maintenance actions write staffoption and the popup keys, with
''' sizes 710 by 340, into Session before transferring.
''' </summary>
Public Class wfrmListStaff
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OleDbConnection1 = New System.Data.OleDb.OleDbConnection
        Me.OleDbSelectCommand1 = New System.Data.OleDb.OleDbCommand
        Me.OleDbDataAdapter1 = New System.Data.OleDb.OleDbDataAdapter
        Me.DataSet1 = New System.Data.DataSet
        CType(Me.DataSet1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'OleDbDataAdapter1
        '
        Me.OleDbDataAdapter1.SelectCommand = Me.OleDbSelectCommand1
        '
        'DataSet1
        '
        Me.DataSet1.DataSetName = "NewDataSet"
        Me.DataSet1.Locale = New System.Globalization.CultureInfo("en-AU")
        CType(Me.DataSet1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init

        'This call is required by the Web Form Designer.
        InitializeComponent()

        'DO NOT PUT YOUR CODE IN THIS MANNER.
        'PUT IT IN ANOTHER ROUTINE
        lblText.Style.Add("TEXT-ALIGN", "center")
        Response.Write("<TITLE>Staff Tracker.WEB : Select Staff (" & Session("username") & ")</TITLE>")

    End Sub

#End Region

#Region " Windows Form Designer generated code "

    Protected WithEvents btnNew As System.Web.UI.WebControls.Button
    Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection
    Protected WithEvents OleDbSelectCommand1 As System.Data.OleDb.OleDbCommand
    Protected WithEvents OleDbDataAdapter1 As System.Data.OleDb.OleDbDataAdapter
    Protected WithEvents DataSet1 As System.Data.DataSet
    Protected WithEvents btnClose As System.Web.UI.WebControls.Button
    Protected WithEvents lblText As System.Web.UI.WebControls.Label
    Protected WithEvents DataGrid As System.Web.UI.WebControls.Repeater

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A username entry that is missing compares equal to "" in VB, so it also sends the
        ' request to login.
        If Session("username") = "" Then Server.Transfer("wfrmLoadLogin.aspx") : Exit Sub

        OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)

        OleDbConnection1.Open()

        OleDbDataAdapter1.SelectCommand.Connection = OleDbConnection1

        ' The brackets are needed because the column name contains a space.
        OleDbDataAdapter1.SelectCommand.CommandText = "SELECT * FROM tblStaff ORDER BY [Staff ID]"

        ' Clear removes rows already held; Fill then adds the query rows to the default table,
        ' which the Repeater uses when no DataMember is set.
        DataSet1.Clear()
        OleDbDataAdapter1.Fill(DataSet1)
        OleDbConnection1.Close()

        DataGrid.DataSource = DataSet1
        DataGrid.DataBind()

    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click

        Session("otherpopup") = "true"
        Session("otherxwidth") = 710
        Session("otherxheight") = 340
        Session("otherFormName") = "wfrmMaintainStaff.aspx"
        Session("staffoption") = "add2"
        Server.Transfer("wfrmLoadOther.aspx", False)

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        msTransferToMainMenu(Me)

    End Sub


    Public Sub msGridClick(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The key here comes from the button's Text rather than its CommandName, so the caption
        ' the row button displays becomes the key: a button showing 1045 stores "edit|1045".
        Session("staffoption") = "edit|" & CType(sender, System.Web.UI.WebControls.Button).Text
        Session("otherpopup") = "true"
        Session("otherxwidth") = 710
        Session("otherxheight") = 340
        Session("otherFormName") = "wfrmMaintainStaff.aspx"
        Server.Transfer("wfrmLoadOther.aspx", False)

    End Sub

End Class
