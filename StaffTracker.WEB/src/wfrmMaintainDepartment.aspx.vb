Option Strict Off
Imports System.Data.OleDB

''' <summary>
''' Adds or edits one tblDepartment row, with the mode taken from Session("departmentoption"). "add"
''' returns to the main menu afterwards, while "add2" and edit mode return to the department list
''' through wfrmLoadOther.aspx.
''' </summary>
Public Class wfrmMaintainDepartment
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OleDbConnection1 = New System.Data.OleDb.OleDbConnection

    End Sub
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection
    Protected WithEvents btnDelete As System.Web.UI.WebControls.Button
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents txtStaffID As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents btnConfirmDelete As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancelDelete As System.Web.UI.WebControls.Button
    Protected WithEvents txtComment As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDepartmentName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblWarn As System.Web.UI.WebControls.Label

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        'Put user code to initialize the page here
        If Session("username") = "" Then
            ' Without a logged-in user name, the page is replaced by the login loader.
            Server.Transfer("wfrmLoadLogin.aspx")
        Else
            If IsPostBack = False Then
                lblWarn.Style.Add("TEXT-ALIGN", "center")
                ' Any value other than "add" or "add2" is treated as edit mode.
                If Session("departmentoption") = "add" Or (Session("departmentoption") = "add2") Then
                    'do nothing
                Else

                    ' In edit mode txtStaffID holds the department id. It is disabled because the
                    ' update, the duplicate check and the delete all read the id from it.
                    txtStaffID.Enabled = False
                    btnUpdate.Text = "Save & Exit"
                    btnUpdate.ToolTip = "Click here to save the record."

                    ' Mid from position 6 drops the first five characters of the option;
                    ' msLoadForm reads the remainder as the id with Val.
                    Call msLoadForm(Mid(Session("departmentoption"), 6))

                End If
            End If

            ' The title is written on every request, postbacks included, because Response.Write
            ' output is not kept between requests.
            If Session("departmentoption") = "add" Or (Session("departmentoption") = "add2") Then
                Response.Write("<TITLE>Staff Tracker.WEB : Add New Department (" & Session("username") & ")</TITLE>")
            Else

                Response.Write("<TITLE>Staff Tracker.WEB : Modify Department (" & Session("username") & ")</TITLE>")

            End If
        End If
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

#End Region

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnCancel.Click


        ' Only "add" returns to the main menu; "add2" and edit mode reopen the department list.
        If Session("departmentoption") = "add" Then
            'send back to mainmenu
            Call msTransferToMainMenu(Me)
        Else
            'send back to maintainmenu
            Session("otherpopup") = "true"
            Session("otherxwidth") = 610
            Session("otherxheight") = 430
            Session("otherFormName") = "wfrmListDepartment.aspx"
            Server.Transfer("wfrmLoadOther.aspx", False)
        End If

    End Sub

    ''' <summary>
    ''' The checks run in order, first for an empty name and then for a duplicate name, and each
    ''' failure stops with a message before anything is saved.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnUpdate.Click

        Dim intFound As Integer
        Dim cmd As OleDbCommand
        Dim cmd2 As OleDbCommand
        Dim ex As OleDbException

        'checks

        lblWarn.Visible = False

        'check if department name empty
        If Trim(txtDepartmentName.Text) = "" Then
            lblWarn.Text = "You must enter a Department Name for this Department."
            lblWarn.Visible = True
            Exit Sub
        End If

        'check if department name already exists
        If (Session("departmentoption") = "add") Or (Session("departmentoption") = "add2") Then
            ' In the add modes the name is checked against every row.
            intFound = msCheckDepartmentRecord(False)
            If intFound = 1 Then        'already exists
                'warning
                lblWarn.Text = "That Department Name already exists."
                lblWarn.Visible = True
                Exit Sub
            End If
        Else
            ' In edit mode the row's own id is excluded, so saving an unchanged name is not a
            ' duplicate: editing id 7 named "Sales" finds no other "Sales".
            intFound = msCheckDepartmentRecord(True)
            If intFound = 1 Then        'already exists (do not count its own source record)
                'warning
                lblWarn.Text = "That Department Name already exists."
                lblWarn.Visible = True
                Exit Sub
            End If
        End If

        'save to database
        Try
            ' msCheckDepartmentRecord closed the shared connection before returning, which this
            ' line needs because ConnectionString cannot be set while the connection is open.
            OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)

            OleDbConnection1.Open()

            If (Session("departmentoption") = "add") Or (Session("departmentoption") = "add2") Then

                'prepare sql statement
                cmd = New OleDbCommand( _
                "INSERT INTO tblDepartment ([strDepartmentName], [strComment])" & _
                " VALUES (?, ?)", OleDbConnection1)
                ' The name is stored trimmed, matching the trimmed value the duplicate check
                ' searched for; the comment is stored as typed.
                cmd.Parameters.Add(New OleDbParameter("@strDepartmentName", Trim(txtDepartmentName.Text)))
                cmd.Parameters.Add(New OleDbParameter("@strComment", txtComment.Text))
                cmd.ExecuteNonQuery()
                OleDbConnection1.Dispose()

                If Session("departmentoption") = "add" Then
                    'send back to mainmenu
                    Call msTransferToMainMenu(Me)
                Else
                    'send back to maintainmenu
                    Session("otherpopup") = "true"
                    Session("otherxwidth") = 610
                    Session("otherxheight") = 430
                    Session("otherFormName") = "wfrmListDepartment.aspx"
                    Server.Transfer("wfrmLoadOther.aspx", False)
                End If
            Else
                'update record with new values
                cmd2 = New OleDbCommand( _
                "UPDATE tblDepartment SET [strDepartmentName]=?, [strComment]=?" & _
                " WHERE [id] = " & Val(txtStaffID.Text), OleDbConnection1)
                cmd2.Parameters.Add(New OleDbParameter("@strDepartmentName", Trim(txtDepartmentName.Text)))
                cmd2.Parameters.Add(New OleDbParameter("@strComment", txtComment.Text))
                cmd2.ExecuteNonQuery()
                OleDbConnection1.Dispose()
                'send back to maintainmenu
                Session("otherpopup") = "true"
                Session("otherxwidth") = 610
                Session("otherxheight") = 430
                Session("otherFormName") = "wfrmListDepartment.aspx"
                Server.Transfer("wfrmLoadOther.aspx", False)
            End If

        Catch ex
            ' ex is declared as OleDbException, so only database errors are caught here; the
            ' ThreadAbortException raised by Server.Transfer is not.
            OleDbConnection1.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E80001)<p>")
            Server.Transfer("wfrmErrorMsg.aspx", False)
        End Try

    End Sub

    ''' <summary>
    ''' Fills the form from the row with the given id, reading the columns of SELECT * by position:
    ''' 0 is the id, 1 the name and 2 the comment.
    ''' </summary>
    Private Sub msLoadForm(ByVal strID As String)

        Dim cmd As OleDbCommand
        Dim ex As OleDbException

        Dim setClient As OleDbDataReader

        Try

            OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            OleDbConnection1.Open()

            cmd = New OleDbCommand("SELECT * FROM tblDepartment WHERE [id] = " & Val(strID), OleDbConnection1)
            setClient = cmd.ExecuteReader()

            If setClient.Read() Then
                ' GetInt32 requires the first column to hold a 32-bit integer.
                txtStaffID.Text = (setClient.GetInt32(0)).ToString
                txtDepartmentName.Text = getDBFieldString(setClient, 1)
                txtComment.Text = getDBFieldString(setClient, 2)
            Else
                'something wrong - no record found
                setClient.Close()
                OleDbConnection1.Close()
                Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E80005)<p>")
                ' Server.Transfer ends the current request, so the lines after this do not run
                ' when no row is found.
                Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
            End If

            setClient.Close()

            cmd = New OleDbCommand("SELECT COUNT(id) FROM tblDepartment", OleDbConnection1)
            setClient = cmd.ExecuteReader()
            If setClient.Read() Then
                ' btnDelete is enabled only when more than one department exists, so the last
                ' remaining department cannot be deleted from this page.
                If setClient.GetInt32(0) > 1 Then
                    btnDelete.Enabled = True
                End If
            End If

            setClient.Close()
            OleDbConnection1.Close()

        Catch ex
            OleDbConnection1.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E80004)<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns 1 when a row already has the trimmed name and 0 otherwise; in edit mode the row
    ''' whose id is in txtStaffID is left out.
    ''' </summary>
    Private Function msCheckDepartmentRecord(ByVal bolDoingEdit As Boolean) As Integer

        'lookup table to see if already exists a record

        Dim cmd As OleDbCommand
        Dim ex As OleDbException
        Dim setClient As OleDbDataReader

        Dim mintFound As Integer

        mintFound = 0
        Try
            OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            OleDbConnection1.Open()

            If bolDoingEdit = False Then
                cmd = New OleDbCommand("SELECT * FROM tblDepartment WHERE [strDepartmentName]=?", OleDbConnection1)
            Else
                'do not include its own record
                cmd = New OleDbCommand("SELECT * FROM tblDepartment WHERE [strDepartmentName]=?" & _
                " and [id] <> " & Val(txtStaffID.Text), OleDbConnection1)
            End If
            cmd.Parameters.Add(New OleDbParameter("@strDepartmentName", Trim(txtDepartmentName.Text)))

            setClient = cmd.ExecuteReader()
            If Not setClient.Read Then
                'no record found
            Else
                mintFound = 1
            End If

            setClient.Close()
            OleDbConnection1.Close()
        Catch ex
            OleDbConnection1.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E20003)<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try
        Return (mintFound)
    End Function

    ''' <summary>
    ''' This is the first step of a two-step delete: nothing is removed here, and the confirm and
    ''' cancel buttons take the place of the normal ones.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnDelete.Click

        lblWarn.Text = "Please click on the CONFIRM DELETION button below to permanently delete the record." & _
        " You can also CANCEL this action."
        lblWarn.Visible = True

        btnCancelDelete.Visible = True
        btnConfirmDelete.Visible = True
        btnCancel.Visible = False
        btnDelete.Visible = False
        btnUpdate.Visible = False

    End Sub

    Private Sub btnConfirmDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnConfirmDelete.Click

        Dim cmd As OleDbCommand
        ' Closing first makes sure the connection is closed before ConnectionString is set.
        OleDbConnection1.Close()
        OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
        OleDbConnection1.Open()

        ' There is no Catch, so a database error leaves this handler without reaching the transfer
        ' below.
        Try
            cmd = New OleDbCommand("DELETE * FROM tblDepartment WHERE [id] = " & Val(Trim(txtStaffID.Text)), OleDbConnection1)
            cmd.ExecuteNonQuery()
        Finally
            OleDbConnection1.Close()
        End Try

        Session("otherpopup") = "true"
        Session("otherxwidth") = 610
        Session("otherxheight") = 430
        Session("otherFormName") = "wfrmListDepartment.aspx"
        Server.Transfer("wfrmLoadOther.aspx", False)

    End Sub

    ''' <summary>
    ''' Restores the buttons and the message to their state before btnDelete_Click.
    ''' </summary>
    Private Sub btnCancelDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnCancelDelete.Click
        lblWarn.Text = ""
        lblWarn.Visible = False

        btnCancelDelete.Visible = False
        btnConfirmDelete.Visible = False
        btnCancel.Visible = True
        btnDelete.Visible = True
        btnUpdate.Visible = True
    End Sub

End Class
