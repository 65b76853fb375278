Imports System.Data.OleDb
Public Class wfrmMaintainStaff
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OleDbConnection1 = New System.Data.OleDb.OleDbConnection

    End Sub
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' One connection object serves two databases: the one named by gstrDatabaseName (tblStaff,
    ''' tblDepartment) and the one named by ContFN (tblLocation). Every method sets ConnectionString
    ''' again before each Open, because the connection may have been disposed or pointed at the
    ''' other database.
    ''' </summary>
    Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents btnDelete As System.Web.UI.WebControls.Button
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents txtStaffID As System.Web.UI.WebControls.TextBox
    Protected WithEvents cboTitle As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkSuperRights As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkModifyOthers As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents lblCreated As System.Web.UI.WebControls.Label
    Protected WithEvents lblModified As System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    Protected WithEvents Label9 As System.Web.UI.WebControls.Label
    Protected WithEvents txtFirstName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtLastName As System.Web.UI.WebControls.TextBox
    Protected WithEvents cboDepartment As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' For an existing record this box holds a mask of sixteen asterisks, not the stored password.
    ''' btnUpdate_Click compares the trimmed text against that exact mask.
    ''' </summary>
    Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPhone As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' The confirm and cancel-delete buttons are meant to be visible only while a deletion awaits
    ''' confirmation. btnDelete_Click and btnCancelDelete_Click switch them.
    ''' </summary>
    Protected WithEvents btnConfirmDelete As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancelDelete As System.Web.UI.WebControls.Button
    Protected WithEvents chkPasswordForWeb As System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' Holds the password that btnUpdate_Click has chosen, either a newly typed one or the stored
    ''' one, until the insert or update writes it.
    ''' </summary>
    Protected WithEvents lblPassword As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A single message area shows every validation and delete prompt, so each handler overwrites
    ''' the text and visibility left by the one before.
    ''' </summary>
    Protected WithEvents lblWarn As System.Web.UI.WebControls.Label
    Protected WithEvents btnClearPassword As System.Web.UI.WebControls.ImageButton


#End Region

    ''' <summary>
    ''' Session("staffoption") chooses the mode. "add" and "add2" build an empty form.
    ''' "changepassword" loads the user's own record with only the password editable. Any other
    ''' value is treated as modify, with the staff ID taken from it. Everything except the window
    ''' title runs only on the first request.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ' VB string comparison treats a missing session value (Nothing) as equal to "". An absent
        ' username and an empty one both go to the login page, and Server.Transfer ends the
        ' request there.
        If Session("username") = "" Then
            Server.Transfer("wfrmLoadLogin.aspx")
        Else
            ' On postbacks the lists and loaded values are not rebuilt, so the handlers work from
            ' the state the controls carried back.
            If Not (IsPostBack) Then
                lblWarn.Style.Add("TEXT-ALIGN", "center")
                ' The blank title is the sixth item, so SelectedIndex 5 below starts a new record
                ' with no title selected.
                cboTitle.Items.Add("Mr")
                cboTitle.Items.Add("Ms")
                cboTitle.Items.Add("Mrs")
                cboTitle.Items.Add("Miss")
                cboTitle.Items.Add("Dr")
                cboTitle.Items.Add("")
                cboTitle.SelectedIndex = 5
                ' The department list must be filled before msLoadForm runs, because msLoadForm
                ' selects the stored department by matching it against these items.
                Call msFillcboDepartment()
                If Session("staffoption") = "add" Or Session("staffoption") = "add2" Then
                    ' These labels are for display only; the insert stamps its own dates. On the
                    ' 5th of March, for example, the label reads "05/03/" followed by the
                    ' four-digit year.
                    lblCreated.Text = Format(Now, "dd/MM/yyyy")
                    lblModified.Text = Format(Now, "dd/MM/yyyy")
                    ' Index 0 always exists, because msFillcboDepartment adds a default department
                    ' when the table is empty.
                    cboDepartment.SelectedIndex = 0
                Else
                    If Session("staffoption") = "changepassword" Then
                        ' The user may only change their own password. Every other input is
                        ' disabled, and the record is loaded by the session username, not by an ID
                        ' taken from staffoption.
                        txtStaffID.Enabled = False
                        chkPasswordForWeb.Enabled = False
                        chkModifyOthers.Enabled = False
                        chkSuperRights.Enabled = False
                        cboDepartment.Enabled = False
                        cboTitle.Enabled = False
                        txtFirstName.Enabled = False
                        txtLastName.Enabled = False
                        txtPhone.Enabled = False
                        btnUpdate.Text = "Save & Exit"
                        btnUpdate.ToolTip = "Click here to update your password."
                        Call msLoadForm(Session("username"))
                    Else
                        ' The staff ID is locked because it is the key in the UPDATE WHERE clause
                        ' and the link value in tblLocation.strF2.
                        txtStaffID.Enabled = False
                        btnUpdate.Text = "Save & Exit"
                        btnUpdate.ToolTip = "Click here to save the staff record."
                        ' Mid from position 6 drops the first five characters of the option. For
                        ' example, five prefix characters followed by "S42" load the record whose
                        ' Staff ID is "S42".
                        Call msLoadForm(Mid(Session("staffoption"), 6))
                        ' This comparison is exact, while btnDelete_Click trims both sides before
                        ' comparing. If the ID matches, Enabled is left as it was.
                        If txtStaffID.Text <> Session("username") Then ' can't delete in-use staff id
                            btnDelete.Enabled = True
                        End If
                    End If
                End If
            End If
            ' This sits outside the IsPostBack test, so the title is written to the response on
            ' every request, postbacks included.
            If Session("staffoption") = "add" Or Session("staffoption") = "add2" Then
                Response.Write("<TITLE>Staff Tracker.WEB : Add New Staff (" & Session("username") & ")</TITLE>")
            Else
                If Session("staffoption") = "changepassword" Then
                    Response.Write("<TITLE>Staff Tracker.WEB : Change Password (" & Session("username") & ")</TITLE>")
                Else
                    Response.Write("<TITLE>Staff Tracker.WEB : Modify Staff (" & Session("username") & ")</TITLE>")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Left empty; all page setup happens in Page_Init.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Adds every strDepartmentName from tblDepartment, in the order the reader returns them. Any
    ''' failure closes the connection and moves to the warning page with code E40002.
    ''' </summary>
    Private Sub msFillcboDepartment()
        Dim strLine As String
        Dim starsDataRead As OleDbDataReader
        Try
            OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            OleDbConnection1.Open()
            Dim cmdGetDepartments As New OleDbCommand("SELECT [strDepartmentName] FROM tblDepartment", OleDbConnection1)
            starsDataRead = cmdGetDepartments.ExecuteReader()
            Do While starsDataRead.Read()
                strLine = getDBFieldString(starsDataRead, 0)
                cboDepartment.Items.Add(strLine)
            Loop
            starsDataRead.Close()
            ' An empty table gets a 'Default Department' row, both in the database and in the
            ' list. Later loads then find it, and SelectedIndex 0 and the department lookup in
            ' btnUpdate_Click always have an item to use.
            If cboDepartment.Items.Count = 0 Then       ' need a default staff department - this create a default record in the db
                Dim cmdCreateRecord As New OleDbCommand("INSERT INTO tblDepartment ([strDepartmentName]) VALUES ('Default Department')", OleDbConnection1)
                cmdCreateRecord.ExecuteNonQuery()
                cboDepartment.Items.Add("Default Department")
            End If
            OleDbConnection1.Close()
        Catch ex As Exception
            OleDbConnection1.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E40002).<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads one tblStaff row into the controls, using a positional parameter for the ID. Fields
    ''' are read by ordinal from SELECT *, so reordering the tblStaff columns would put the wrong
    ''' values into the controls. An ID that is not found gives E40005.
    ''' </summary>
    Private Sub msLoadForm(ByVal strID As String)
        Dim starsDataRead As OleDbDataReader
        Try
            OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            OleDbConnection1.Open()
            Dim cmdLoadData As New OleDbCommand("SELECT * FROM tblStaff WHERE [Staff ID] = ?", OleDbConnection1)
            cmdLoadData.Parameters.Add(New OleDbParameter("@StaffID", strID))
            starsDataRead = cmdLoadData.ExecuteReader
            ' Only the first matching row is used.
            If starsDataRead.Read() Then
                txtStaffID.Text = getDBFieldString(starsDataRead, 0)
                txtFirstName.Text = getDBFieldString(starsDataRead, 5)
                txtLastName.Text = getDBFieldString(starsDataRead, 4)
                ' used to validate for login use
                Session("staffeditid") = Trim(txtFirstName.Text) & " " & Trim(txtLastName.Text)
                txtPhone.Text = getDBFieldString(starsDataRead, 14)
                ' the stored password stays on the server: it is put in the session, not in the page
                Session("staffpassword" & txtStaffID.Text) = getDBFieldString(starsDataRead, 2)
                ' btnUpdate_Click recognises "unchanged" by comparing against exactly these
                ' sixteen asterisks. Changing the mask here means changing that comparison as
                ' well.
                txtPassword.Text = "****************"
                lblCreated.Text = getDBFieldDate(starsDataRead, 20)
                lblModified.Text = getDBFieldDate(starsDataRead, 21)
                ' Department and title are selected by their text through getCboIndex, so the
                ' stored values must match list items.
                cboDepartment.SelectedIndex = getCboIndex(cboDepartment, getDBFieldString(starsDataRead, 11))
                cboTitle.SelectedIndex = getCboIndex(cboTitle, getDBFieldString(starsDataRead, 3))
                ' Only "1" checks the box; anything else, including an empty field, leaves it
                ' unchecked. "1" and "0" are the values btnUpdate_Click writes as strSecurity.
                If getDBFieldString(starsDataRead, 16) = "1" Then
                    chkPasswordForWeb.Checked = True
                Else
                    chkPasswordForWeb.Checked = False
                End If
                chkSuperRights.Checked = getDBFieldBool(starsDataRead, 17)
                chkModifyOthers.Checked = getDBFieldBool(starsDataRead, 22)
            Else
                Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E40005).<p>")
                ' The reader and connection are closed before the transfer because Server.Transfer
                ' ends the request, and the lines after the If are not reached. The
                ' ThreadAbortException it raises lands in the first Catch.
                starsDataRead.Close()
                OleDbConnection1.Close()
                Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
            End If
            starsDataRead.Close()
            OleDbConnection1.Close()
        Catch ex As System.Threading.ThreadAbortException
            ' Server.Transfer ends the request with this exception: it is no error
        Catch ex As Exception
            ' Any other failure, such as the database not opening or a field not converting,
            ' reports E40004.
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E40004).<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try
    End Sub

    ''' <summary>
    ''' "add" and "changepassword" go back to the main menu. Every other option, "add2" and modify
    ''' included, reopens the staff list through wfrmLoadOther.aspx.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If Session("staffoption") = "add" Or Session("staffoption") = "changepassword" Then
            Call msTransferToMainMenu(Me)
        Else
            ' The same four session values (popup flag, width 610, height 450, form name) are set
            ' before each transfer to wfrmLoadOther.aspx here, in btnUpdate_Click and in
            ' btnConfirmDelete_Click. Keep them in step.
            Session.Add("otherpopup", "true")
            Session.Add("otherxwidth", 610)
            Session.Add("otherxheight", 450)
            Session.Add("otherFormName", "wfrmListStaff.aspx")
            Server.Transfer("wfrmLoadOther.aspx", False)
        End If
    End Sub

    ''' <summary>
    ''' Validates the form, chooses the password, then takes one of two paths. "add" and "add2"
    ''' insert into tblStaff and tblLocation and write default ini settings. Every other option
    ''' updates both tables. Each validation failure shows lblWarn and leaves the page open.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim intCheck As Integer
        Dim strDepartment As String
        Dim strSecurity As String
        ' Hides any warning from an earlier click, so only this click's message can show.
        lblWarn.Visible = False
        If Session("staffoption") = "changepassword" Then
            ' only the password can change here - the rest of the record comes from the database
            Dim strEnteredPassword As String = txtPassword.Text
            ' msLoadForm resets txtPassword to the mask and refreshes the stored password in the
            ' session. The typed text is therefore saved first and put back afterwards.
            Call msLoadForm(Session("username"))
            txtPassword.Text = strEnteredPassword
        End If
        ' The checks trim whitespace, so "   " counts as empty. They run in the order ID, first
        ' name, last name, and only the first failure is reported.
        If Trim(txtStaffID.Text) = "" Then
            lblWarn.Text = "Please enter a Staff ID."
            lblWarn.Visible = True
        Else
            If Trim(txtFirstName.Text) = "" Then
                lblWarn.Text = "You must enter a First Name for this staff member."
                lblWarn.Visible = True
            Else
                If Trim(txtLastName.Text) = "" Then
                    lblWarn.Text = "You must enter a Last Name for this staff member."
                    lblWarn.Visible = True
                Else ' start validation of changing content
                    ' Duplicates are checked only when adding. On modify, the record's own
                    ' tblLocation row already carries its name and ID.
                    If Session("staffoption") = "add" Or Session("staffoption") = "add2" Then
                        intCheck = msCheckLocationRecord()
                        ' When both the name and the ID exist, msCheckLocationRecord returns 2, so
                        ' the Staff ID message is the one shown.
                        If intCheck = 1 Then
                            lblWarn.Text = "That Staff Member (first name, surname) already exists."
                            lblWarn.Visible = True
                            Exit Sub
                        Else
                            If intCheck = 2 Then
                                lblWarn.Text = "That Staff ID already exists."
                                lblWarn.Visible = True
                                Exit Sub
                            End If
                        End If
                    End If

                    ' Leaving "****************" keeps the stored password. Typing " abc " saves
                    ' "abc" because the text is trimmed. After btnClearPassword the box is empty,
                    ' which differs from the mask, so an empty password is chosen.
                    If txtPassword.Text.Trim <> "****************" Then ' user has entered a new password
                        lblPassword.Text = txtPassword.Text.Trim
                    Else ' the password shown masked is kept as stored
                        ' The key joins "staffpassword" and the ID, as msLoadForm sets it. On an
                        ' add no such key exists, and the Nothing it yields becomes empty text.
                        lblPassword.Text = Session("staffpassword" & txtStaffID.Text)
                    End If
                    ' This check comes after the password has been chosen, so a kept stored
                    ' password satisfies it. An empty one is rejected only when web access is
                    ' ticked.
                    If chkPasswordForWeb.Checked = True Then
                        strSecurity = "1"
                        If lblPassword.Text.Trim = "" Then
                            lblWarn.Text = "A password is required for web access."
                            lblWarn.Visible = True
                            Exit Sub
                        End If
                    Else
                        strSecurity = "0"
                    End If
                    Try
                        ' With SelectedIndex -1 this lookup throws, and the request ends in the
                        ' generic E40001 handler below.
                        strDepartment = cboDepartment.Items(cboDepartment.SelectedIndex).ToString
                        OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
                        OleDbConnection1.Open()
                        ' The two inserts run one after the other, on separate connections to
                        ' different databases: tblStaff first, then tblLocation.
                        If Session("staffoption") = "add" Or Session("staffoption") = "add2" Then
                            Dim cmdCreateStaffRecord As New OleDbCommand("INSERT INTO tblStaff ([Staff ID], [Password], [Title], [Surname], [strFirstName], [Phone Number], [Position], " _
                                                  & "[Supervisor Rights], [ModifyOther], [Creation Date], [Last Modification Date], [Employment Type]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", OleDbConnection1)
                            ' OleDb binds ? placeholders by the order parameters are added, not by
                            ' their names. The order of these Add calls must match the column list
                            ' of the INSERT.
                            cmdCreateStaffRecord.Parameters.Add(New OleDbParameter("@StaffID", txtStaffID.Text))
                            cmdCreateStaffRecord.Parameters.Add(New OleDbParameter("@Password", lblPassword.Text))
                            cmdCreateStaffRecord.Parameters.Add(New OleDbParameter("@Title", cboTitle.Items(cboTitle.SelectedIndex).ToString))
                            cmdCreateStaffRecord.Parameters.Add(New OleDbParameter("@Surname", txtLastName.Text))
                            cmdCreateStaffRecord.Parameters.Add(New OleDbParameter("@FirstName", txtFirstName.Text))
                            cmdCreateStaffRecord.Parameters.Add(New OleDbParameter("@PhoneNumber", strDepartment))
                            cmdCreateStaffRecord.Parameters.Add(New OleDbParameter("@Position", txtPhone.Text))
                            ' The check boxes are passed as Boolean values for the two rights
                            ' columns.
                            cmdCreateStaffRecord.Parameters.Add(New OleDbParameter("@SupervisorRights", chkSuperRights.Checked))
                            cmdCreateStaffRecord.Parameters.Add(New OleDbParameter("@ModifyOther", chkModifyOthers.Checked))
                            ' Both dates are stored as text in dd/MM/yyyy form.
                            cmdCreateStaffRecord.Parameters.Add(New OleDbParameter("@CreationDate", Format(Now, "dd/MM/yyyy")))
                            cmdCreateStaffRecord.Parameters.Add(New OleDbParameter("@LastModificationDate", Format(Now, "dd/MM/yyyy")))
                            cmdCreateStaffRecord.Parameters.Add(New OleDbParameter("@EmploymentType", strSecurity))
                            cmdCreateStaffRecord.ExecuteNonQuery()
                            ' The connection is disposed after each statement, and its
                            ' ConnectionString is assigned again before the next Open.
                            OleDbConnection1.Dispose()
                            OleDbConnection1.ConnectionString = gfGetDBConnectionString(ContFN)
                            OleDbConnection1.Open()
                            ' The new tblLocation row is tied to the staff record by strF2 = Staff
                            ' ID. Its name is the trimmed "First Last", its location starts as
                            ' 'Unknown', its comment reads 'New record', and strLastChangeBy holds
                            ' the current time in conDATEFORMAT followed by " by System".
                            Dim cmdCreateRecord As New OleDbCommand("INSERT INTO tblLocation ([strLocation], [strName], [strPhone], [strPhoneExt], [strLastChangeBy], [strComments], [strF2]) VALUES " _
                                    & "('Unknown', ?, ?, ?, ?, 'New record', ?)", OleDbConnection1)
                            cmdCreateRecord.Parameters.Add(New OleDbParameter("@Name", Trim(txtFirstName.Text) & " " & Trim(txtLastName.Text)))
                            cmdCreateRecord.Parameters.Add(New OleDbParameter("@Phone", strDepartment))
                            cmdCreateRecord.Parameters.Add(New OleDbParameter("@PhoneExt", Trim(txtPhone.Text)))
                            cmdCreateRecord.Parameters.Add(New OleDbParameter("@LastChangeBy", Format(Now, conDATEFORMAT) & " by System"))
                            cmdCreateRecord.Parameters.Add(New OleDbParameter("@F2", txtStaffID.Text))
                            cmdCreateRecord.ExecuteNonQuery()
                            OleDbConnection1.Dispose()
                            ' Default user settings are written only after both inserts have
                            ' succeeded.
                            Call msNewStaffIni(txtStaffID.Text)
                            ' Like btnCancel_Click, "add" returns to the main menu and "add2"
                            ' returns to the staff list.
                            If Session("staffoption") = "add" Then
                                Call msTransferToMainMenu(Me)
                            Else
                                Session.Add("otherpopup", "true")
                                Session.Add("otherxwidth", 610)
                                Session.Add("otherxheight", 450)
                                Session.Add("otherFormName", "wfrmListStaff.aspx")
                                Server.Transfer("wfrmLoadOther.aspx", False)
                            End If
                        Else
                            ' The row is matched by Staff ID, which this statement never changes.
                            ' Creation Date is left as it is.
                            Dim cmdUpdateData As New OleDbCommand("UPDATE tblStaff SET [Password]=?" _
                                         & ", [Title]=?" _
                                         & ", [Surname]=?" _
                                         & ", [strFirstName]=?" _
                                         & ", [Phone Number]=?" _
                                         & ", [Position]=?" _
                                         & ", [Supervisor Rights]=?" _
                                         & ", [ModifyOther]=?" _
                                         & ", [Last Modification Date]=?, [Employment Type]=? WHERE [Staff ID]=?", OleDbConnection1)
                            ' Again these are positional: the order of the Add calls must follow
                            ' the SET list, with the Staff ID last for the WHERE clause.
                            cmdUpdateData.Parameters.Add(New OleDbParameter("@Password", lblPassword.Text))
                            cmdUpdateData.Parameters.Add(New OleDbParameter("@Title", cboTitle.Items(cboTitle.SelectedIndex).ToString))
                            cmdUpdateData.Parameters.Add(New OleDbParameter("@Surname", txtLastName.Text))
                            cmdUpdateData.Parameters.Add(New OleDbParameter("@FirstName", txtFirstName.Text))
                            cmdUpdateData.Parameters.Add(New OleDbParameter("@PhoneNumber", strDepartment))
                            cmdUpdateData.Parameters.Add(New OleDbParameter("@Position", txtPhone.Text))
                            cmdUpdateData.Parameters.Add(New OleDbParameter("@SupervisorRights", chkSuperRights.Checked))
                            cmdUpdateData.Parameters.Add(New OleDbParameter("@ModifyOther", chkModifyOthers.Checked))
                            cmdUpdateData.Parameters.Add(New OleDbParameter("@LastModificationDate", Format(Now, "dd/MM/yyyy")))
                            cmdUpdateData.Parameters.Add(New OleDbParameter("@EmploymentType", strSecurity))
                            cmdUpdateData.Parameters.Add(New OleDbParameter("@StaffID", txtStaffID.Text))
                            cmdUpdateData.ExecuteNonQuery()
                            OleDbConnection1.Dispose()

                            OleDbConnection1.ConnectionString = gfGetDBConnectionString(ContFN)
                            OleDbConnection1.Open()
                            ' Updates every tblLocation row whose strF2 equals the ID, keeping the
                            ' name and the two phone fields in line with the staff record. Other
                            ' location fields are untouched.
                            Dim cmdUpdateStaffRecords As New OleDbCommand("UPDATE tblLocation SET [strName]=?, [strPhone]=?, [strPhoneExt]=? WHERE [strF2]=?", OleDbConnection1)
                            cmdUpdateStaffRecords.Parameters.Add(New OleDbParameter("@Name", Trim(txtFirstName.Text) & " " & Trim(txtLastName.Text)))
                            cmdUpdateStaffRecords.Parameters.Add(New OleDbParameter("@Phone", strDepartment))
                            cmdUpdateStaffRecords.Parameters.Add(New OleDbParameter("@PhoneExt", Trim(txtPhone.Text)))
                            cmdUpdateStaffRecords.Parameters.Add(New OleDbParameter("@F2", txtStaffID.Text))
                            cmdUpdateStaffRecords.ExecuteNonQuery()
                            OleDbConnection1.Dispose()
                            ' Changing your own password returns to the main menu; modify returns
                            ' to the staff list.
                            If Session("staffoption") = "changepassword" Then
                                Call msTransferToMainMenu(Me)
                            Else
                                Session.Add("otherpopup", "true")
                                Session.Add("otherxwidth", 610)
                                Session.Add("otherxheight", 450)
                                Session.Add("otherFormName", "wfrmListStaff.aspx")
                                Server.Transfer("wfrmLoadOther.aspx", False)
                            End If
                        End If
                    Catch ex As System.Threading.ThreadAbortException
                        ' Server.Transfer ends the request with this exception: it is no error
                    Catch ex As Exception
                        ' Unlike the other handlers, which use wfrmLoadhtmlWarn.aspx, this one
                        ' transfers to wfrmErrorMsg.aspx.
                        Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E40001).<p>")
                        Server.Transfer("wfrmErrorMsg.aspx", False)
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes nothing itself. It only enters confirm mode. Both sides are trimmed, so " bob" and
    ''' "bob" count as the same ID and are blocked.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If Trim(Session("username")) = Trim(txtStaffID.Text) Then
            lblWarn.Text = "You cannot delete your own staff record."
            lblWarn.Visible = True
        Else
            ' Hides Cancel, Delete and Update and shows the confirm pair, so the only choices left
            ' are to confirm or to back out.
            lblWarn.Text = "Please click on the Confirm Deletion button to delete the staff record."
            lblWarn.Visible = True
            btnCancelDelete.Visible = True
            btnConfirmDelete.Visible = True
            btnCancel.Visible = False
            btnDelete.Visible = False
            btnUpdate.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Deletes the tblLocation rows linked through strF2 first, then the tblStaff row, then reopens
    ''' the staff list. Both deletes use the trimmed ID.
    ''' </summary>
    Private Sub btnConfirmDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfirmDelete.Click
        OleDbConnection1.ConnectionString = gfGetDBConnectionString(ContFN)
        OleDbConnection1.Open()
        Dim cmdDeleteData0 As New OleDbCommand("DELETE * FROM tblLocation WHERE strF2=?", OleDbConnection1)
        cmdDeleteData0.Parameters.Add(New OleDbParameter("@F2", Trim(txtStaffID.Text)))
        cmdDeleteData0.ExecuteNonQuery()
        OleDbConnection1.Close()

        OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
        OleDbConnection1.Open()
        Dim cmdDeleteData As New OleDbCommand("DELETE * FROM tblStaff WHERE [Staff ID]=?", OleDbConnection1)
        cmdDeleteData.Parameters.Add(New OleDbParameter("@StaffID", Trim(txtStaffID.Text)))
        cmdDeleteData.ExecuteNonQuery()
        OleDbConnection1.Close()
        Session.Add("otherpopup", "true")
        Session.Add("otherxwidth", 610)
        Session.Add("otherxheight", 450)
        Session.Add("otherFormName", "wfrmListStaff.aspx")
        Server.Transfer("wfrmLoadOther.aspx", False)
    End Sub

    Private Sub btnCancelDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelDelete.Click
        ' Exactly reverses btnDelete_Click: clears the prompt, hides the confirm pair and brings
        ' back the three normal buttons.
        lblWarn.Text = ""
        lblWarn.Visible = False
        btnCancelDelete.Visible = False
        btnConfirmDelete.Visible = False
        btnCancel.Visible = True
        btnDelete.Visible = True
        btnUpdate.Visible = True
    End Sub

    Private Sub btnClearPassword_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClearPassword.Click
        ' Both are emptied. On the next Update the box no longer matches the mask, so an empty
        ' password is chosen, and it is rejected if web access is ticked.
        txtPassword.Text = ""
        lblPassword.Text = ""
    End Sub

    ''' <summary>
    ''' Returns 0 when nothing clashes, 1 when the trimmed "First Last" already exists as a
    ''' tblLocation strName, and 2 when the Staff ID already exists in tblStaff. Both lookups always
    ''' run and the second can overwrite the first. For example, an existing name with a free ID
    ''' gives 1, and a taken ID gives 2 whatever the name. Errors report E20003.
    ''' </summary>
    Private Function msCheckLocationRecord() As Integer
        Dim starsDataRead As OleDbDataReader
        Dim intReply As Integer = 0
        Try
            OleDbConnection1.ConnectionString = gfGetDBConnectionString(ContFN)
            OleDbConnection1.Open()
            Dim cmdGetData As New OleDbCommand("SELECT * FROM tblLocation WHERE strName=?", OleDbConnection1)
            cmdGetData.Parameters.Add(New OleDbParameter("@Name", Trim(txtFirstName.Text) & " " & Trim(txtLastName.Text)))
            starsDataRead = cmdGetData.ExecuteReader()
            ' The Then branch is empty on purpose: only a found row changes the result.
            If Not starsDataRead.Read() Then
            Else
                intReply = 1
            End If
            starsDataRead.Close()
            OleDbConnection1.Close()

            OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            OleDbConnection1.Open()
            Dim cmdGetStaff As New OleDbCommand("SELECT * FROM tblStaff WHERE [Staff ID]=?", OleDbConnection1)
            cmdGetStaff.Parameters.Add(New OleDbParameter("@StaffID", Trim(txtStaffID.Text)))
            starsDataRead = cmdGetStaff.ExecuteReader()
            If Not starsDataRead.Read() Then
            Else
                intReply = 2
            End If
            starsDataRead.Close()
            OleDbConnection1.Close()
        Catch ex As Exception
            OleDbConnection1.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E20003)<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try
        ' This returns 0 only when neither lookup found a row.
        Return intReply
    End Function

    ''' <summary>
    ''' Writes default per-user settings through gIniWrite into the section "User Settings - " plus
    ''' the staff ID. The section string is rebuilt before each write but never changes value. Only
    ''' the keys and values differ, and none of them depend on form input.
    ''' </summary>
    Sub msNewStaffIni(ByVal strCurrentOpId As String)
        Dim intCount As Integer = 0
        Dim strSection As String
        Dim strKeyValue As String
        Dim strSetting As String
        ' create comment records for new user
        Do While intCount < 20
            ' The loop runs for 0 through 19, creating twenty empty keys, Comment0 to Comment19.
            strSection = "User Settings - " & strCurrentOpId
            strKeyValue = "Comment" & CStr(intCount)
            strSetting = ""
            gIniWrite(strSection, strKeyValue, strSetting)
            intCount = intCount + 1
        Loop
        ' add extra default data
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "LastOn"
        strSetting = ""
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        ' The seven column widths are written as the literal strings given.
        strKeyValue = "Column1Width"
        strSetting = "2234"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "Column2Width"
        strSetting = "2295"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "Column3Width"
        strSetting = "1545"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "Column4Width"
        strSetting = "1545"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "Column5Width"
        strSetting = "1620"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "Column6Width"
        strSetting = "4575"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "Column7Width"
        strSetting = "4845"
        gIniWrite(strSection, strKeyValue, strSetting)
        intCount = 1
        ' Counts 1 through 6 inclusive, creating OtherDepartments1 to OtherDepartments6, unlike
        ' the zero-based comment keys.
        Do While intCount <= 6
            strSection = "User Settings - " & strCurrentOpId
            strKeyValue = "OtherDepartments" & CStr(intCount)
            strSetting = ""
            gIniWrite(strSection, strKeyValue, strSetting)
            intCount = intCount + 1
        Loop
        ' The remaining preferences are fixed literals written one key at a time, ending with the
        ' menu bar setting.
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "PromptOnExit"
        strSetting = "True"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "DefaultExitStatus"
        strSetting = "Out"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "DefaultSortColumn"
        strSetting = "2"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "DefaultTimeDisplay"
        strSetting = "0"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "RefreshRate"
        strSetting = "4"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "MinStartup"
        strSetting = "False"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "GridSize"
        strSetting = "Large"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "DefaultDepartment"
        strSetting = "All Staff"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "ViewPhoneExt"
        strSetting = "Yes"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "TimeZone"
        strSetting = "(GMT +09:30) Adelaide"
        gIniWrite(strSection, strKeyValue, strSetting)
        strSection = "User Settings - " & strCurrentOpId
        strKeyValue = "MenuBar"
        strSetting = "menubar=no"
        gIniWrite(strSection, strKeyValue, strSetting)

    End Sub

End Class
