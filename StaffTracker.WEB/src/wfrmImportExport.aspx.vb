Imports System.IO
Imports System.Drawing

''' <summary>
''' Page for a logged-in user that writes the staff table to a CSV file in the site's Data folder
''' and reads such a file back. Import inserts new staff into both the staff database and the
''' location database, and can overwrite staff who already exist.
''' </summary>
Public Class wfrmImportExport
    Inherits System.Web.UI.Page

    Protected WithEvents btnClose As System.Web.UI.WebControls.Button
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' When checked, an imported row whose Staff ID already exists updates both databases and is
    ''' counted. When unchecked, such a row is passed over and not counted.
    ''' </summary>
    Protected WithEvents chkOverwrite As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Holds the Data folder path. Both export and import build their file path from this label's
    ''' text, so an import file must sit in the same folder the export writes to.
    ''' </summary>
    Protected WithEvents lblExportDir As System.Web.UI.WebControls.Label
    Protected WithEvents txtExportFileName As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnExport As System.Web.UI.WebControls.Button
    Protected WithEvents btnImport As System.Web.UI.WebControls.Button
    Protected WithEvents File1 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents txtImportFileName As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Shows the outcome of each click. Each handler first hides it and turns it red, and only a
    ''' finished export or import turns it blue.
    ''' </summary>
    Protected WithEvents lblWarn As System.Web.UI.WebControls.Label

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Sends a request with no session user name to the login page. Otherwise it prepares the page
    ''' on first load and writes the window title on every request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Comparing Session("username") with "" also catches a session with no user name stored,
        ' since a missing value compares equal to an empty string in Visual Basic.
        If Session("username") = "" Then
            Server.Transfer("wfrmLoadLogin.aspx")
        Else
            ' Defaults are set only on the first load, so on postbacks the user's edits to the
            ' file name text boxes are kept.
            If Not IsPostBack Then
                Main()
                Me.Label3.Style.Add("TEXT-ALIGN", "center")
                Me.Label7.Style.Add("TEXT-ALIGN", "center")
                Me.lblWarn.Style.Add("TEXT-ALIGN", "center")
                Me.lblExportDir.Style.Add("TEXT-ALIGN", "center")

                ' The suggested name embeds today's date as dd-MM-yyyy with dashes, because
                ' slashes would act as path separators in a file name.
                Me.txtExportFileName.Text = "StaffTracker - " & Format(Now, "dd-MM-yyyy") & ".csv"
                ' The label text is kept in view state across postbacks, which is where both click
                ' handlers read the folder back from.
                Me.lblExportDir.Text = WEB_DIR & "Data\"
            End If
            Response.Write("<TITLE>Staff Tracker.WEB : User Import / Export (" & Session("username") & ")</TITLE>")
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when strPath resolves to a location strictly inside strFolder. GetFullPath
    ''' resolves ".." segments before the comparison. For example, with folder C:\Site\Data, the
    ''' path C:\Site\Data\..\x.csv becomes C:\Site\x.csv and fails the prefix test.
    ''' </summary>
    Private Function IsPathInFolder(ByVal strPath As String, ByVal strFolder As String) As Boolean
        Dim strBase As String = Path.GetFullPath(strFolder)
        ' A trailing separator is added so that a sibling folder sharing the prefix, such as
        ' C:\Site\DataOld\x.csv, does not match C:\Site\Data.
        If Not strBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            strBase = strBase & Path.DirectorySeparatorChar
        End If
        Dim strFull As String = Path.GetFullPath(strPath)
        ' The length test rejects the folder itself, and the prefix test ignores case. Invalid
        ' path characters make GetFullPath throw, and both callers catch that as an invalid name.
        Return strFull.Length > strBase.Length AndAlso String.Compare(strFull, 0, strBase, 0, strBase.Length, True) = 0
    End Function

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        msTransferToMainMenu(Me)
    End Sub

    ''' <summary>
    ''' Export refuses an empty name, a path outside the Data folder, or an existing file. It then
    ''' writes a header line and one comma-joined line per tblStaff row, and reports how many rows
    ''' were written.
    ''' </summary>
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Dim boFileWarn As Boolean = False, oWrite As StreamWriter
        Dim strAttr As String = Me.lblExportDir.Text & Me.txtExportFileName.Text
        Dim rsRecords As OleDb.OleDbDataReader, cmdDBCommand As OleDb.OleDbCommand, cnDatabase As OleDb.OleDbConnection

        Dim intNumRecsExp As Integer = 0
        Dim strRecord As String

        Me.lblWarn.Visible = False
        Me.lblWarn.BackColor = Color.Red

        Try
            ' Called before any of the file checks below touch the file system.
            gfImpersonate(False, "", "", "")
            If Me.txtExportFileName.Text.Trim = "" Then
                boFileWarn = True
            ElseIf Not IsPathInFolder(strAttr, WEB_DIR & "Data\") Then
                boFileWarn = True
            Else
                ' Used only as an existence probe. If GetAttributes succeeds, the file exists and
                ' the export stops without touching it.
                Dim attr As IO.FileAttributes = IO.File.GetAttributes(strAttr)
                Me.lblWarn.Visible = True
                Me.lblWarn.Text = "That file already exists."
                Exit Sub
            End If
        Catch ex As FileNotFoundException
        Catch ex As Exception
            ' Any other failure, such as a missing directory or a path with invalid characters, is
            ' reported as an invalid file name.
            boFileWarn = True
        End Try

        If boFileWarn = True Then
            Me.lblWarn.Visible = True
            Me.lblWarn.Text = "Invalid export file name."
            Exit Sub
        Else
            Try
                ' Opening the writer is kept in its own Try so a create failure gets its own
                ' message before any database work starts.
                oWrite = New StreamWriter(strAttr)
            Catch ex As Exception
                Me.lblWarn.Visible = True
                Me.lblWarn.Text = "Unable to create export file."
                Exit Sub
            End Try

            Try
                cnDatabase = New OleDb.OleDbConnection()
                cnDatabase.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
                cnDatabase.Open()
                ' The six columns are read in this order, and the loop below writes them in the
                ' same order.
                cmdDBCommand = New OleDb.OleDbCommand("SELECT [Staff ID], [Title], [Surname], [strFirstName], [Phone Number], [Position] FROM tblStaff", cnDatabase)
                rsRecords = cmdDBCommand.ExecuteReader

                ' This header row starts with "Staff ID", which is the value the import loop looks
                ' for to pass the row over.
                oWrite.WriteLine("Staff ID,Title,Surname,Firstname,Department,PhoneExt")
                While rsRecords.Read
                    ' Field 0 is read with GetString directly. The other five go through
                    ' getDBFieldString, and each value is joined with plain commas.
                    strRecord = rsRecords.GetString(0) & "," & getDBFieldString(rsRecords, 1) & "," & getDBFieldString(rsRecords, 2) & "," & getDBFieldString(rsRecords, 3) & "," & getDBFieldString(rsRecords, 4) & "," & getDBFieldString(rsRecords, 5)
                    oWrite.WriteLine(strRecord)
                    intNumRecsExp = intNumRecsExp + 1
                End While
                'Clean up
                oWrite.Close()
                cnDatabase.Close()
                cnDatabase.Dispose()
            Catch ex As Exception
                ' On a database failure the writer is closed, so whatever lines were already
                ' written stay in the file, and the error text is shown in red.
                oWrite.Close()
                cnDatabase.Dispose()
                Me.lblWarn.Visible = True
                Me.lblWarn.Text = "Export error (" & ex.Message & ")"
                Exit Sub
            End Try

            Me.lblWarn.Visible = True
            Me.lblWarn.BackColor = Color.Blue
            Me.lblWarn.Text = "Export was completed successfully. " & intNumRecsExp & " staff records exported."
        End If
    End Sub

    ''' <summary>
    ''' Import reads the named file from the Data folder line by line. Each row of six or more
    ''' comma-separated fields becomes an insert into tblStaff and tblLocation, or an update of both
    ''' when the ID exists and overwrite is checked.
    ''' </summary>
    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Dim boFileWarn As Boolean = False
        ' The name is trimmed before being joined to the folder, so surrounding spaces typed by
        ' the user do not reach the path.
        Dim strFilename As String = Me.lblExportDir.Text & Me.txtImportFileName.Text.Trim
        Dim intNumRecsImp As Integer = 0

        Me.lblWarn.Visible = False
        Me.lblWarn.BackColor = Color.Red

        Try
            gfImpersonate(False, "", "", "")
            If Me.txtImportFileName.Text.Trim = "" Then
                boFileWarn = True
            ElseIf Not IsPathInFolder(strFilename, WEB_DIR & "Data\") Then
                boFileWarn = True
            Else
                ' The attributes are not used. The call only makes a missing file raise
                ' FileNotFoundException, which gets its own message below.
                Dim attr As IO.FileAttributes = IO.File.GetAttributes(strFilename)
            End If
        Catch ex As FileNotFoundException
            Me.lblWarn.Visible = True
            Me.lblWarn.Text = "That file does not exist."
            Exit Sub
        Catch ex As Exception
            boFileWarn = True
        End Try

        If boFileWarn = True Then
            Me.lblWarn.Visible = True
            Me.lblWarn.Text = "Invalid import file name."
            Exit Sub
        Else

            Dim oRead As StreamReader
            Try
                ' A failure to open is reported separately, before either database connection is
                ' opened.
                oRead = New StreamReader(strFilename)
            Catch ex As Exception
                Me.lblWarn.Visible = True
                Me.lblWarn.Text = "Unable to open import file."
                Exit Sub
            End Try

            Dim rsRecords As OleDb.OleDbDataReader, cmdDBCommand As OleDb.OleDbCommand
            Dim cnDatabase As OleDb.OleDbConnection
            Dim cnDatabaseContFN As OleDb.OleDbConnection
            Dim strRecord As String
            Dim OpId As String
            Dim strSurname As String
            Dim strFirstname As String
            Dim strPhoneExt As String
            Dim strPhone As String
            Dim strTitle As String
            Dim intOpenPos As Integer
            Dim intClosePos As Integer
            Dim cmdDBCreateCommand As OleDb.OleDbCommand
            ' Both connections are created before the Try so the catch block can always dispose
            ' them, whichever step failed.
            cnDatabaseContFN = New OleDb.OleDbConnection()
            cnDatabase = New OleDb.OleDbConnection()
            Try
                cnDatabase.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
                cnDatabase.Open()
                ' The location rows live in a second database reached through ContFN. The staff
                ' rows use gstrDatabaseName.
                cnDatabaseContFN.ConnectionString = gfGetDBConnectionString(ContFN)
                cnDatabaseContFN.Open()
                Dim cmdDBInsertCommand As OleDb.OleDbCommand
                ' ReadLine returns Nothing at end of file, which ends the loop. Every path through
                ' the body must read the next line before looping again.
                strRecord = oRead.ReadLine()
                While Not IsNothing(strRecord)
                    ' a blank line, or one with fewer than the six fields, is passed over
                    If UBound(Split(strRecord, ",")) < 5 Then
                        strRecord = oRead.ReadLine()
                        Continue While
                    End If
                    ' Fields are cut by walking comma positions with InStr on the remainder of the
                    ' line. For "A1,Mr,Smith,John,Sales,123", the first InStr gives 3, so OpId is
                    ' Mid(s,1,2) = "A1". Next, intOpenPos becomes 4 and intClosePos becomes 3 + 3
                    ' = 6, giving strTitle = "Mr". The five earlier commas are guaranteed by the
                    ' field count check above.
                    intClosePos = 0
                    intOpenPos = 1
                    intClosePos = intClosePos + InStr(Mid(strRecord, intClosePos + 1), ",")
                    OpId = Mid(strRecord, intOpenPos, intClosePos - intOpenPos)
                    intOpenPos = intClosePos + 1
                    intClosePos = intClosePos + InStr(Mid(strRecord, intClosePos + 1), ",")
                    strTitle = Mid(strRecord, intOpenPos, intClosePos - intOpenPos)
                    intOpenPos = intClosePos + 1
                    intClosePos = intClosePos + InStr(Mid(strRecord, intClosePos + 1), ",")
                    strSurname = Mid(strRecord, intOpenPos, intClosePos - intOpenPos)
                    intOpenPos = intClosePos + 1
                    intClosePos = intClosePos + InStr(Mid(strRecord, intClosePos + 1), ",")
                    strFirstname = Mid(strRecord, intOpenPos, intClosePos - intOpenPos)
                    intOpenPos = intClosePos + 1
                    intClosePos = intClosePos + InStr(Mid(strRecord, intClosePos + 1), ",")
                    strPhone = Mid(strRecord, intOpenPos, intClosePos - intOpenPos)
                    intOpenPos = intClosePos + 1
                    ' The sixth field takes everything after the fifth comma, so any further
                    ' commas on the line stay inside strPhoneExt.
                    strPhoneExt = Mid(strRecord, intOpenPos)

                    ' Passes over the header row written by the export, which is not counted.
                    If OpId <> "Staff ID" Then
                        'Check if Staff ID in DB
                        cmdDBCommand = New OleDb.OleDbCommand("SELECT * FROM tblStaff WHERE [Staff ID] = ?", cnDatabase)
                        ' OleDb binds "?" placeholders by position, not by parameter name.
                        ' Parameters must be added in the same order as the placeholders in the
                        ' SQL.
                        cmdDBCommand.Parameters.Add("@StaffID", OleDb.OleDbType.VarWChar).Value = OpId
                        rsRecords = cmdDBCommand.ExecuteReader

                        If rsRecords.Read Then
                            ' The reader is closed before any other command runs, because an OleDb
                            ' connection cannot execute a new command while a data reader is still
                            ' open on it.
                            rsRecords.Close()
                            'Yes Exists
                            If chkOverwrite.Checked = True Then
                                'Overwrite
                                'tblStaff
                                cmdDBCreateCommand = New OleDb.OleDbCommand("UPDATE tblStaff SET [Title]=?, [Surname]=?, [strFirstName]=?, [Phone Number]=?, [Position]=?, [Last Modification Date]='" & Format(Now(), "dd/MM/yyyy") & "' WHERE [Staff ID]=?", cnDatabase)
                                cmdDBCreateCommand.Parameters.Add("@Title", OleDb.OleDbType.VarWChar).Value = strTitle
                                cmdDBCreateCommand.Parameters.Add("@Surname", OleDb.OleDbType.VarWChar).Value = strSurname
                                cmdDBCreateCommand.Parameters.Add("@FirstName", OleDb.OleDbType.VarWChar).Value = strFirstname
                                cmdDBCreateCommand.Parameters.Add("@Phone", OleDb.OleDbType.VarWChar).Value = strPhone
                                cmdDBCreateCommand.Parameters.Add("@Position", OleDb.OleDbType.VarWChar).Value = strPhoneExt
                                cmdDBCreateCommand.Parameters.Add("@StaffID", OleDb.OleDbType.VarWChar).Value = OpId
                                cmdDBCreateCommand.ExecuteNonQuery()

                                'Staff Tracker.MDB  
                                cmdDBCreateCommand = New OleDb.OleDbCommand("UPDATE tblLocation SET [strLocation]='Unknown', [strName]=?, [strPhone]=?, [strPhoneExt]=?, [strLastChangeBy] = '" & Format(Now, conDATEFORMAT) & " by System' WHERE [strF2]=?", cnDatabaseContFN)
                                cmdDBCreateCommand.Parameters.Add("@Name", OleDb.OleDbType.VarWChar).Value = Trim(strFirstname) & " " & Trim(strSurname)
                                cmdDBCreateCommand.Parameters.Add("@Phone", OleDb.OleDbType.VarWChar).Value = Trim(strPhone)
                                cmdDBCreateCommand.Parameters.Add("@PhoneExt", OleDb.OleDbType.VarWChar).Value = Trim(strPhoneExt)
                                cmdDBCreateCommand.Parameters.Add("@StaffID", OleDb.OleDbType.VarWChar).Value = OpId
                                cmdDBCreateCommand.ExecuteNonQuery()
                                ' Only overwritten rows are counted here. Existing IDs with
                                ' overwrite unchecked leave both databases untouched.
                                intNumRecsImp = intNumRecsImp + 1
                            End If
                        Else

                            rsRecords.Close()
                            'No New
                            'tblStaff
                            cmdDBInsertCommand = New OleDb.OleDbCommand("INSERT INTO tblStaff ([Staff ID], [Password], [Title], [Surname], [strFirstName], [Phone Number], [Position], [Supervisor Rights], [ModifyOther], [Creation Date], [Last Modification Date]) VALUES (?, '', ?, ?, ?, ?, ?, " & False & ", " & False & ", '" & Format(Now(), "dd/MM/yyyy") & "', '" & Format(Now(), "dd/MM/yyyy") & "')", cnDatabase)
                            cmdDBInsertCommand.Parameters.Add("@StaffID", OleDb.OleDbType.VarWChar).Value = OpId
                            cmdDBInsertCommand.Parameters.Add("@Title", OleDb.OleDbType.VarWChar).Value = strTitle
                            cmdDBInsertCommand.Parameters.Add("@Surname", OleDb.OleDbType.VarWChar).Value = strSurname
                            cmdDBInsertCommand.Parameters.Add("@FirstName", OleDb.OleDbType.VarWChar).Value = strFirstname
                            cmdDBInsertCommand.Parameters.Add("@Phone", OleDb.OleDbType.VarWChar).Value = strPhone
                            cmdDBInsertCommand.Parameters.Add("@Position", OleDb.OleDbType.VarWChar).Value = strPhoneExt
                            cmdDBInsertCommand.ExecuteNonQuery()

                            'Staff Tracker.MDB
                            cmdDBInsertCommand = New OleDb.OleDbCommand("INSERT INTO tblLocation ([strLocation], [strName], [strPhone], [strPhoneExt], [strLastChangeBy], [strComments], [strF2]) VALUES ('Unknown', ?, ?, ?, '" & Format(Now, conDATEFORMAT) & " by System', 'New record', ?)", cnDatabaseContFN)
                            cmdDBInsertCommand.Parameters.Add("@Name", OleDb.OleDbType.VarWChar).Value = Trim(strFirstname) & " " & Trim(strSurname)
                            cmdDBInsertCommand.Parameters.Add("@Phone", OleDb.OleDbType.VarWChar).Value = Trim(strPhone)
                            cmdDBInsertCommand.Parameters.Add("@PhoneExt", OleDb.OleDbType.VarWChar).Value = Trim(strPhoneExt)
                            cmdDBInsertCommand.Parameters.Add("@StaffID", OleDb.OleDbType.VarWChar).Value = Trim(OpId)
                            cmdDBInsertCommand.ExecuteNonQuery()
                            'Staff Tracker.mdb Create default ini enteries
                            msNewStaffIni(OpId)
                            intNumRecsImp = intNumRecsImp + 1
                        End If
                    End If

                    ' Reads the next line for both imported and skipped rows, keeping the loop
                    ' moving toward end of file.
                    strRecord = oRead.ReadLine()
                End While
                'Clean up
                oRead.Close()
                cnDatabase.Close()
                cnDatabase.Dispose()
                cnDatabaseContFN.Close()
                cnDatabaseContFN.Dispose()
            Catch ex As Exception
                ' No transaction wraps the loop, so rows handled before the failure stay in both
                ' databases. Only the count message is lost.
                oRead.Close()
                cnDatabase.Dispose()
                cnDatabaseContFN.Dispose()
                Me.lblWarn.Visible = True
                Me.lblWarn.Text = "Import error (" & ex.Message & ")"
                Exit Sub
            End Try

            ' The reported count is inserts plus overwrites. Header, short and skipped rows are
            ' not counted.
            Me.lblWarn.Visible = True
            Me.lblWarn.BackColor = Color.Blue
            Me.lblWarn.Text = "Import was completed successfully. " & intNumRecsImp & " staff records imported."
        End If
    End Sub
    ''' <summary>
    ''' Writes a fresh set of default settings under the section "User Settings - " followed by the
    ''' staff ID. Each key goes through its own gIniWrite call.
    ''' </summary>
    Public Sub msNewStaffIni(ByVal strCurrentOpId As String)
        Dim strKey, strSection, strValue As String, intCounter, intCounter2 As Integer


        ' Creates empty keys Comment0 through Comment19, twenty in all.
        For intCounter = 0 To 19
            strSection = "User Settings - " & strCurrentOpId
            strKey = "Comment" & intCounter
            strValue = ""
            gIniWrite(strSection, strKey, strValue)
        Next
        strSection = "User Settings - " & strCurrentOpId
        strKey = "LastOn"
        strValue = ""
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "Column1Width"
        strValue = "2234"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "Column2Width"
        strValue = "2295"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "Column3Width"
        strValue = "1545"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "Column4Width"
        strValue = "1545"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "Column5Width"
        strValue = "1620"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "Column6Width"
        strValue = "4575"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "Column7Width"
        strValue = "4845"
        gIniWrite(strSection, strKey, strValue)
        ' Creates empty keys OtherDepartments1 through OtherDepartments6.
        For intCounter2 = 1 To 6
            strSection = "User Settings - " & strCurrentOpId
            strKey = "OtherDepartments" & intCounter2
            strValue = ""
            gIniWrite(strSection, strKey, strValue)

        Next
        strSection = "User Settings - " & strCurrentOpId
        ' The remaining keys set fixed default values for behaviour, sorting, refresh, display,
        ' department, time zone and menu bar.
        strKey = "PromptOnExit"
        strValue = "True"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "DefaultExitStatus"
        strValue = "Out"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "DefaultSortColumn"
        strValue = "2"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "DefaultTimeDisplay"
        strValue = "0"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "RefreshRate"
        strValue = "1"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "MinStartup"
        strValue = "False"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "GridSize"
        strValue = "Large"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "DefaultDepartment"
        strValue = "All Staff"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "ViewPhoneExt"
        strValue = "Yes"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "TimeZone"
        strValue = "(GMT +09:30) Adelaide"
        gIniWrite(strSection, strKey, strValue)
        strSection = "User Settings - " & strCurrentOpId
        strKey = "MenuBar"
        strValue = "menubar=no"
        gIniWrite(strSection, strKey, strValue)

    End Sub
End Class
