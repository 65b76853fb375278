' Lets the user add or remove one of up to six extra department tabs, or choose a department to
' view, depending on Session("taboption"). The six tabs are kept per user in the settings section
' "User Settings - <username>" under keys OtherDepartments1 to OtherDepartments6. On the first
' request Page_Init copies them into ViewState and fills cboDepartment for the mode.
' msFillcboDepartment loads every department name from tblDepartment into cboData, which is used
' as the source list. btnUpdate_Click reads the six keys again, then writes the add or the
' removal, or passes the chosen department in session, before going back to the main menu.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Public Class wfrmOrderRemoveDepartment
    Inherits System.Web.UI.Page

    Protected WithEvents Label2 As System.Web.UI.WebControls.Label

#Region " Windows Form Designer generated code "

    'This call is required by the ASP.NET Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OleDbConnection1 = New System.Data.OleDb.OleDbConnection()
    End Sub
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents lblInfo As System.Web.UI.WebControls.Label
    Protected WithEvents lblWarn As System.Web.UI.WebControls.Label
    Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection
    Protected WithEvents cboData As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cboDepartment As System.Web.UI.WebControls.DropDownList


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        ' The setup runs in Page_Init and only on the first request, so the dropdown items are
        ' built before view state is restored on postbacks.
        If Session("username") = "" Then Server.Transfer("wfrmLoadLogin.aspx") : Return
        If IsPostBack = False Then
            lblWarn.Style.Add("TEXT-ALIGN", "center")
            lblInfo.Style.Add("TEXT-ALIGN", "center")

            Dim intCount As Integer = 0

            'Get Department details
            For intCounter As Integer = 1 To 6
                ' The setting's value is taken through the ViewState entry passed as the third
                ' argument; when gIniRead returns 0 the slot is stored as "", and later code
                ' treats "" as an unused slot. intCount counts the used slots, so four filled keys
                ' give 4.
                If gIniRead("User Settings - " & Session("username"), "OtherDepartments" & intCounter, ViewState("gbolStaffTracker_OtherDepartments(" & intCounter & ")")) = 0 Then _
                    ViewState.Add("gbolStaffTracker_OtherDepartments(" & intCounter & ")", "")
                If ViewState("gbolStaffTracker_OtherDepartments(" & intCounter & ")") <> "" Then intCount += 1
            Next
            ' The default department is read into ViewState here; its return value is not checked.
            gIniRead("User Settings - " & Session("username"), "DefaultDepartment", ViewState("gbolStaffTracker_DefaultDepartment"))

            If Session("taboption") = "add" Then

                ' "All Staff" is offered first unless it is already the user's default department.
                If ViewState("gbolStaffTracker_DefaultDepartment") <> "All Staff" Then cboDepartment.Items.Add("All Staff")
                'Get full list of departments
                msFillcboDepartment()

                lblInfo.Text = "Please select the Department you want to add to the tab list."
                btnUpdate.Text = "Add"
                btnUpdate.ToolTip = "Click here to add a Department to the tab list."

                'don't allow adding of more than 6
                If intCount >= 6 Then
                    btnUpdate.Enabled = False
                    lblWarn.Text = "You can only add up to 6 Department tabs."
                    lblWarn.Visible = True
                End If

                'Get list of departments NOT already selected
                Response.Write("<TITLE>Staff Tracker.WEB : Order Department Tabs (" & Session("username") & ")</TITLE>")
                ' Only departments not already in one of the six slots are offered. If slot 2
                ' holds "Finance", "Finance" is skipped.
                For intCounter As Integer = 0 To cboData.Items.Count - 1
                    Dim bolMatch As Boolean = False
                    For intCounter2 As Integer = 1 To 6
                        If cboData.Items(intCounter).Text = ViewState("gbolStaffTracker_OtherDepartments(" & intCounter2 & ")") Then bolMatch = True : Exit For
                    Next
                    If bolMatch = False Then cboDepartment.Items.Add(cboData.Items(intCounter).Text)
                Next

                ' No candidates left means the button and the dropdown are both disabled.
                If cboDepartment.Items.Count = 0 Then
                    btnUpdate.Enabled = False
                    cboDepartment.Enabled = False
                    lblWarn.Text = "There are no more Departments to add."
                    lblWarn.Visible = True
                End If

            ElseIf Session("taboption") = "remove" Then

                lblInfo.Text = "Please select the Department you want to remove from the tab list."
                btnUpdate.Text = "Remove"
                btnUpdate.ToolTip = "Click here to remove a Department from the tab list."

                'Get list of departments selected
                Response.Write("<TITLE>Staff Tracker.WEB : Remove Department Tabs (" & Session("username") & ")</TITLE>")
                ' Remove mode lists only the used slots, in slot order.
                For intCounter As Integer = 1 To 6
                    If ViewState("gbolStaffTracker_OtherDepartments(" & intCounter & ")") <> "" Then _
                        cboDepartment.Items.Add(ViewState("gbolStaffTracker_OtherDepartments(" & intCounter & ")"))
                Next

                If cboDepartment.Items.Count = 0 Then
                    btnUpdate.Enabled = False
                    cboDepartment.Enabled = False
                    lblWarn.Text = "There are no more Departments to remove."
                    lblWarn.Visible = True
                End If

            Else
                ' Any other taboption value, including none, gives view mode, which lists every
                ' department.
                lblInfo.Text = "Please select the Department you want to view."
                btnUpdate.Text = "View"
                btnUpdate.ToolTip = "Click here to view the Staff status' for the selected Department."

                Response.Write("<TITLE>Staff Tracker.WEB : View Department (" & Session("username") & ")</TITLE>")

                'Get full list of departments
                msFillcboDepartment()

                'Get list of all departments
                For intCounter As Integer = 0 To cboData.Items.Count - 1
                    cboDepartment.Items.Add(cboData.Items(intCounter).Text)
                Next

            End If
            End If
	End Sub
#End Region

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    ''' <summary>
    ''' Each row's first column goes into cboData. On an OleDbException the connection is closed, a
    ''' warning text is put in Session("txtWarn") and the request moves to the warning page.
    ''' </summary>
    Private Sub msFillcboDepartment()
        Try
            OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            OleDbConnection1.Open()

            Dim OleDbCommand1 As New OleDbCommand("SELECT [strDepartmentName] FROM tblDepartment", OleDbConnection1)
            Dim OleDbDataReader1 As OleDbDataReader = OleDbCommand1.ExecuteReader

            Do While OleDbDataReader1.Read
                cboData.Items.Add(getDBFieldString(OleDbDataReader1, 0))
            Loop
            OleDbDataReader1.Close()
            OleDbConnection1.Close()

        Catch E1 As OleDbException
            OleDbConnection1.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E90002).<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False) : Exit Sub

        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        msTransferToMainMenu(Me) : Exit Sub
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        gfImpersonate(False, "", "", "") 'Unimpersonate

        Dim CatItem As ListItem = Nothing

        ' The slots are read from the settings again at click time, so the change is based on the
        ' file's current values and not on those saved when the page was first shown.
        For intCounter As Integer = 1 To 6
            If gIniRead("User Settings - " & Session("username"), "OtherDepartments" & intCounter, ViewState("gbolStaffTracker_OtherDepartments(" & intCounter & ")")) = 0 Then _
                ViewState("gbolStaffTracker_OtherDepartments(" & intCounter & ")") = ""
        Next

        If Session("taboption") = "add" Then

            ' Add writes the selected department into the first empty slot. With slots 1 to 3 used
            ' it goes into OtherDepartments4; with none empty nothing is written.
            For intCounter As Integer = 1 To 6
                If ViewState("gbolStaffTracker_OtherDepartments(" & intCounter & ")") = "" Then
                    CatItem = cboDepartment.SelectedItem
                    gIniWrite("User Settings - " & Session("username"), "OtherDepartments" & intCounter, CatItem.Text)
                    Exit For
                End If
            Next

        ElseIf Session("taboption") = "remove" Then

            ' Remove blanks only the first slot matching the selected text, which can leave a gap
            ' that the next add fills first.
            For intCounter As Integer = 1 To 6
                If ViewState("gbolStaffTracker_OtherDepartments(" & intCounter & ")") = cboDepartment.SelectedItem.Text Then
                    gIniWrite("User Settings - " & Session("username"), "OtherDepartments" & intCounter, "")
                    Exit For
                End If
            Next

        Else
            ' View mode changes no settings and hands the chosen department to the next page
            ' through Session("tabforceview").
            Session("tabforceview") = cboDepartment.SelectedItem.Text
        End If

        ' Every mode ends by going back to the main menu.
        msTransferToMainMenu(Me) : Exit Sub
    End Sub
End Class
