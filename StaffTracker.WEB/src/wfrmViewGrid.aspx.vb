Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Public Class wfrmViewGrid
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
        Me.OleDbConnection2 = New System.Data.OleDb.OleDbConnection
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
    Protected WithEvents b1 As System.Web.UI.WebControls.Button
    Protected WithEvents ib1 As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblMyStatus As System.Web.UI.WebControls.Label
    Protected WithEvents OleDbSelectCommand1 As System.Data.OleDb.OleDbCommand
    Protected WithEvents OleDbInsertCommand1 As System.Data.OleDb.OleDbCommand
    Protected WithEvents OleDbUpdateCommand1 As System.Data.OleDb.OleDbCommand
    Protected WithEvents OleDbDeleteCommand1 As System.Data.OleDb.OleDbCommand
    Protected WithEvents OleDbDataAdapter1 As System.Data.OleDb.OleDbDataAdapter
    Protected WithEvents DataSet1 As System.Data.DataSet
    Protected WithEvents OleDbConnection2 As System.Data.OleDb.OleDbConnection
    ''' <summary>
    ''' Despite its name this is a Repeater, and msExecuteQuery binds the tblLocation rows to it on
    ''' every request that passed the licence checks.
    ''' </summary>
    Protected WithEvents DataGrid1 As System.Web.UI.WebControls.Repeater
    ''' <summary>
    ''' Bound in msExecuteQuery to a one-row table built in code, not to database rows.
    ''' </summary>
    Protected WithEvents Picker As System.Web.UI.WebControls.Repeater
    Protected WithEvents lblRego1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblRego2 As System.Web.UI.WebControls.Label
    Protected WithEvents Image1 As System.Web.UI.WebControls.Image
    ''' <summary>
    ''' Its connection string is set anew in msExecuteQuery from the "view" query-string value kept
    ''' in ViewState.
    ''' </summary>
    Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents ImageButton1 As System.Web.UI.WebControls.ImageButton
    Protected WithEvents MenuLink1 As GarsaVia.Web.UI.SmartLinks.MenuLink
    Protected WithEvents lblBlankMenuNag As System.Web.UI.WebControls.Label

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()


        ' On a first request ViewState is still empty here, so the label gets an empty title and a
        ' width of 20 pixels until Page_Load calls msUpdateStatusTitle again after reading the
        ' query string.
        If Not IsPostBack Then
                msUpdateStatusTitle()
        End If
    End Sub

#End Region

    Protected WithEvents Label1 As System.Web.UI.WebControls.Label

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '1. Output !!!
        Response.BufferOutput = True
        ' No caching, so each timed refresh or postback fetches fresh rows rather than a stored
        ' copy.
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        ' WEB_DIR is set on every request because the menu XML path below is built from it.
        WEB_DIR = Request.ServerVariables("APPL_PHYSICAL_PATH")
        ' Set-up runs once per page instance, when a user is logged in to the session but
        ' ViewState holds no username yet; later postbacks carry the username in ViewState and
        ' skip this block.
        If Session("username") <> "" And ViewState("username") = "" Then
            ' The "view" value is reused later as the argument to gfGetDBConnectionString and as
            ' the status label tooltip.
            ViewState("readonlycontfn") = Request.QueryString("view")
            If IsNothing(Request.QueryString("title")) Or Request.QueryString("title") = "" Then
                ViewState("readonlytitle") = "Staff Tracker.WEB"
            Else
                ViewState("readonlytitle") = Request.QueryString("title")
            End If
            ' The session's time-zone offset is copied into ViewState, so mfGetDueBack keeps using
            ' the offset read at first load even if the session value changes.
            ViewState("TIMEZONE_DIF") = Session("TIMEZONE_DIF")
            msReadSettings(CStr(Session("username")))
            '2. Initialize variables
            ViewState("userother") = "" ' No longer used
            ' The user's default department becomes the initial filter, and msExecuteQuery turns
            ' it into a WHERE on strPhone unless it is empty or "All Staff".
            ViewState("userfilter") = ViewState("gbolStaffTracker_DefaultDepartment")
            ' Every column starts in state "a", so the first click on any header sorts it
            ' descending in msHandleSort.
            ViewState("sortName") = "a"
            ViewState("sortStatus") = "a"
            ViewState("sortPhone") = "a"
            ViewState("sortLocation") = "a"
            ViewState("sortDue Back") = "a"
            ViewState("sortComments") = "a"
            ViewState("sortLast Change By") = "a"
            ViewState("username") = Session("username")
        ElseIf ViewState("username") = "" Then
            ' No session user and no ViewState user means the page was opened without a login, so
            ' the browser window is told to close.
            Response.Write("<script language=""javascript"">" & vbNewLine & _
                "<!--" & vbNewLine & _
                "window.close();" & vbNewLine & _
                "//-->" & vbNewLine & _
                "</script>")
            ' Leaving here keeps "validrego" empty, which stops OnPreRender from running the
            ' query.
            Exit Sub
        End If

        'Read INI settings
        ' 1. license
        ' 2. initialize
        If ViewState("validrego") = "" Then
            ' When Main returns False, the gstrErrorMsg it left is passed to the error window
            ' through Session("txtWarn").
            If Not Main() Then
                Session.Add("txtWarn", gstrErrorMsg)
                msExitWithError()
                Exit Sub
            End If
            ImageButton1.ToolTip = "©2001-2004 Sample Software Company"


            'Verify registration
            If Not gfCheckAuthoCode(gintNumUser) Then
                ' The registration check runs only while "validrego" is empty, so it runs once per
                ' page instance rather than on every postback.
                gstrErrorMsg = "Staff Tracker.WEB detected invalid registration details (E160006)."
                Session.Add("txtWarn", gstrErrorMsg)
                msExitWithError()
                Exit Sub
            Else
                ' A valid registration alone is not enough; without the premium flag the page
                ' reports the Premium Option message and stops.
                If Not gbolPremiumOk Then
                    Session.Add("txtWarn", "Sorry, this feature is only available to registered users who have the Premium Option enabled." & _
                                            "<p>If you would like to purchase additional features, please visit the <A HREF='javascript:void(0)' onClick=""fullscreen('www.vendorsite.example')"">Staff Tracker</A> web site." & _
                                            "<p>")
                    msExitWithError()
                    Exit Sub
                End If

                ' Set only after every check has passed, so later postbacks skip Main and the
                ' licence checks, and OnPreRender uses this value to decide whether to query.
                ViewState("validrego") = "True"
                lblRego1.Text = "© 2001-2004 Sample Software Company"
                lblRego2.Text = "Licensed to: " & Cust_Name

                lblRego1.Style.Add("TEXT-ALIGN", "right")
                lblRego2.Style.Add("TEXT-ALIGN", "right")
            End If


            '3. Retrieve from DB
            'Setup the sort as per INI
            Select Case ViewState("gbolStaffTracker_DefaultSortColumn")

                ' INI codes 1 to 7 map to the same display names and fields that msHandleSort
                ' uses; for example, "4" gives currentsort "Location" ordered by strPhone
                ' ascending.
                Case "1"
                    ViewState("currentsort") = "Status"
                    ViewState("sortOrder") = "strLocation ASC"

                Case "2"
                    ViewState("currentsort") = "Name"
                    ViewState("sortOrder") = "strName ASC"

                Case "3"
                    ViewState("currentsort") = "Phone"
                    ViewState("sortOrder") = "strPhoneExt ASC"

                Case "4"
                    ViewState("currentsort") = "Location"
                    ViewState("sortOrder") = "strPhone ASC"

                Case "5"
                    ViewState("currentsort") = "Due Back"
                    ViewState("sortOrder") = "strDueBack ASC"

                Case "6"
                    ViewState("currentsort") = "Comments"
                    ViewState("sortOrder") = "strComments ASC"
                Case "7"
                    ViewState("currentsort") = "Last Change By"
                    ViewState("sortOrder") = "strLastChangeBy ASC"
                ' An empty or unrecognised DefaultSortColumn falls back to Name ascending.
                Case Else ' Default
                    ViewState("currentsort") = "Name"
                    ViewState("sortOrder") = "strName ASC"

            End Select
        End If

        ' Point the MenuLink at its menu definition
        MenuLink1.XmlDataSource = WEB_DIR & "/menuDataViewOnly.xml"
        ' This call is necessary to force the object instantiate the control hierarchy
        MenuLink1.DataBind()

        ' Retrieve the default page title and add display name to it
        Response.Write("<TITLE>" & HttpUtility.HtmlEncode(CStr(ViewState("readonlytitle"))) & " : (" & HttpUtility.HtmlEncode(CStr(ViewState("username"))) & ")</TITLE>")
        ' Submit the page after updating the title asap
        Response.Write("<script language=""javascript"">" & vbNewLine & _
                "<!--" & vbNewLine & _
                "window.setInterval(""myfunc()"", " & ViewState("gbolStaffTracker_RefreshRateFull") & ");" & vbNewLine & _
                "//-->" & vbNewLine & _
                "</script>")
        ' Flushing sends the title and timer script before the rest of the page is rendered.
        Response.Flush()
        msUpdateStatusTitle()

    End Sub

    ''' <summary>
    ''' PreRender runs after postback events such as msPickerClick and msSort, so a filter or sort
    ''' chosen in this request already affects this request's query.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        ' A page that Page_Load left with an error (no passed check) shows no rows, and its error
        ' stays the one the error page shows.
        If ViewState("validrego") <> "" Then msExecuteQuery()
    End Sub
    ' // Query the database and build the listview
    Private Sub msExecuteQuery()
        ' ##########################
        Try
            ' The connection string depends on the "view" value saved at first load, so every
            ' postback reads the same data source.
            OleDbConnection1.ConnectionString = gfGetDBConnectionString(CStr(ViewState("readonlycontfn")))
            OleDbConnection1.Open()

            ' Build the SQL statement based on the criteria (since it is dynamic)
            OleDbDataAdapter1.SelectCommand.Connection = OleDbConnection1
            ' The text is rebuilt from scratch each time, so the filter and ORDER BY clauses are
            ' never appended twice.
            OleDbDataAdapter1.SelectCommand.CommandText = "SELECT strLocation, strName, strPhoneExt, strPhone, strDueBack, strComments, strLastChangeBy, strF1 FROM tblLocation"
            If ViewState("userfilter") <> "" And ViewState("userfilter") <> "All Staff" Then
                ' OleDb uses positional "?" placeholders, so the parameter added next is bound to
                ' this marker by position, not by its name.
                OleDbDataAdapter1.SelectCommand.CommandText = OleDbDataAdapter1.SelectCommand.CommandText & " WHERE strPhone=?"
                OleDbDataAdapter1.SelectCommand.Parameters.Add("strPhone", OleDbType.VarWChar).Value = CStr(ViewState("userfilter"))
            End If
            ' sortOrder always comes from the fixed field lists in Page_Load or msHandleSort, for
            ' example "strName DESC" or "strLocation ASC, strName ASC".
            OleDbDataAdapter1.SelectCommand.CommandText = OleDbDataAdapter1.SelectCommand.CommandText & " ORDER BY " & ViewState("sortOrder")
            DataSet1.Clear()
            ' Fill creates a default-named table in DataSet1, and the Repeater bound to the
            ' DataSet reads that table.
            OleDbDataAdapter1.Fill(DataSet1)
            DataGrid1.DataSource = DataSet1
            DataGrid1.DataBind()

            ' LOAD PICKER
            Dim dcaParams(2) As Object
            ' The three column names are the ones the picker template must refer to.
            Dim dcaPickerTableLiv As DataTable = msMakeTable("thing0", "thing1", "thing2")
            Dim dspLiv As DataSet = New DataSet("aNewDataSet")
            dcaPickerTableLiv.BeginLoadData()
            ' Load the first column with names
            dcaParams(0) = "True"
            dcaParams(1) = "Refresh"
            dcaParams(2) = "All Staff"
            ' Only one row is loaded, with "All Staff" in its third column; that string is the
            ' case msPickerClick turns into an empty filter.
            dcaPickerTableLiv.LoadDataRow(dcaParams, True)
            dcaPickerTableLiv.EndLoadData()

            dspLiv.Tables.Add(dcaPickerTableLiv)

            Picker.DataSource = dspLiv
            Picker.DataBind()

            OleDbConnection1.Close()
            OleDbConnection1.Dispose()
            ' ##########################
        Catch oleexp As OleDbException
            ' Only OleDbException is caught here; any other exception leaves this method uncaught,
            ' and Finally still disposes the connection.
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E160001).<p>")
            msExitWithError()
        Finally
            OleDbConnection1.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Callers put the message in Session("txtWarn") first; this writes script that opens the error
    ''' page in a new window and closes the current one.
    ''' </summary>
    Private Sub msExitWithError()
        Response.Write("<script>window.open('wfrmErrorMsg.aspx', '_blank', '', false);window.close();</script>")
    End Sub

    ''' <summary>
    ''' The table has three string columns and no rows, so the caller fills it with LoadDataRow.
    ''' </summary>
    Private Function msMakeTable(ByVal c1Name As String, ByVal c2Name As String, ByVal c3Name As String) As DataTable
        Dim col As DataColumn
        Dim dcaPickerTableLiv As DataTable = New DataTable()

        col = New DataColumn(c1Name, Type.GetType("System.String"))
        dcaPickerTableLiv.Columns.Add(col)

        col = New DataColumn(c2Name, Type.GetType("System.String"))
        dcaPickerTableLiv.Columns.Add(col)

        col = New DataColumn(c3Name, Type.GetType("System.String"))
        dcaPickerTableLiv.Columns.Add(col)

        Return dcaPickerTableLiv
    End Function

    ''' <summary>
    ''' Also called from Page_Init before the title is known, and again at the end of Page_Load with
    ''' the real title.
    ''' </summary>
    Private Sub msUpdateStatusTitle()
        lblMyStatus.Style.Add("TEXT-ALIGN", "center")
        Dim strTitle As String = CStr(ViewState("readonlytitle"))
        lblMyStatus.Text = HttpUtility.HtmlEncode(strTitle)
        lblMyStatus.ToolTip = CStr(ViewState("readonlycontfn"))
        ' The width is estimated at 7 pixels per character plus 20; the default title "Staff
        ' Tracker.WEB" has 17 characters and gives 139 pixels.
        lblMyStatus.Width = Unit.Pixel((Len(strTitle) * 7) + 20)
    End Sub

    ' // Picker hyperlink clicked
    Public Sub msPickerClick(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs)
        ' The new filter is stored only in ViewState; the query that uses it runs later in the
        ' same request, in OnPreRender.
        Select Case e.CommandName
            Case "All Staff"
                ViewState("userfilter") = ""
            Case Else ' A location was clicked

                ViewState("userfilter") = e.CommandName
        End Select
    End Sub

    ' // Change the sort because the column was clicked
    Public Sub msSort(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The header control's Text must match one of the names in msHandleSort, because that text
        ' is used both as the sort-state key and for the field lookup.
        msHandleSort(CStr(sender.Text))
    End Sub
    Public Sub msSort2(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' Image headers pass their AlternateText instead, so it must hold the same column names.
        msHandleSort(CStr(sender.AlternateText))
    End Sub
    Private Sub msHandleSort(ByVal strName As String)
        Dim strField As String
        ' msGetSortImg compares this value with each column name to decide which header shows an
        ' arrow.
        ViewState("currentsort") = strName
        ' A name with no case here leaves strField unset, so sortOrder would hold only a
        ' direction.
        Select Case strName
            Case "Status"
                strField = "strLocation"
            Case "Name"
                strField = "strName"
            Case "Phone"
                strField = "strPhoneExt"
            Case "Location"
                strField = "strPhone"
            Case "Due Back"
                strField = "strDueBack"
            Case "Comments"
                strField = "strComments"
            Case "Last Change By"
                strField = "strLastChangeBy"
        End Select

        ' Each column keeps its own direction under "sort" plus its name; for example, the first
        ' click on "Name" changes sortName from "a" to "d" and sets sortOrder to "strName DESC".
        If ViewState("sort" & strName) = "a" Then
            ViewState("sort" & strName) = "d"
            ViewState("sortOrder") = strField & " DESC"
        Else
            ViewState("sort" & strName) = "a"
            ViewState("sortOrder") = strField & " ASC"
        End If

        ' Sorts on Status or Location add name order as a tie-breaker, giving for example
        ' "strPhone DESC, strName ASC".
        If strName = "Status" Or strName = "Location" Then
            ViewState("sortOrder") = ViewState("sortOrder") & ", strName ASC"
        End If
    End Sub
    ' // Return the sort functionality image based on the state of the sort
    Public Function msGetSortImg(ByVal strName As String) As String
        ' Only the current sort column gets an arrow image; every other column gets SORTNON.
        If strName = ViewState("currentsort") Then
            ' If the current column's state is neither "a" nor "d", no branch assigns a value and
            ' the function returns Nothing.
            If ViewState("sort" & strName) = "a" Then
                msGetSortImg = "Images/SORTASC.bmp"
            ElseIf ViewState("sort" & strName) = "d" Then
                msGetSortImg = "Images/SORTDES.bmp"
            End If
        Else
            msGetSortImg = "Images/SORTNON.bmp"
        End If
    End Function
    ''' <summary>
    ''' Each setting is read from the INI section "User Settings - " plus the operator id, into
    ''' ViewState items that the rest of the page reads.
    ''' </summary>
    Private Sub msReadSettings(ByVal strCurrentOpId As String)
        'Read INI settings

        ' Force impersonation with TrackerAdmin account
        gfImpersonate(False, "", "", "")
        ' ------- MAIN SETTINGS
        ' Default sort column
        gIniRead("User Settings - " & strCurrentOpId, "DefaultSortColumn", ViewState("gbolStaffTracker_DefaultSortColumn"))
        ' Default time display
        gIniRead("User Settings - " & strCurrentOpId, "DefaultTimeDisplay", ViewState("gbolStaffTracker_DefaultTimeDisplay"))
        ' Refresh rate
        gIniRead("User Settings - " & strCurrentOpId, "RefreshRate", ViewState("gbolStaffTracker_RefreshRate"))
        Dim strRefresh As String
        ' The stored code picks a refresh interval in milliseconds: 0 gives 10 seconds, 1 gives
        ' 30, 2 gives 60, 3 gives 300 and 4 gives 600; any other value gives 10 seconds.
        Select Case ViewState("gbolStaffTracker_RefreshRate")
            Case 0
                strRefresh = Str(10000)
            Case 1
                strRefresh = Str(30000)
            Case 2
                strRefresh = Str(60000)
            Case 3
                strRefresh = Str(300000)
            Case 4
                strRefresh = Str(600000)
            Case Else
                strRefresh = Str(10000)
        End Select
        ' Str puts a leading space before positive numbers, for example " 30000", so Trim leaves
        ' "30000" for the setInterval call in Page_Load.
        ViewState("gbolStaffTracker_RefreshRateFull") = Trim(strRefresh)
        ' Startup state (minimised?)
        gIniRead("User Settings - " & strCurrentOpId, "MinStartup", ViewState("gbolStaffTracker_MinStartup"))
        ' Grid size
        gIniRead("User Settings - " & strCurrentOpId, "GridSize", ViewState("gbolStaffTracker_GridSize"))
        ' Default department
        gIniRead("User Settings - " & strCurrentOpId, "DefaultDepartment", ViewState("gbolStaffTracker_DefaultDepartment"))
        ' View phone exts
        gIniRead("User Settings - " & strCurrentOpId, "ViewPhoneExt", ViewState("gbolStaffTracker_ViewPhoneExt"))

    End Sub
    ''' <summary>
    ''' Writes the same window-closing script as the no-login branch of Page_Load.
    ''' </summary>
    Public Sub msExitNow()
        Response.Write("<script language=""javascript"">" & vbNewLine & _
                "<!--" & vbNewLine & _
                "window.close();" & vbNewLine & _
                "//-->" & vbNewLine & _
                "</script>")
    End Sub
    Public Function mfGetLocation(ByVal strLoc As String) As String
        mfGetLocation = gfGetLocation(strLoc)
    End Function
    ''' <summary>
    ''' A DBNull field makes CStr throw; On Error Resume Next then ends the function with its result
    ''' still Nothing instead of failing the binding.
    ''' </summary>
    Public Function mfTrim(ByVal obj As Object) As String
        On Error Resume Next
        mfTrim = Trim(CStr(obj))
    End Function
    ' // Convert time saved in GMT to local time using the TIMEZONE offset
    Public Function mfGetDueBack(ByVal strDueBack As Object) As String
        ' Any parse or conversion error jumps to L0, which returns the empty string set below.
        On Error GoTo L0
        Dim dt As Date
        mfGetDueBack = ""
        If strDueBack = "" Then Exit Function
        ' TimeValue keeps only the time of day, so any date part of the stored value is dropped.
        dt = TimeValue(CStr(strDueBack))
        dt = dt.AddDays(7)
        ' The offset is in minutes; for example, "14:30" with an offset of 600 becomes 00:30.
        dt = dt.AddMinutes(CType(ViewState("TIMEZONE_DIF"), Double))

        ' Display setting "0" gives 12-hour time, for example "12:30 AM"; any other value gives
        ' 24-hour time, "00:30".
        If ViewState("gbolStaffTracker_DefaultTimeDisplay") = "0" Then
            mfGetDueBack = Format(dt, "hh:mm tt")
        Else
            mfGetDueBack = Format(dt, "HH:mm")
        End If
L0:
    End Function
 
    Private Sub MenuLink1_ServerClick(ByVal sender As Object, ByVal e As GarsaVia.Web.UI.SmartLinks.LinkEventArgs) Handles MenuLink1.ServerClick

        ' Only the "fileQuit" target is handled here; any other menu target does nothing in this
        ' handler.
        Select Case e.Link.Target

            Case "fileQuit"
                msExitNow()

        End Select
    End Sub

End Class
