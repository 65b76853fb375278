' Adds, renames or deletes one row of tblOther, an "other status" name, with the mode read from
' Session("statusoption"). "add" and "add2" mean a new record. Any other value is cut from its
' sixth character on into a record id, which is loaded into the form on the first request. Saving
' trims the name, checks it for duplicates, then inserts or updates. Each finishing path sets the
' popup session values (flag, width, height, target form) and transfers to wfrmLoadOther.aspx.
' Database errors store a message in Session "txtWarn" and transfer to a warning page instead.
Option Explicit On
Imports System.Data.OleDb
Public Class wfrmMaintainOtherStatus
    Inherits System.Web.UI.Page
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Shared by every database method on this page. Each one sets the connection string and opens
    ''' it before use, so one object serves both the duplicate check and the save that follows in
    ''' the same request.
    ''' </summary>
    Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection
    Protected WithEvents btnDelete As System.Web.UI.WebControls.Button
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Holds the lngId of the record being edited. It is disabled in edit mode, and its text is the
    ''' key used by the duplicate check, UPDATE and DELETE.
    ''' </summary>
    Protected WithEvents txtStaffID As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents btnConfirmDelete As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancelDelete As System.Web.UI.WebControls.Button
    Protected WithEvents txtStatusName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblWarn As System.Web.UI.WebControls.Label


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OleDbConnection1 = New System.Data.OleDb.OleDbConnection()
    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        'Put user code to initialize the page here
        If Session.Item("username") = "" Then
            ' An empty username means no one is logged in. Server.Transfer ends this page's
            ' processing, so nothing below runs.
            Server.Transfer("wfrmLoadLogin.aspx")
        Else
            ' The record is loaded only on the first request, so values the user typed are not
            ' overwritten when a button posts back.
            If IsPostBack = False Then
                lblWarn.Style.Add("TEXT-ALIGN", "center")
                If Session("statusoption") = "add" Or Session("statusoption") = "add2" Then
                Else
                    txtStaffID.Enabled = False
                    btnUpdate.Text = "Save & Exit"
                    btnUpdate.ToolTip = "Click here to save the record."
                    ' Everything from the sixth character on is treated as the id, so the mode
                    ' text is expected to be a five-character prefix followed by the id.
                    Call msLoadForm(Mid(CStr(Session.Item("statusoption")), 6))
                End If
            End If
            ' The title is written on every request, postbacks included, because Response.Write
            ' output is not kept between requests.
            If Session("statusoption") = "add" Or Session("statusoption") = "add2" Then
                Response.Write("<TITLE>Staff Tracker.WEB : Add New Other Status (" & Session("username") & ")</TITLE>")
            Else
                Response.Write("<TITLE>Staff Tracker.WEB : Modify Other Status (" & Session("username") & ")</TITLE>")
            End If
        End If
    End Sub

#End Region
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Only "add" returns to the system settings form, opened at 710x490 with staffoption
        ' "add". "add2" and edits both go back to the list at 610x430.
        If Session("statusoption") = "add" Then
            Session("otherpopup") = "true"
            Session("otherxwidth") = 710
            Session("otherxheight") = 490
            Session("otherFormName") = "wfrmMaintainSystemSettings.aspx"
            Session("staffoption") = "add"
            Server.Transfer("wfrmLoadOther.aspx", False)
        Else
            Session("otherpopup") = "true"
            Session("otherxwidth") = 610
            Session("otherxheight") = 430
            Session("otherFormName") = "wfrmListOtherStatus.aspx"
            Server.Transfer("wfrmLoadOther.aspx", False)
        End If
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        lblWarn.Visible = False
        ' A name of only spaces counts as empty. The name is trimmed the same way for the check
        ' and for the save.
        If Trim(Me.txtStatusName.Text) = "" Then
            lblWarn.Text = "You must enter a name for this Other Status."
            lblWarn.Visible = True
            Exit Sub
        Else
            Dim intCheckValue As Integer
            If Session("statusoption") = "add" Or Session("statusoption") = "add2" Then
                ' For a new record, any row with the same name is a duplicate.
                intCheckValue = Me.msCheckOtherStatusRecord(False)
                If intCheckValue = 1 Then
                    lblWarn.Text = "That other status name already exists."
                    lblWarn.Visible = True
                    Exit Sub
                End If
            Else
                ' For an edit, the current id is excluded, so saving a record under its own
                ' unchanged name is not reported as a duplicate.
                intCheckValue = Me.msCheckOtherStatusRecord(True)
                If intCheckValue = 1 Then
                    lblWarn.Text = "That other status name already exists."
                    lblWarn.Visible = True
                    Exit Sub
                End If
            End If
            Try
                ' The connection is opened again here because msCheckOtherStatusRecord closed it
                ' before returning.
                OleDbConnection1.ConnectionString = WEB.modMain.gfGetDBConnectionString(WEB.modmain.gstrDatabaseName)
                OleDbConnection1.Open()
                If Session("statusoption") = "add" Or Session("statusoption") = "add2" Then
                    Dim cmdNewRecord As New OleDbCommand("INSERT INTO tblOther ([strOtherName]) VALUES (?)", OleDbConnection1)
                    cmdNewRecord.Parameters.AddWithValue("@strOtherName", Me.txtStatusName.Text.Trim)
                    cmdNewRecord.ExecuteNonQuery()
                    ' The connection is released before Server.Transfer because the transfer does
                    ' not return to this method.
                    Me.OleDbConnection1.Dispose()
                    If Session("statusoption") = "add" Then
                        Session("otherpopup") = "true"
                        Session("otherxwidth") = 710
                        Session("otherxheight") = 490
                        Session("otherFormName") = "wfrmMaintainSystemSettings.aspx"
                        Session("staffoption") = "add"
                        Server.Transfer("wfrmLoadOther.aspx", False)
                    Else
                        Session("otherpopup") = "true"
                        Session("otherxwidth") = 610
                        Session("otherxheight") = 430
                        Session("otherFormName") = "wfrmListOtherStatus.aspx"
                        Server.Transfer("wfrmLoadOther.aspx", False)
                    End If
                Else
                    Dim cmdAmendRecord As New OleDbCommand("UPDATE tblOther SET [strOtherName]=? WHERE [lngId] = ?", OleDbConnection1)
                    cmdAmendRecord.Parameters.AddWithValue("@strOtherName", Me.txtStatusName.Text.Trim)
                    ' OLE DB placeholders are positional, so the parameters must be added in the
                    ' same order as the question marks; their names are ignored. The id is passed
                    ' as text from the textbox.
                    cmdAmendRecord.Parameters.AddWithValue("@lngId", Me.txtStaffID.Text)
                    cmdAmendRecord.ExecuteNonQuery()
                    Me.OleDbConnection1.Dispose()
                    Session("otherpopup") = "true"
                    Session("otherxwidth") = 610
                    Session("otherxheight") = 430
                    Session("otherFormName") = "wfrmListOtherStatus.aspx"
                    Server.Transfer("wfrmLoadOther.aspx", False)
                End If
            Catch axError As System.Data.OleDb.OleDbException
                'Flick out an error message
                OleDbConnection1.Close()
                ' Only OleDbException is caught here. Any other exception, or a failure before the
                ' Try, is not handled by this block.
                Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E130001).<p>")
                Server.Transfer("wfrmErrorMsg.aspx", False)
                Exit Sub
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Fills txtStaffID and txtStatusName from the tblOther row whose lngId equals strID. It
    ''' assumes the id is column 0 and the name is column 1 of SELECT *.
    ''' </summary>
    Private Sub msLoadForm(ByVal strID As String)
        Dim dtrgeneric As OleDbDataReader, cmdGeneric As OleDbCommand
        Try
            OleDbConnection1.ConnectionString = WEB.modMain.gfGetDBConnectionString(WEB.modmain.gstrDatabaseName)
            OleDbConnection1.Open()
            cmdGeneric = New OleDbCommand("SELECT * FROM tblOther WHERE [lngId] = ?", OleDbConnection1)
            cmdGeneric.Parameters.AddWithValue("@lngId", strID)
            dtrgeneric = cmdGeneric.ExecuteReader()
            ' Only the first matching row is read.
            If dtrgeneric.Read() Then
                Me.txtStaffID.Text = dtrgeneric.GetInt32(0).ToString()
                txtStatusName.Text = getDBFieldString(dtrgeneric, 1).Trim
            Else
                'Flick out an error message, as this record doesn't exist
                dtrgeneric.Close()
                OleDbConnection1.Close()
                Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E130005).<p>")
                ' A missing record transfers away, so the lines after this If are not reached for
                ' it.
                Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
            End If
            dtrgeneric.Close()
            ' Delete is switched on only after an existing record has loaded; add mode never calls
            ' this method.
            btnDelete.Enabled = True
            dtrgeneric.Close()
            OleDbConnection1.Close()
        Catch axError As OleDbException
            'Flick out an error message
            OleDbConnection1.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E130004).<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Returns 1 if a row with the trimmed name already exists (for an edit, a row other than the
    ''' current id), otherwise 0. On a database error it transfers to the warning page instead of
    ''' returning.
    ''' </summary>
    Private Function msCheckOtherStatusRecord(ByVal bolDoingEdit As Boolean) As Integer
        Dim dtrgeneric As OleDbDataReader, cmdGeneric As OleDbCommand
        ' Assigning the function name sets the default result, so "not found" falls through as 0.
        msCheckOtherStatusRecord = 0
        Try
            OleDbConnection1.ConnectionString = WEB.modMain.gfGetDBConnectionString(WEB.modmain.gstrDatabaseName)
            OleDbConnection1.Open()
            If bolDoingEdit = False Then
                cmdGeneric = New OleDbCommand("SELECT * FROM tblOther WHERE [strOtherName]=?", OleDbConnection1)
                cmdGeneric.Parameters.AddWithValue("@strOtherName", Trim(Me.txtStatusName.Text))
            Else
                cmdGeneric = New OleDbCommand("SELECT * FROM tblOther WHERE [strOtherName]=? and [lngId] <> ?", OleDbConnection1)
                cmdGeneric.Parameters.AddWithValue("@strOtherName", Trim(Me.txtStatusName.Text))
                cmdGeneric.Parameters.AddWithValue("@lngId", Me.txtStaffID.Text)
            End If
            dtrgeneric = cmdGeneric.ExecuteReader()
            If dtrgeneric.Read() Then
                'OK, this record exists
                msCheckOtherStatusRecord = 1
            Else
                'OK, this record doesn't exist
            End If
            dtrgeneric.Close()
            OleDbConnection1.Close()
        Catch axError As OleDbException
            'Flick out an error message
            OleDbConnection1.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E130003).<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
            Exit Function
        End Try
        ' This returns the value built above: 0, or 1 when the reader found a row.
        Return msCheckOtherStatusRecord
    End Function

    ''' <summary>
    ''' First step of deleting, with no database work. It shows the prompt and swaps Update, Delete
    ''' and Cancel for the confirm and cancel-delete buttons.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        lblWarn.Text = "Please click on the Confirm Deletion button below to permanently delete the record. You can also Cancel this action."
        lblWarn.Visible = True
        btnCancelDelete.Visible = True
        btnConfirmDelete.Visible = True
        btnCancel.Visible = False
        btnDelete.Visible = False
        btnUpdate.Visible = False
    End Sub

    Private Sub btnConfirmDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfirmDelete.Click
        ' The connection is closed first because OleDbConnection does not allow its connection
        ' string to be changed while it is open.
        OleDbConnection1.Close()
        OleDbConnection1.ConnectionString = WEB.modMain.gfGetDBConnectionString(WEB.modmain.gstrDatabaseName)
        OleDbConnection1.Open()
        ' There is no Catch, so the Finally closes the connection but a failing DELETE still
        ' raises its exception and skips the transfer below.
        Try
            Dim cmdAmendRecord As New OleDbCommand("DELETE * FROM tblOther WHERE [lngId] = ?", OleDbConnection1)
            ' The id is trimmed before use, unlike the UPDATE path, which passes the textbox text
            ' as it is.
            cmdAmendRecord.Parameters.AddWithValue("@lngId", Trim(Me.txtStaffID.Text))
            cmdAmendRecord.ExecuteNonQuery()
        Finally
            OleDbConnection1.Close()
        End Try
        Session("otherpopup") = "true"
        Session("otherxwidth") = 610
        Session("otherxheight") = 430
        Session("otherFormName") = "wfrmListOtherStatus.aspx"
        Server.Transfer("wfrmLoadOther.aspx", False)
    End Sub

    ''' <summary>
    ''' Undoes btnDelete_Click. It clears the prompt and restores the normal button set without
    ''' touching the record.
    ''' </summary>
    Private Sub btnCancelDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelDelete.Click
        lblWarn.Text = ""
        lblWarn.Visible = False
        btnCancelDelete.Visible = False
        btnConfirmDelete.Visible = False
        btnCancel.Visible = True
        btnDelete.Visible = True
        btnUpdate.Visible = True
    End Sub
End Class
