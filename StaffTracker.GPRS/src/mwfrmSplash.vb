Imports System.Data.OleDb
Imports System.Web.Mobile
Imports System.Web.UI
Imports System.Web.UI.MobileControls
Imports System.IO

''' <summary>
''' Mobile page that switches between several forms inside one page by setting ActiveForm. Each
''' form's Activate handler fills that form on arrival, and the login flag, the pending status and
''' the current Staff ID are carried between postbacks in ViewState.
''' </summary>
Public Class mwfrmSplash
    Inherits System.Web.UI.MobileControls.MobilePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents frmWelcome As System.Web.UI.MobileControls.Form
    Protected WithEvents lstMenu As System.Web.UI.MobileControls.List
    Protected WithEvents frmCheckStatus As System.Web.UI.MobileControls.Form
    Protected WithEvents lblTitle2 As System.Web.UI.MobileControls.Label
    Protected WithEvents lstPeopleStatus As System.Web.UI.MobileControls.List
    Protected WithEvents frmLogin As System.Web.UI.MobileControls.Form
    Protected WithEvents txtPassword As System.Web.UI.MobileControls.TextBox
    Protected WithEvents cboUser As System.Web.UI.MobileControls.SelectionList
    Protected WithEvents btnLogin As System.Web.UI.MobileControls.Command
    Protected WithEvents btnCancelLogin As System.Web.UI.MobileControls.Command
    Protected WithEvents lblLogin As System.Web.UI.MobileControls.Label
    Protected WithEvents frmChangeStatus As System.Web.UI.MobileControls.Form
    Protected WithEvents lblCurrentStatus As System.Web.UI.MobileControls.Label
    Protected WithEvents lstNewStatus As System.Web.UI.MobileControls.List
    Protected WithEvents btnCancelChange As System.Web.UI.MobileControls.Command
    Protected WithEvents txtComments As System.Web.UI.MobileControls.TextBox
    Protected WithEvents frmUnableToStart As System.Web.UI.MobileControls.Form
    Protected WithEvents Label1 As System.Web.UI.MobileControls.Label
    Protected WithEvents Label2 As System.Web.UI.MobileControls.Label
    Protected WithEvents lblStartUpError As System.Web.UI.MobileControls.Label
    Protected WithEvents cmdCancelCheckStatus As System.Web.UI.MobileControls.Command
    Protected WithEvents cboDueBack As System.Web.UI.MobileControls.SelectionList
    Protected WithEvents lblNewStatus As System.Web.UI.MobileControls.Label
    Protected WithEvents frmConfirmDueBack As System.Web.UI.MobileControls.Form
    Protected WithEvents btnUpdateArrival As System.Web.UI.MobileControls.Command
    Protected WithEvents lblCurrentStatus2 As System.Web.UI.MobileControls.Label
    Protected WithEvents lblBlank1 As System.Web.UI.MobileControls.Label
    Protected WithEvents lblBlank2 As System.Web.UI.MobileControls.Label
    Protected WithEvents lblWelcome1 As System.Web.UI.MobileControls.Label

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    '------------------------------------------------
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim mc As MobileCapabilities
        Dim strTemp As String = ""

        ' Setup runs only on the first request; later postbacks rely on the ViewState values set
        ' below.
        If Not IsPostBack Then
            'application level vars

            'need to get this value via ini file
            WEB_DIR = Request.ServerVariables("APPL_PHYSICAL_PATH")
            ' The INI path is built from the application folder before WEB_DIR is replaced on the
            ' next lines, so moving these lines would change which INI file is read.
            giniPath = WEB_DIR + "Staff Tracker GPRS.ini"

            gIniRead("System", "SystemPath", strTemp)
            ' WEB_DIR takes whatever strTemp holds after gIniRead; strTemp starts as an empty
            ' string.
            WEB_DIR = strTemp

            ' When Main fails, the Activate handler of frmUnableToStart shows gstrErrorMsg.
            If Main() = False Then
                ActiveForm = frmUnableToStart
                Exit Sub
            End If

            mc = Request.Browser

            ' An empty NewStatus means no update is pending, and frmChangeStatus_Activate writes
            ' to the database only when it is non-empty.
            ViewState("LoggedIn") = False
            ViewState("NewStatus") = ""

            ActiveForm = frmWelcome
        End If

    End Sub

    ''' <summary>
    ''' Value "1" opens the status change, going through frmLogin first when nobody is logged in;
    ''' "2" opens the status list; any other value leaves the active form as it is.
    ''' </summary>
    Sub Menu_OnItemCommand(ByVal sender As Object, ByVal e As ListCommandEventArgs)
        Dim strTemp As String
        strTemp = e.ListItem.Value

        If strTemp = "1" Then 'Change my status
            If ViewState("LoggedIn") = False Then
                ActiveForm = frmLogin
            Else
                ' Clearing the pending status makes frmChangeStatus_Activate show the stored
                ' status without writing an update.
                ViewState("NewStatus") = ""
                ActiveForm = frmChangeStatus
            End If
        ElseIf strTemp = "2" Then
            ActiveForm = frmCheckStatus
        End If
    End Sub
    Sub lstNewStatus_OnItemCommand(ByVal sender As Object, ByVal e As ListCommandEventArgs)
        ' Mid from position 11 drops the first ten characters of the item text, so only the
        ' remainder is kept as the status and later written to strLocation.
        ViewState("NewStatus") = Mid(e.ListItem.Text, 11)
        lblNewStatus.Text = "New status: " & Mid(e.ListItem.Text, 11)
        ' These two statuses carry no return time and are written at once. Any other status goes
        ' to frmConfirmDueBack, whose button returns to frmChangeStatus, and that form's Activate
        ' handler then writes the status with the chosen time.
        If ViewState("NewStatus") = "In" Or ViewState("NewStatus") = "Gone for Day" Then
            msUpdateStatus()
        Else
            ActiveForm = frmConfirmDueBack
        End If
    End Sub


    Private Sub btnCancelLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelLogin.Click
        ActiveForm = frmWelcome
    End Sub

    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        Dim connUsers As New OleDbConnection
        Dim commUsers As New OleDbCommand
        Dim dbrUsers As OleDbDataReader
        ' The selected item's Value is the Staff ID that msGetUserList put into the list.
        Dim strUser As String = cboUser.Items(cboUser.SelectedIndex).Value
        Dim strPassword As String
        Dim intID As Long
        Dim blnSupervisor As Boolean
        Dim blnOtherPeopleModify As Boolean
        Dim blnLoginOK As Boolean = False


        Try
            connUsers.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            connUsers.Open()
            ' The single ? is filled by position from the one parameter added below; OleDb ignores
            ' the parameter name.
            commUsers.CommandText = "SELECT [Staff ID], [Password], lngStaffId, [Supervisor Rights], [ModifyOther], [Employment Type] FROM tblStaff WHERE [Staff ID] = ?"
            commUsers.Parameters.AddWithValue("@StaffID", strUser)
            commUsers.Connection = connUsers
            dbrUsers = commUsers.ExecuteReader()
            If dbrUsers.Read() Then
                intID = dbrUsers.GetInt32(2)
                strPassword = getDBFieldString(dbrUsers, 1)
                blnSupervisor = getDBFieldBool(dbrUsers, 3)
                blnOtherPeopleModify = getDBFieldBool(dbrUsers, 4)
            Else
                ' An unknown Staff ID goes straight to the error form instead of the retry
                ' message; the Finally block still closes the connection.
                gstrErrorMsg = "Unknown user (STGPRS0002)"
                ActiveForm = frmUnableToStart
                Exit Sub
            End If
            ' Both sides are trimmed and lower-cased, so typing " Secret " matches a stored
            ' "secret".
            If Trim(LCase(txtPassword.Text)) = Trim(LCase(strPassword)) Then
                blnLoginOK = True
                ' The reader is still open here, which lets column 0 be read for the LastUser
                ' entry.
                Call gIniWrite("System", "LastUser", getDBFieldString(dbrUsers, 0))
            End If
            dbrUsers.Close()
            connUsers.Close()
        Catch excp As OleDbException
            gstrErrorMsg = "Database connection error (STGPRS0001)"
            ActiveForm = frmUnableToStart
            Exit Sub
        Finally
            ' Finally runs on every exit, including the Exit Sub calls; closing an OleDbConnection
            ' that is already closed has no effect.
            connUsers.Close()
        End Try

        ' A wrong password keeps frmLogin active and clears the password box.
        If blnLoginOK = False Then
            lblLogin.Text = "Invalid login, please retry:"
            txtPassword.Text = ""
        Else
            ViewState("LoggedIn") = True
            ' CurrentUserId holds the Staff ID; it is matched against strF2 in tblLocation and
            ' written into strLastChangeBy.
            ViewState("CurrentUserId") = strUser
            ViewState("NewStatus") = ""

            ActiveForm = frmChangeStatus

        End If

    End Sub

    Private Sub btnCancelChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelChange.Click
        ActiveForm = frmWelcome
    End Sub


    Private Sub cmdCancelCheckStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelCheckStatus.Click
        ActiveForm = frmWelcome
    End Sub

    Private Sub btnUpdateArrival_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateArrival.Click
        ActiveForm = frmChangeStatus
    End Sub


    Private Sub frmUnableToStart_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles frmUnableToStart.Activate
        lblStartUpError.Text = gstrErrorMsg
    End Sub

    Private Sub frmWelcome_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles frmWelcome.Activate
        lblWelcome1.Text = "Licensed to: " & Cust_Name.Trim
    End Sub

    Private Sub frmLogin_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles frmLogin.Activate
        Dim intSize As Integer
        cboUser.Items.Clear()
        ' The list is cleared and refilled on every activation. msGetUserList returns the length
        ' of the longest display name, or -1 on a database error, and that value becomes the
        ' password box size.
        intSize = msGetUserList()
        cboUser.SelectedIndex = 0
        txtPassword.Size = intSize
        txtPassword.Text = ""
    End Sub

    Private Sub frmCheckStatus_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles frmCheckStatus.Activate
        Dim connCheckStatus As New OleDbConnection
        Dim commCheckStatus As OleDbCommand
        Dim dbrCheckStatus As OleDbDataReader
        Dim strLocation As String
        Dim strName As String


        Try
            connCheckStatus.ConnectionString = gfGetDBConnectionString(ContFN)
            connCheckStatus.Open()
            ' Only people whose location is in, meeting or do not disturb are listed, sorted by
            ' name and shown as "name - location"; of the nine columns selected, only the first
            ' two are read.
            commCheckStatus = New OleDbCommand("SELECT strLocation, strName, strPhoneExt, strPhone, strDueBack, strComments, strLastChangeBy, strF1, strF2 FROM tblLocation WHERE (strLocation='in' OR strLocation='meeting' OR strLocation='do not disturb') ORDER BY [strName]", connCheckStatus)
            dbrCheckStatus = commCheckStatus.ExecuteReader()
            lstPeopleStatus.Items.Clear()
            Do While dbrCheckStatus.Read()
                strLocation = getDBFieldString(dbrCheckStatus, 0)
                strName = getDBFieldString(dbrCheckStatus, 1)
                lstPeopleStatus.Items.Add(strName + " - " + strLocation)
            Loop
            dbrCheckStatus.Close()
            connCheckStatus.Close()

        Catch excp As OleDbException
            gstrErrorMsg = "Database connection error (STGPRS0003)"
            ActiveForm = frmUnableToStart
            Exit Sub
        Finally
            connCheckStatus.Close()
        End Try


    End Sub

    Private Sub frmChangeStatus_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles frmChangeStatus.Activate
        Dim connStatus As New OleDbConnection
        Dim commStatus As OleDbCommand
        Dim dbrStatus As OleDbDataReader
        Dim strLocation As String
        Dim strDueBack As String

        ' When this form is activated without a login, the user is sent to frmLogin instead.
        If ViewState("LoggedIn") <> True Then
            ActiveForm = frmLogin
            Exit Sub
        End If

        Try
            connStatus.ConnectionString = gfGetDBConnectionString(ContFN)
            connStatus.Open()

            commStatus = New OleDbCommand("SELECT strLocation, strName, strPhoneExt, strPhone, strDueBack, strComments, strLastChangeBy, strF1, strF2 FROM tblLocation WHERE strF2=?", connStatus)
            commStatus.Parameters.AddWithValue("@StaffID", ViewState("CurrentUserId"))
            dbrStatus = commStatus.ExecuteReader()

            ' The user's tblLocation row is found where strF2 equals the Staff ID; if there is no
            ' such row, the user is sent to the error form.
            If dbrStatus.Read() Then
                strLocation = getDBFieldString(dbrStatus, 0)
                strDueBack = getDBFieldString(dbrStatus, 4)
                lblCurrentStatus.Text = "Current status: " & strLocation
                ' For example, location "Meeting" with due back "14:30" shows "Current status:
                ' Meeting until 14:30"; an empty due back shows the location alone.
                If strDueBack <> "" Then lblCurrentStatus.Text += " until " & strDueBack
            Else
                gstrErrorMsg = "Database read error (STGPRS0005)"
                ActiveForm = frmUnableToStart
                Exit Sub
            End If

            dbrStatus.Close()
            connStatus.Close()

        Catch excp As OleDbException
            gstrErrorMsg = "Database connection error (STGPRS0004)"
            ActiveForm = frmUnableToStart
            Exit Sub
        Finally
            connStatus.Close()
        End Try

        ' A non-empty NewStatus here means the user came back from frmConfirmDueBack with a time
        ' picked, so the pending status is written now.
        If ViewState("NewStatus") <> "" Then
            lblNewStatus.Text = "New status: " & ViewState("NewStatus")
            If cboDueBack.SelectedIndex >= 0 Then
                lblNewStatus.Text += " until " & cboDueBack.Items.Item(cboDueBack.SelectedIndex).Text
            End If
            Call msUpdateStatus()
        Else
            lblNewStatus.Text = ""
        End If

    End Sub

    Private Sub frmConfirmDueBack_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles frmConfirmDueBack.Activate

        If ViewState("LoggedIn") <> True Then
            ActiveForm = frmLogin
            Exit Sub
        End If

        ' Copies the label text set by frmChangeStatus_Activate, so both forms show the same
        ' current status.
        lblCurrentStatus2.Text = lblCurrentStatus.Text
        cboDueBack.Items.Clear()
        ' Only the time part is used, since each item is formatted as HH:mm and the fixed date
        ' never shows. At 10:52 the base is 10:45, giving 11:15 through 14:45 in 30-minute steps;
        ' at 22:40 the base is 22:30, giving 23:00 up to 02:30 past midnight.
        Dim dtmTime As New DateTime(2000, 1, 1, Now.Hour, intRoundTo15(Now.Minute), 0)
        cboDueBack.Items.Add(Format(dtmTime.AddMinutes(30), "HH:mm"))
        cboDueBack.Items.Add(Format(dtmTime.AddMinutes(60), "HH:mm"))
        cboDueBack.Items.Add(Format(dtmTime.AddMinutes(90), "HH:mm"))
        cboDueBack.Items.Add(Format(dtmTime.AddMinutes(120), "HH:mm"))
        cboDueBack.Items.Add(Format(dtmTime.AddMinutes(150), "HH:mm"))
        cboDueBack.Items.Add(Format(dtmTime.AddMinutes(180), "HH:mm"))
        cboDueBack.Items.Add(Format(dtmTime.AddMinutes(210), "HH:mm"))
        cboDueBack.Items.Add(Format(dtmTime.AddMinutes(240), "HH:mm"))
        ' "Other" is an ordinary item, so choosing it stores the word Other as the due-back text.
        cboDueBack.Items.Add("Other")
        cboDueBack.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Writes the pending status for the current user to tblLocation. OleDb fills the ? markers by
    ''' position, so parameters must be added in the order they appear in the SQL: location, the
    ''' optional due back, change note, comments, Staff ID.
    ''' </summary>
    Private Sub msUpdateStatus()
        Dim connUpdateLoc As New OleDbConnection
        Dim commUpdateLoc As OleDbCommand
        ' By default the SQL text itself sets strDueBack to an empty string, and no due-back
        ' parameter is added.
        Dim strDueBack_Str As String = "strDueBack ='', " ' set due back to nil
        Dim strDueBack As String = Nothing
        lblCurrentStatus.Text = "Updated status: " & ViewState("NewStatus")
        ' A due-back time is written only for statuses other than In and Gone for Day, and only
        ' when a time is selected; in every other case the stored due back is cleared.
        If Not ViewState("NewStatus") = "In" And Not ViewState("NewStatus") = "Gone for Day" And cboDueBack.SelectedIndex >= 0 Then
            lblCurrentStatus.Text += " until " & cboDueBack.Items.Item(cboDueBack.SelectedIndex).Text
            strDueBack_Str = "strDueBack =?, "
            strDueBack = cboDueBack.Items.Item(cboDueBack.SelectedIndex).Text
        End If
        Try
            connUpdateLoc.ConnectionString = gfGetDBConnectionString(ContFN)
            connUpdateLoc.Open()
            commUpdateLoc = New OleDbCommand("UPDATE tblLocation SET strLocation =?, " & _
                strDueBack_Str & " strLastChangeBy=?, strComments = ? WHERE strF2=?", connUpdateLoc)
            commUpdateLoc.Parameters.AddWithValue("@Location", ViewState("NewStatus"))
            If strDueBack IsNot Nothing Then commUpdateLoc.Parameters.AddWithValue("@DueBack", strDueBack)
            ' The change note is the current time formatted with conDATEFORMAT, then " by ", the
            ' Staff ID and " (Via GPRS)".
            commUpdateLoc.Parameters.AddWithValue("@LastChangeBy", Format(Now, conDATEFORMAT) & " by " & ViewState("CurrentUserId") & " (Via GPRS)")
            commUpdateLoc.Parameters.AddWithValue("@Comments", txtComments.Text.Trim)
            commUpdateLoc.Parameters.AddWithValue("@StaffID", ViewState("CurrentUserId"))
            commUpdateLoc.ExecuteNonQuery()
            connUpdateLoc.Dispose()

        Catch excp As OleDbException
            gstrErrorMsg = "Unable to update status (STGPRS0006)"
            ActiveForm = frmUnableToStart
            Exit Sub
        Finally
            connUpdateLoc.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Adds one item per staff member, with the text "first name surname" and the Staff ID as its
    ''' value, and returns the longest text length; for "Ann Lee" and "Robert Smith" it returns 12.
    ''' </summary>
    Private Function msGetUserList() As Integer
        Dim connUsers As New OleDbConnection
        Dim commUsers As OleDbCommand
        Dim dbrUsers As OleDbDataReader
        Dim strCurrentUser As String = ""
        ' Because the length starts at -1, an empty staff table returns -1, the same value as a
        ' database error.
        Dim intLen As Integer = -1


        Try
            connUsers.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            connUsers.Open()
            commUsers = New OleDbCommand("SELECT [strFirstName], [Surname], [Staff ID] FROM tblStaff ORDER BY [strFirstName], [Surname]", connUsers)
            dbrUsers = commUsers.ExecuteReader()
            While dbrUsers.Read
                Dim objItem As New MobileListItem()
                objItem.Text = getDBFieldString(dbrUsers, 0) & " " & getDBFieldString(dbrUsers, 1)
                objItem.Value = getDBFieldString(dbrUsers, 2)
                If LCase(objItem.Value) = LCase(strCurrentUser) Then
                    objItem.Selected = True
                    strCurrentUser = ""
                End If
                cboUser.Items.Add(objItem)
                If objItem.Text.Length > intLen Then
                    intLen = objItem.Text.Length
                End If

            End While

            dbrUsers.Close()
            connUsers.Close()
            msGetUserList = intLen

        Catch excp As OleDbException
            gstrErrorMsg = "Database connection error (STGPRS0000)"
            ActiveForm = frmUnableToStart
            msGetUserList = -1
            Exit Function
        Finally
            connUsers.Close()
        End Try


    End Function

    ''' <summary>
    ''' Rounds a minute value down to the quarter hour: 52 gives 45, 29 gives 15 and 7 gives 0.
    ''' </summary>
    Private Function intRoundTo15(ByVal intMin As Integer) As Integer
        If intMin >= 45 Then
            intRoundTo15 = 45
        ElseIf intMin >= 30 Then
            intRoundTo15 = 30
        ElseIf intMin >= 15 Then
            intRoundTo15 = 15
        Else
            intRoundTo15 = 0
        End If
    End Function



End Class
