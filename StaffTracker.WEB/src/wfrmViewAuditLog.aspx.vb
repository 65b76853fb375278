Imports System.IO

Public Class wfrmViewAuditLog
    Inherits System.Web.UI.Page
    Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection
    Protected WithEvents btnClose As System.Web.UI.WebControls.Button
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents Button2 As System.Web.UI.WebControls.Button
    Protected WithEvents Button3 As System.Web.UI.WebControls.Button
    Protected WithEvents lblWarn As System.Web.UI.WebControls.Label
    Protected WithEvents lblWarn2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblWarn3 As System.Web.UI.WebControls.Label
    Protected WithEvents OleDbSelectCommand1 As System.Data.OleDb.OleDbCommand
    Protected WithEvents OleDbInsertCommand1 As System.Data.OleDb.OleDbCommand
    Protected WithEvents OleDbUpdateCommand1 As System.Data.OleDb.OleDbCommand
    Protected WithEvents OleDbDeleteCommand1 As System.Data.OleDb.OleDbCommand
    Protected WithEvents OleDbDataAdapter1 As System.Data.OleDb.OleDbDataAdapter
    Protected WithEvents DataSet1 As System.Data.DataSet
    Protected WithEvents btnExport As System.Web.UI.WebControls.Button
    Protected WithEvents lblExport As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Declared as a Repeater, so Items.Count below counts the rows bound from the query.
    ''' </summary>
    Protected WithEvents DataGrid1 As System.Web.UI.WebControls.Repeater

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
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
            Me.lblWarn.Visible = False
            Me.lblExport.Style.Add("TEXT-ALIGN", "center")
            Me.lblExport.Visible = False
        End If
        ' Written during Init, so the title goes out ahead of the page markup; it shows the
        ' session's username on every request, postbacks included.
        Response.Write("<TITLE>Staff Tracker.WEB : View Audit Log (" & Session("username") & ")</TITLE>")
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("username") = "" Then
            ' Server.Transfer ends processing of this page, so a request with no username never
            ' reaches the query.
            Server.Transfer("wfrmLoadLogin.aspx")
        Else
            If Not Page.IsPostBack Then
                ' First load sorts on strLastChangeBy descending. The query runs here only once;
                ' on postbacks the Repeater is rebuilt from view state unless a sort button reruns
                ' msExecuteQuery.
                ViewState.Item("sortcol") = "strLastChangeBy"
                ViewState.Item("sortdir") = "DESC"
                msExecuteQuery()
            End If
        End If

    End Sub

    Private Sub msExecuteQuery()
        Dim strOrder As String
        ' For example, sortcol "strName" and sortdir "ASC" give "strName ASC".
        strOrder = ViewState.Item("sortcol") & " " & ViewState.Item("sortdir")

        Try
            'Open Database.
            Me.OleDbConnection1.ConnectionString = gfGetDBConnectionString(ContFN)
            Me.OleDbConnection1.Open()
            Me.OleDbDataAdapter1.SelectCommand.Connection = Me.OleDbConnection1

            ' A tie-break key is appended for two columns, so "strName ASC" becomes "strName ASC,
            ' strLastChangeBy DESC". The default column gets no second key.
            Select Case ViewState.Item("sortcol")
                Case "strName"
                    ' For Name, sort then also by status change date so the most current is first.
                    strOrder &= ", strLastChangeBy DESC"
                Case "strLocation"
                    ' For Location, sort then also by Name
                    strOrder &= ", strName ASC"
                Case "strLastChangeBy"
                    ' Do nothing.
            End Select

            'Populate the DataGrid control with the DataSet by calling the Fill() method of DataAdapter object.
            Me.OleDbDataAdapter1.SelectCommand.CommandText = "SELECT * FROM tblAudit ORDER BY " & strOrder
            ' Fill adds rows to whatever the DataSet already holds, so clearing first keeps only
            ' this query's rows.
            Me.DataSet1.Clear()
            Me.OleDbDataAdapter1.Fill(Me.DataSet1)
            ' With no DataMember set, the Repeater binds to the first table in the DataSet, which
            ' is the one Fill created.
            Me.DataGrid1.DataSource = Me.DataSet1
            Me.DataGrid1.DataBind()

            'show the warning if no data was found
            If Me.DataGrid1.Items.Count = 0 Then
                Me.DataGrid1.Visible = False
                Me.lblWarn.Visible = True
                Me.lblWarn2.Visible = True
                Me.lblWarn3.Visible = True
            End If

            'close the connection
            Me.OleDbConnection1.Close()

        Catch DBErr As OleDb.OleDbException
            ' Only OleDbException is caught. The message code travels to the warning page in the
            ' session, and the form data is not passed on.
            Me.OleDbConnection1.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E150001).<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        msTransferToMainMenu(Me)
    End Sub

    '=========================================================================
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' Clicking the column already sorted flips its direction. Switching to this column from
        ' another always starts ascending.
        If ViewState.Item("sortcol") = "strName" Then
            If ViewState.Item("sortdir") = "ASC" Then
                ViewState.Item("sortdir") = "DESC"
            Else
                ViewState.Item("sortdir") = "ASC"
            End If

        Else
            ViewState.Item("sortdir") = "ASC"

        End If
        ' The column is stored only after the test above, which must compare against the column
        ' used before this click.
        ViewState.Item("sortcol") = "strName"
        msExecuteQuery()
    End Sub

    '=========================================================================
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        If ViewState.Item("sortcol") = "strLocation" Then
            If ViewState.Item("sortdir") = "ASC" Then
                ViewState.Item("sortdir") = "DESC"
            Else
                ViewState.Item("sortdir") = "ASC"
            End If

        Else
            ViewState.Item("sortdir") = "ASC"

        End If
        ViewState.Item("sortcol") = "strLocation"
        msExecuteQuery()
    End Sub

    '=========================================================================
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        If ViewState.Item("sortcol") = "strLastChangeBy" Then
            If ViewState.Item("sortdir") = "ASC" Then
                ViewState.Item("sortdir") = "DESC"
            Else
                ViewState.Item("sortdir") = "ASC"
            End If

        Else
            ' Unlike the other two columns, switching to this one starts descending, which matches
            ' the first-load order.
            ViewState.Item("sortdir") = "DESC"

        End If
        ViewState.Item("sortcol") = "strLastChangeBy"
        msExecuteQuery()

    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        ' Export the Audit Log to a file, named 'Auditlog-{date stamp}.txt' in the 'Data' folder.

        Main()
        Dim FileAttr As FileAttributes
        Dim sw As StreamWriter
        Dim fileIsInvalid As Boolean
        ' The stamp has day precision, so a second export on the same day reuses the name, and the
        ' StreamWriter below overwrites the earlier file.
        Dim sExportFile As String = WEB_DIR & "Data\AuditLog-" & Format(Now(), "yyyyMMdd") & ".txt"

        Me.lblExport.Visible = False
        Try
            gfImpersonate(False, "", "", "")

            If sExportFile.Trim = "" Then
                ' File is invalid.
                fileIsInvalid = True
            Else
                ' GetAttributes only serves as a probe. A missing file throws
                ' FileNotFoundException, which is ignored so the file can be created. Any other
                ' failure, such as a missing folder or denied access, marks the path invalid.
                FileAttr = File.GetAttributes(sExportFile)
            End If

        Catch ex As FileNotFoundException
            ' Nothing to do ...

        Catch Except As Exception
            fileIsInvalid = True

        End Try

        If fileIsInvalid = True Then
            ' Show the error and abort.
            Me.lblExport.Visible = True
            Me.lblExport.Text = "Audit Log cannot be exporteded to '" & sExportFile & "'."
            Exit Sub
        End If

        ' Create a file stream to write to.
        Try
            ' This constructor creates the file, or truncates an existing one.
            sw = New StreamWriter(sExportFile)

        Catch Except As Exception
            ' We cannot create the file ... so abort.
            Me.lblExport.Visible = True
            Me.lblExport.Text = "Unable to create export file '" & sExportFile & "'."
            Exit Sub

        End Try

        ' Export the audit log details to the export file.
        ' Open connection to database.
        Dim oExportCmd As OleDb.OleDbCommand
        Dim oExportReader As OleDb.OleDbDataReader
        Dim oExportConn As OleDb.OleDbConnection
        Dim writeString As String


        Try
            oExportConn = New OleDb.OleDbConnection
            oExportConn.ConnectionString = gfGetDBConnectionString(ContFN)
            oExportConn.Open()

            ' Get all the data.
            oExportCmd = New OleDb.OleDbCommand( _
                "SELECT * " & _
                "FROM tblAudit " & _
                "ORDER BY " & ViewState.Item("sortcol") & " " & ViewState.Item("sortdir") _
                , oExportConn)
            oExportReader = oExportCmd.ExecuteReader()

            While oExportReader.Read()
                ' Each line holds columns 1 to 3 by position, separated by tabs. Column 0 is not
                ' exported.
                writeString = getDBFieldString(oExportReader, 1) & _
                vbTab & _
                getDBFieldString(oExportReader, 2) & _
                vbTab & _
                getDBFieldString(oExportReader, 3)

                'need to to write all the data out to the exportfile
                sw.WriteLine(writeString)
            End While

            sw.Close()
            oExportReader.Close()
            oExportConn.Close()

        Catch Except As Exception
            ' On a failure partway through, the lines already written stay in the file, and the
            ' exception text is shown on the page.
            sw.Close()
            oExportConn.Close()
            Me.lblExport.Visible = True
            Me.lblExport.Text = "Export error (" & Except.Message & ")"
            Exit Sub
        End Try

        Me.lblExport.Visible = True
        Me.lblExport.Text = "Audit Log has been successfully exported to '" & sExportFile & "'."
    End Sub
End Class
