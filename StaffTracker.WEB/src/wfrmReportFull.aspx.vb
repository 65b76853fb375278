''' <summary>
''' Produces a time-in-status report from the audit table for a chosen date range, daily time
''' window, staff member and department. Page_Load sends requests without a session username to the
''' login page and otherwise fills the filter lists through msLoadForm. btnGenerate_Click reads
''' audit rows ordered by department and change stamp, and keeps each user's status, last change
''' stamp and minutes per category in parallel arrays. It prints a department's block each time the
''' department value changes, and then a grand summary. A sentinel department value and two GoTo
''' labels make the loop print the last department only after the reader is exhausted, and mfPad
''' aligns the printed columns with non-breaking spaces.
''' </summary>
Public Class wfrmReportFull
    Inherits System.Web.UI.Page
    Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection
    ''' <summary>
    ''' OleDbConnection1 serves the filter lists and OleDbConnection2 the report query; each gets
    ''' its connection string from gfGetDBConnectionString with a different argument.
    ''' </summary>
    Protected WithEvents OleDbConnection2 As System.Data.OleDb.OleDbConnection
    Protected WithEvents pnlCriteria As System.Web.UI.WebControls.Panel
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents btnGenerate As System.Web.UI.WebControls.Button
    Protected WithEvents tmeTo As eWorld.UI.TimePicker
    Protected WithEvents tmeFrom As eWorld.UI.TimePicker
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents cboDepartment As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents calDateTo As eWorld.UI.CalendarPopup
    Protected WithEvents calDateFrom As eWorld.UI.CalendarPopup
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents cboUser As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents btnClose As System.Web.UI.WebControls.Button
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    Protected WithEvents lblReportTitle2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblReportTitle As System.Web.UI.WebControls.Label
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlReport As System.Web.UI.WebControls.Panel
    Protected WithEvents DataSet11 As System.Data.DataSet

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OleDbConnection1 = New System.Data.OleDb.OleDbConnection()
        Me.OleDbConnection2 = New System.Data.OleDb.OleDbConnection()
    End Sub

    ''' <summary>
    ''' Runs before Page_Load, so both connection objects exist by the time msLoadForm and
    ''' btnGenerate_Click set their connection strings.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    ''' <summary>
    ''' Defaults and list contents are set only on the first GET, so a postback keeps the user's
    ''' choices. The title tag is written on every request, with the username HTML-encoded.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("username") = "" Then
            Server.Transfer("wfrmLoadLogin.aspx")
        Else
            If Not (IsPostBack) Then
                calDateFrom.SelectedDate = Now
                calDateTo.SelectedDate = Now
                ' The default window is 08:00 to 18:00. tmeTo also serves as the end-of-day
                ' cut-off when btnGenerate_Click closes an open status.
                tmeFrom.SelectedTime = CDate("08:00 AM")
                tmeTo.SelectedTime = CDate("06:00 PM")
                Label7.Style.Add("TEXT-ALIGN", "center")
                msLoadForm()
            End If
            Response.Write("<TITLE>Staff Tracker.WEB : Full Status Report (" & Server.HtmlEncode(CStr(Session("username"))) & ")</TITLE>")
        End If
    End Sub

    ''' <summary>
    ''' Both lists are filled over one connection. The fixed "All" item at index 0 is what
    ''' btnGenerate_Click treats as no filter, so it must stay first.
    ''' </summary>
    Private Sub msLoadForm()
        'PURPOSE : Loads combo boxes

        'CLEAR
        cboUser.Items.Clear()
        cboUser.Items.Add("All Staff")
        cboDepartment.Items.Clear()
        cboDepartment.Items.Add("All Departments")

        Try

            'CONNECT TO DATABASE
            OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            OleDbConnection1.Open()

            'SELECT
            Dim oleRdr As System.Data.OleDb.OleDbDataReader
            ' Users are listed as first name, a space and the surname. btnGenerate_Click compares
            ' this exact text against tblAudit.strName, so the two must match for the user filter
            ' to find rows.
            Dim oleCmd As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand( _
            "SELECT [strFirstName], [Surname] FROM tblStaff ORDER BY [strFirstName], [Surname]", OleDbConnection1)
            oleRdr = oleCmd.ExecuteReader

            While oleRdr.Read
                cboUser.Items.Add(getDBFieldString(oleRdr, 0) & " " & getDBFieldString(oleRdr, 1))
            End While
            'CLEAR
            oleRdr.Close()

            'SELECT DEPARTMENTS
            Dim oleCmd2 As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand( _
                    "SELECT [strDepartmentName] FROM tblDepartment ORDER BY [strDepartmentName]", OleDbConnection1)
            oleRdr = oleCmd2.ExecuteReader
            While oleRdr.Read
                cboDepartment.Items.Add(getDBFieldString(oleRdr, 0))
            End While
            'CLEAR
            oleRdr.Close()


            OleDbConnection1.Close()

        Catch e As System.Data.OleDb.OleDbException
            OleDbConnection1.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E170001)<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try

    End Sub


    ''' <summary>
    ''' btnUpdate and btnClose both hand control to msTransferToMainMenu with this page.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        msTransferToMainMenu(Me)
    End Sub

    ''' <summary>
    ''' Builds and prints the whole report in one pass. Rows must arrive grouped by department and,
    ''' within a department, in stamp order, because each status spell is measured from one row's
    ''' stamp to the next row for the same name.
    ''' </summary>
    Private Sub btnGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerate.Click
        Dim strWhereSQL As String = ""
        Dim intCount2 As Integer = 0
        ' The arrays are parallel and indexed by user slot, and intCount2 is the number of slots
        ' in use. A bound of 9999 allows up to 10,000 distinct names. The second index of
        ' lngUserDiff is the category, 0 to 6, matching strOption.
        Dim strUserName(9999) As String
        Dim strStatus(9999) As String
        Dim strChange(9999) As String
        Dim lngUserDiff(9999, 6) As Long
        Dim lngDepartmentDiff(6) As Long
        Dim lngTotalDiff(6) As Long
        Dim strOption(6) As String
        Dim intCount As Integer
        Dim intCount3 As Integer
        Dim lngDiffInMinutes As Long
        ' This sentinel means no department has been seen yet. It differs from an empty department
        ' value, so even an unassigned first group enters the change branch, where the printing
        ' part is skipped on the first pass.
        Dim pstrSeparator As String = Chr(&HFF)
        Dim pstrCurrentDepartment As String = pstrSeparator
        Dim intOption As Integer
        Dim pblnEnd As Boolean = False
        Dim lngTotalMinutes As Integer
        Dim blnCountTime As Boolean
        Dim blnFound As Boolean

        'LOAD OPTIONS
        strOption(0) = "In"
        ' These are the category labels by index. Every status-to-index mapping below uses the
        ' same order.
        strOption(1) = "Out"
        strOption(2) = "Meeting"
        strOption(3) = "Gone for Day"
        strOption(4) = "Do not Disturb"
        strOption(5) = "Logged Out"
        strOption(6) = "Other"

        'HIDE CRITERIA
        pnlCriteria.Visible = False
        pnlReport.Visible = True

        'DISPLAY CHOICES
        lblReportTitle2.Text = Format(calDateFrom.SelectedDate, "Medium Date") & " to " & Format(calDateTo.SelectedDate, "Medium Date") & ", " & Format(tmeFrom.SelectedTime, "HH:mm") & " - " & Format(tmeTo.SelectedTime, "HH:mm")

        ' Index 0 is the "All" item, so any other selection adds the choice to the subtitle and,
        ' later, a filter parameter.
        If cboUser.SelectedIndex <> 0 Then
            lblReportTitle2.Text = lblReportTitle2.Text + ", " & Server.HtmlEncode(cboUser.SelectedValue)
        Else
            lblReportTitle2.Text = lblReportTitle2.Text + ", All Users"
        End If
        If cboDepartment.SelectedIndex <> 0 Then
            lblReportTitle2.Text = lblReportTitle2.Text + ", " & Server.HtmlEncode(cboDepartment.SelectedValue)
        Else
            lblReportTitle2.Text = lblReportTitle2.Text + ", All Departments"
        End If
        Try

            'CONNECT TO DATABASE
            OleDbConnection2.ConnectionString = gfGetDBConnectionString(ContFN)
            ' The query built next reads strLastChangeBy by position: characters 1 to 10 as the
            ' date and 12 to 16 as the time. The time window therefore applies to each day
            ' separately, not as one continuous span from the first date to the last.
            OleDbConnection2.Open()

            'GENERATE SQL
            strWhereSQL = "SELECT tblAudit.strName, tblAudit.strLocation, tblAudit.strLastChangeBy, tblLocation.strPhone " & _
            "FROM tblAudit INNER JOIN tblLocation ON tblAudit.strName = tblLocation.strName " & _
            "WHERE DateValue(Left(tblAudit.strLastChangeBy,10)) >= DateValue('" & Format(calDateFrom.SelectedDate, "dd/MM/yyyy") & "') " & _
            "AND DateValue(Left(tblAudit.strLastChangeBy,10)) <= DateValue('" & Format(calDateTo.SelectedDate, "dd/MM/yyyy") & "') " & _
            "AND TimeValue(Mid(tblAudit.strLastChangeBy,12,5)) >= TimeValue('" & Format(tmeFrom.SelectedTime, "HH:mm") & "') " & _
            "AND TimeValue(Mid(tblAudit.strLastChangeBy,12,5)) <= TimeValue('" & Format(tmeTo.SelectedTime, "HH:mm") & "') "

            ' OleDb ? placeholders are positional, so the user placeholder comes before the
            ' department one, in the same order the parameters are added below.
            If cboUser.SelectedIndex <> 0 Then
                strWhereSQL = strWhereSQL & "AND tblAudit.strName = ? "
            End If

            If cboDepartment.SelectedIndex <> 0 Then
                ' The department filter uses tblLocation.strPhone, the same column that drives the
                ' grouping and the department headings.
                strWhereSQL = strWhereSQL & "AND tblLocation.strPhone = ? "
            End If

            ' Rows are grouped by department for the change logic. The stamp is sorted as text, so
            ' within a department the rows follow the character order of the stamp.
            strWhereSQL = strWhereSQL & "ORDER BY tblLocation.strPhone, tblAudit.strLastChangeBy"

            Dim DBCMD As System.Data.OleDb.OleDbCommand
            Dim DBRS As System.Data.OleDb.OleDbDataReader

            'SELECT
            DBCMD = New System.Data.OleDb.OleDbCommand(strWhereSQL, OleDbConnection2)
            ' Parameters are added in the same order as the ? marks, because OleDb binds them by
            ' position, not by name.
            If cboUser.SelectedIndex <> 0 Then
                DBCMD.Parameters.Add("@strName", System.Data.OleDb.OleDbType.VarWChar).Value = cboUser.SelectedValue
            End If
            If cboDepartment.SelectedIndex <> 0 Then
                DBCMD.Parameters.Add("@strPhone", System.Data.OleDb.OleDbType.VarWChar).Value = cboDepartment.SelectedValue
            End If
            DBRS = DBCMD.ExecuteReader

            ' The report is written straight into the response as raw HTML inside an absolutely
            ' positioned Courier New block, so mfPad's fixed widths line up as columns.
            Response.Write("<HTML><BODY><DIV style='DISPLAY: inline; FONT-SIZE: x-small; Z-INDEX: 106; LEFT: 32px; WIDTH: 1200px; FONT-FAMILY: Courier New; POSITION: absolute; TOP: 120px;' ms_positioning='FlowLayout'>")


            While DBRS.Read

                Dim strNextName As String = getDBFieldString(DBRS, 0)
                Dim strNextStatus As String = getDBFieldString(DBRS, 1)
                Dim strNextLastChangeBy As String = getDBFieldString(DBRS, 2)
                Dim strNewDepartment As String = getDBFieldString(DBRS, 3)

                ' A new department value closes the previous group. Open spells are counted to the
                ' end time, the group's users and summary are printed, and per-user state is reset
                ' before this row is handled.
                If pstrCurrentDepartment <> strNewDepartment Then

                    'UPDATE SUMMARY INFO : CHECK HOW LONG SINCE LAST UPDATE
                    'WRITE TO SCREEN : CHECK IF FIRST TIME
                    'CHANGE DEPARTMENT
                    'SET TO FIRST IN DEPARTMENT
anotherone:
                    ' This is skipped on the first row, when nothing has been collected yet. The
                    ' same code is reached again through GoTo after the reader ends, to print the
                    ' last department.
                    If pstrCurrentDepartment <> pstrSeparator Then

                        ' Each user's current status is counted from its last stamp to tmeTo; a
                        ' stamp at 14:30 with an 18:00 end adds 210 minutes. Gone for Day, Logged
                        ' Out and an empty status add nothing.
                        For intCount = 0 To intCount2 - 1
                            blnCountTime = False
                            Select Case LCase(strStatus(intCount))
                                Case "in"
                                    intOption = 0
                                    blnCountTime = True
                                Case "out"
                                    intOption = 1
                                    blnCountTime = True
                                Case "meeting"
                                    intOption = 2
                                    blnCountTime = True
                                Case "gone for day"
                                    blnCountTime = False
                                Case "do not disturb"
                                    intOption = 4
                                    blnCountTime = True
                                Case "logged out"
                                    blnCountTime = False
                                Case ""
                                    blnCountTime = False
                                Case Else
                                    intOption = 6
                                    blnCountTime = True
                            End Select
                            If blnCountTime = True Then


                                ' TimeValue drops the date part, so only clock times are compared.
                                ' The query's time filter keeps the stamp at or before tmeTo.
                                lngDiffInMinutes = DateDiff(DateInterval.Minute, TimeValue(Left(strChange(intCount), 16)), TimeValue(tmeTo.SelectedTime))

                                lngUserDiff(intCount, intOption) = lngUserDiff(intCount, intOption) + lngDiffInMinutes

                                lngTotalDiff(intOption) = lngTotalDiff(intOption) + lngDiffInMinutes


                            End If
                        Next intCount

                        'INITIALIZE
                        lngDepartmentDiff(0) = 0
                        lngDepartmentDiff(1) = 0
                        lngDepartmentDiff(2) = 0
                        lngDepartmentDiff(3) = 0
                        lngDepartmentDiff(4) = 0
                        lngDepartmentDiff(5) = 0
                        lngDepartmentDiff(6) = 0

                        ' An empty department value is printed as Unassigned.
                        If pstrCurrentDepartment = "" Then
                            'REPORT PRINT HEADER
                            Response.Write("<p><B>Department : Unassigned</B>")
                        Else
                            'REPORT PRINT HEADER
                            Response.Write("<p><B>Department : " & Server.HtmlEncode(pstrCurrentDepartment) & "</B>")
                        End If


                        ' Each user's category minutes go into the department totals even when
                        ' that user prints no lines.
                        For intCount = 0 To intCount2 - 1

                            lngTotalMinutes = lngUserDiff(intCount, 0) + _
                                lngUserDiff(intCount, 1) + _
                                lngUserDiff(intCount, 2) + _
                                lngUserDiff(intCount, 3) + _
                                lngUserDiff(intCount, 4) + _
                                lngUserDiff(intCount, 5) + _
                                lngUserDiff(intCount, 6)

                            'ADD UP DEPARTMENT SUMMARY
                            lngDepartmentDiff(0) = lngDepartmentDiff(0) + lngUserDiff(intCount, 0)
                            lngDepartmentDiff(1) = lngDepartmentDiff(1) + lngUserDiff(intCount, 1)
                            lngDepartmentDiff(2) = lngDepartmentDiff(2) + lngUserDiff(intCount, 2)
                            lngDepartmentDiff(3) = lngDepartmentDiff(3) + lngUserDiff(intCount, 3)
                            lngDepartmentDiff(4) = lngDepartmentDiff(4) + lngUserDiff(intCount, 4)
                            lngDepartmentDiff(5) = lngDepartmentDiff(5) + lngUserDiff(intCount, 5)
                            lngDepartmentDiff(6) = lngDepartmentDiff(6) + lngUserDiff(intCount, 6)

                            'CHECK IF VALID
                            If lngTotalMinutes > 0 Then

                                ' Only users with counted time are printed, which also keeps the
                                ' percentage from dividing by zero. This skips slots kept from
                                ' earlier departments, because the flush zeroes their minutes.
                                intCount3 = 0
                                Do While intCount3 <= 6
                                    ' The name appears on the first line only. Later lines get a
                                    ' blank of equal width so the category column stays aligned.
                                    If intCount3 = 0 Then
                                        'REPORT PRINT USERNAME
                                        Response.Write("</P><P><B>" & mfPad(strUserName(intCount), 29) & "</B>&nbsp;")
                                    Else
                                        'RESTART
                                        Response.Write(mfPad("", 29) & "&nbsp;")
                                    End If
                                    ' Time is shown as hours:minutes. For 135 minutes, Int(2.25)=2
                                    ' and 135 Mod 60=15, giving "2:15", and strWhereSQL is reused
                                    ' as the text buffer. The percentage is the category's share
                                    ' of the user's total, so 135 of 540 prints 25.0.
                                    strWhereSQL = Int(lngUserDiff(intCount, intCount3) / 60) & ":" & Format((lngUserDiff(intCount, intCount3) Mod 60), "00")
                                    'REPORT PRINT CATEGORY : TIME : %

                                    Response.Write(mfPad(strOption(intCount3), 15) & "&nbsp;" & mfPad(strWhereSQL, 13) & "&nbsp;" & Format((lngUserDiff(intCount, intCount3) / lngTotalMinutes) * 100, "##0.0") & "%<BR>")
                                    intCount3 = intCount3 + 1
                                Loop

                            End If
                        Next intCount


                        If pstrCurrentDepartment = "" Then
                            'REPORT PRINT HEADER
                            Response.Write("</p><P><B>Department : Unassigned Summary</B></P>")
                        Else
                            'REPORT PRINT HEADER
                            Response.Write("</P><P><B>Department : " & Server.HtmlEncode(pstrCurrentDepartment) & " Summary</B></P>")
                        End If

                        lngTotalMinutes = lngDepartmentDiff(0) + _
                            lngDepartmentDiff(1) + _
                            lngDepartmentDiff(2) + _
                            lngDepartmentDiff(3) + _
                            lngDepartmentDiff(4) + _
                            lngDepartmentDiff(5) + _
                            lngDepartmentDiff(6)
                        ' A zero total would divide by zero below. Using 100 instead makes every
                        ' line print 0.0%.
                        If lngTotalMinutes = 0 Then
                            lngTotalMinutes = 100
                        End If

                        intCount3 = 0
                        Do While intCount3 <= 6
                            'REPORT PRINT USERNAME
                            Response.Write("<B>" & mfPad(strUserName(intCount), 29) & "</B>&nbsp;")
                            strWhereSQL = Int(lngDepartmentDiff(intCount3) / 60) & ":" & Format((lngDepartmentDiff(intCount3) Mod 60), "00")
                            'REPORT PRINT CATEGORY : TIME : %
                            Response.Write(mfPad(strOption(intCount3), 15) & "&nbsp;" & mfPad(strWhereSQL, 13) & "&nbsp;" & Format((lngDepartmentDiff(intCount3) / lngTotalMinutes) * 100, "##0.0") & "%<BR>")
                            intCount3 = intCount3 + 1
                        Loop

                        ' After the reader is exhausted, the final group has just been printed.
                        ' Jumping to the grand summary skips the flush and user lookup below,
                        ' which would otherwise reuse the last row's values.
                        If pblnEnd = True Then
                            GoTo printsummary
                        End If

                    End If

                    'START NEW DEPARTMENT
                    'FLUSH
                    For intCount = 0 To intCount2 - 1
                        ' Status, stamp and minutes are zeroed for every slot, but names and
                        ' intCount2 are kept. A reappearing name reuses its slot, and its empty
                        ' status means no spell is open.
                        strStatus(intCount) = ""
                        strChange(intCount) = ""
                        lngUserDiff(intCount, 0) = 0
                        lngUserDiff(intCount, 1) = 0
                        lngUserDiff(intCount, 2) = 0
                        lngUserDiff(intCount, 3) = 0
                        lngUserDiff(intCount, 4) = 0
                        lngUserDiff(intCount, 5) = 0
                        lngUserDiff(intCount, 6) = 0
                    Next intCount

                    ' Recording the new group means the next differing value triggers the next
                    ' close-out.
                    pstrCurrentDepartment = strNewDepartment

                End If

                ' LOOK FOR USER
                blnFound = False
                ' This is a linear search by exact name. The slot found, or the new slot created
                ' below, is left in intCount for the steps that follow.
                For intCount = 0 To intCount2 - 1
                    If strUserName(intCount) = strNextName Then
                        blnFound = True
                        Exit For
                    End If
                Next intCount

                ' A new user starts with this row's status and stamp, so the status comparison
                ' below sees no change and nothing is counted for the first row.
                If blnFound = False Then
                    'CREATE
                    intCount = intCount2
                    strUserName(intCount) = strNextName
                    strStatus(intCount) = strNextStatus
                    strChange(intCount) = strNextLastChangeBy
                    intCount2 = intCount2 + 1
                End If


                'CHECK IF SAME PERSONAL STATUS
                If strStatus(intCount) <> strNextStatus Then
                    'CHECK IF FIRST STATUS
                    If strStatus(intCount) <> "" Then
                        'CHECK IF SAME DAY
                        If Left(strChange(intCount), 10) = Left(strNextLastChangeBy, 10) Then
                            'UPDATE NEXT STATUS TO OLD STATUS 

                            lngDiffInMinutes = DateDiff(DateInterval.Minute, TimeValue(Left(strChange(intCount), 16)), TimeValue(Left(strNextLastChangeBy, 16)))


                            ' On a same-day change, the minutes between the old and new stamps go
                            ' to the old status: In at 09:10 then Out at 10:40 adds 90 to In.
                            ' Unlike the close-out, Gone for Day and Logged Out are counted here,
                            ' as categories 3 and 5.
                            Select Case LCase(strStatus(intCount))
                                Case "in"
                                    intOption = 0
                                Case "out"
                                    intOption = 1
                                Case "meeting"
                                    intOption = 2
                                Case "gone for day"
                                    intOption = 3
                                Case "do not disturb"
                                    intOption = 4
                                Case "logged out"
                                    intOption = 5
                                Case Else
                                    intOption = 6
                            End Select

                            lngUserDiff(intCount, intOption) = lngUserDiff(intCount, intOption) + lngDiffInMinutes

                            'ADD UP OVERALL SUMMARY
                            lngTotalDiff(intOption) = lngTotalDiff(intOption) + lngDiffInMinutes


                        Else
                            'UPDATE TO MAKE IT TO END OF DAY

                            blnCountTime = False
                            ' On a day change, the old status is counted from its stamp to the end
                            ' time of its own day, with the same exclusions as the close-out. The
                            ' new row then starts a fresh spell.
                            Select Case LCase(strStatus(intCount))
                                Case "in"
                                    intOption = 0
                                    blnCountTime = True
                                Case "out"
                                    intOption = 1
                                    blnCountTime = True
                                Case "meeting"
                                    intOption = 2
                                    blnCountTime = True
                                Case "gone for day"
                                    blnCountTime = False
                                Case "do not disturb"
                                    intOption = 4
                                    blnCountTime = True
                                Case "logged out"
                                    blnCountTime = False
                                Case ""
                                    blnCountTime = False
                                Case Else
                                    intOption = 6
                                    blnCountTime = True
                            End Select

                            If blnCountTime = True Then

                                lngDiffInMinutes = DateDiff(DateInterval.Minute, TimeValue(Left(strChange(intCount), 16)), TimeValue(tmeTo.SelectedTime))

                                lngUserDiff(intCount, intOption) = lngUserDiff(intCount, intOption) + lngDiffInMinutes

                                'ADD UP OVERALL SUMMARY
                                lngTotalDiff(intOption) = lngTotalDiff(intOption) + lngDiffInMinutes

                            End If
                        End If
                    End If
                    ' The status and stamp are stored only on a change, so rows repeating a status
                    ' leave the spell measured from its first row. An empty stored status, as left
                    ' by the flush, opens a spell without counting any minutes.
                    strStatus(intCount) = strNextStatus
                    strChange(intCount) = strNextLastChangeBy
                End If

            End While

            ' With the end flag set, the jump into the change branch prints the last group and
            ' then goes to printsummary. With no rows at all the jump is skipped, and the summary
            ' prints zeros.
            pblnEnd = True
            'CHECK IF DATA
            If intCount2 <> 0 Then
                GoTo anotherone
            End If

printsummary:
            'PRINT TOTAL SUMMARY
            lngTotalMinutes = lngTotalDiff(0) + _
                lngTotalDiff(1) + _
                lngTotalDiff(2) + _
                lngTotalDiff(3) + _
                lngTotalDiff(4) + _
                lngTotalDiff(5) + _
                lngTotalDiff(6)
            ' lngTotalDiff was fed everywhere minutes were counted. A zero total is replaced by
            ' 100, as in the department summary.
            If lngTotalMinutes = 0 Then
                lngTotalMinutes = 100
            End If
            'REPORT PRINT HEADER
            Response.Write("</p><B>Summary</B><p>")

            intCount3 = 0
            Do While intCount3 <= 6
                ' Summary lines carry a blank name column so they align with the per-user lines.
                strWhereSQL = Int(lngTotalDiff(intCount3) / 60) & ":" & Format((lngTotalDiff(intCount3) Mod 60), "00")
                'REPORT PRINT CATEGORY : TIME : %
                Response.Write(mfPad("", 29) & "&nbsp;" & mfPad(strOption(intCount3), 15) & "&nbsp;" & mfPad(strWhereSQL, 13) & "&nbsp;" & Format((lngTotalDiff(intCount3) / lngTotalMinutes) * 100, "##0.0") & "%<BR>")
                intCount3 = intCount3 + 1
            Loop

            Response.Write("</p><BR><BR><BR><BR><BR></DIV></BODY></HTML>")
            ' The reader is closed and the connection disposed only on this path. The catch below
            ' closes the connection and moves to the warning page with its own code.
            DBRS.Close()
            OleDbConnection2.Dispose()

        Catch ex As System.Data.OleDb.OleDbException
            OleDbConnection2.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E170002)<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns HTML-encoded text padded with &amp;nbsp; to intLen characters, or cut to intLen.
    ''' Length is measured on the raw text, so entities added by encoding don't shift columns; "Out"
    ''' with 15 gives "Out" followed by 12 &amp;nbsp;.
    ''' </summary>
    Private Function mfPad(ByVal strIn As String, ByVal intLen As Integer) As String
        'RETURN A LENGTH
        If Len(strIn) >= intLen Then
            'ITS TOO LONG
            mfPad = Server.HtmlEncode(Left(strIn, intLen))
            Exit Function
        End If

        Dim intCount As Integer
        Dim strFill As String = "&nbsp;"
        ' Encoding happens after the length check, so the padding count is based on the unencoded
        ' length.
        mfPad = Server.HtmlEncode(strIn)
        For intCount = 1 To intLen - Len(strIn)
            mfPad = mfPad & strFill
        Next intCount


    End Function

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        msTransferToMainMenu(Me)
    End Sub

End Class
