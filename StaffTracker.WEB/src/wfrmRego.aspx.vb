''' <summary>
''' Shows and edits the stored registration. On the first request the form is filled from shared
''' customer globals and from flag characters in SysRego; every request writes a page title, and
''' users with no session name are sent to the login page. Two change handlers clamp the nag-day and
''' user-count boxes to whole numbers. Saving copies the form into the globals, runs
''' gfCheckAuthoCode with the user count and then checks the extra-code flags in SysRego. On success
''' msWriteRego stores everything in tblRego; otherwise every global it touched is put back from a
''' snapshot.
''' </summary>
Public Class wfrmRego
	Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.OleDbConnection1 = New System.Data.OleDb.OleDbConnection

	End Sub

	Protected WithEvents btnClose As System.Web.UI.WebControls.Button
	Protected WithEvents ImageButton1 As System.Web.UI.WebControls.ImageButton
	Protected WithEvents lblRego2 As System.Web.UI.WebControls.Label
	Protected WithEvents lblRego1 As System.Web.UI.WebControls.Label
	Protected WithEvents Label1 As System.Web.UI.WebControls.Label
	Protected WithEvents Label2 As System.Web.UI.WebControls.Label
	Protected WithEvents Label3 As System.Web.UI.WebControls.Label
	Protected WithEvents Label4 As System.Web.UI.WebControls.Label
	Protected WithEvents Label5 As System.Web.UI.WebControls.Label
	Protected WithEvents Label6 As System.Web.UI.WebControls.Label
	Protected WithEvents Label7 As System.Web.UI.WebControls.Label
	Protected WithEvents Label8 As System.Web.UI.WebControls.Label
	Protected WithEvents Label10 As System.Web.UI.WebControls.Label
	Protected WithEvents Text1 As System.Web.UI.WebControls.TextBox
	Protected WithEvents Text2 As System.Web.UI.WebControls.TextBox
	Protected WithEvents Text3 As System.Web.UI.WebControls.TextBox
	Protected WithEvents Text4 As System.Web.UI.WebControls.TextBox
	Protected WithEvents Text5 As System.Web.UI.WebControls.TextBox
	Protected WithEvents txtRegoNo As System.Web.UI.WebControls.TextBox
	Protected WithEvents Text6 As System.Web.UI.WebControls.TextBox
	Protected WithEvents chkIsDemo As System.Web.UI.WebControls.CheckBox
	Protected WithEvents txtNagDays As System.Web.UI.WebControls.TextBox
	Protected WithEvents txtNumUser As System.Web.UI.WebControls.TextBox
	Protected WithEvents SysRegoNo As System.Web.UI.WebControls.TextBox
	''' <summary>
	''' Paired with SysRegoNo for Cust_AuthoNo index 4 and the flag character at position 4 of
	''' SysRego.
	''' </summary>
	Protected WithEvents Check3d1 As System.Web.UI.WebControls.CheckBox
	Protected WithEvents lblWarn As System.Web.UI.WebControls.Label
	Protected WithEvents Button1 As System.Web.UI.WebControls.Button
	''' <summary>
	''' Paired with WebRegoNo for Cust_AuthoNo index 1 and the flag character at position 1 of
	''' SysRego.
	''' </summary>
	Protected WithEvents CheckBox1 As System.Web.UI.WebControls.CheckBox
	Protected WithEvents WebRegoNo As System.Web.UI.WebControls.TextBox
	''' <summary>
	''' Created in InitializeComponent with no connection string; msWriteRego sets the string and
	''' opens the connection just before the update.
	''' </summary>
	Protected WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()

		' Fields are filled only on the first request; on postbacks the controls keep what the
		' user typed through view state, so Button1_Click reads the edited values rather than the
		' globals.
		If Not IsPostBack Then			' Page loaded for the 1st time
			' Adjust the label position
			lblRego1.Text = "© 2001-2004 Northwind Systems"
			lblRego2.Text = "Licensed to: " & Server.HtmlEncode(Cust_Name)
			lblRego1.Style.Add("TEXT-ALIGN", "right")
			lblRego2.Style.Add("TEXT-ALIGN", "right")
			lblWarn.Style.Add("TEXT-ALIGN", "center")

			' Display customer detail
			Text1.Text = Cust_Name
			Text2.Text = Cust_Add1
			Text3.Text = Cust_Add2
			Text4.Text = Cust_Phone
			Text5.Text = Cust_Fax
			Text6.Text = Cust_AuthoNo(0)
			txtNumUser.Text = gintNumUser
			txtRegoNo.Text = RegoNo
			If Cust_IsDemo Then
				chkIsDemo.Checked = True
			Else
				chkIsDemo.Checked = False
			End If
			txtNagDays.Text = Cust_NagDays

			' A Chr(1) at position 1 of SysRego marks the code in Cust_AuthoNo(1) as present;
			' otherwise the box shows the same fixed twelve-character code that Button1_Click
			' saves when the box is unticked.
			If Mid(SysRego, 1, 1) = Chr(1) Then
				CheckBox1.Checked = True
				WebRegoNo.Text = Cust_AuthoNo(1)
			Else
				CheckBox1.Checked = False
				WebRegoNo.Text = "000000000000"
			End If

			If Mid(SysRego, 4, 1) = Chr(1) Then
				Check3d1.Checked = True
				SysRegoNo.Text = Cust_AuthoNo(4)
			Else
				Check3d1.Checked = False
				SysRegoNo.Text = "000000000000"
			End If
		End If

		' Runs on every request, postbacks included, and before Page_Load's session check, so a
		' request with a blank user name still gets a title before the transfer.
		Response.Write("<TITLE>Staff Tracker.WEB : Registration Details (" & Server.HtmlEncode(CStr(Session("username"))) & ")</TITLE>")

	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'Put user code to initialize the page here
		If Session("username") = "" Then
			' Server.Transfer ends the current request, so no button handler runs for a user
			' without a session name.
			Server.Transfer("wfrmLoadLogin.aspx")
		End If

	End Sub

	Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
		msTransferToMainMenu(Me)
	End Sub

	Private Sub chkIsDemo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIsDemo.CheckedChanged
		' Turning demo mode off zeroes the nag days; turning it on leaves the box unchanged.
		If chkIsDemo.Checked = False Then txtNagDays.Text = "0"
	End Sub

	Private Sub txtNagDays_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNagDays.TextChanged
		On Error GoTo err_txtNagDays_TextChanged
		' Val reads only the leading number, so "12.7days" gives 12.7, which Int below makes 12;
		' "-3" becomes 0 here, and text with no leading number gives 0.
		If Val(txtNagDays.Text) < 0 Then txtNagDays.Text = "0"
		txtNagDays.Text = Int(Val(txtNagDays.Text))
		Exit Sub
err_txtNagDays_TextChanged:
		' Any runtime error during the conversion falls back to zero days.
		txtNagDays.Text = "0"
	End Sub

	Private Sub txtNumUser_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNumUser.TextChanged
		On Error GoTo err_txtNagDays_TextChanged
		' Anything below one, such as "0" or non-numeric text, resets to 20 users; "7.9" becomes 7
		' on the next line.
		If Val(txtNumUser.Text) < 1 Then txtNumUser.Text = "20"
		txtNumUser.Text = Int(Val(txtNumUser.Text))
		Exit Sub
err_txtNagDays_TextChanged:
		txtNumUser.Text = "20"
	End Sub

	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
		' Changes to the registration details occur here
		Dim x As Integer
		Dim Cust_Name_Old As String
		Dim Cust_Add1_Old As String
		Dim Cust_Add2_Old As String
		Dim Cust_Phone_Old As String
		Dim Cust_Fax_Old As String
		Static Cust_AuthoNo_Old(5) As String
		Dim RegoNo_Old As String
		Dim Cust_IsDemo_Old As Boolean
		Dim Cust_NagDays_Old As Integer
		Dim intNumUser As Short
		Dim SysRego_old As String
		Dim bPremiumOk As Boolean

		lblWarn.Visible = False

		'Store old values
		Cust_Name_Old = Cust_Name
		Cust_Add1_Old = Cust_Add1
		Cust_Add2_Old = Cust_Add2
		Cust_Phone_Old = Cust_Phone
		Cust_Fax_Old = Cust_Fax
		For x = 0 To 4
			Cust_AuthoNo_Old(x) = Cust_AuthoNo(x)
		Next x
		RegoNo_Old = RegoNo
		Cust_IsDemo_Old = Cust_IsDemo
		Cust_NagDays_Old = Cust_NagDays
		SysRego_old = SysRego
		bPremiumOk = gbolPremiumOk

		' Set values using the user's input
		Cust_Name = Left(Text1.Text, 40)
		Cust_Add1 = Left(Text2.Text, 40)
		Cust_Add2 = Left(Text3.Text, 40)
		Cust_Phone = Left(Text4.Text, 20)
		Cust_Fax = Left(Text5.Text, 20)
		' An empty fax becomes a single space, so the zero-length test in msWriteRego never sends
		' DBNull for the fax.
		If Cust_Fax = "" Then Cust_Fax = " "
		Cust_AuthoNo(0) = UCase(RTrim(Text6.Text))
		' Index 1 takes the typed web code when its box is ticked, else the fixed twelve-character
		' code.
		For x = 1 To 1
			If CheckBox1.Checked = True Then
				Cust_AuthoNo(x) = UCase(WebRegoNo.Text)
			Else
				Cust_AuthoNo(x) = "000000000000"
			End If
		Next x

		For x = 4 To 4
			If Check3d1.Checked = True Then
				Cust_AuthoNo(x) = UCase(SysRegoNo.Text)
			Else
				Cust_AuthoNo(x) = "000000000000"
			End If
		Next x

		RegoNo = Trim(txtRegoNo.Text)
		Cust_IsDemo = chkIsDemo.Checked
		Cust_NagDays = Val(txtNagDays.Text)
		intNumUser = Val(txtNumUser.Text)

		' The globals already hold the new values when gfCheckAuthoCode runs, and the SysRego
		' positions tested below are read only after it returns.
		If gfCheckAuthoCode(intNumUser) Then
			' Verified successfully
			For x = 1 To 1
				' A ticked extra code whose SysRego flag is Chr(0) counts as unverified and jumps
				' to the restore, so nothing is written.
				If (CheckBox1.Checked = True) And (Mid(SysRego, x, 1) = Chr(0)) Then
					lblWarn.Visible = True
					lblWarn.Text = "The " & CheckBox1.Text & " system authorisation code entered was not verified correctly."
					GoTo RestoreOldValues
				End If
			Next x
			For x = 4 To 4
				If (Check3d1.Checked = True) And (Mid(SysRego, x, 1) = Chr(0)) Then
					lblWarn.Visible = True
					lblWarn.Text = "The " & Check3d1.Text & " system authorisation code entered was not verified correctly."
					GoTo RestoreOldValues
				End If
			Next x
			' Reached only when the main check passed and every ticked extra code is flagged; the
			' globals keep the new values.
			msWriteRego()
			lblWarn.Visible = True
			lblWarn.Text = "Registration details have been successfully updated."
			Exit Sub
		Else
			' A registration number that starts with neither prefix (compared in lower case) gets
			' a different message from a known number whose code failed; both cases fall through
			' to the restore.
			If (Left(LCase(RegoNo), 4) <> "wloc") And (Left(LCase(RegoNo), 4) <> "vloc") Then
				lblWarn.Visible = True
				lblWarn.Text = "Unknown registration number."
			Else
				lblWarn.Visible = True
				lblWarn.Text = "The authorisation code entered was not verified correctly."
			End If
		End If

' Reached by falling through after a failed main check or by GoTo after a failed extra code; the
' success path exits before this point.
RestoreOldValues:
		' Restore old values
		Cust_Name = Cust_Name_Old
		Cust_Add1 = Cust_Add1_Old
		Cust_Add2 = Cust_Add2_Old
		Cust_Phone = Cust_Phone_Old
		Cust_Fax = Cust_Fax_Old
		For x = 0 To 4
			Cust_AuthoNo(x) = Cust_AuthoNo_Old(x)
		Next x
		RegoNo = RegoNo_Old
		Cust_IsDemo = Cust_IsDemo_Old
		Cust_NagDays = Cust_NagDays_Old
		SysRego = SysRego_old
		gbolPremiumOk = bPremiumOk
	End Sub

	Public Sub msWriteRego()
		'Writes the registration details to the database
		Try
			OleDbConnection1.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
			OleDbConnection1.Open()

			' Execute command
			Dim cmd As New OleDb.OleDbCommand("UPDATE tblRego SET " & _
				"[Cust_Name]=?, " & _
				"[Cust_Add1]=?, " & _
				"[Cust_Add2]=?, " & _
				"[Cust_Phone]=?, " & _
				"[Cust_Fax]=?, " & _
				"[RegoNo]=?, " & _
				"[intNumUser]=? , " & _
				"[Cust_Autho0]=?, " & _
				"[Cust_Autho1]=?, " & _
				"[Cust_Autho4]=?, " & _
				"[IsDemo]=? , " & _
				"[NagDays]=?", OleDbConnection1)
			' OleDb binds the ? placeholders by position, not by name, so these Add calls must
			' stay in the same order as the columns in the SQL above.
			cmd.Parameters.Add(New OleDb.OleDbParameter("@Cust_Name", Cust_Name))
			cmd.Parameters.Add(New OleDb.OleDbParameter("@Cust_Add1", Cust_Add1))
			' Empty optional fields are stored as DBNull rather than as empty strings.
			cmd.Parameters.Add(New OleDb.OleDbParameter("@Cust_Add2", IIf(Len(Cust_Add2) = 0, DBNull.Value, Cust_Add2)))
			cmd.Parameters.Add(New OleDb.OleDbParameter("@Cust_Phone", IIf(Len(Cust_Phone) = 0, DBNull.Value, Cust_Phone)))
			cmd.Parameters.Add(New OleDb.OleDbParameter("@Cust_Fax", IIf(Len(Cust_Fax) = 0, DBNull.Value, Cust_Fax)))
			' RegoNo and the user count are read straight from the text boxes; the user count is
			' not copied to a global until gintNumUser is set after the update.
			cmd.Parameters.Add(New OleDb.OleDbParameter("@RegoNo", Trim(txtRegoNo.Text)))
			cmd.Parameters.Add(New OleDb.OleDbParameter("@intNumUser", Val(txtNumUser.Text)))
			cmd.Parameters.Add(New OleDb.OleDbParameter("@Cust_Autho0", UCase(Cust_AuthoNo(0))))
			cmd.Parameters.Add(New OleDb.OleDbParameter("@Cust_Autho1", UCase(Cust_AuthoNo(1))))
			cmd.Parameters.Add(New OleDb.OleDbParameter("@Cust_Autho4", UCase(Cust_AuthoNo(4))))
			cmd.Parameters.Add(New OleDb.OleDbParameter("@IsDemo", Cust_IsDemo))
			cmd.Parameters.Add(New OleDb.OleDbParameter("@NagDays", Cust_NagDays))
			cmd.ExecuteNonQuery()

			' Set only after ExecuteNonQuery succeeds, so a failed write leaves the previous user
			' count in place.
			gintNumUser = Val(txtNumUser.Text)

			OleDbConnection1.Dispose()
		Catch oleDbEx As OleDb.OleDbException
			' The message reaches the error page through the session; passing False to Transfer
			' drops this form's posted values.
			Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E70002)<p>")
			Server.Transfer("wfrmErrorMsg.aspx", False)
		End Try
	End Sub
End Class
