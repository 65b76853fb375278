' Lets a logged-in user set their own presence status (In, Out, Meeting, Do Not Disturb, Gone for
' Day or an Other reason), with an optional due-back time and comment, or set another staff
' member's status. The result is written to tblLocation, plus an optional tblAudit row. Page_Init
' builds the reason and time lists and applies per-user defaults on the first request. Each radio,
' time or comment change calls msUpdateUserStatus, which stores the chosen state number in the
' session and enables or disables the Update button. btnUpdate_Click reads that stored state,
' converts the chosen quarter-hour slot into template time using TIMEZONE_DIF, and updates the
' database. It then sends the user to the main menu, the login page or an exit URL, depending on
' session flags and an ini setting.
Imports System.Web
Imports System.Web.UI.WebControls

Public Class wfrmExit
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Used by both update branches of btnUpdate_Click and handed to msUpdateAudit, which runs its
    ''' insert on the same open connection.
    ''' </summary>
    Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OleDbConnection1 = New System.Data.OleDb.OleDbConnection()
        Me.OleDbConnection2 = New System.Data.OleDb.OleDbConnection()
    End Sub

    ''' <summary>
    ''' Runs on every request, postbacks included, before Page_Load. The first request builds the
    ''' lists and applies defaults. Later requests only repeat the login check, the exit_username
    ''' copy and the title output.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        Dim nowconnection As OleDb.OleDbConnection
        Dim nowcommand As OleDb.OleDbCommand
        Dim rstRecordSet As OleDb.OleDbDataReader
        Dim intHour As Integer
        Dim intIndex As Integer
        Dim strAmPm As String

        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        ' A missing session value compares equal to "" in Visual Basic, so a request with no login
        ' at all is also sent to the login page.
        If Session("username") = "" Then
            Server.Transfer("wfrmLoadLogin.aspx")
        Else
            'Store current username.
            'This is necessary when "exitchangerotheruser" option used to populate frm (in txtDueBack_Selected...)
            'for user currently being updated
            Session("exit_username") = Session("username")
            If Not IsPostBack Then
                lblText.Style.Add("TEXT-ALIGN", "center")
                lblWarn.Style.Add("TEXT-ALIGN", "center")
                cboBox.Items.Add("Break")
                cboBox.Items.Add("Leave")
                cboBox.Items.Add("Other")
                cboBox.Items.Add("Unknown")
                ' cboBox stays disabled until msUpdateUserStatus sees the Other status.
                cboBox.Enabled = False
                Try
                    nowconnection = New OleDb.OleDbConnection()
                    nowcommand = New OleDb.OleDbCommand()
                    nowconnection.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
                    nowconnection.Open()
                    ' Only the second column (index 1) of each tblOther row is used, trimmed, and
                    ' added after the four fixed reasons. On a database error the list keeps just
                    ' the fixed four.
                    nowcommand.CommandText = "SELECT * FROM tblOther"
                    nowcommand.Connection = nowconnection
                    rstRecordSet = nowcommand.ExecuteReader()
                    While rstRecordSet.Read
                        cboBox.Items.Add(getDBFieldString(rstRecordSet, 1).Trim)
                    End While
                    rstRecordSet.Close()
                    nowconnection.Close()
                Catch nowerror As OleDb.OleDbException
                    nowconnection.Close()
                End Try

                ' Must run before the time list is built, because it fills the DefaultTimeDisplay
                ' and DefaultExitStatus session values read below.
                msReadSettings(Session("username"))

                'Populate dates and times
                strAmPm = "AM"
                ' intHour is subtracted from the 24-hour index to make the 12-hour label. Indexes
                ' 0 to 12 subtract 0 and 13 to 23 subtract 12, so index 0 gives "00:00 AM", 12
                ' gives "12:00 PM" and 13 gives "01:00 PM".
                intHour = 0
                ' Four quarter-hour entries per hour give 96 time slots at indexes 0 to 95, so a
                ' slot's index is hour * 4 + quarter. intGuessDueBack and btnUpdate_Click both
                ' rely on this layout.
                For intIndex = 0 To 23
                    If intIndex = 12 Then
                        strAmPm = "PM"
                    ElseIf intIndex = 13 Then
                        intHour = 12
                    End If

                    ' The value "0" selects 12-hour AM/PM labels; any other value gives 24-hour
                    ' labels such as "13:15".
                    If Session("exit_gbolStaffTracker_DefaultTimeDisplay") = "0" Then
                        txtDueBack.Items.Add(Format(Format(intIndex - intHour, "00"), "") & ":00 " & strAmPm)
                        txtDueBack.Items.Add(Format(Format(intIndex - intHour, "00"), "") & ":15 " & strAmPm)
                        txtDueBack.Items.Add(Format(Format(intIndex - intHour, "00"), "") & ":30 " & strAmPm)
                        txtDueBack.Items.Add(Format(Format(intIndex - intHour, "00"), "") & ":45 " & strAmPm)
                    Else
                        txtDueBack.Items.Add(Format(intIndex, "00") & ":00")
                        txtDueBack.Items.Add(Format(intIndex, "00") & ":15")
                        txtDueBack.Items.Add(Format(intIndex, "00") & ":30")
                        txtDueBack.Items.Add(Format(intIndex, "00") & ":45")
                    End If
                Next

                'Add "Other value" to time selection to allow users with non-standard due-back times to update their status in the StaffTracker.WEB 
                txtDueBack.Items.Add("Other")

                'Add empty value so default selection (if valid selection exists in list, highlight it) 
                txtDueBack.Items.Add("")
                ' The list now holds 98 items, with "Other" at Count - 2 (96) and the empty entry
                ' at Count - 1 (97). Code below treats any index under Count - 2 as a real time
                ' and Count - 1 as no due-back time.
                txtDueBack.SelectedIndex = txtDueBack.Items.Count - 1

                ' Other-user mode is one-shot: the flag is cleared at once, so a later fresh load
                ' of this page is a normal exit unless the flag is set again.
                If Session("exitchangerotheruser") = "Yes" Then
                    'We are here to update the status of another user (not the normal EXIT operation)
                    Session.Item("exitchangerotheruser") = Nothing
                    btnUpdate.Visible = True
                    btnUpdate.Text = "Update"
                    btnUpdate.ToolTip = "Click here to update the status of the Other User"
                    lblText.Visible = False
                    lblOtherText.Visible = True
                    cboUser.Visible = True
                    ' Making cboUser visible is what btnUpdate_Click later checks to pick the
                    ' other-user branch.
                    msGetUserList()
                    Response.Write("<TITLE>Staff Tracker.WEB : Update Status of Other User (" & Session("username") & ")</TITLE>")
                    btnUpdate.Text = "Update"
                    btnUpdate.ToolTip = "Click here to update the status of the selected user."
                    lblText.Text = "Please confirm the status."
                    lblWarn.Text = "Please enter a due back time"
                    optButton0.Enabled = True
                    ' Leaving here skips the title and confirm-mode block at the end, since this
                    ' branch has already written its own title.
                    Exit Sub
                Else
                    ' Only "Out" and "Gone for Day" preselect a status. Any other stored default
                    ' leaves every radio unchecked, so exit_userstateno is not set on this
                    ' request.
                    Select Case Session("exit_gbolStaffTracker_DefaultExitStatus")
                        Case "Out"
                            optButton1.Checked = True
                            txtDueBack.SelectedIndex = intGuessDueBack()
                            txtComments.Text = ""
                            msUpdateUserStatus(conOUT)
                        Case "Gone for Day"
                            optButton4.Checked = True
                            txtDueBack.SelectedIndex = txtDueBack.Items.Count - 1
                            txtComments.Text = ""
                            msUpdateUserStatus(conGONE)
                    End Select
                End If
            End If
            ' Runs on postbacks too, so the title and confirm-mode texts are written on every
            ' request. An exitupdatestatus of "yes" means the user is confirming a status rather
            ' than leaving.
            If Session("exitupdatestatus") <> "yes" Then
                Response.Write("<TITLE>Staff Tracker.WEB : Exit (" & Session("username") & ")</TITLE>")
            Else
                Response.Write("<TITLE>Staff Tracker.WEB : Confirm Your Current Status (" & Session("username") & ")</TITLE>")
                btnUpdate.Text = "Update"
                btnUpdate.ToolTip = "Click here to confirm your current status."
                lblText.Text = "Please confirm your current status."
                lblWarn.Text = "Please enter a due back time"
                optButton0.Enabled = True
            End If
        End If
    End Sub

#End Region

    Protected WithEvents txtComments As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDueBack As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Holds the Other reasons; the selected text becomes the stored status when Other is chosen.
    ''' </summary>
    Protected WithEvents cboBox As System.Web.UI.WebControls.DropDownList
    Protected WithEvents optButton5 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents optButton4 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents optButton3 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents optButton2 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents optButton1 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents lblText As System.Web.UI.WebControls.Label
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents lblWarn As System.Web.UI.WebControls.Label
    Protected WithEvents optButton0 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents lblOtherText As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Lists other staff, with each item's value set to its Staff ID and its text set to the full
    ''' name.
    ''' </summary>
    Protected WithEvents cboUser As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Used only by msGetFullUserName, kept apart from OleDbConnection1.
    ''' </summary>
    Protected WithEvents OleDbConnection2 As System.Data.OleDb.OleDbConnection

    ''' <summary>
    ''' Runs on every request, so exit_userfullname and exit_userphone are refreshed before any
    ''' button or change handler reads them.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        msGetFullUserName()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        msTransferToMainMenu(Me)
    End Sub

    ''' <summary>
    ''' Each radio handler picks a default due-back entry and clears the comment before calling
    ''' msUpdateUserStatus. In, Gone for Day and Other take the empty entry, while Out, Meeting and
    ''' Do Not Disturb take intGuessDueBack's suggestion.
    ''' </summary>
    Private Sub optButton0_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optButton0.CheckedChanged
        txtDueBack.SelectedIndex = txtDueBack.Items.Count - 1
        txtComments.Text = ""
        msUpdateUserStatus(conIN)
    End Sub

    Private Sub optButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optButton1.CheckedChanged
        ' Out
        txtDueBack.SelectedIndex = intGuessDueBack()
        txtComments.Text = ""
        msUpdateUserStatus(conOUT)
    End Sub

    Private Sub optButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optButton2.CheckedChanged
        ' Meeting
        txtDueBack.SelectedIndex = intGuessDueBack()
        txtComments.Text = ""
        msUpdateUserStatus(conMEETING)

    End Sub

    Private Sub optButton3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optButton3.CheckedChanged
        ' DND
        txtDueBack.SelectedIndex = intGuessDueBack()
        txtComments.Text = ""
        msUpdateUserStatus(conDONOTDISTURB)
    End Sub

    Private Sub optButton4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optButton4.CheckedChanged
        'Gone for day
        txtDueBack.SelectedIndex = txtDueBack.Items.Count - 1
        txtComments.Text = ""
        msUpdateUserStatus(conGONE)
    End Sub

    Private Sub optButton5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optButton5.CheckedChanged
        ' Other
        txtDueBack.SelectedIndex = txtDueBack.Items.Count - 1
        txtComments.Text = ""
        msUpdateUserStatus(conOTHER)
    End Sub


    ''' <summary>
    ''' Relies on msUpdateUserStatus having set exit_userstateno earlier in the session. If that
    ''' value matches none of the six states, exit_userstatus keeps whatever it held before.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim nowerror As OleDb.OleDbException
        Dim nowcommand As OleDb.OleDbCommand
        Dim nowinsert As OleDb.OleDbCommand
        Dim strCriteria As String
        Dim strDueBackValue As String
        Dim strF1Value As String
        Dim strUserID As String
        Dim bolFlag As Object
        Dim intTargetDueBackIndex As Integer
        Dim intTemplateDueBackIndex As Integer
        Dim varUpdateStatus As Object

        'Store user status
        varUpdateStatus = Session("exit_userstateno")

        Select Case varUpdateStatus
            Case conIN
                Session("exit_userstatus") = "In"
                ' In never carries a due-back time: moving to the empty entry leaves both
                ' strDueBack and strF1 empty below.
                txtDueBack.SelectedIndex = txtDueBack.Items.Count - 1
            Case conOUT
                Session("exit_userstatus") = "Out"
            Case conMEETING
                Session("exit_userstatus") = "Meeting"
            Case conDONOTDISTURB
                Session("exit_userstatus") = "Do Not Disturb"
            Case conGONE
                Session("exit_userstatus") = "Gone for Day"
            Case conOTHER
                ' For Other, the stored status text is the chosen reason itself, such as "Break"
                ' or a tblOther entry.
                Session("exit_userstatus") = cboBox.Items(cboBox.SelectedIndex).Text
        End Select

        'Check if Due back time required (i.e. it is default dueback time or later (in 'TemplateTime' time))
        intTargetDueBackIndex = txtDueBack.SelectedIndex

        ' Only real time slots (indexes 0 to 95) are shifted. "Other" (96) and the empty entry
        ' (97) pass through unchanged, so they are stored as their own text.
        If intTargetDueBackIndex < txtDueBack.Items.Count - 2 Then
            Dim intDelta As Integer

            'Convert target due back time to template time
            intDelta = CInt(Session("TIMEZONE_DIF") / 15)
            ' The three cases compute (target - delta) wrapped into 0..95. Target 2 with delta 4
            ' gives 4 - 2 = 2, then 96 - 2 = 94. Target 95 with delta -4 gives -4 + 1 = -3, then 0
            ' - (-3) = 3. Target 40 with delta 4 gives 36.
            If intTargetDueBackIndex - intDelta < 0 Then
                intTemplateDueBackIndex = intDelta - intTargetDueBackIndex
                intTemplateDueBackIndex = (txtDueBack.Items.Count - 2) - intTemplateDueBackIndex
            ElseIf (intTargetDueBackIndex - intDelta) >= (txtDueBack.Items.Count - 2) Then
                intTemplateDueBackIndex = intDelta + ((txtDueBack.Items.Count - 2) - intTargetDueBackIndex)
                intTemplateDueBackIndex = 0 - intTemplateDueBackIndex
            Else
                intTemplateDueBackIndex = intTargetDueBackIndex - intDelta
            End If
        Else
            intTemplateDueBackIndex = intTargetDueBackIndex
        End If

        'Update user status
        If cboUser.Visible Then
            'We are updating another user's status
            strUserID = cboUser.SelectedValue
            ' bolFlag allows only one insert attempt, so the update-insert-update loop below runs
            ' at most twice.
            bolFlag = False

            Try
                'Yes, update selected user.
                OleDbConnection1.ConnectionString = gfGetDBConnectionString(ContFN)
                OleDbConnection1.Open()
                ' strDueBack receives the template-time text. strF1 receives the user's own chosen
                ' time with the TimeZone session text appended, cut to 50 characters. With "Other"
                ' or no time, strF1 is set to an empty literal and gets no parameter.
                strCriteria = "strDueBack = ?, "
                strDueBackValue = txtDueBack.Items(intTemplateDueBackIndex).Text
                If txtDueBack.SelectedIndex < txtDueBack.Items.Count - 2 Then
                    strCriteria &= "strF1 = ?, "
                    strF1Value = Left(Trim(txtDueBack.Items(txtDueBack.SelectedIndex).Text & " - " & Session("gbolStaffTracker_TimeZone")), 50)
                Else
                    strCriteria &= "strF1 = '', "
                    strF1Value = Nothing
                End If

                ' OleDb placeholders are positional, so parameters must be added in the same order
                ' as the ? marks; that is why @strF1 is added only when its placeholder exists.
                ' When no tblLocation row matches the user's ID, a row is inserted and the loop
                ' repeats the UPDATE to set the remaining fields.
                Do
                    nowcommand = New OleDb.OleDbCommand("UPDATE tblLocation SET strLocation = ?," & strCriteria & " strLastChangeBy = ?, strComments = ? WHERE strF2 = ?", OleDbConnection1)
                    nowcommand.Parameters.Add("@strLocation", Session("exit_userstatus") & "")
                    nowcommand.Parameters.Add("@strDueBack", strDueBackValue)
                    If Not strF1Value Is Nothing Then
                        nowcommand.Parameters.Add("@strF1", strF1Value)
                    End If
                    nowcommand.Parameters.Add("@strLastChangeBy", Format(Now, conDATEFORMAT) & " by " & Session("username") & " (" & Request.UserHostAddress & ")")
                    nowcommand.Parameters.Add("@strComments", txtComments.Text & "")
                    nowcommand.Parameters.Add("@strF2", strUserID & "")
                    ' And evaluates both sides, so the UPDATE runs on every pass. A second pass
                    ' that again matches no row still ends the loop, because bolFlag is then True.
                    If nowcommand.ExecuteNonQuery() = 0 And bolFlag = False Then
                        bolFlag = True
                        nowinsert = New OleDb.OleDbCommand("INSERT INTO tblLocation ([strLocation], [strName], [strLastChangeBy], strF2) VALUES (?, ?, ?, ?)", OleDbConnection1)
                        nowinsert.Parameters.Add("@strLocation", Session("exit_userstatus") & "")
                        nowinsert.Parameters.Add("@strName", cboUser.SelectedItem.Text & "")
                        nowinsert.Parameters.Add("@strLastChangeBy", Format(Now.AddMinutes(Session("TIMEZONE_DIF")), conDATEFORMAT) & " by System")
                        nowinsert.Parameters.Add("@strF2", strUserID & "")
                        ' If the insert does not add exactly one row, the loop ends without a
                        ' second UPDATE.
                        If nowinsert.ExecuteNonQuery() <> 1 Then
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop

                'Update the audit table
                msUpdateAudit(Session("exit_userstatus"), Session("username"), cboUser.SelectedItem.Text, True, OleDbConnection1)
                OleDbConnection1.Dispose()

            Catch nowerror

                OleDbConnection1.Close()
                ' The message reaches wfrmErrorMsg.aspx through the txtWarn session value.
                Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E30002a).<p>")
                Server.Transfer("wfrmErrorMsg.aspx", False)
                Exit Sub

            End Try

            ' Reached only after a successful update; the other-user flow returns to the main
            ' menu.
            msTransferToMainMenu(Me)
        Else
            'Otherwise, update current user status
            'Update the session variables
            Session("userstatus") = Session("exit_userstatus")
            Session("userstateno") = Session("exit_userstateno")
            Session("userdueback") = txtDueBack.SelectedIndex
            Session("usercomments") = txtComments.Text
            Session("userlastprompt") = Format(Now, conDATEFORMAT)

            Try
                'Update the exit_username                                                     
                OleDbConnection1.ConnectionString = gfGetDBConnectionString(ContFN)
                OleDbConnection1.Open()
                strCriteria = "strDueBack = ?, "
                ' Same slot-to-text choice as the other-user branch: strDueBack comes from the
                ' template index, and strF1 is filled only for a real time slot.
                strDueBackValue = txtDueBack.Items(intTemplateDueBackIndex).Text
                If txtDueBack.SelectedIndex < txtDueBack.Items.Count - 2 Then
                    strCriteria &= "strF1 = ?, "
                    strF1Value = Left(Trim(txtDueBack.Items(txtDueBack.SelectedIndex).Text & " - " & Session("gbolStaffTracker_TimeZone")), 50)
                Else
                    strCriteria &= "strF1 = '', "
                    strF1Value = Nothing
                End If
                ' Unlike the other-user branch, this also writes strPhone, taken from
                ' msGetFullUserName, and never inserts a missing row. With no matching strF2, the
                ' update changes nothing.
                nowcommand = New OleDb.OleDbCommand("UPDATE tblLocation SET strLocation = ?, strPhone = ?, " & strCriteria & " strLastChangeBy = ?, strComments = ? WHERE strF2 = ?", OleDbConnection1)
                nowcommand.Parameters.Add("@strLocation", Session("exit_userstatus") & "")
                nowcommand.Parameters.Add("@strPhone", Session("exit_userphone") & "")
                nowcommand.Parameters.Add("@strDueBack", strDueBackValue)
                If Not strF1Value Is Nothing Then
                    nowcommand.Parameters.Add("@strF1", strF1Value)
                End If
                nowcommand.Parameters.Add("@strLastChangeBy", Format(Now, conDATEFORMAT) & " by " & Session("username") & " (" & Request.UserHostAddress & ")")
                nowcommand.Parameters.Add("@strComments", txtComments.Text & "")
                nowcommand.Parameters.Add("@strF2", Session("exit_username") & "")
                nowcommand.ExecuteNonQuery()

                'Update the audit table
                msUpdateAudit(Session("exit_userstatus"), Session("exit_username"), Session("exit_userfullname"), True, OleDbConnection1)
                OleDbConnection1.Dispose()

            Catch nowerror

                OleDbConnection1.Close()
                Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E30002b).<p>")
                Server.Transfer("wfrmErrorMsg.aspx", False)
                Exit Sub

            End Try

            ' Outside confirm mode the user is leaving. With no ExitURL setting, or when
            ' exit_changeuser is "true", the login page is shown. Otherwise the session ends and
            ' the browser opens ExitURL in a new window and closes the current one.
            If Session("exitupdatestatus") <> "yes" Then
                'If we are locking screen then exit out of Staff Tracker.WEB
                Dim strFieldValueAns As String

                gIniRead("System", "ExitURL", strFieldValueAns)

                If strFieldValueAns = "" Or Session("exit_changeuser") = "true" Then
                    Server.Transfer("wfrmLoadLogin.aspx")
                Else
                    Session.Abandon()
                    Response.Write("<script language=""javascript"">" & vbCrLf & "<!--" & vbCrLf & "window.open(""" & strFieldValueAns & """);" & vbCrLf & "window.opener = self;" & vbCrLf & "window.close()" & vbCrLf & "//-->" & vbCrLf & "</script>")
                End If
            Else
                'If we are confirming our status then go to the main menu
                msTransferToMainMenu(Me)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A chosen time earlier than the current time is replaced by intGuessDueBack's suggestion;
    ''' "Other" and the empty entry are not checked. msUpdateUserStatus then reruns for the checked
    ''' radio, so the warning and Update button follow the new selection.
    ''' </summary>
    Private Sub txtDueBack_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDueBack.SelectedIndexChanged
        If txtDueBack.Items(txtDueBack.SelectedIndex).Text <> "" And _
        txtDueBack.Items(txtDueBack.SelectedIndex).Text <> "Other" Then
            If TimeValue(Format(Now, conDATEFORMAT)) > TimeValue(txtDueBack.Items(txtDueBack.SelectedIndex).Text) Then
                Beep()
                txtDueBack.SelectedIndex = intGuessDueBack()
            End If
        End If

        'Force change event to save time/comments so that a flag set in change events is reset
        If optButton0.Checked Then
            msUpdateUserStatus(conIN)
        ElseIf optButton1.Checked Then
            msUpdateUserStatus(conOUT)
        ElseIf optButton2.Checked Then
            msUpdateUserStatus(conMEETING)
        ElseIf optButton3.Checked Then
            msUpdateUserStatus(conDONOTDISTURB)
        ElseIf optButton4.Checked Then
            msUpdateUserStatus(conGONE)
        ElseIf optButton5.Checked Then
            msUpdateUserStatus(conOTHER)
        End If
    End Sub

    ''' <summary>
    ''' Re-evaluates the checked status so the Update button state stays current after a comment
    ''' edit. The comment text itself is read from the box in btnUpdate_Click.
    ''' </summary>
    Private Sub txtComments_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtComments.TextChanged
        If optButton0.Checked Then
            msUpdateUserStatus(conIN)
        ElseIf optButton1.Checked Then
            msUpdateUserStatus(conOUT)
        ElseIf optButton2.Checked Then
            msUpdateUserStatus(conMEETING)
        ElseIf optButton3.Checked Then
            msUpdateUserStatus(conDONOTDISTURB)
        ElseIf optButton4.Checked Then
            msUpdateUserStatus(conGONE)
        ElseIf optButton5.Checked Then
            msUpdateUserStatus(conOTHER)
        End If
    End Sub


    ''' <summary>
    ''' Every status change passes through here, and the stored number is what btnUpdate_Click later
    ''' maps to the status text. In, Other and Gone for Day never need a due-back time. The
    ''' remaining states disable Update and show lblWarn while the empty entry is selected.
    ''' </summary>
    Private Sub msUpdateUserStatus(ByVal intStatus As Integer)
        'Store user state number
        Session("exit_userstateno") = intStatus
        'Grey out parms

        If intStatus = conOTHER Then
            cboBox.Enabled = True
        Else
            cboBox.Enabled = False
        End If

        If intStatus = conIN Or intStatus = conOTHER Or intStatus = conGONE Then
            'Note footer does not need to be set here
            lblWarn.Visible = False
            btnUpdate.Enabled = True

        ElseIf txtDueBack.SelectedIndex = txtDueBack.Items.Count - 1 And intStatus <> conIN And intStatus <> conOTHER And intStatus <> conGONE Then
            lblWarn.Visible = True
            btnUpdate.Enabled = False
        Else
            lblWarn.Visible = False
            btnUpdate.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Suggests the slot one quarter-hour past the current time rounded up to a quarter, using the
    ''' server time shifted by TIMEZONE_DIF minutes. At 09:20, 9 * 4 = 36, plus 2 for minutes over
    ''' 15 gives 38 (09:30), plus 1 gives 39 (09:45). At exactly 09:00 it gives 37 (09:15).
    ''' </summary>
    Private Function intGuessDueBack()
        Dim dteNow As Date = Now.AddMinutes(Session("TIMEZONE_DIF"))
        Dim intHour As Integer = Val(Format(dteNow, "HH"))
        Dim intSlot As Integer
        Dim intMin As Integer = Val(Format(dteNow, "mm"))

        If (intHour < 0) Or (intHour > 23) Then
            'Default to 'Other'
            intGuessDueBack = txtDueBack.Items.Count - 2
        Else
            intSlot = intHour * 4
            If intMin > 45 Then
                intSlot += 4
            ElseIf intMin > 30 Then
                intSlot += 3
            ElseIf intMin > 15 Then
                intSlot += 2
            ElseIf intMin > 0 Then
                intSlot += 1
            End If
            ' Late in the day the result runs past the time slots: 23:31 to 23:45 gives 96
            ' ("Other"), and after 23:45 it gives 97, the empty entry.
            intGuessDueBack = intSlot + 1
        End If
    End Function


    ''' <summary>
    ''' Looks up the logged-in user's first name, surname and phone in tblStaff by Staff ID. With no
    ''' matching row, the earlier session values stay as they are. A database error sends the user
    ''' to the warning page.
    ''' </summary>
    Private Sub msGetFullUserName()
        Dim nowerror As OleDb.OleDbException
        Dim nowcom As OleDb.OleDbCommand
        Dim nowds As OleDb.OleDbDataReader

        Try
            OleDbConnection2.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            OleDbConnection2.Open()
            nowcom = New OleDb.OleDbCommand("SELECT [strFirstName], [Surname], [Phone Number] FROM tblStaff WHERE [Staff ID] = ?", OleDbConnection2)
            nowcom.Parameters.Add("@StaffID", Session("username") & "")
            nowds = nowcom.ExecuteReader
            If nowds.Read Then
                Session("exit_userfullname") = getDBFieldString(nowds, 0) & " " & getDBFieldString(nowds, 1)
                Session("exit_userphone") = getDBFieldString(nowds, 2)
            Else
            End If

            nowds.Close()
            OleDbConnection2.Close()
        Catch nowerror
            OleDbConnection2.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E30003).<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try

    End Sub

    ''' <summary>
    ''' Adds an audit row only when gbolAuditUsers is set. It uses the caller's open connection and
    ''' closes it only on an error, which sends the user to the warning page.
    ''' </summary>
    Private Sub msUpdateAudit(ByVal strOpt As String, ByVal strBy As String, ByVal strUsersName As String, ByVal bolUpdateStatus As Boolean, ByVal OleConn As OleDb.OleDbConnection)
        Dim cmd As OleDb.OleDbCommand

        On Error GoTo Aud_Err
        If gbolAuditUsers Then
            cmd = New OleDb.OleDbCommand("INSERT INTO tblAudit ([strName], [strLocation], [strLastChangeBy]) VALUES (?, ?, ?)", OleConn)
            cmd.Parameters.Add("@strName", strUsersName & "")
            cmd.Parameters.Add("@strLocation", strOpt & "")
            ' The audit time uses the unshifted server time, and the name after "by" is strBy
            ' trimmed.
            cmd.Parameters.Add("@strLastChangeBy", Format(Now(), conDATEFORMAT) & " by " & Trim(strBy) & " (" & Request.UserHostAddress & ")")
            cmd.ExecuteNonQuery()
        End If
        Exit Sub
Aud_Err:
        OleConn.Close()
        Session.Add("txtWarn", gstrSystem & " was unable to update the 'tblAudit' table (E30005).<p>")
        Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
    End Sub

    ''' <summary>
    ''' For each of two per-user ini settings, a failed read stores the default ("Out" or "0") in
    ''' the session and writes it back to the ini file, so later reads find a value.
    ''' </summary>
    Sub msReadSettings(ByVal strCurrentOpId As String)
        Dim bolFlag As Integer

        gfImpersonate(False, "", "", "")
        bolFlag = gIniRead("User Settings - " & strCurrentOpId, "DefaultExitStatus", Session("exit_gbolStaffTracker_DefaultExitStatus"))
        If bolFlag = False Then
            Session("exit_gbolStaffTracker_DefaultExitStatus") = "Out"
            gIniWrite("User Settings - " & strCurrentOpId, "DefaultExitStatus", Session("exit_gbolStaffTracker_DefaultExitStatus"))
        End If

        bolFlag = gIniRead("User Settings - " & strCurrentOpId, "DefaultTimeDisplay", Session("exit_gbolStaffTracker_DefaultTimeDisplay"))
        If bolFlag = False Then
            Session("exit_gbolStaffTracker_DefaultTimeDisplay") = "0"
            gIniWrite("User Settings - " & strCurrentOpId, "DefaultTimeDisplay", Session("exit_gbolStaffTracker_DefaultTimeDisplay"))
        End If

    End Sub
    ''' <summary>
    ''' Fills cboUser with every staff member except the logged-in user, ordered by first name and
    ''' surname. An ID passed in exitchangerotheruser_name preselects its user, matched without
    ''' regard to case, and the session value is cleared so it applies only once.
    ''' </summary>
    Private Sub msGetUserList()
        'Get list of users
        Dim nowerror As OleDb.OleDbException
        Dim nowcon As New OleDb.OleDbConnection()
        Dim nowcommand As OleDb.OleDbCommand
        Dim rstRecordSet As OleDb.OleDbDataReader
        Dim strLoggedUserId As String

        strLoggedUserId = ""
        Try
            If Not IsNothing(Session("exitchangerotheruser_name")) Then
                strLoggedUserId = Session("exitchangerotheruser_name")
            End If
            Session.Item("exitchangerotheruser_name") = Nothing

            nowcon.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            nowcon.Open()
            nowcommand = New OleDb.OleDbCommand("SELECT [strFirstName], [Surname], [Staff ID] FROM tblStaff WHERE [Staff ID] <> ? ORDER BY [strFirstName], [Surname]", nowcon)
            nowcommand.Parameters.Add("@StaffID", Session("username") & "")
            rstRecordSet = nowcommand.ExecuteReader()
            While rstRecordSet.Read()
                Dim strThisUserName As New ListItem
                strThisUserName.Text = getDBFieldString(rstRecordSet, 0) & " " & getDBFieldString(rstRecordSet, 1)
                strThisUserName.Value = getDBFieldString(rstRecordSet, 2)
                If LCase(strThisUserName.Value) = LCase(strLoggedUserId) Then
                    strThisUserName.Selected = True
                    ' Clearing the ID stops any later row from also being selected.
                    strLoggedUserId = ""
                End If
                cboUser.Items.Add(strThisUserName)
            End While
            'If no users to exit for then disable update button
            If cboUser.Items.Count < 1 Then
                btnUpdate.Enabled = False
            End If
            nowcon.Close()
        Catch nowerror
            nowcon.Close()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E30006).<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try
    End Sub

End Class
