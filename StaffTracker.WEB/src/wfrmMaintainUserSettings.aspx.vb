' Lets a logged-in user view and change their Staff Tracker settings, which are kept in a per-user
' section of an .ini file. On the first request Page_Init reads every setting into ViewState
' through msReadSettings. msLoadPage then fills the department list from the database and selects
' each control from those ViewState values. On the Update postback msWriteSettings copies the
' controls back into ViewState and writes all eleven keys to the same section before going to the
' main menu. ViewState carries the settings between the read, the display and the write.
Imports System.Web.UI.WebControls

Public Class wfrmUserSettings
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OleDbConnection1 = New System.Data.OleDb.OleDbConnection()
    End Sub
    ''' <summary>
    ''' On a postback only the login check and the title run here, so the controls keep the values
    ''' the user posted while ViewState keeps the ones read on first display.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        'If session data is not found, transfer to loadlogin
        If Session("username") = "" Then
            Server.Transfer("wfrmLoadLogin.aspx")
        Else
            'prepare page on first display
            If Not IsPostBack Then
                cpnl2.Style.Add("LEFT", "16px")
                lblWarn.Style.Add("TEXT-ALIGN", "center")
                Label3.Style.Add("TEXT-ALIGN", "center")
                Label7.Style.Add("TEXT-ALIGN", "center")
                Label8.Style.Add("TEXT-ALIGN", "center")
                Label11.Style.Add("TEXT-ALIGN", "center")

                ' Settings must be read before msLoadPage, which takes every value from ViewState.
                ' The page tracks its ViewState only after Init: tracked now, the values read here
                ' are kept for msWriteSettings on the postback.
                TrackViewState()
                ' The section name is built from the user name, so user "op1" reads from section
                ' "User Settings - op1"; the same name is passed again to msWriteSettings on
                ' Update.
                msReadSettings(CType(Session("username"), String))
                msLoadPage()
            End If

            'insert explorer window title
            Response.Write("<TITLE>" & "Staff Tracker.WEB : User Settings (" & Session("username") & ")</TITLE>")
        End If
    End Sub

#End Region

#Region " Web Form-specific Variable Declarations "
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents lblWarn As System.Web.UI.WebControls.Label
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel2 As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' The Collapsed state of these two panels decides what btnCancel_Click does.
    ''' </summary>
    Protected WithEvents cpnl1 As eWorld.UI.CollapsablePanel
    Protected WithEvents cpnl2 As eWorld.UI.CollapsablePanel
    Protected WithEvents pnlExitSettings As System.Web.UI.WebControls.Panel
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents ddlExitStatus As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents ddlSortColumn As System.Web.UI.WebControls.DropDownList
    Protected WithEvents rblDefaultTime As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents chkPromptBeforeExit As System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlLookFeel As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel3 As System.Web.UI.WebControls.Panel
    Protected WithEvents cboTimeZone As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label10 As System.Web.UI.WebControls.Label
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    Protected WithEvents Label9 As System.Web.UI.WebControls.Label
    Protected WithEvents Panel4 As System.Web.UI.WebControls.Panel
    Protected WithEvents Label11 As System.Web.UI.WebControls.Label
    Protected WithEvents ddlRefreshStatus As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label12 As System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents rblMenuBar As System.Web.UI.WebControls.RadioButtonList
    ''' <summary>
    ''' Created in InitializeComponent; its connection string is set only in msLoadDepartments, just
    ''' before it is opened.
    ''' </summary>
    Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection
    Protected WithEvents cboDepartment As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label13 As System.Web.UI.WebControls.Label
    Protected WithEvents rblMinStartup As System.Web.UI.WebControls.RadioButtonList

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object
#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

    End Sub

    ''' <summary>
    ''' Cancel closes one open panel per click before leaving: with both panels open, the first
    ''' click collapses cpnl1, the second cpnl2 and the third goes to the main menu without saving.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If Not cpnl1.Collapsed Then
            cpnl1.Collapsed = True
        ElseIf Not cpnl2.Collapsed Then
            cpnl2.Collapsed = True
        Else
            msTransferToMainMenu(Me)
        End If
    End Sub

    ''' <summary>
    ''' Settings are saved with no check of the posted values.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        'get values from user, and transfer to main menu
        msWriteSettings(CType(Session("username"), String))
        msTransferToMainMenu(Me)
    End Sub

    ''' <summary>
    ''' Every value is taken from ViewState, so msReadSettings must run first.
    ''' </summary>
    Private Sub msLoadPage()
        'load stored values and display to user
        dim LngCboIndex as long

        ' The department list must be filled before cboDepartment.SelectedValue is set below, or
        ' no stored department could be selected.
        msLoadDepartments()

        ' From here on any failing step, such as a SelectedValue that is not in its list, is
        ' skipped and the next setting is still applied; the control then keeps its markup
        ' default.
        On Error Resume Next

        ' Compared in lower case because msWriteSettings stores "True" or "False"; any other value
        ' leaves the checkbox as the markup sets it.
        If LCase(ViewState("gbolStaffTracker_PromptOnExit")) = "true" Then
            chkPromptBeforeExit.Checked = True
        End If

        ddlExitStatus.SelectedValue = CType(ViewState("gbolStaffTracker_DefaultExitStatus"), string)
        ddlSortColumn.SelectedValue = CType(ViewState("gbolStaffTracker_DefaultSortColumn"), string)
        ' "0" selects the first option; any other value, an empty one included, selects the
        ' second, matching the "0"/"1" that msWriteSettings stores.
        If ViewState("gbolStaffTracker_DefaultTimeDisplay") = "0" Then
            rblDefaultTime.Items(0).Selected = True
        Else
            rblDefaultTime.Items(1).Selected = True
        End If

        ' The stored value is the item's Value, as msWriteSettings saves it; anything not equal to
        ' the first item's value selects the second.
        If ViewState("gbolStaffTracker_MenuBar") = rblMenuBar.Items(0).Value Then
            rblMenuBar.Items(0).Selected = True
        Else
            rblMenuBar.Items(1).Selected = True
        End If

        ' When getCboIndex returns -1, the fallback matches only the first 12 characters, so a
        ' stored zone whose text differs after that prefix still selects an entry.
        LngCboIndex = getCboIndex(cboTimeZone, CType(ViewState("gbolStaffTracker_TimeZone"), string))

        If LngCboIndex = -1 Then
            cboTimeZone.SelectedIndex = mfGetCboIndex(cboTimeZone, CType(ViewState("gbolStaffTracker_TimeZone"), string))
        Else
            cboTimeZone.SelectedIndex = LngCboIndex
        End If

        ' "All Staff" is the first entry added by msLoadDepartments, so that stored value selects
        ' it like any department name.
        cboDepartment.SelectedValue = CType(ViewState("gbolStaffTracker_DefaultDepartment"), string)
        ddlRefreshStatus.SelectedValue = CType(ViewState("gbolStaffTracker_RefreshRate"), string)

        ' Same rule as the menu bar: only an exact match on the first item's Value selects it.
        If ViewState("gbolStaffTracker_MinStartup") = rblMinStartup.Items(0).Value Then
            rblMinStartup.Items(0).Selected = True
        Else
            rblMinStartup.Items(1).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Returns the index of the first item whose text shares its first 12 characters with
    ''' strPattern, or -1 if none does. Example: pattern "(GMT+10:00) A" and item "(GMT+10:00) B"
    ''' both start with "(GMT+10:00) " (12 characters), so that item's index is returned. A pattern
    ''' shorter than 12 characters must equal the whole item text.
    ''' </summary>
    Private Function mfGetCboIndex(ByVal cbo As DropDownList, ByVal strPattern As String) As Integer
        'find the position of the timezone in the combobox list
        Dim lIndex, lPos As Integer

        lPos = -1
        For lIndex = 0 To cbo.Items.Count - 1
            If Left(cbo.Items(lIndex).ToString, 12) = Left(strPattern, 12) Then
                lPos = lIndex
                Exit For
            End If
        Next

        mfGetCboIndex = lPos

    End Function

    ''' <summary>
    ''' Clearing first keeps the list free of repeated entries if this runs more than once.
    ''' </summary>
    Private Sub msLoadDepartments()
        'retrieve department list, and display in combobox

        Try

            cboDepartment.Items.Clear()

            ' Added before the table rows, so "All Staff" is always index 0.
            cboDepartment.Items.Add("All Staff")

            OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            OleDbConnection1.Open()

            Dim OleDbSelectCommand As New OleDb.OleDbCommand("SELECT [strDepartmentName] FROM tblDepartment", OleDbConnection1)
            Dim reader As OleDb.OleDbDataReader

            reader = OleDbSelectCommand.ExecuteReader()

            While reader.Read()
                cboDepartment.Items.Add(getDBFieldString(reader, 0))
            End While

            reader.Close()

            OleDbConnection1.Close()

        Catch ex As Exception
            ' Any failure in opening, querying or reading ends the page: the message is left in
            ' Session under "txtWarn" for the warning page to show.
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E110002).<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the eleven keys of this user's section into ViewState entries; each key name here must
    ''' match the ViewState name used in msLoadPage and msWriteSettings.
    ''' </summary>
    Private Sub msReadSettings(ByVal strCurrentOpId As String)
        'read settings from .ini

        gIniRead("User Settings - " & strCurrentOpId, "PromptOnExit", ViewState("gbolStaffTracker_PromptOnExit"))
        gIniRead("User Settings - " & strCurrentOpId, "DefaultExitStatus", ViewState("gbolStaffTracker_DefaultExitStatus"))
        gIniRead("User Settings - " & strCurrentOpId, "DefaultSortColumn", ViewState("gbolStaffTracker_DefaultSortColumn"))
        gIniRead("User Settings - " & strCurrentOpId, "DefaultTimeDisplay", ViewState("gbolStaffTracker_DefaultTimeDisplay"))
        gIniRead("User Settings - " & strCurrentOpId, "RefreshRate", ViewState("gbolStaffTracker_RefreshRate"))
        gIniRead("User Settings - " & strCurrentOpId, "MinStartup", ViewState("gbolStaffTracker_MinStartup"))
        ' GridSize and ViewPhoneExt have no control on this page; msWriteSettings writes back
        ' whatever ViewState carried from this read.
        gIniRead("User Settings - " & strCurrentOpId, "GridSize", ViewState("gbolStaffTracker_GridSize"))
        gIniRead("User Settings - " & strCurrentOpId, "DefaultDepartment", ViewState("gbolStaffTracker_DefaultDepartment"))
        gIniRead("User Settings - " & strCurrentOpId, "ViewPhoneExt", ViewState("gbolStaffTracker_ViewPhoneExt"))
        gIniRead("User Settings - " & strCurrentOpId, "TimeZone", ViewState("gbolStaffTracker_TimeZone"))
        gIniRead("User Settings - " & strCurrentOpId, "MenuBar", ViewState("gbolStaffTracker_MenuBar"))
    End Sub

    ''' <summary>
    ''' Impersonation is set up before any .ini write. Control values go into ViewState first, so
    ''' the write below takes every key from one place, including the two that have no control.
    ''' </summary>
    Private Sub msWriteSettings(ByVal strCurrentOpId As String)

        'impersonate
        gfImpersonate(False, "", "", "")

        'save current settings
        ViewState("gbolStaffTracker_TimeZone") = cboTimeZone.SelectedValue
        ' Stored as "True"/"False", which msLoadPage matches after lower-casing.
        If chkPromptBeforeExit.Checked Then
            ViewState("gbolStaffTracker_PromptOnExit") = "True"
        Else
            ViewState("gbolStaffTracker_PromptOnExit") = "False"
        End If

        ViewState("gbolStaffTracker_DefaultExitStatus") = ddlExitStatus.SelectedValue
        ' Stored as "0" for the first option and "1" otherwise, matching the test in msLoadPage.
        If rblDefaultTime.Items(0).Selected Then
            ViewState("gbolStaffTracker_DefaultTimeDisplay") = "0"
        Else
            ViewState("gbolStaffTracker_DefaultTimeDisplay") = "1"
        End If

        ' The item's Value is stored rather than its index, so msLoadPage can compare it with
        ' rblMenuBar.Items(0).Value; it is also copied into Session("menubar").
        If rblMenuBar.Items(0).Selected Then
            ViewState("gbolStaffTracker_MenuBar") = rblMenuBar.Items(0).Value
        Else
            ViewState("gbolStaffTracker_MenuBar") = rblMenuBar.Items(1).Value
        End If

        'Set session menubar
        Session("menubar") = ViewState("gbolStaffTracker_MenuBar")

        If rblMinStartup.Items(0).Selected Then
            ViewState("gbolStaffTracker_MinStartup") = rblMinStartup.Items(0).Value
        Else
            ViewState("gbolStaffTracker_MinStartup") = rblMinStartup.Items(1).Value
        End If

        ' The selected value is the department name, or "All Staff" for the first entry.
        ViewState("gbolStaffTracker_DefaultDepartment") = cboDepartment.SelectedValue
        ViewState("gbolStaffTracker_DefaultSortColumn") = ddlSortColumn.SelectedValue
        ViewState("gbolStaffTracker_RefreshRate") = ddlRefreshStatus.SelectedValue

        'write new settings to .ini
        gIniWrite("User Settings - " & strCurrentOpId, "PromptOnExit", ViewState("gbolStaffTracker_PromptOnExit"))
        gIniWrite("User Settings - " & strCurrentOpId, "DefaultExitStatus", ViewState("gbolStaffTracker_DefaultExitStatus"))
        gIniWrite("User Settings - " & strCurrentOpId, "DefaultSortColumn", ViewState("gbolStaffTracker_DefaultSortColumn"))
        gIniWrite("User Settings - " & strCurrentOpId, "DefaultTimeDisplay", ViewState("gbolStaffTracker_DefaultTimeDisplay"))
        gIniWrite("User Settings - " & strCurrentOpId, "RefreshRate", ViewState("gbolStaffTracker_RefreshRate"))
        gIniWrite("User Settings - " & strCurrentOpId, "MinStartup", ViewState("gbolStaffTracker_MinStartup"))
        ' Written back unchanged from the value read on first display, since nothing on this page
        ' edits it.
        gIniWrite("User Settings - " & strCurrentOpId, "GridSize", ViewState("gbolStaffTracker_GridSize"))
        gIniWrite("User Settings - " & strCurrentOpId, "DefaultDepartment", ViewState("gbolStaffTracker_DefaultDepartment"))
        gIniWrite("User Settings - " & strCurrentOpId, "ViewPhoneExt", ViewState("gbolStaffTracker_ViewPhoneExt"))
        gIniWrite("User Settings - " & strCurrentOpId, "TimeZone", ViewState("gbolStaffTracker_TimeZone"))
        gIniWrite("User Settings - " & strCurrentOpId, "MenuBar", ViewState("gbolStaffTracker_MenuBar"))


    End Sub


End Class
