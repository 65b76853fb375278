' Lists every row of tblDepartment in a Repeater and sends the user either to the department
' maintenance form or back to the main menu. Page_Load turns away requests with no session user
' name, then opens the connection, fills DataSet1 through the designer-built adapter and binds it
' to the Repeater named DataGrid. btnNew_Click and msGridClick write the same Session keys and
' then transfer to wfrmLoadOther.aspx. They differ only in departmentoption, which is "add2" for a
' new department and "edit|" plus the clicked button's CommandName for an existing one.
Imports System.Data.OleDb
Public Class wfrmListDepartment
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OleDbConnection1 = New System.Data.OleDb.OleDbConnection
        Me.OleDbSelectCommand1 = New System.Data.OleDb.OleDbCommand
        Me.OleDbInsertCommand1 = New System.Data.OleDb.OleDbCommand
        Me.OleDbUpdateCommand1 = New System.Data.OleDb.OleDbCommand
        Me.OleDbDeleteCommand1 = New System.Data.OleDb.OleDbCommand
        Me.OleDbDataAdapter1 = New System.Data.OleDb.OleDbDataAdapter
        Me.DataSet1 = New System.Data.DataSet
        CType(Me.DataSet1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'OleDbDataAdapter1
        '
        Me.OleDbDataAdapter1.DeleteCommand = Me.OleDbDeleteCommand1
        Me.OleDbDataAdapter1.InsertCommand = Me.OleDbInsertCommand1
        Me.OleDbDataAdapter1.SelectCommand = Me.OleDbSelectCommand1
        Me.OleDbDataAdapter1.UpdateCommand = Me.OleDbUpdateCommand1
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
        ' Because this runs during Init, the title markup is written to the response ahead of the
        ' page's rendered content; a missing user name concatenates as empty text.
        Response.Write("<TITLE>Staff Tracker.WEB : Select Department (" & Session("username") & ")</TITLE>")

    End Sub

#End Region

    Protected WithEvents btnNew As System.Web.UI.WebControls.Button
    Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection
    Protected WithEvents OleDbSelectCommand1 As System.Data.OleDb.OleDbCommand
    Protected WithEvents OleDbInsertCommand1 As System.Data.OleDb.OleDbCommand
    Protected WithEvents OleDbUpdateCommand1 As System.Data.OleDb.OleDbCommand
    Protected WithEvents OleDbDeleteCommand1 As System.Data.OleDb.OleDbCommand
    Protected WithEvents OleDbDataAdapter1 As System.Data.OleDb.OleDbDataAdapter
    Protected WithEvents DataSet1 As System.Data.DataSet
    Protected WithEvents btnClose As System.Web.UI.WebControls.Button
    Protected WithEvents lblText As System.Web.UI.WebControls.Label
    Protected WithEvents DataGrid As System.Web.UI.WebControls.Repeater

    ''' <summary>
    ''' There is no IsPostBack check, so every request, postbacks included, requeries and rebinds
    ''' the Repeater before any button handler below runs.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Put user code to initialize the page here
        If Session("username") = "" Then Server.Transfer("wfrmLoadLogin.aspx") : Exit Sub

        OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
        OleDbConnection1.Open()

        OleDbDataAdapter1.SelectCommand.Connection = OleDbConnection1
        OleDbDataAdapter1.SelectCommand.CommandText = "SELECT * FROM tblDepartment ORDER BY [id]"

        ' Fill adds a table named Table by default, and with no DataMember set the Repeater binds
        ' to that first table; Clear empties rows already held so they are not listed twice.
        DataSet1.Clear()
        OleDbDataAdapter1.Fill(DataSet1)
        OleDbConnection1.Close()

        DataGrid.DataSource = DataSet1
        DataGrid.DataBind()

    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click

        Session("departmentoption") = "add2"
        Session("otherpopup") = "true"
        Session("otherxwidth") = 580
        Session("otherxheight") = 170
        Session("otherFormName") = "wfrmMaintainDepartment.aspx"
        ' Passing False for preserveForm drops this request's form and query string values, so the
        ' Session entries written above are what carry the choice to the next page.
        Server.Transfer("wfrmLoadOther.aspx", False)

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        msTransferToMainMenu(Me)

    End Sub

    ''' <summary>
    ''' There is no Handles clause, so this runs only when markup wires a button in the Repeater to
    ''' it; a button whose CommandName is 12 stores "edit|12".
    ''' </summary>
    Public Sub msGridClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Session("departmentoption") = "edit|" & CType(sender, System.Web.UI.WebControls.Button).CommandName
        Session("otherpopup") = "true"
        Session("otherxwidth") = 580
        Session("otherxheight") = 170
        Session("otherFormName") = "wfrmMaintainDepartment.aspx"
        Server.Transfer("wfrmLoadOther.aspx", False)

    End Sub

End Class
