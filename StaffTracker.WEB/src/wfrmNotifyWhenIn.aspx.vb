' Shows every staff member except the logged-in user in a repeater and lets the user turn a
' per-person notify flag on or off, with the Save button going back to the main menu. The flags
' are only kept in session state, under keys built as "notify_" plus the trimmed row key.
' msGridClick flips a flag and relabels the clicked button, and mfNotify reports the same flag as
' "Yes" or "No". The list is loaded only on the first request, so postbacks keep the repeater rows
' and their buttons.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Public Class wfrmNotifyWhenIn
    Inherits System.Web.UI.Page

#Region " Windows Form Designer generated code "

    'This call is required by the ASP.NET Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OleDbConnection1 = New System.Data.OleDb.OleDbConnection()
        Me.OleDbSelectCommand1 = New System.Data.OleDb.OleDbCommand()
        Me.OleDbDataAdapter1 = New System.Data.OleDb.OleDbDataAdapter()
        Me.DataSet1 = New System.Data.DataSet()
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
    Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection
    Protected WithEvents OleDbSelectCommand1 As System.Data.OleDb.OleDbCommand
    Protected WithEvents OleDbDataAdapter1 As System.Data.OleDb.OleDbDataAdapter
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents DataSet1 As System.Data.DataSet
    Protected WithEvents DataGrid As System.Web.UI.WebControls.Repeater

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        Response.Write("<TITLE>Staff Tracker.WEB : Notify Me When In (" & Session("username") & ")</TITLE>")

    End Sub
#End Region

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Users with no session username are sent to the login page before any data is read.
        If Session("username") = "" Then Server.Transfer("wfrmLoadLogin.aspx") : Return
        If IsPostBack = False Then
            OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            OleDbConnection1.Open()

            OleDbDataAdapter1.SelectCommand.Connection = OleDbConnection1
            ' OleDb parameters are positional, so the single "?" takes the session username and
            ' leaves the user's own Staff ID row out of the list.
            OleDbDataAdapter1.SelectCommand.CommandText = "SELECT * FROM tblStaff WHERE [Staff ID] <> ? ORDER BY strFirstName, Surname"
            OleDbDataAdapter1.SelectCommand.Parameters.AddWithValue("?", CStr(Session("username")))
            ' The dataset is cleared first so Fill does not add rows to ones already held.
            DataSet1.Clear()
            OleDbDataAdapter1.Fill(DataSet1)
            OleDbConnection1.Close()

            'bind staff names to form
            DataGrid.DataSource = DataSet1
            DataGrid.DataBind()

        End If

    End Sub


    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        msTransferToMainMenu(Me) : Exit Sub
    End Sub


    Sub msGridClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The button's CommandName holds the row key; it is trimmed the same way mfNotify trims
        ' its argument, so both build the same session key.
        Dim CText As String = CType(sender, Button).CommandName.Trim
        ' A missing entry means off. For key "AB", the first click stores True under "notify_AB"
        ' and shows "Yes", and the next click clears it and shows "No".
        If IsNothing(Session("notify_" & CText)) = True Then
            Session("notify_" & CText) = True
            CType(sender, Button).Text = "Yes"
        Else
            Session("notify_" & CText) = Nothing
            CType(sender, Button).Text = "No"
        End If
    End Sub

    Function mfNotify(ByVal strLoc As String) As String
        If IsNothing(Session("notify_" & strLoc.Trim)) = True Then
            Return "No"
        Else
            Return "Yes"
        End If
    End Function

End Class
