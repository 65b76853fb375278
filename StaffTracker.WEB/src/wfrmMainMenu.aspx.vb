' Drives the main staff board page: on each request it checks the login and registration, loads
' the user's settings into ViewState, and on pre-render rebuilds the staff grid, department tabs,
' mail icon, arrival alerts and the user's own status controls from the database. The user's
' status is held in three places that must agree: ViewState, the Session keys userstatus,
' userstateno, userdueback and usercomments, and the user's tblLocation row, keyed by strF2 equal
' to the username. The radio buttons, the due-back list and the comments box all send status
' changes through msUpdateUserStatus, which writes that row and an audit entry. Due-back times are
' stored in server time and shown in the user's time, shifted by the Session TIMEZONE_DIF minutes
' worked out at login. Most menu clicks either set a popup size and form name in Session and
' transfer to a loader page, or write script that opens a window.
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GarsaVia.Web.UI.SmartLinks

Public Class wfrmMainMenu
	Inherits System.Web.UI.Page

	Protected WithEvents btnGridName As System.Web.UI.WebControls.Button
	Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
	Protected WithEvents lblMyStatus As System.Web.UI.WebControls.Label
	Protected WithEvents Label1 As System.Web.UI.WebControls.Label
	''' <summary>
	''' Status names for the Other option: four fixed entries plus the second column of every
	''' tblOther row, filled in Page_Init. The list is enabled only while Other is the chosen state.
	''' </summary>
	Protected WithEvents cboBox As System.Web.UI.WebControls.DropDownList
	''' <summary>
	''' Despite its prefix this is a drop-down. It holds 96 quarter-hour slots, where index = hour *
	''' 4 + quarter, followed by "Other" at 96 and a blank at 97. Code throughout treats Count - 1
	''' as the blank and Count - 2 as the number of slots.
	''' </summary>
	Protected WithEvents txtDueBack As System.Web.UI.WebControls.DropDownList
	''' <summary>
	''' The six radio buttons map in order to In, Out, Meeting, Do Not Disturb, Gone for Day and
	''' Other.
	''' </summary>
	Protected WithEvents optButton0 As System.Web.UI.WebControls.RadioButton
	Protected WithEvents optButton1 As System.Web.UI.WebControls.RadioButton
	Protected WithEvents optButton2 As System.Web.UI.WebControls.RadioButton
	Protected WithEvents optButton3 As System.Web.UI.WebControls.RadioButton
	Protected WithEvents optButton4 As System.Web.UI.WebControls.RadioButton
	Protected WithEvents optButton5 As System.Web.UI.WebControls.RadioButton
	Protected WithEvents Label2 As System.Web.UI.WebControls.Label

	Protected WithEvents OleDbSelectCommand1 As System.Data.OleDb.OleDbCommand
	Protected WithEvents OleDbInsertCommand1 As System.Data.OleDb.OleDbCommand
	Protected WithEvents OleDbUpdateCommand1 As System.Data.OleDb.OleDbCommand
	Protected WithEvents OleDbDeleteCommand1 As System.Data.OleDb.OleDbCommand
	''' <summary>
	''' The adapter's select command is rebuilt on every pre-render in msExecuteQuery. The insert,
	''' update and delete commands are attached here but are given no text.
	''' </summary>
	Protected WithEvents OleDbDataAdapter1 As System.Data.OleDb.OleDbDataAdapter
	Protected WithEvents DataSet1 As System.Data.DataSet
	''' <summary>
	''' Connects to the database named by gstrDatabaseName, which holds tblStaff. OleDbConnection1
	''' instead opens ContFN, which holds tblLocation, tblMessage and tblAudit.
	''' </summary>
	Protected WithEvents OleDbConnection2 As System.Data.OleDb.OleDbConnection
	Protected WithEvents lblWarn As System.Web.UI.WebControls.Label
	''' <summary>
	''' The staff grid is a Repeater despite its name. It is bound to DataSet1 on every pre-render.
	''' </summary>
	Protected WithEvents DataGrid1 As System.Web.UI.WebControls.Repeater
	''' <summary>
	''' Department tabs, bound in msExecuteQuery to rows that each hold a flag, a label that may be
	''' cut short, and the full department name.
	''' </summary>
	Protected WithEvents Picker As System.Web.UI.WebControls.Repeater
	Protected WithEvents lblRego1 As System.Web.UI.WebControls.Label
	Protected WithEvents lblRego2 As System.Web.UI.WebControls.Label
	Protected WithEvents txtComments As System.Web.UI.WebControls.TextBox
	Protected WithEvents Image1 As System.Web.UI.WebControls.Image
	Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection
	Protected WithEvents Label4 As System.Web.UI.WebControls.Label
	Protected WithEvents imgMail As System.Web.UI.WebControls.Image
	Protected WithEvents ImageButton1 As System.Web.UI.WebControls.ImageButton
	Protected WithEvents lblBlankMenuNag As System.Web.UI.WebControls.Label
	Protected WithEvents MenuLink1 As GarsaVia.Web.UI.SmartLinks.MenuLink
	Protected WithEvents btnHelp As System.Web.UI.HtmlControls.HtmlButton

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		OleDbConnection1 = New System.Data.OleDb.OleDbConnection
		OleDbSelectCommand1 = New System.Data.OleDb.OleDbCommand
		OleDbInsertCommand1 = New System.Data.OleDb.OleDbCommand
		OleDbUpdateCommand1 = New System.Data.OleDb.OleDbCommand
		OleDbDeleteCommand1 = New System.Data.OleDb.OleDbCommand
		OleDbDataAdapter1 = New System.Data.OleDb.OleDbDataAdapter
		DataSet1 = New System.Data.DataSet
		OleDbConnection2 = New System.Data.OleDb.OleDbConnection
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

#End Region

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
		' Runs on the first request only.
		If IsPostBack = False Then

			lblWarn.Style.Add("TEXT-ALIGN", "center")
			lblWarn.Visible = False

			' The fixed entries come first, and the tblOther names follow in reader order.
			cboBox.Items.Add("Break")
			cboBox.Items.Add("Leave")
			cboBox.Items.Add("Other")
			cboBox.Items.Add("Unknown")
			cboBox.Enabled = False

			Dim conStatus As New OleDbConnection
			Try
				Dim rsStatus As OleDbDataReader
				Dim comStatus As New OleDbCommand

				conStatus.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
				conStatus.Open()
				comStatus.CommandText = "SELECT * FROM tblOther"
				comStatus.Connection = conStatus
				rsStatus = comStatus.ExecuteReader

				While rsStatus.Read
					' Column index 1 of each tblOther row supplies the name, with spaces trimmed
					' from both ends.
					cboBox.Items.Add(getDBFieldString(rsStatus, 1).Trim)
				End While

				rsStatus.Close()
				conStatus.Close()
			Catch exConStatus As OleDbException
				conStatus.Close()
			End Try

			' Called here so the label shows before any status is saved. It is refreshed again
			' after each save in msUpdateUserStatus.
			msUpdateStatusTitle()

			' Clears the flags that btnGridNameClick and the change-user menu set before opening
			' wfrmExit, so none of them carries over into a fresh view.
			Session("exitchangerotheruser") = Nothing
			Session("exitchangerotheruser_name") = Nothing
			Session("exit_changeuser") = Nothing

		End If
	End Sub


	''' <summary>
	''' Sets up the session and the page view, checks the login and registration, writes the title
	''' and refresh timer, and then decides whether to pop up the status reminder.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		Dim bolNotify As Boolean
		Dim i As Integer
		Dim strState As String
		Dim strName As String
		Dim strAutoConnect As String
		Dim strExternalSiteTitle As String = ""

		' With buffering on, the Flush sends the title and refresh timer before any later
		' script output. NoCache makes each refresh run the page again.
		Response.BufferOutput = True
		Response.Cache.SetCacheability(HttpCacheability.NoCache)

		' The physical application path, used below to locate the menu XML files.
		WEB_DIR = Request.ServerVariables("APPL_PHYSICAL_PATH")

		' Runs once per login, because the flag is set to "false" below and later requests skip
		' this block.
		If Session("loggingin") = "true" Then
			' Must come first, because every time shown or saved afterwards uses the time zone
			' offset this call stores.
			msCalculateTimeZoneDifference()

			' Cleared so that msUpdateAudit logs the first status of this login, even when it
			' equals the last state before it.
			Session("previousstate") = Nothing

			Session("userstatus") = "In"
			ViewState("userstatus") = "In"

			'default state to In
			Session("userstateno") = conIN
			ViewState("userstateno") = conIN
			Session("userdueback") = 0
			Session("usercomments") = ""
			optButton0.Checked = True

			' Stored as yyyy/MM/dd HH:mm:ss so that DateDiff can parse it back.
			Session("userlastprompt") = Format(Now, conDATEFORMAT)
			Session("loggingin") = "false"

			' Checks external sites 0 to 5 in the system-wide INI settings. A missing site name or
			' title becomes empty, and a missing auto-connect flag becomes "0".
			For i = 0 To 5
				If gIniRead("System-wide Settings", "ExternalSite #" & i, strName) Then
					If gIniRead("System-wide Settings", "ExternalSiteTitle #" & i, strExternalSiteTitle) Then
					Else
						strExternalSiteTitle = ""
					End If
				Else
					strName = ""
				End If

				If gIniRead("System-wide Settings", "ExternalSiteAutoConnect #" & i, strAutoConnect) Then
				Else
					strAutoConnect = "0"
				End If

				' Opens only auto-connect sites whose lower-cased path ends with the 16 characters
				' stafftracker.mdb. Each opens in its own grid window and is passed the encoded
				' path and title.
				If strAutoConnect = "1" And Right(LCase(strName), 16) = "stafftracker.mdb" Then
					strName = Server.UrlEncode(strName.Trim)

					Response.Write("<script language=""javascript"">" & _
					"xwidth=780;" & "xheight=546;" & "xleft=5000;" & "xtop=5000;" & _
					"window.open('wfrmViewGrid.aspx?view=" & strName & "&title=" & Server.UrlEncode(strExternalSiteTitle & "") & "', '_blank', """ & _
						"directories=no, " & Session("menubar") & ", resizable=no, scrollbars=no, toolbar=no " & _
						"height="" + xheight + "" width="" + xwidth + "" top="" + xtop + "" left="" + xleft, false);" & _
				" </script>")
				End If
			Next

			gIniRead("User Settings - " & Session("username"), "MinStartup", ViewState("gbolStaffTracker_MinStartup"))
			If ViewState("gbolStaffTracker_MinStartup") = "True" Then
				'run minimised stuff here
			End If
		End If

		' Runs on the first request of a page view for a logged-in user. ViewState username is set
		' at the end of this block, so the settings, lists and location row are prepared once per
		' view.
		If Session("username") <> "" And ViewState("username") = "" Then
			Call msReadSettings(Session("username"))

			' Builds the list in 12-hour form when DefaultTimeDisplay is "0". Worked hours: i = 0
			' gives 00:00 AM and i = 12 gives 12:00 PM; from i = 13 the hour is reduced by 12, so
			' i = 13 gives 01:00 PM. Otherwise the slots read 00:00 to 23:45.
			Dim strAMPM As String = "AM"
			Dim intHourCorrection As Integer = 0
			For i = 0 To 23
				If i = 12 Then
					strAMPM = "PM"
				ElseIf i = 13 Then
					intHourCorrection = 12
				End If
				If ViewState("gbolStaffTracker_DefaultTimeDisplay") = "0" Then
					txtDueBack.Items.Add(Format(Format(i - intHourCorrection, "00"), "") & ":00 " & strAMPM)
					txtDueBack.Items.Add(Format(Format(i - intHourCorrection, "00"), "") & ":15 " & strAMPM)
					txtDueBack.Items.Add(Format(Format(i - intHourCorrection, "00"), "") & ":30 " & strAMPM)
					txtDueBack.Items.Add(Format(Format(i - intHourCorrection, "00"), "") & ":45 " & strAMPM)
				Else
					txtDueBack.Items.Add(Format(i, "00") & ":00")
					txtDueBack.Items.Add(Format(i, "00") & ":15")
					txtDueBack.Items.Add(Format(i, "00") & ":30")
					txtDueBack.Items.Add(Format(i, "00") & ":45")
				End If
			Next
			' These two items follow the 96 slots. Selecting the blank last item means the user
			' has no due-back time.
			txtDueBack.Items.Add("Other")
			txtDueBack.Items.Add("")
			txtDueBack.SelectedIndex = txtDueBack.Items.Count - 1

			' Restarts the prompt timer used by the In reminder at the end of Page_Load.
			Session("userlastprompt") = Format(Now, conDATEFORMAT)

			ViewState("userother") = ""

			' The tab filter starts at the user's default department. A value of "All Staff" or an
			' empty value shows every row.
			ViewState("userfilter") = ViewState("gbolStaffTracker_DefaultDepartment")

			' Each column's sort flag starts at "a". Because msHandleSort flips the flag, the
			' first click on a header sorts that column descending.
			ViewState("sortName") = "a"
			ViewState("sortStatus") = "a"
			ViewState("sortPhone") = "a"
			ViewState("sortLocation") = "a"
			ViewState("sortDue Back") = "a"
			ViewState("sortComments") = "a"
			ViewState("sortLast Change By") = "a"

			' Order matters here: msGetFullUserName fills userfullname, userphone and
			' userdepartment, and msCheckLocationRecord copies them into a new tblLocation row.
			Call msGetFullUserName()
			Call msCheckLocationRecord()

			' Restores the controls from Session, so a new view of the page shows the state
			' already saved in this session.
			If ViewState("username") = "" Then
				If Session("userstatus") <> "" Then
					ViewState("userstatus") = Session("userstatus")
				Else
					ViewState("userstatus") = "In"
				End If
				' A zero or empty state number counts as false here and falls back to In.
				If Session("userstateno") Then
					ViewState("userstateno") = Session("userstateno")
					Select Case ViewState("userstateno")
						Case conIN : optButton0.Checked = True
						Case conOUT : optButton1.Checked = True
						Case conMEETING : optButton2.Checked = True
						Case conDONOTDISTURB : optButton3.Checked = True
						Case conGONE : optButton4.Checked = True
						Case conOTHER : optButton5.Checked = True
					End Select
				Else
					ViewState("userstateno") = conIN
					optButton0.Checked = True
				End If

				' Index 0 is the 00:00 slot, which counts as false here, so that slot is not
				' restored.
				If Session("userdueback") Then
					txtDueBack.SelectedIndex = Session("userdueback")
				End If
				If Session("usercomments") <> "" Then
					txtComments.Text = Session("usercomments")
				End If

				If Session("userlastprompt") = "" Then
					Session("userlastprompt") = Format(Now, conDATEFORMAT)
				End If
			End If

			ViewState("username") = Session("username")

			' A tab handed over in Session overrides the default department once, and is then
			' cleared.
			If Session("tabforceview") <> Nothing Then
				ViewState("userfilter") = Session("tabforceview")
				Session("tabforceview") = Nothing
			End If
		ElseIf ViewState("username") = "" Then
			Server.Transfer("wfrmLoadLogin.aspx")
			Exit Sub
		End If

		' Registration is checked once per page view, and the result is kept in ViewState.
		If ViewState("validrego") = "" Then
			'check component for rego
			If Main() = False Then
				' When Main reports a failure, its gstrErrorMsg is shown on the error page.
				Session.Add("txtWarn", gstrErrorMsg)
				Server.Transfer("wfrmErrorMsg.aspx", False)
				Exit Sub
			End If

			ImageButton1.ToolTip = "©2001-2004 Sample Vendor"

			If gfCheckAuthoCode(gintNumUser) = False Then
				gstrErrorMsg = "Staff Tracker.WEB detected invalid registration details (E20006)."
				Session.Add("txtWarn", gstrErrorMsg)
				Server.Transfer("wfrmErrorMsg.aspx", False)
			Else
				ViewState("validrego") = "True"

				' The restored status is first written to tblLocation here.
				msUpdateUserStatus(ViewState("userstateno"))

				lblRego1.Text = "© 2001-2004 Sample Vendor"
				lblRego2.Text = "Licensed to: " & Cust_Name

				lblRego1.Style.Add("TEXT-ALIGN", "right")
				lblRego2.Style.Add("TEXT-ALIGN", "right")
			End If

			' Sets the default sort from the user settings. "Status" sorts on strLocation, while
			' "Phone" and "Location" use strPhoneExt and strPhone, the same mapping as
			' msHandleSort. Any other value sorts by name.
			Select Case ViewState("gbolStaffTracker_DefaultSortColumn")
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
				Case Else
					ViewState("currentsort") = "Name"
					ViewState("sortOrder") = "strName ASC"
			End Select
		End If

		' Users with super rights get menuData.xml. All other users get menuData2.xml.
		If Session("usersuperrights") = True Then
			MenuLink1.XmlDataSource = WEB_DIR & "/menuData.xml"
		Else
			MenuLink1.XmlDataSource = WEB_DIR & "/menuData2.xml"
		End If

		MenuLink1.DataBind()

		' The title and refresh script are written straight into the response ahead of the page
		' markup. The user name is HTML-encoded first.
		Response.Write("<TITLE>Staff Tracker.WEB : (" & Server.HtmlEncode(Session("username") & "") & ")</TITLE>")

		' Calls the client function myfunc every RefreshRateFull milliseconds. msReadSettings sets
		' this interval to a value between 10000 and 600000.
		Response.Write("<script language=""javascript"">" & vbCrLf & _
		"<!--" & vbCrLf & _
		"window.setInterval(""myfunc()"", " & ViewState("gbolStaffTracker_RefreshRateFull") & ");" & vbCrLf & _
		"//-->" & vbCrLf & _
		"</script>")

		Response.Flush()

		' A prompt delay of 0 turns the reminders off.
		If gintPromptDelay <> 0 Then
			'msPromptExit =============================='
			If ViewState("userstatus") = "In" Then
				' The delay is counted in hours: with gintPromptDelay = 2, the In reminder fires
				' once 120 minutes have passed since userlastprompt.
				If DateDiff("n", Session("userlastprompt"), Format(Now, conDATEFORMAT)) >= (gintPromptDelay * 60) Then
					bolNotify = True
				End If
			Else
				' When the user is away, the due-back time is compared with the user's clock, and
				' under forced due-back the reminder fires once the user is more than 30 minutes
				' late. Example: due back 10:00 AM at a user time of 10:45 AM gives 45 minutes, so
				' bolNotify is set. Blank and Other are skipped.
				strState = txtDueBack.SelectedValue
				If strState <> "" And strState <> "Other" Then
					If gbolForceDueBack = True And DateDiff("n", strState, Format(Now.AddMinutes(Session("TIMEZONE_DIF")), "hh:mm tt")) > 30 Then
						bolNotify = True
					End If
				End If
			End If
		End If

		' The reminder opens wfrmExit in a centred 780 by 230 window and sets exitupdatestatus.
		' This window then closes itself.
		If bolNotify = True Then
			Session("exitupdatestatus") = "yes"
			Response.Write("<script>xwidth=780;xheight=230;xleft=(screen.availWidth - xwidth)/2 - 5;xtop=(screen.availHeight - xheight)/2 - 10;window.open('wfrmExit.aspx', '_blank', '" & _
				"directories=no, " & _
				Session("menubar") & "," & _
				" resizable=no, scrollbars=no, toolbar=no " & _
				"height=' + xheight + ' width=' + xwidth + ' top=' + xtop + ' left=' + xleft, false);window.opener = self;window.close();</script>")
		Else
			' Clears the flag so that an earlier reminder does not linger.
			Session("exitupdatestatus") = Nothing
		End If
	End Sub

	''' <summary>
	''' Saves the state of the checked radio button. The checks start with In and stop at the first
	''' checked button found.
	''' </summary>
	Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
		If optButton0.Checked = True Then
			msUpdateUserStatus(conIN)
		ElseIf optButton1.Checked = True Then
			msUpdateUserStatus(conOUT)
		ElseIf optButton2.Checked = True Then
			msUpdateUserStatus(conMEETING)
		ElseIf optButton3.Checked = True Then
			msUpdateUserStatus(conDONOTDISTURB)
		ElseIf optButton4.Checked = True Then
			msUpdateUserStatus(conGONE)
		ElseIf optButton5.Checked = True Then
			msUpdateUserStatus(conOTHER)
		End If
	End Sub

	Private Sub txtDueBack_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDueBack.SelectedIndexChanged
		' Blank and Other skip the time check and are saved as they are.
		If txtDueBack.Items(txtDueBack.SelectedIndex).Text <> "" And txtDueBack.Items(txtDueBack.SelectedIndex).Text <> "Other" Then
			' This compares the chosen slot with the user's clock, the server's plus TIMEZONE_DIF.
			If (TimeValue(Format(Now.AddMinutes(Session("TIMEZONE_DIF")), conDATEFORMAT)) > TimeValue(txtDueBack.Items(txtDueBack.SelectedIndex).Text)) Then
				Beep()
				' Selecting the blank item first empties SelectedValue. This makes intGuessDueBack
				' compute a new slot instead of returning the index just picked.
				txtDueBack.SelectedIndex = txtDueBack.Items.Count - 1
				txtDueBack.SelectedIndex = intGuessDueBack()
			End If
		End If
		' Every change in the list saves the status at once.
		btnUpdate_Click(sender, e)
	End Sub

	''' <summary>
	''' The clicked grid button's CommandName carries the other user's ID. Only users whose
	''' usermodifyother is "true", in any letter case, get the change popup; for anyone else the
	''' click does nothing.
	''' </summary>
	Sub btnGridNameClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
		If LCase(Session("usermodifyother")) = "true" Then
			Session("exitchangerotheruser_name") = CType(sender, System.Web.UI.WebControls.Button).CommandName.Trim
			Session("exitchangerotheruser") = "Yes"
			Response.Write("<script>xwidth=780;xheight=230;xleft=(screen.availWidth - xwidth)/2 - 5;xtop=(screen.availHeight - xheight)/2 - 10;window.open('wfrmExit.aspx', '_blank', '" & _
				"directories=no, " & _
				Session("menubar") & "," & _
				" resizable=no, scrollbars=no, toolbar=no " & _
				"height=' + xheight + ' width=' + xwidth + ' top=' + xtop + ' left=' + xleft, false);window.opener = self;window.close();</script>")
		End If
	End Sub

	''' <summary>
	''' Runs after all postback events, so the grid and controls reflect any status saved during
	''' them.
	''' </summary>
	Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
		msExecuteQuery()
	End Sub

	''' <summary>
	''' Rebuilds all data-driven content in this order: grid, department tabs, mail icon, arrival
	''' alerts, the log-out message check, and then syncing the user's own controls with their
	''' tblLocation row. Any OleDbException ends on the warning page.
	''' </summary>
	Private Sub msExecuteQuery()
		Try

			'POPULATE GRID
			OleDbConnection1.ConnectionString = gfGetDBConnectionString(ContFN)
			OleDbConnection1.Open()

			OleDbDataAdapter1.SelectCommand.Connection = OleDbConnection1
			OleDbDataAdapter1.SelectCommand.CommandText = "SELECT strLocation, strName, strPhoneExt, strPhone, strDueBack, strComments, strLastChangeBy, strF1, strF2 FROM tblLocation"

			' The filter is a department name, compared with strPhone and passed as a parameter.
			If ViewState("userfilter") <> "" And ViewState("userfilter") <> "All Staff" Then
				OleDbDataAdapter1.SelectCommand.CommandText += " WHERE strPhone=?"
				OleDbDataAdapter1.SelectCommand.Parameters.Add(New OleDbParameter("@filter", ViewState("userfilter") & ""))
			End If

			' The ORDER BY text comes from ViewState, but mfOrderClause first checks it against
			' the known columns.
			OleDbDataAdapter1.SelectCommand.CommandText += " ORDER BY " & mfOrderClause(ViewState("sortOrder") & "")
			DataSet1.Clear()
			OleDbDataAdapter1.Fill(DataSet1)
			DataGrid1.DataSource = DataSet1
			DataGrid1.DataBind()


			' Tab table columns: thing0 holds a flag, thing1 the label shown and thing2 the full
			' department name.
			Dim tbl As DataTable = msMakeTable("thing0", "thing1", "thing2")

			Dim row(2) As Object
			Dim ds As DataSet = New DataSet("aNewDataSet")
			Dim i, Len1, Len3 As Integer


			tbl.BeginLoadData()
			row(0) = "True"
			row(1) = ViewState("gbolStaffTracker_DefaultDepartment")
			row(2) = ViewState("gbolStaffTracker_DefaultDepartment")

			' Len1 tracks the width used, counting 2 extra characters per tab, and tabs are added
			' while the total stays at most 94. A name that doesn't fit is cut to the room left.
			' Example: "All Staff" gives Len1 = 11. A 10-character name at Len1 = 90 would need
			' 102, so it is cut to 94 - 90 - 2 = 2 characters and Len1 becomes 94, which ends
			' further tabs.
			Len1 = Len(row(1)) + 2
			tbl.LoadDataRow(row, True)
			For i = 1 To 6
				If Len1 < 94 Then
					If ViewState("gbolStaffTracker_OtherDepartments(" & i & ")") <> "" Then
						row(0) = "True"
						If Len1 + Len(ViewState("gbolStaffTracker_OtherDepartments(" & i & ")")) + 2 <= 94 Then
							row(1) = ViewState("gbolStaffTracker_OtherDepartments(" & i & ")")
						Else
							' With no room left at all, the loop stops outright.
							Len3 = 94 - Len1 - 2
							If Len3 > 0 Then
								row(1) = Left$(ViewState("gbolStaffTracker_OtherDepartments(" & i & ")"), Len3)
							Else
								Exit For
							End If
						End If
						' The third column keeps the full name, even when the label has been cut.
						row(2) = ViewState("gbolStaffTracker_OtherDepartments(" & i & ")")
						Len1 += Len(row(1)) + 2
						tbl.LoadDataRow(row, True)
					End If
				End If
			Next
			tbl.EndLoadData()
			ds.Tables.Add(tbl)
			Picker.DataSource = ds
			Picker.DataBind()

			Dim rsFind As OleDbDataReader
			Dim comFind As OleDbCommand

			' Shows the mail icon when any message row is addressed to this user.
			comFind = New OleDbCommand("SELECT dteWhen, strNameFrom, strMessage, strReturnNo FROM tblMessage WHERE strNameTo = ?", OleDbConnection1)
			comFind.Parameters.Add(New OleDbParameter("@nameto", ViewState("username") & ""))
			rsFind = comFind.ExecuteReader

			If rsFind.Read Then
				imgMail.Visible = True
			Else
				imgMail.Visible = False
			End If

			rsFind.Close()

			' not interested in what we are returned as part of this, rather we just want to use it to display the 'in' notifications
			Dim strW As String = ""
			Dim colNotify As New ArrayList
			Dim strTemp As String
			'see if any people have entered that require notification
			Dim rsNotify As OleDbDataReader
			Dim comNotify As OleDbCommand
			OleDbConnection2.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
			OleDbConnection2.Open()
			' Checks every other staff member for a notify_ flag in this session. Their IDs are
			' collected in reader order.
			comNotify = New OleDbCommand("SELECT [Staff ID], strFirstName, Surname FROM tblStaff WHERE [Staff ID] <> ? ORDER BY [Staff ID]", OleDbConnection2)
			comNotify.Parameters.Add(New OleDbParameter("@staffid", Session("username") & ""))
			rsNotify = comNotify.ExecuteReader
			While rsNotify.Read
				' A "notify_" flag is set per staff ID elsewhere. Clearing it once that
				' person shows as In means each arrival is announced only once.
				If Session("notify_" & getDBFieldString(rsNotify, 0)) Then
					' Joins the placeholders as "?, ?, ?" to form the IN list.
					If strW <> "" Then
						strW = strW & ", "
					End If
					' Builds one ? per flagged colleague. Parameters are added in the same
					' order as colNotify.
					strW = strW & "?"
					colNotify.Add(getDBFieldString(rsNotify, 0).Trim)
				End If
			End While
			rsNotify.Close()
			' The staff database is no longer needed. The In lookup below runs against tblLocation
			' on OleDbConnection1.
			OleDbConnection2.Close()
			OleDbConnection2.Dispose()

			If strW <> "" Then

				strTemp = ""
				' Finds the flagged people whose row now shows In. strF2 holds the staff ID,
				' matching the IDs collected above.
				comNotify = New OleDbCommand("SELECT strName, strF2 FROM tblLocation WHERE strLocation = 'In' AND strF2 IN (" & strW & ")", OleDbConnection1)
				Dim intParam As Integer
				For intParam = 0 To colNotify.Count - 1
					comNotify.Parameters.Add(New OleDbParameter("@id" & intParam, colNotify(intParam)))
				Next
				rsNotify = comNotify.ExecuteReader
				While rsNotify.Read
					If strTemp <> "" Then
						strTemp = strTemp & ", "
					End If
					strTemp = strTemp & getDBFieldString(rsNotify, 0).Trim
					Session("notify_" & getDBFieldString(rsNotify, 1).Trim) = Nothing
				End While
				If strTemp <> "" Then

					' The names pass through mfScriptString before going into the single-quoted
					' alert text. The alert appears once, one second after load, because the timer
					' clears itself.
					Response.Write("<script language=""javascript"">" & vbCrLf & _
						"<!--" & vbCrLf & _
						"var nfi = window.setInterval(""nf()"", 1000);" & vbCrLf & _
						"function nf() {" & vbCrLf & _
						"alert('The following people are now in: " & mfScriptString(strTemp) & "');" & vbCrLf & _
						"window.clearInterval(nfi);" & vbCrLf & _
						"}" & vbCrLf & _
						"//-->" & vbCrLf & _
						"</script>")
				End If
				rsNotify.Close()
			End If

			'LOOK FOR MESSAGE 'KICK'

			Dim rsTemp As OleDbDataReader
			Dim comTemp As OleDbCommand

			' A message to this user whose text is the single character Chr(&HFF) makes the page
			' log the user out. The row is deleted before msExitNow is called, so it acts only
			' once.
			comTemp = New OleDbCommand("SELECT * FROM tblMessage WHERE strNameTo = ? AND strMessage = ?", OleDbConnection1)
			comTemp.Parameters.Add(New OleDbParameter("@nameto", ViewState("username") & ""))
			comTemp.Parameters.Add(New OleDbParameter("@message", CStr(Chr(&HFF))))

			rsTemp = comTemp.ExecuteReader
			If rsTemp.Read Then
				rsTemp.Close()
				Dim comDelete As OleDbCommand = New OleDbCommand("DELETE * FROM tblMessage WHERE strNameTo = ? AND strMessage = ?", OleDbConnection1)
				comDelete.Parameters.Add(New OleDbParameter("@nameto", ViewState("username") & ""))
				comDelete.Parameters.Add(New OleDbParameter("@message", CStr(Chr(&HFF))))
				comDelete.ExecuteNonQuery()

				msExitNow()

			End If
			rsTemp.Close()

			Dim comCheck As OleDbCommand
			Dim rsCheck As OleDbDataReader
			Dim strTempState, strTempDueBack, strTempComments As String

			' Reads the user's own row to pick up changes made from another session or by another
			' user.
			comCheck = New OleDbCommand("SELECT strLocation, strDueBack, strComments FROM tblLocation WHERE strF2 = ?", OleDbConnection1)
			comCheck.Parameters.Add(New OleDbParameter("@f2", ViewState("username") & ""))
			rsCheck = comCheck.ExecuteReader

			If rsCheck.Read Then
				strTempState = getDBFieldString(rsCheck, 0)
				strTempDueBack = getDBFieldString(rsCheck, 1)
				' Due-back is stored in server time: it is turned into the user's time, as the grid shows
				' it, before it is compared with the list and selected.
				If strTempDueBack <> "" And strTempDueBack <> "Other" Then strTempDueBack = mfGetDueBack(strTempDueBack)
				strTempComments = getDBFieldString(rsCheck, 2)

				' The controls are reset to the stored values only when the stored state, due-back
				' or comments differ from what this page holds.
				If strTempState <> ViewState("userstatus") Or strTempDueBack <> txtDueBack.Items(Session("userdueback")).Text Or strTempComments <> Session("usercomments") Then
					If strTempDueBack = "" Or strTempDueBack = "Other" Then
						txtDueBack.SelectedValue = strTempDueBack
					Else
						' A 24-hour value, whose hour is above 12, keeps only its first five
						' characters, HH:mm.
						Dim dtTemp As Date = TimeValue(Left(strTempDueBack, 5))
						If dtTemp.Hour > 12 Then
							strTempDueBack = Left(strTempDueBack, 5)
						End If

						' Rebuilds the text in the list's own format so SelectedValue can find it.
						' Example in 12-hour display: 14:15 becomes 02:15, followed by the suffix
						' taken from the last two characters of the time as text.
						If ViewState("gbolStaffTracker_DefaultTimeDisplay") = "0" Then
							' The list writes the hour after midnight as 00, where "hh" gives 12.
							txtDueBack.SelectedValue = IIf(TimeValue(strTempDueBack).Hour = 0, "00", Format(TimeValue(strTempDueBack), "hh")) & ":" & Format(TimeValue(strTempDueBack), "mm") & " " & Right$(TimeValue(strTempDueBack), 2)
						Else
							txtDueBack.SelectedValue = Format(TimeValue(strTempDueBack), "HH") & ":" & Format(TimeValue(strTempDueBack), "mm")
						End If
					End If
					txtComments.Text = strTempComments

					' Clears all the buttons first, so exactly one is checked after the Select
					' below.
					optButton0.Checked = False
					optButton1.Checked = False
					optButton2.Checked = False
					optButton3.Checked = False
					optButton4.Checked = False
					optButton5.Checked = False

					cboBox.Enabled = False

					' Any state not among the five fixed names counts as Other, which enables the
					' status list.
					Select Case strTempState
						Case "In" : optButton0.Checked = True
						Case "Out" : optButton1.Checked = True
						Case "Meeting" : optButton2.Checked = True
						Case "Do Not Disturb" : optButton3.Checked = True
						Case "Gone for Day" : optButton4.Checked = True
						Case Else : optButton5.Checked = True : cboBox.Enabled = True
							' A state the list lacks, such as Logged Out after a forced log-out, is added
							' so that it can be selected.
							If cboBox.Items.FindByValue(strTempState) Is Nothing Then cboBox.Items.Add(strTempState)
							cboBox.SelectedValue = strTempState
					End Select
				End If
			End If
			rsCheck.Close()
			OleDbConnection1.Close()
			OleDbConnection1.Dispose()

		Catch exDBError As OleDbException
			OleDbConnection1.Close()
			OleDbConnection2.Close()
			Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E20001).<p>")
			Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
		End Try
	End Sub

	''' <summary>
	''' Accepts only 28 strings: a known column followed by ASC or DESC, each with or without ",
	''' strName ASC" appended. Anything else, including an empty column as in " ASC", becomes
	''' "strName ASC". Example: "strPhone DESC, strName ASC" is returned unchanged.
	''' </summary>
	Private Function mfOrderClause(ByVal strOrder As String) As String
		Dim strCols() As String = {"strLocation", "strName", "strPhoneExt", "strPhone", "strDueBack", "strComments", "strLastChangeBy"}
		Dim strDirs() As String = {" ASC", " DESC"}
		For Each strCol As String In strCols
			For Each strDir As String In strDirs
				If strOrder = strCol & strDir Or strOrder = strCol & strDir & ", strName ASC" Then
					Return strOrder
				End If
			Next
		Next
		Return "strName ASC"
	End Function

	Private Function mfScriptString(ByVal strIn As String) As String
		Dim sb As New System.Text.StringBuilder
		For Each ch As Char In strIn
			If AscW(ch) < 32 Or ch = "\"c Or ch = "'"c Or ch = """"c Or ch = "<"c Or ch = ">"c Or ch = "&"c Then
				sb.Append("\u" & Hex(AscW(ch)).PadLeft(4, "0"c))
			Else
				sb.Append(ch)
			End If
		Next
		Return sb.ToString()
	End Function

	''' <summary>
	''' Builds a table of three text columns named by the arguments. It is used for the department
	''' tabs.
	''' </summary>
	Private Overloads Function msMakeTable(ByVal c1Name As String, ByVal c2Name As String, ByVal c3Name As String) As DataTable
		Dim tbl As DataTable = New DataTable()
		Dim col As DataColumn

		col = New DataColumn(c1Name, Type.GetType("System.String"))
		tbl.Columns.Add(col)
		col = New DataColumn(c2Name, Type.GetType("System.String"))
		tbl.Columns.Add(col)
		col = New DataColumn(c3Name, Type.GetType("System.String"))
		tbl.Columns.Add(col)

		Return tbl
	End Function

	''' <summary>
	''' Records a status change: it stores the state number, derives the state text, converts the
	''' due-back slot to server time, then writes the user's tblLocation row and an audit entry.
	''' Callers set the radio buttons, list and comments first.
	''' </summary>
	Private Sub msUpdateUserStatus(ByVal intStatus As Integer)
		Dim intDueback, TestLen, intOffset As Integer

		' The state number is stored even when the warning below stops the save.
		ViewState("userstateno") = intStatus
		Session("userstateno") = intStatus

		cboBox.Enabled = False
		txtDueBack.Enabled = True

		' Out, Meeting and Do Not Disturb need a due-back time. With the blank item selected, the
		' warning shows and nothing is written.
		If txtDueBack.SelectedIndex = (txtDueBack.Items.Count - 1) And intStatus <> conIN And intStatus <> conOTHER And intStatus <> conGONE And intStatus <> conLOGGEDOUT Then
			'<show warning>
			lblWarn.Visible = True
			Exit Sub
		Else
			lblWarn.Visible = False
		End If


		' Active
		' Out
		' Meeting
		' Do Not Disturb
		' Gone for Day
		' Logout

		Select Case intStatus
			Case conIN
				ViewState("userstatus") = "In"
			Case conOUT
				ViewState("userstatus") = "Out"
			Case conMEETING
				ViewState("userstatus") = "Meeting"
			Case conDONOTDISTURB
				ViewState("userstatus") = "Do Not Disturb"
			Case conGONE
				ViewState("userstatus") = "Gone for Day"
			Case conOTHER
				' For Other, the state text comes from the item selected in the status list.
				cboBox.Enabled = True
				ViewState("userstatus") = cboBox.Items(cboBox.SelectedIndex).Text
			Case conLOGGEDOUT
				ViewState("userstatus") = "Logged Out"
		End Select

		Session("userstatus") = ViewState("userstatus")

		' Shifts slots from user time to server time by TIMEZONE_DIF / 15 slots, wrapping across
		' midnight within the 96 slots. With 90 (offset 6), index 40 (10:00) gives 34 (08:30) and
		' index 2 (00:30) gives 96 - 4 = 92 (23:00). With -90 (offset -6), index 94 (23:30) gives
		' 0 - (-4) = 4 (01:00). Other and blank keep their index.
		If txtDueBack.SelectedIndex < (txtDueBack.Items.Count - 2) Then
			intOffset = Session("TIMEZONE_DIF") / 15
			If txtDueBack.SelectedIndex - intOffset < 0 Then
				TestLen = intOffset - txtDueBack.SelectedIndex
				intDueback = (txtDueBack.Items.Count - 2) - TestLen
			ElseIf txtDueBack.SelectedIndex - intOffset >= (txtDueBack.Items.Count - 2) Then
				TestLen = intOffset + ((txtDueBack.Items.Count - 2) - txtDueBack.SelectedIndex)
				intDueback = 0 - TestLen
			Else
				intDueback = txtDueBack.SelectedIndex - intOffset
			End If
		Else
			intDueback = txtDueBack.SelectedIndex
		End If
		' The session keeps the index the user picked, not the shifted one. Restoring the list at
		' load uses this index, and msExecuteQuery compares it with the stored due-back in the
		' user's time.
		Session("userdueback") = txtDueBack.SelectedIndex

		Session("usercomments") = txtComments.Text

		Try
			OleDbConnection1.ConnectionString = gfGetDBConnectionString(ContFN)
			OleDbConnection1.Open()

			Dim StrDueback As String = "strDueBack = ?, "
			Dim strF1Value As String = ""
			' For time slots only, strF1 keeps the user's own picked time plus the time zone
			' label, cut to 50 characters. For Other and blank, strF1 is stored empty.
			If txtDueBack.SelectedIndex < txtDueBack.Items.Count - 2 Then
				strF1Value = Left(Trim(txtDueBack.Items(txtDueBack.SelectedIndex).Text & " - " & Session("gbolStaffTracker_TimeZone")), 50)
			End If
			StrDueback = StrDueback & "strF1 = ?, "

			' OleDb parameters are positional. The Add calls below must stay in the same order as
			' the ? marks, with the WHERE value last.
			Dim OleOrder As OleDbCommand = New OleDbCommand("UPDATE tblLocation SET " & _
				"strLocation = ?, " & _
				"strPhone = ?, " & _
				StrDueback & _
				" strLastChangeBy = ?, " & _
				"strComments = ?, " & _
				"strF2 = ? " & _
				"WHERE strF2 = ?", OleDbConnection1)
			OleOrder.Parameters.Add(New OleDbParameter("@location", ViewState("userstatus") & ""))
			OleOrder.Parameters.Add(New OleDbParameter("@phone", ViewState("userphone") & ""))
			OleOrder.Parameters.Add(New OleDbParameter("@dueback", txtDueBack.Items(intDueback).Text))
			OleOrder.Parameters.Add(New OleDbParameter("@f1", strF1Value))
			' The change stamp is the user's time in conDATEFORMAT, followed by the username and
			' the client's address.
			OleOrder.Parameters.Add(New OleDbParameter("@changeby", Format(Now.AddMinutes(Session("TIMEZONE_DIF")), conDATEFORMAT) & " by " & Session("username") & " (" & Request.UserHostAddress & ")"))
			OleOrder.Parameters.Add(New OleDbParameter("@comments", txtComments.Text))
			OleOrder.Parameters.Add(New OleDbParameter("@f2", Session("username") & ""))
			OleOrder.Parameters.Add(New OleDbParameter("@wheref2", Session("username") & ""))
			' The audit insert that follows reuses this open connection, so it has to run before
			' the Dispose.
			OleOrder.ExecuteNonQuery()

			'UPDATE CORRESPONDING AUDIT FILE
			msUpdateAudit(ViewState("userstatus"), Session("username"), Session("userfullname"), True, OleDbConnection1)

			OleDbConnection1.Dispose()

			' Refreshes the My Status label with the new state and time.
			msUpdateStatusTitle()
		Catch exUpdate3 As OleDbException
			Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E20002).<p>")
			Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
		Finally
			OleDbConnection1.Dispose()
		End Try
	End Sub

	''' <summary>
	''' Example: status Out at 10:30 user time in 12-hour display gives "My Status (Out from 10:30
	''' AM) ". The tooltip shows the server's time instead.
	''' </summary>
	Private Sub msUpdateStatusTitle()
		lblMyStatus.Style.Add("TEXT-ALIGN", "center")
		lblMyStatus.Text = "My Status (" & ViewState("userstatus") & " from "
		lblMyStatus.ToolTip = "Server Time Last Update - "
		If ViewState("gbolStaffTracker_DefaultTimeDisplay") = "0" Then
			lblMyStatus.Text = lblMyStatus.Text & Format(Now.AddMinutes(Session("TIMEZONE_DIF")), "hh:mm tt") & ") "
			lblMyStatus.ToolTip = lblMyStatus.ToolTip & Format(Now, "hh:mm tt")
		Else
			lblMyStatus.Text = lblMyStatus.Text & Format(Now.AddMinutes(Session("TIMEZONE_DIF")), "HH:mm") & ") "
			lblMyStatus.ToolTip = lblMyStatus.ToolTip & Format(Now, "HH:mm")
		End If
		' The width follows the text length at 7 pixels per character plus 20, so 30 characters
		' give 230 pixels.
		lblMyStatus.Width = Unit.Pixel(Len(lblMyStatus.Text) * 7 + 20)
	End Sub

	''' <summary>
	''' Loads the staff record for the logged-in ID, keeping [Position] as userdepartment. With no
	''' matching record, the request ends on the warning page because Server.Transfer stops it.
	''' </summary>
	Private Sub msGetFullUserName()
		Try
			OleDbConnection2.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
			OleDbConnection2.Open()

			Dim rsFind As OleDbDataReader
			Dim comFind As OleDbCommand

			comFind = New OleDbCommand("SELECT [strFirstName], [Surname], [Phone Number], [Position] FROM tblStaff WHERE [Staff ID] = ?", OleDbConnection2)
			comFind.Parameters.Add(New OleDbParameter("@staffid", Session("username") & ""))
			rsFind = comFind.ExecuteReader

			If rsFind.Read Then
				Session("userfullname") = getDBFieldString(rsFind, 0) & " " & getDBFieldString(rsFind, 1)
				ViewState("userphone") = getDBFieldString(rsFind, 2)
				ViewState("userdepartment") = getDBFieldString(rsFind, 3)
			Else
				rsFind.Close()
				OleDbConnection2.Close()
				Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E20003a).<p>")
				Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
			End If
			rsFind.Close()

			OleDbConnection2.Close()
		Catch exGetName As OleDbException
			OleDbConnection2.Close()
			Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E20003b).<p>")
			Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
		End Try
	End Sub

	''' <summary>
	''' Makes sure the user has a tblLocation row keyed by strF2. It first removes rows whose key is
	''' empty or null, because those cannot match any user.
	''' </summary>
	Private Sub msCheckLocationRecord()
		Try
			Dim rsFind As OleDbDataReader
			Dim comFind As OleDbCommand
			OleDbConnection1.ConnectionString = gfGetDBConnectionString(ContFN)
			OleDbConnection1.Open()

			' One cannot have one of these records with a Null F2 field
			comFind = New OleDbCommand("DELETE * FROM tblLocation WHERE strF2='' OR strF2 IS NULL", OleDbConnection1)
			comFind.ExecuteNonQuery()

			comFind = New OleDbCommand("SELECT * FROM tblLocation WHERE strF2 = ?", OleDbConnection1)
			comFind.Parameters.Add(New OleDbParameter("@f2", Session("username") & ""))
			rsFind = comFind.ExecuteReader
			' If this user does not already have a database entry
			If rsFind.Read = False Then
				rsFind.Close()

				' tblStaff [Phone Number] goes into strPhone and [Position] into strPhoneExt. The
				' department filter and the "Location" sort both use strPhone.
				Dim OleLocation As OleDbCommand = New OleDbCommand("INSERT INTO tblLocation " & _
					"([strLocation], [strName], [strPhone], [strLastChangeBy], strF2, [strPhoneExt]) VALUES " & _
					"(?, ?, ?, ?, ?, ?)", OleDbConnection1)
				OleLocation.Parameters.Add(New OleDbParameter("@location", ViewState("userstatus") & ""))
				OleLocation.Parameters.Add(New OleDbParameter("@name", Session("userfullname") & ""))
				OleLocation.Parameters.Add(New OleDbParameter("@phone", ViewState("userphone") & ""))
				OleLocation.Parameters.Add(New OleDbParameter("@changeby", Format(Now.AddMinutes(Session("TIMEZONE_DIF")), conDATEFORMAT) & " by System"))
				OleLocation.Parameters.Add(New OleDbParameter("@f2", Session("username") & ""))
				OleLocation.Parameters.Add(New OleDbParameter("@phoneext", ViewState("userdepartment") & ""))
				OleLocation.ExecuteNonQuery()


			Else
				rsFind.Close()
			End If
			OleDbConnection1.Close()
		Catch exCheckLocRec As OleDbException
			OleDbConnection1.Close()
			Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E20004).<p>")
			Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
		End Try
	End Sub

	''' <summary>
	''' Sets the filter from the tab's CommandName, storing "All Staff" as empty, which
	''' msExecuteQuery treats as no filter. The grid is rebuilt later, in OnPreRender.
	''' </summary>
	Sub msPickerClick(ByVal sender As Object, ByVal e As RepeaterCommandEventArgs)
		If e.CommandName = "All Staff" Then
			ViewState("userfilter") = ""
		Else
			ViewState("userfilter") = e.CommandName
		End If
	End Sub

	''' <summary>
	''' Returns the index of the first quarter-hour slot after the current local time, plus one more
	''' slot. Slot index is hour * 4 + quarter, as built in Page_Load. Worked numbers: at 10:20 the
	''' index is 40 + 2 + 1 = 43, which is 10:45. At 10:00 it is 40 + 0 + 1 = 41, which is 10:15. Past
	''' the last slot it wraps to the first: at 23:40 it is 96, which is 0, 00:00. If a value is
	''' already selected, its index is kept.
	''' </summary>
	Private Function intGuessDueBack() As Integer
		If Me.txtDueBack.SelectedValue = "" Then
			Dim tmpDate As Date = Now.AddMinutes(Session("TIMEZONE_DIF"))
			Dim intHour As Integer = Val(Format(tmpDate, "HH"))
			Dim intRetVal As Integer
			Dim intMinutes As Integer = Val(Format(tmpDate, "mm"))

			If intHour < 0 Or intHour > 23 Then
				intGuessDueBack = Me.txtDueBack.Items.Count - 2
			Else
				intRetVal = intHour * 4
				If intMinutes > 45 Then
					intRetVal += 4
				ElseIf intMinutes > 30 Then
					intRetVal += 3
				ElseIf intMinutes > 15 Then
					intRetVal += 2
				ElseIf intMinutes > 0 Then
					intRetVal += 1
				End If
				' Taking the result modulo Count - 2 keeps it within the 96 time slots, so it
				' never lands on Other or blank.
				intGuessDueBack = (intRetVal + 1) Mod (Me.txtDueBack.Items.Count - 2)
			End If

		Else
			intGuessDueBack = Me.txtDueBack.SelectedIndex
		End If
	End Function

	''' <summary>
	''' Editing the comments saves the status straight away.
	''' </summary>
	Private Sub txtComments_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtComments.TextChanged
		btnUpdate_Click(sender, e)
	End Sub

	''' <summary>
	''' Adds a tblAudit row when auditing is on. For status changes, a state equal to Session
	''' previousstate is skipped, so saving the same state several times logs it once. OleConn must
	''' already be open.
	''' </summary>
	Public Sub msUpdateAudit(ByVal strOpt As String, ByVal strBy As String, ByVal strUsersName As String, ByVal bolUpdateStatus As Boolean, ByVal OleConn As OleDbConnection)
		On Error GoTo GenericError

		If gbolAuditUsers = True Then
			If bolUpdateStatus = True Then
				If Session("previousstate") = strOpt Then
					Exit Sub
				End If
				Session("previousstate") = strOpt
			End If

			Dim OleOrder As OleDbCommand = New OleDbCommand("INSERT INTO tblAudit ([strName], [strLocation], [strLastChangeBy]) VALUES (?, ?, ?)", OleConn)
			OleOrder.Parameters.Add(New OleDbParameter("@name", strUsersName & ""))
			OleOrder.Parameters.Add(New OleDbParameter("@location", strOpt & ""))
			OleOrder.Parameters.Add(New OleDbParameter("@changeby", Format(Now.AddMinutes(Session("TIMEZONE_DIF")), conDATEFORMAT) & " by " & Trim(strBy) & " (" & Request.UserHostAddress & ")"))
			OleOrder.ExecuteNonQuery()
		End If
		Exit Sub
GenericError:
		Session.Add("txtWarn", "Staff Tracker.WEB was unable to update the 'tblAudit' table (E20005).<p>")
		Server.Transfer("wfrmLoadhtmlWarn.aspx", False)

	End Sub

	''' <summary>
	''' sender is late-bound here: the Text of a header button names the column.
	''' </summary>
	Sub msSort(ByVal sender As Object, ByVal e As EventArgs)
		'handles the datagrid sort click
		msHandleSort(sender.Text)
	End Sub 'MySort

	''' <summary>
	''' Image headers pass the column name in AlternateText.
	''' </summary>
	Sub msSort2(ByVal sender As Object, ByVal e As ImageClickEventArgs)
		'handles the datagrid sort with images click
		msHandleSort(sender.AlternateText)
	End Sub 'MySort

	Private Sub msHandleSort(ByVal strName As String)
		Dim strSortColumn As String

		ViewState("currentsort") = strName

		' Header "Phone" sorts on strPhoneExt and "Location" on strPhone, the same mapping as the
		' default sort. A name not listed leaves strSortColumn empty. The resulting " ASC"
		' or " DESC" is then rejected by mfOrderClause and replaced by a name sort.
		Select Case (strName)
			Case "Status"
				strSortColumn = "strLocation"
			Case "Name"
				strSortColumn = "strName"
			Case "Phone"
				strSortColumn = "strPhoneExt"
			Case "Location"
				strSortColumn = "strPhone"
			Case "Due Back"
				strSortColumn = "strDueBack"
			Case "Comments"
				strSortColumn = "strComments"
			Case "Last Change By"
				strSortColumn = "strLastChangeBy"
		End Select

		' Example: the first click on Name, with flag "a", sets "strName DESC". The next click
		' sets "strName ASC".
		If ViewState("sort" & strName) = "a" Then
			ViewState("sort" & strName) = "d"
			ViewState("sortOrder") = strSortColumn & " DESC"
		Else
			ViewState("sort" & strName) = "a"
			ViewState("sortOrder") = strSortColumn & " ASC"
		End If

		' Status and Location values often repeat, so name breaks the ties.
		If strName = "Status" Or strName = "Location" Then
			ViewState("sortOrder") &= ", strName ASC"
		End If
	End Sub

	''' <summary>
	''' Returns the arrow image for a header: ascending or descending for the current sort column,
	''' and a neutral image for all others.
	''' </summary>
	Public Function msGetSortImg(ByVal strName As String) As String
		Dim strImage As String
		If strName = ViewState("currentsort") Then
			If ViewState("sort" & strName) = "a" Then
				strImage = "Images/SORTASC.bmp"
			ElseIf ViewState("sort" & strName) = "d" Then
				strImage = "Images/SORTDES.bmp"
			End If
		Else
			strImage = "Images/SORTNON.bmp"
		End If
		Return strImage
	End Function


	''' <summary>
	''' Reads the client's time from the t query value as HH:mm and stores how many minutes it is
	''' ahead of the server, rounded to 30. Example: server 09:00 and t = 10:40 give 100, which is
	''' stored as 90. The GenericError label is also reached when t is absent, so both cases store
	''' 0.
	''' </summary>
	Private Sub msCalculateTimeZoneDifference()
		On Error GoTo GenericError

		If Len(Request.QueryString("t")) > 0 Then
			Dim intTemp As Integer
			' Both values are read as times of the same day, so the difference comes out in whole
			' minutes.
			intTemp = DateDiff("n", Format(Now, "HH:mm"), Request.QueryString("t"))
			Session("TIMEZONE_DIF") = intRoundTo30(intTemp)
			Exit Sub
		End If

GenericError:
		Session("TIMEZONE_DIF") = 0
	End Sub

	''' <summary>
	''' Rounds the absolute value to the nearest multiple of 30, then restores the sign. intIn / 30
	''' is rounded, not truncated, when stored, so the remainder can be negative. Examples: 100
	''' gives 3 with remainder 10, so 90; 110 gives 4 with remainder -10, so 120; -100 gives -90.
	''' </summary>
	Private Function intRoundTo30(ByVal intIn As Integer) As Integer
		Dim intOut As Integer
		Dim intSign As Integer

		If intIn >= 0 Then
			intSign = 1
		Else
			intSign = -1
			intIn = Math.Abs(intIn)
		End If

		Dim intInt As Integer = intIn / 30
		intOut = intIn - (intInt * 30)

		If intOut >= 15 Then
			intOut = 30
		Else
			intOut = 0
		End If

		intRoundTo30 = ((intInt * 30) + intOut) * intSign
	End Function

	Public Sub msDueBackGridClick(ByVal sender As Object, ByVal e As EventArgs)

	End Sub

	''' <summary>
	''' Loads each setting from this user's INI section into ViewState or Session. A gIniRead result
	''' of 0 means the key was missing; the default is then stored and written back so the next read
	''' finds it. Other departments are not written back.
	''' </summary>
	Private Sub msReadSettings(ByVal strCurrentOpId As String)
		Dim i As Integer
		Dim strRefresh As String

		Call gfImpersonate(False, "", "", "")

		If gIniRead("User Settings - " & strCurrentOpId, "PromptOnExit", ViewState("gbolStaffTracker_PromptOnExit")) = 0 Then
			ViewState("gbolStaffTracker_PromptOnExit") = "True"
			gIniWrite("User Settings - " & strCurrentOpId, "PromptOnExit", ViewState("gbolStaffTracker_PromptOnExit"))
		End If

		'this is to determine what to do when the program is closed
		'0 = exit to login
		'1 = exit to Main Menu - removed 11-12-2001
		'2 = exit to Out
		'3 = exit to Meeting
		'4 = exit to Do Not Disturb
		If gIniRead("User Settings - " & strCurrentOpId, "DefaultExitStatus", ViewState("gbolStaffTracker_DefaultExitStatus")) = 0 Then
			ViewState("gbolStaffTracker_DefaultExitStatus") = "Out"
			gIniWrite("User Settings - " & strCurrentOpId, "DefaultExitStatus", ViewState("gbolStaffTracker_DefaultExitStatus"))
		End If
		Session("gbolStaffTracker_DefaultExitStatus") = ViewState("gbolStaffTracker_DefaultExitStatus")

		If gIniRead("User Settings - " & strCurrentOpId, "DefaultSortColumn", ViewState("gbolStaffTracker_DefaultSortColumn")) = 0 Then
			ViewState("gbolStaffTracker_DefaultSortColumn") = "2"
			gIniWrite("User Settings - " & strCurrentOpId, "DefaultSortColumn", ViewState("gbolStaffTracker_DefaultSortColumn"))
		End If

		If gIniRead("User Settings - " & strCurrentOpId, "DefaultTimeDisplay", ViewState("gbolStaffTracker_DefaultTimeDisplay")) = 0 Then
			ViewState("gbolStaffTracker_DefaultTimeDisplay") = "0"
			gIniWrite("User Settings - " & strCurrentOpId, "DefaultTimeDisplay", ViewState("gbolStaffTracker_DefaultTimeDisplay"))
		End If

		If gIniRead("User Settings - " & strCurrentOpId, "RefreshRate", ViewState("gbolStaffTracker_RefreshRate")) = 0 Then
			ViewState("gbolStaffTracker_RefreshRate") = "1"
			gIniWrite("User Settings - " & strCurrentOpId, "RefreshRate", ViewState("gbolStaffTracker_RefreshRate"))
		End If
		' Refresh codes 0 to 4 give 10, 30, 60, 300 and 600 seconds, expressed in milliseconds,
		' and any other code gives 10 seconds. Str puts a leading space before a positive number,
		' which the Trim$ below removes.
		Select Case ViewState("gbolStaffTracker_RefreshRate")
			Case 0 : strRefresh = Str(10000.0)
			Case 1 : strRefresh = Str(30000.0)
			Case 2 : strRefresh = Str(60000.0)
			Case 3 : strRefresh = Str(300000.0)
			Case 4 : strRefresh = Str(600000.0)
			Case Else : strRefresh = Str(10000.0)
		End Select
		ViewState("gbolStaffTracker_RefreshRateFull") = Trim$(strRefresh)

		If gIniRead("User Settings - " & strCurrentOpId, "MinStartup", ViewState("gbolStaffTracker_MinStartup")) = 0 Then
			ViewState("gbolStaffTracker_MinStartup") = "False"
			gIniWrite("User Settings - " & strCurrentOpId, "MinStartup", ViewState("gbolStaffTracker_MinStartup"))
		End If

		If gIniRead("User Settings - " & strCurrentOpId, "GridSize", ViewState("gbolStaffTracker_GridSize")) = 0 Then
			ViewState("gbolStaffTracker_GridSize") = "Large"
			gIniWrite("User Settings - " & strCurrentOpId, "GridSize", ViewState("gbolStaffTracker_GridSize"))
		End If

		If gIniRead("User Settings - " & strCurrentOpId, "DefaultDepartment", ViewState("gbolStaffTracker_DefaultDepartment")) = 0 Then
			ViewState("gbolStaffTracker_DefaultDepartment") = "All Staff"
			gIniWrite("User Settings - " & strCurrentOpId, "DefaultDepartment", ViewState("gbolStaffTracker_DefaultDepartment"))
		End If

		If gIniRead("User Settings - " & strCurrentOpId, "ViewPhoneExt", ViewState("gbolStaffTracker_ViewPhoneExt")) = 0 Then
			ViewState("gbolStaffTracker_ViewPhoneExt") = "Yes"
			gIniWrite("User Settings - " & strCurrentOpId, "ViewPhoneExt", ViewState("gbolStaffTracker_ViewPhoneExt"))
		End If

		For i = 1 To 6
			If gIniRead("User Settings - " & strCurrentOpId, "OtherDepartments" & i, ViewState("gbolStaffTracker_OtherDepartments(" & i & ")")) = 0 Then
				ViewState("gbolStaffTracker_OtherDepartments(" & i & ")") = ""
			End If
		Next i

		' The time zone label and the menu bar option go into Session. msUpdateUserStatus appends
		' the label to strF1, and the menu bar text goes into the window features of the popups
		' this page opens.
		If gIniRead("User Settings - " & strCurrentOpId, "TimeZone", Session("gbolStaffTracker_TimeZone")) = 0 Then
			Session("gbolStaffTracker_TimeZone") = "(GMT +09:30) Adelaide"
			gIniWrite("User Settings - " & strCurrentOpId, "TimeZone", Session("gbolStaffTracker_TimeZone"))
		End If

		If gIniRead("User Settings - " & strCurrentOpId, "MenuBar", Session("menubar")) = 0 Then
			Session("menubar") = "menubar=no"
			gIniWrite("User Settings - " & strCurrentOpId, "menubar", Session("menubar"))
		End If
	End Sub

	''' <summary>
	''' Sends the browser, in the same window, to the INI ExitURL, or to the login loader when none
	''' is set.
	''' </summary>
	Public Sub msExitNow()
		Dim ExitURL As String
		gIniRead("System", "ExitURL", ExitURL)
		If ExitURL = "" Then
			ExitURL = "wfrmLoadLogin.aspx"
		End If
		Response.Write("<script language=""javascript"">" & vbCrLf & _
		"<!--" & vbCrLf & _
		"window.open('" & ExitURL & "', '_self');" & vbCrLf & _
		"//-->" & vbCrLf & _
		"</script>")
	End Sub


	''' <summary>
	''' In needs no due-back, so the list is set to blank before saving.
	''' </summary>
	Private Sub optButton0_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optButton0.CheckedChanged
		txtDueBack.SelectedIndex = txtDueBack.Items.Count - 1
		txtComments.Text = ""
		msUpdateUserStatus(conIN)
	End Sub

	''' <summary>
	''' The save runs with the list as it stands. If the list is blank, msUpdateUserStatus shows its
	''' warning without saving, and the guessed slot is then placed in the list for the next save.
	''' </summary>
	Private Sub optButton1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optButton1.CheckedChanged
		txtComments.Text = ""
		msUpdateUserStatus(conOUT)
		txtDueBack.SelectedIndex = intGuessDueBack()
	End Sub

	Private Sub optButton2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optButton2.CheckedChanged
		txtComments.Text = ""
		msUpdateUserStatus(conMEETING)
		txtDueBack.SelectedIndex = intGuessDueBack()
	End Sub

	Private Sub optButton3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optButton3.CheckedChanged
		txtComments.Text = ""
		msUpdateUserStatus(conDONOTDISTURB)
		txtDueBack.SelectedIndex = intGuessDueBack()
	End Sub

	''' <summary>
	''' After saving Gone for Day, a script asks after one second whether to log out. Yes opens the
	''' exit URL in this window; no submits Form1.
	''' </summary>
	Private Sub optButton4_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optButton4.CheckedChanged
		Dim ExitURL As String
		txtComments.Text = ""
		msUpdateUserStatus(conGONE)
		gIniRead("System", "ExitURL", ExitURL)
		If ExitURL = "" Then
			ExitURL = "wfrmLoadLogin.aspx"
		End If

		'***MESSAGE BOX HERE
		Response.Write("<script language=""javascript"">" & vbCrLf & _
		"<!--" & vbCrLf & _
		"window.setInterval(""gfd()"", 1000);" & vbCrLf & _
		"function gfd() {" & vbCrLf & _
		"if (confirm('Your status has been changed to Gone for Day. Do you wish to log out now?')) {" & vbCrLf & _
		"window.open('" & ExitURL & "', '_self');" & vbCrLf & _
		"window.clearinterval(gfd);" & vbCrLf & _
		"} else Form1.submit();" & vbCrLf & _
		"}" & vbCrLf & _
		"//-->" & vbCrLf & _
		"</script>")
	End Sub

	''' <summary>
	''' Other uses the text selected in the status list, which msUpdateUserStatus enables.
	''' </summary>
	Private Sub optButton5_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optButton5.CheckedChanged
		txtComments.Text = ""
		msUpdateUserStatus(conOTHER)
	End Sub

	Public Function mfGetLocation(ByVal strLoc As String) As String
		Return gfGetLocation(strLoc)
	End Function

	''' <summary>
	''' Any error from Trim, such as a value that cannot be turned into text, is ignored, and the
	''' function then returns Nothing.
	''' </summary>
	Public Function mfTrim(ByVal obj As Object) As String
		On Error Resume Next

		mfTrim = Trim(obj)
	End Function

	''' <summary>
	''' Converts a stored server-time due-back into user time, in the user's display format. When
	''' the first five characters hold an hour above 12, they are read as HH:mm; otherwise the whole
	''' text is parsed. Example: a stored 09:00 AM with TIMEZONE_DIF 90 gives 10:30 AM, or 10:30 in
	''' 24-hour display. Empty input and parse errors give "".
	''' </summary>
	Public Function mfGetDueBack(ByVal strDueBack As Object) As String
		On Error GoTo GenericError

		Dim varReturn As String = ""
		If strDueBack <> "" Then

			Dim tmpTime As Date
			If TimeValue(Left(strDueBack, 5)).Hour > 12 Then
				tmpTime = TimeValue(Left(strDueBack, 5))
			Else
				tmpTime = TimeValue(CStr(strDueBack))
			End If
			' TimeValue sets the date part to the earliest possible day. Adding a week first keeps
			' a negative offset from going below the minimum date.
			tmpTime = tmpTime.AddDays(7)
			' Due-back is stored in server time, so the user's offset is added back here
			' for display.
			tmpTime = tmpTime.AddMinutes(Session("TIMEZONE_DIF"))

			If ViewState("gbolStaffTracker_DefaultTimeDisplay") = "0" Then
				Return Format(tmpTime, "hh:mm tt")
			Else
				varReturn = Format(tmpTime, "HH:mm")
			End If

		End If

GenericError:
		Return varReturn
	End Function

	''' <summary>
	''' Dispatches a menu link by its Target. Most entries set the popup size and form name in
	''' Session and then transfer to wfrmLoadOther.aspx. Server.Transfer ends the request, so
	''' nothing after it runs.
	''' </summary>
	Private Sub MenuLink1_ServerClick(ByVal sender As Object, ByVal e As GarsaVia.Web.UI.SmartLinks.LinkEventArgs) Handles MenuLink1.ServerClick
		Select Case e.Link.Target
			Case "fileQuit"
				' With PromptOnExit on, quitting opens wfrmExit. Otherwise the user is logged out
				' at once with a blank due-back and sent to the exit URL.
				If ViewState("gbolStaffTracker_PromptOnExit") = "True" Then
					Response.Write("<script>xwidth=780;xheight=230;xleft=(screen.availWidth - xwidth)/2 - 5;xtop=(screen.availHeight - xheight)/2 - 10;window.open('wfrmExit.aspx', '_blank', '" & _
						"directories=no, " & _
						Session("menubar") & "," & _
						" resizable=no, scrollbars=no, toolbar=no " & _
						"height=' + xheight + ' width=' + xwidth + ' top=' + xtop + ' left=' + xleft, false);window.opener = self;window.close();</script>")
				Else
					txtDueBack.SelectedIndex = txtDueBack.Items.Count - 1
					msUpdateUserStatus(conLOGGEDOUT)
					msExitNow()
				End If
			Case "fileConnectOtherSite"
				' Premium-only items check gbolPremiumOk and show a warning page when it is off.
				If gbolPremiumOk Then
					Session("otherpopup") = "true"
					Session("otherxwidth") = 990
					Session("otherxheight") = 290
					Session("otherFormName") = "wfrmMaintainConnectOtherSite.aspx"
					Server.Transfer("wfrmLoadOther.aspx", False)
				Else
					Session.Add("txtWarn", "Sorry, this feature is only available to registered users who have the Premium Option enabled.<p>" & _
						"If you would like to purchase additional features, please visit the <A HREF='javascript:void(0)' " & _
						"onClick=""fullscreen('www.vendor-site.example')"">Staff Tracker</A> web site.<p>")
					Server.Transfer("wfrmLoadhtmlWarn2.aspx", False)
				End If
			Case "reportCurrentSnapshot"
				' The report gets the same checked sort order as the grid.
				Session("reportsnapshot_order") = mfOrderClause(ViewState("sortOrder") & "")

				Response.Write("<script>xwidth=screen.availWidth;xheight=screen.availHeight;xleft=0;xtop=0;window.open('wfrmReportSnapshot.aspx', '_blank', '" & _
					"directories=no, " & _
					Session("menubar") & "," & _
					" resizable=no, scrollbars=yes, toolbar=no " & _
					"height=' + xheight + ' width=' + xwidth + ' top=' + xtop + ' left=' + xleft, false);window.opener = self;window.close();</script>")
			Case "reportFullReport"
				Response.Write("<script>xwidth=screen.availWidth;xheight=screen.availHeight;xleft=0;xtop=0;window.open('wfrmReportFull.aspx', '_blank', '" & _
					"directories=no, " & _
					Session("menubar") & "," & _
					" resizable=no, scrollbars=yes, toolbar=no " & _
					"height=' + xheight + ' width=' + xwidth + ' top=' + xtop + ' left=' + xleft, false);window.opener = self;window.close();</script>")
			Case "messagesView"
				Session("otherpopup") = "true"
				Session("otherxwidth") = 780
				Session("otherxheight") = 400
				Session("otherFormName") = "wfrmViewMessage.aspx"
				Server.Transfer("wfrmLoadOther.aspx", False)
			Case "messagesSend"
				Session("otherpopup") = "true"
				Session("otherxwidth") = 773
				Session("otherxheight") = 240
				Session("otherFormName") = "wfrmSendMessage.aspx"
				Server.Transfer("wfrmLoadOther.aspx", False)
			Case "usersChangeUser"
				If ViewState("gbolStaffTracker_PromptOnExit") = "True" Then
					' Sets exit_changeuser before opening wfrmExit. Page_Init clears this flag on
					' the next fresh view.
					Session("exit_changeuser") = "true"
					Response.Write("<script>xwidth=780;xheight=230;xleft=(screen.availWidth - xwidth)/2 - 5;xtop=(screen.availHeight - xheight)/2 - 10;window.open('wfrmExit.aspx', '_blank', '" & _
						"directories=no, " & _
						Session("menubar") & "," & _
						" resizable=no, scrollbars=no, toolbar=no " & _
						"height=' + xheight + ' width=' + xwidth + ' top=' + xtop + ' left=' + xleft, false);window.opener = self;window.close();</script>")
				Else
					txtDueBack.SelectedIndex = txtDueBack.Items.Count - 1
					msUpdateUserStatus(conLOGGEDOUT)
					msExitNow()
				End If
			Case "usersNotifyWhenIn"
				Session("otherpopup") = "true"
				Session("otherxwidth") = 610
				Session("otherxheight") = 430
				Session("otherFormName") = "wfrmNotifyWhenIn.aspx"
				Server.Transfer("wfrmLoadOther.aspx", False)
			Case "usersCreate"
				Session("otherpopup") = "true"
				Session("otherxwidth") = 710
				Session("otherxheight") = 340
				Session("otherFormName") = "wfrmMaintainStaff.aspx"
				Session("staffoption") = "add"
				Server.Transfer("wfrmLoadOther.aspx", False)
			Case "usersEdit"
				Session("otherpopup") = "true"
				Session("otherxwidth") = 610
				Session("otherxheight") = 450
				Session("otherFormName") = "wfrmListStaff.aspx"
				Server.Transfer("wfrmLoadOther.aspx", False)
			Case "usersChangePassword"
				Session("otherpopup") = "true"
				Session("otherxwidth") = 710
				Session("otherxheight") = 340
				Session("otherFormName") = "wfrmMaintainStaff.aspx"
				Session("staffoption") = "changepassword"
				Server.Transfer("wfrmLoadOther.aspx", False)
			Case "usersForceLogout"
				Session("otherpopup") = "true"
				Session("otherxwidth") = 490
				Session("otherxheight") = 170
				Session("otherFormName") = "wfrmForceLogout.aspx"
				Server.Transfer("wfrmLoadOther.aspx", False)
			Case "usersModifyOther"
				' Applies the same rule as btnGridNameClick, but sets no user ID and shows a
				' warning page when the user is not allowed.
				If LCase(Session("usermodifyother")) = "true" Then
					Session("exitchangerotheruser") = "Yes"
					Response.Write("<script>xwidth=780;xheight=230;xleft=(screen.availWidth - xwidth)/2 - 5;xtop=(screen.availHeight - xheight)/2 - 10;window.open('wfrmExit.aspx', '_blank', '" & _
						"directories=no, " & _
						Session("menubar") & "," & _
						" resizable=no, scrollbars=no, toolbar=no " & _
						"height=' + xheight + ' width=' + xwidth + ' top=' + xtop + ' left=' + xleft, false);window.opener = self;window.close();</script>")
				Else
					Session.Add("txtWarn", "You are not authorised to modify the status of another user.")
					Server.Transfer("wfrmLoadhtmlWarn2.aspx", False)
				End If
			Case "usersViewAuditLog"
				Session("otherpopup") = "true"
				Session("otherxwidth") = 780
				Session("otherxheight") = 460
				Session("otherFormName") = "wfrmViewAuditLog.aspx"
				Server.Transfer("wfrmLoadOther.aspx", False)
			Case "usersImportExport"
				Session("otherpopup") = "true"
				Session("otherxwidth") = 590
				Session("otherxheight") = 400
				Session("otherFormName") = "wfrmImportExport.aspx"
				Server.Transfer("wfrmLoadOther.aspx", False)
			Case "tabCreate"
				Session("otherpopup") = "true"
				Session("otherxwidth") = 580
				Session("otherxheight") = 170
				Session("otherFormName") = "wfrmMaintainDepartment.aspx"
				Session("departmentoption") = "add"
				Server.Transfer("wfrmLoadOther.aspx", False)
			Case "tabCreateEdit"
				Session("otherpopup") = "true"
				Session("otherxwidth") = 610
				Session("otherxheight") = 430
				Session("otherFormName") = "wfrmListDepartment.aspx"
				Server.Transfer("wfrmLoadOther.aspx", False)
			Case "tabOrder"
				If gbolPremiumOk Then
					Session("otherpopup") = "true"
					Session("otherxwidth") = 410
					Session("otherxheight") = 170
					' tabOrder, tabRemove and tabView open the same form, and Session taboption
					' tells them apart.
					Session("taboption") = "add"
					Session("otherFormName") = "wfrmOrderRemoveDepartment.aspx"
					Server.Transfer("wfrmLoadOther.aspx", False)
				Else
					Session.Add("txtWarn", "Sorry, this feature is only available to registered users who have the Premium Option enabled.<p>" & _
						"If you would like to purchase additional features, please visit the <A HREF='javascript:void(0)' " & _
						"onClick=""fullscreen('www.vendor-site.example')"">Staff Tracker</A> web site.<p>")
					Server.Transfer("wfrmLoadhtmlWarn2.aspx", False)
				End If
			Case "tabRemove"
				If gbolPremiumOk Then
					Session("otherpopup") = "true"
					Session("otherxwidth") = 410
					Session("otherxheight") = 170
					Session("taboption") = "remove"
					Session("otherFormName") = "wfrmOrderRemoveDepartment.aspx"
					Server.Transfer("wfrmLoadOther.aspx", False)
				Else
					Session.Add("txtWarn", "Sorry, this feature is only available to registered users who have the Premium Option enabled.<p>" & _
						"If you would like to purchase additional features, please visit the <A HREF='javascript:void(0)' " & _
						"onClick=""fullscreen('www.vendor-site.example')"">Staff Tracker</A> web site.<p>")
					Server.Transfer("wfrmLoadhtmlWarn2.aspx", False)
				End If
			Case "tabView"
				If gbolPremiumOk Then
					Session("otherpopup") = "true"
					Session("otherxwidth") = 410
					Session("otherxheight") = 170
					Session("taboption") = "view"
					Session("otherFormName") = "wfrmOrderRemoveDepartment.aspx"
					Server.Transfer("wfrmLoadOther.aspx", False)
				Else
					Session.Add("txtWarn", "Sorry, this feature is only available to registered users who have the Premium Option enabled.<p>" & _
						"If you would like to purchase additional features, please visit the <A HREF='javascript:void(0)' " & _
						"onClick=""fullscreen('www.vendor-site.example')"">Staff Tracker</A> web site.<p>")
					Server.Transfer("wfrmLoadhtmlWarn2.aspx", False)
				End If
			Case "optionsRego"
				Session("otherpopup") = "true"
				Session("otherxwidth") = 780
				Session("otherxheight") = 470
				Session("otherFormName") = "wfrmRego.aspx"
				Server.Transfer("wfrmLoadOther.aspx", False)
			Case "optionsSystemSettings"
				Session("otherpopup") = "true"
				Session("otherxwidth") = 710
				Session("otherxheight") = 490
				Session("otherFormName") = "wfrmMaintainSystemSettings.aspx"
				Server.Transfer("wfrmLoadOther.aspx", False)
			Case "optionsUserSettings"
				Session("otherpopup") = "true"
				Session("otherxwidth") = 710
				Session("otherxheight") = 450
				Session("otherFormName") = "wfrmMaintainUserSettings.aspx"
				Server.Transfer("wfrmLoadOther.aspx", False)
			Case "helpAbout"
				Session("otherpopup") = "true"
				Session("otherxwidth") = 560
				Session("otherxheight") = 320
				Session("otherFormName") = "wfrmAbout.aspx"
				Server.Transfer("wfrmLoadOther.aspx", False)
			Case "helpIndex"
				' Opens the help pages in a new window, then shows the main menu again through
				' msTransferToMainMenu.
				Response.Write("<script>window.open('Help/INDEX.HTM', '_blank', '', false);</script>")
				msTransferToMainMenu(Me)
			Case "helpLicense"
				Response.Write("<script>window.open('http://www.vendor-downloads.example/download.htm', '_blank', '', false);</script>")
				msTransferToMainMenu(Me)
		End Select
	End Sub
End Class
