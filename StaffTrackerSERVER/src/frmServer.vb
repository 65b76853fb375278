' Runs as a minimized form that keeps status data tidy through DAO on two Access databases. Load
' opens the databases, then calls the timer handler directly so a pass runs at once; after that a
' countdown in the handler repeats the pass about once every 61 timer ticks. Each pass in
' msHandleExpired deletes location rows with no matching staff ID, resets stale statuses to
' "Unknown" with an audit row from msUpdateAudit, and purges old audit rows. OpenDatabases must
' succeed first, because it sets the dbsDatabase and StaffMst objects the pass reads.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class frmServer
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Number of passes run so far, shown on ProgressBar1; it goes back to 0 once it would pass the
	''' bar's Maximum.
	''' </summary>
	Dim intCheckCount As Long = 0
    ''' <summary>
    ''' Ticks left until the next pass; zero or less means run a pass on this tick.
    ''' </summary>
    Dim intTickCount As Integer = 0

	<System.STAThread()> Public Shared Sub Main()
		System.Windows.Forms.Application.Run(New frmServer())
	End Sub

	''' <summary>
	''' The instance made by Main is stored as the default instance, because the entry point's
	''' declaring type is this form; DefInstance sets the flag so the instances it creates register
	''' themselves.
	''' </summary>
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		InitializeComponent()
	End Sub

#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As frmServer
	Private Shared m_InitializingDefInstance As Boolean
	''' <summary>
	''' Creates a fresh form when none is stored or the stored one is disposed, so callers always
	''' get a live instance.
	''' </summary>
	Public Shared Property DefInstance() As frmServer
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmServer
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmServer)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region
	
	''' <summary>
	''' The End statement stops the whole program here rather than closing just the form.
	''' </summary>
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		If MsgBox("Do you really want to close " & gstrSystem & "?", CType(MsgBoxStyle.Question + MsgBoxStyle.YesNo, MsgBoxStyle), "Quit") = MsgBoxResult.Yes Then
			End
		End If
	End Sub
	
	''' <summary>
	''' Answering No cancels the close, so the window and its timer stay alive.
	''' </summary>
	Private Sub frmServer_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		If MsgBox("Do you really want to close " & gstrSystem & "?", CType(MsgBoxStyle.Question + MsgBoxStyle.YesNo, MsgBoxStyle), "Quit") = MsgBoxResult.No Then
			e.Cancel = True
		End If
	End Sub
	
	''' <summary>
	''' Order matters: WEB_DIR must be set before OpenDatabases reads it, and a false result from
	''' modMain.Main ends the program before any database is opened. Setting intTickCount to 0 and
	''' calling the tick handler by hand runs the first pass right away instead of a full timer
	''' interval later.
	''' </summary>
	Private Sub frmServer_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
10:     On Error GoTo LOAD_ERR
		
20:     gstrSystem = "Staff Tracker Server"
		
30:     Text = gstrSystem
40:     Me.Icon = frmServer.DefInstance.Icon
		
50:     If gfInIde() Then
60:         WEB_DIR = "c:\inetpub\wwwroot\vb\StaffTracker.WEB\"
70:     Else
80:         WEB_DIR = VB.Left(System.Reflection.Assembly.GetExecutingAssembly.Location, Len(System.Reflection.Assembly.GetExecutingAssembly.Location) - 26)
90:     End If

100:    If Not modMain.Main() Then
105:        Call gDisplayMessage(gstrErrorMsg, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
110:        End
120:    End If
130:    gstrSystem = "Staff Tracker Server"
140:    Call OpenDatabases()
150:    WindowState = System.Windows.Forms.FormWindowState.Minimized
        'Initialise so msHandleExpired() is run immediately following load
155:    intTickCount = 0
160:    Call Timer1_Tick(Nothing, Nothing)
161:    Timer1.Enabled = True
		
		
        ' Exit Sub keeps normal flow out of the error handler.
        Exit Sub
LOAD_ERR:
        ' A result of 0 retries the failing statement, 1 skips it, 3 reports it; any other result
        ' leaves the routine.
        Select Case gfErrorRoutine(Err.Number)
            Case 0
                Resume
            Case 1
                Resume Next
            Case 3
                Call gUnexpectedError("frmServer.frmServer_Load")
        End Select
  End Sub
	
	''' <summary>
	''' The interval is set to 60000 ms on every tick. After a pass the count is set to 61 and then
	''' drops to 60, so 60 more ticks bring it to 0 and the 61st tick runs the next pass, about 61
	''' minutes apart. Example: with Maximum 10, the 11th pass shows 0.
	''' </summary>
	Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
170:    On Error GoTo timerror
		
180:    Label1.Text = gstrSystem & " is now running."
		
        'seems to work at 60000 millisec (1 min)
181:    If intTickCount <= 0 Then
182:        intCheckCount = intCheckCount + 1
183:        Call msHandleExpired()
184:        intTickCount = 61
185:        If intCheckCount > ProgressBar1.Maximum Then
186:            intCheckCount = 0
187:        End If
188:        ProgressBar1.Value = intCheckCount
189:    End If
190:    intTickCount = intTickCount - 1

200:    Timer1.Interval = 60000
		timerexit:
        Exit Sub
		
		timerror: 
		
		' The same retry, skip or report rule as in Load.
		Select Case gfErrorRoutine(Err.Number)
			Case 0
				Resume
			Case 1
				Resume Next
			Case 3
				Call gUnexpectedError("frmServer.Timer1_Timer")
		End Select
		
	End Sub

    ''' <summary>
    ''' Without the ContFN file, nothing is done. Otherwise three passes run in turn over the ContFN
    ''' database: orphan removal, status expiry and audit purge.
    ''' </summary>
    Sub msHandleExpired()
        Dim rstData As DAO.Recordset
        Dim dteStatusTime As Date
        Dim fStatusExpired As Boolean
        Dim i As Integer

10:     On Error GoTo HandleError

20:     If Not gfFileExists(ContFN) Then
            Exit Sub
        Else
            'Clear un-used statuses
            '------------------------
30:         StaffMst.Requery() 'Staff added since the last pass must be found too
40:         rstData = dbsDatabase.OpenRecordset("SELECT strName, strF2 from tblLocation", DAO.RecordsetTypeEnum.dbOpenDynaset)
50:         If rstData.RecordCount <> 0 Then
60:             rstData.MoveFirst()
                ' Each location row's strF2 is matched, trimmed and lower-cased, against every
                ' staff "Staff ID" by a linear scan; " AB12 " matches "ab12". A null strF2 turns
                ' into "" in the comparison, so the IsDBNull test deletes such rows even when the
                ' scan found a match.
                Dim bolStaffFound As Boolean
70:             Do Until rstData.EOF
80:                 StaffMst.MoveFirst()
                    ' Reset for each location row so one row's match cannot keep the next.
                    bolStaffFound = False
90:                 Do While Not StaffMst.EOF
100:                    If Trim(LCase("" & rstData.Fields("strF2").Value)) = Trim(LCase(Trim("" & StaffMst.Fields("Staff ID").Value))) Then
110:                        bolStaffFound = True
120:                        Exit Do
130:                    End If
140:                    StaffMst.MoveNext()
150:                Loop
                    'Does staff exist?
160:                If Not bolStaffFound Or IsDBNull(rstData.Fields("strF2").Value) Then
                        'Delete
Const1:                 rstData.Delete()
                    End If
' After Delete, MoveNext still moves on to the next row of the dynaset.
Skip1:              rstData.MoveNext()
170:            Loop
            End If
            rstData.Close()
            rstData = Nothing

            'Clear unattended status
            '--------------------------
            If gintPromptDelay <> 0 Then 'Is timeout active?

                ' Runs only when gintPromptDelay is not 0. An expiry found by any rule below ends
                ' with one reset and one audit row.
                rstData = dbsDatabase.OpenRecordset("tblLocation", DAO.RecordsetTypeEnum.dbOpenDynaset)
                If rstData.RecordCount <> 0 Then
                    rstData.MoveFirst()
                    Do Until rstData.EOF
                        'Declare default status
                        fStatusExpired = False

                        'Specific time set for status expiry?
                        If bolValidTime("" & rstData.Fields("strDueBack").Value) Then
                            ' A due-back of 14:00 makes the row expire once the clock passes
                            ' 14:15.
                            dteStatusTime = TimeValue(rstData.Fields("strDueBack").Value).AddMinutes(15)
                            ' Only times of day are compared, so a due-back time earlier in the
                            ' day than now counts as passed whatever date it was set.
                            If TimeValue(Now) > TimeValue(dteStatusTime) Then
                                fStatusExpired = True
                            End If
                        End If


                        ' The date comes from gfGetDateFromStr and the time from characters 12 to
                        ' 19 of the stamp, the time part when it starts with a 10-character date
                        ' and a space. With gintPromptDelay 2, an "In", "Out", "Meeting", "Do Not
                        ' Disturb" or "Logged Out" status expires once more than 3 hour boundaries
                        ' have passed since the last change.
                        If DateDiff("h", gfGetDateFromStr(rstData.Fields("strLastChangeBy").Value) & " " & Mid(rstData.Fields("strLastChangeBy").Value, 12, 8), Format(Now, conDATEFORMAT)) _
                                > gintPromptDelay + 1 And _
                            (rstData.Fields("strLocation").Value = "In" Or _
                            rstData.Fields("strLocation").Value = "Out" Or _
                            rstData.Fields("strLocation").Value = "Meeting" Or _
                            rstData.Fields("strLocation").Value = "Do Not Disturb" Or _
                            rstData.Fields("strLocation").Value = "Logged Out") And _
                          (Not rstData.Fields("strLocation").Value = "Break" And _
                          Not rstData.Fields("strLocation").Value = "Leave" And _
                          Not rstData.Fields("strLocation").Value = "Other" And _
                          Not rstData.Fields("strLocation").Value = "Unknown") Then
                            fStatusExpired = True
                        ElseIf rstData.Fields("strLocation").Value = "Gone for Day" And DateDiff("y", gfGetDateFromStr(rstData.Fields("strLastChangeBy").Value), Format(Now, conDATEFORMAT)) > 0 Then
                            fStatusExpired = True
                        ElseIf rstData.Fields("strLocation").Value = "Logged Out" And _
                                    Not rstData.Fields("strDueBack").Value = "" Then
                            ' Reached only when neither earlier rule applied. It clears a Logged
                            ' Out row's due-back and comments without changing its status or
                            ' stamp.
                            rstData.Edit()
                            rstData.Fields("strDueBack").Value = "" 'bug14: No need to leave Due Back for Logged Out [Changed default due back to ""]
                            rstData.Fields("strComments").Value = "" 'bug43: Delete comments when moved off logged out status
                            rstData.Update()
                        End If

                        If fStatusExpired Then
                            rstData.Edit()
                            rstData.Fields("strLocation").Value = "Unknown"
                            rstData.Fields("strComments").Value = ""
                            'bug14: No need to leave Due Back for Logged Out [Changed default due back to ""]
                            rstData.Fields("strDueBack").Value = ""
                            ' This stamp has the same layout that the hours rule reads back, so a
                            ' reset row starts a new wait.
                            rstData.Fields("strLastChangeBy").Value = Format(Now, conDATEFORMAT) & " by System"
                            rstData.Update()
                            ' The audit row records the reset under the name "System".
                            Call msUpdateAudit("Unknown", "System", rstData.Fields("strName").Value, False)
                        End If
On2:                rstData.MoveNext()
                    Loop
                End If
                rstData.Close()
                rstData = Nothing
            End If

            'Clear audits
            '--------------
            If gintAuditMaxAge > 0 Then
                ' Maps the setting to a number of days: 3 keeps 28 days, so a row stamped 29 days
                ' ago is deleted. Any other positive value leaves i at 0, which removes every row
                ' dated before today.
                Select Case gintAuditMaxAge
                    Case 1 : i = 7
                    Case 2 : i = 14
                    Case 3 : i = 28
                    Case 4 : i = 56
                    Case 5 : i = 128
                    Case 6 : i = 365
                End Select
                rstData = dbsDatabase.OpenRecordset("tblAudit", DAO.RecordsetTypeEnum.dbOpenDynaset)
                If rstData.RecordCount <> 0 Then
                    rstData.MoveFirst()
                    Do Until rstData.EOF
                        If DateDiff("d", gfGetDateFromStr(rstData.Fields("strLastChangeBy").Value), Format(Now, conDATEFORMAT)) > i Then
                            rstData.Delete()
                        End If
                        rstData.MoveNext()
                    Loop
                End If
                rstData.Close()
                rstData = Nothing
            End If
            Exit Sub
        End If
HandleError:
        Select Case gfErrorRoutine(Err.Number)
            Case 0
                Resume
            Case 1
                Resume Next
            Case 3
                Call gUnexpectedError("frmSERVER.msHandleExpiredStatus")
        End Select
    End Sub
    ''' <summary>
    ''' Both workspaces use the same user code and password, checked against the workgroup file
    ''' under WEB_DIR. dbsDatabase (ContFN) holds locations and audits; dbsMain holds staff and
    ''' supplies StaffTable and the StaffMst dynaset used by the orphan pass.
    ''' </summary>
    Public Function OpenDatabases() As Boolean
On Error GoTo Open_Err
        Dim bolOk As Boolean
        bolOk = False

        Dim strPassword As String
        Dim strUserCode As String
Open_Start:
        'GET PWD
        strPassword = Password()
        strUserCode = UserCode()
        DAODBEngine_definst.SystemDB = WEB_DIR & "Data\meino.mdw"
        wksDbsDatabase = DAODBEngine_definst.CreateWorkspace("", strUserCode, strPassword, DAO.WorkspaceTypeEnum.dbUseJet)

        'OPEN NEW DATABASE
        dbsDatabase = wksDbsDatabase.OpenDatabase(ContFN, Nothing, Nothing, "MS Access;PWD=" & strPassword)

        wksDbsMain = DAODBEngine_definst.CreateWorkspace("", strUserCode, strPassword, DAO.WorkspaceTypeEnum.dbUseJet)

        dbsMain = wksDbsMain.OpenDatabase(gstrDatabaseName, Nothing, Nothing, "MS Access;PWD=" & strPassword)
        bolOk = True

        StaffTable = dbsMain.OpenRecordset("tblStaff", DAO.RecordsetTypeEnum.dbOpenTable)
        StaffMst = dbsMain.OpenRecordset("tblStaff", DAO.RecordsetTypeEnum.dbOpenDynaset)
        OpenDatabases = bolOk
        Exit Function
' Any failure ends the program after the message, so a caller only ever sees True.
Open_Err:
        Call gDisplayMessage("Staff Tracker Server Error (STSE0001).", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
110:    End
        Exit Function
    End Function

    ''' <summary>
    ''' A string TimeValue can parse returns True; one it cannot parse, such as "abc", jumps past
    ''' the Return and gives the default False.
    ''' </summary>
    Public Function bolValidTime(ByVal strInput As String) As Boolean
        On Error GoTo GetDateFromStr_Err
        Dim tmpVal As Date
        tmpVal = TimeValue(strInput)
        Return (True)
GetDateFromStr_Err:
    End Function

    ''' <summary>
    ''' Stamps starting "yyyy/" come back as their first 10 characters, and stamps starting
    ''' "dd/MM/yyyy" as that date in yyyy/MM/dd order. Unrecognised or failing input gets a
    ''' fixed old date, so such rows look many hours and days old.
    ''' </summary>
    Public Function gfGetDateFromStr(ByVal inDate As String) As String
80:     On Error GoTo GetDateFromStr_Err
90:     If Mid(inDate, 5, 1) = "/" Then
100:        gfGetDateFromStr = VB.Left(inDate, 10)
110:    ElseIf Mid(inDate, 3, 1) = "/" Then
130:        gfGetDateFromStr = Mid(inDate, 7, 4) & "/" & Mid(inDate, 4, 2) & "/" & Mid(inDate, 1, 2)
140:    Else
150:        gfGetDateFromStr = "01/01/2000"
160:    End If
        Exit Function
' The message box holds up the caller until it is closed; the fixed fallback date is then
' returned.
GetDateFromStr_Err:
170:    MsgBox("gfGetDateFromStr() failed with '" & Err.Description & "' - '" & inDate & "'.")
180:    gfGetDateFromStr = "01/01/2000"
    End Function
    ''' <summary>
    ''' Writes nothing unless gbolAuditUsers is set. Each call opens, appends to and closes its own
    ''' tblAudit recordset, so the stamp carries this call's time and the trimmed caller name.
    ''' </summary>
    Private Sub msUpdateAudit(ByVal strOpt As String, ByVal strBy As String, ByVal strUsersName As String, ByVal bolUpdateStatus As Boolean)
        Dim rstData As DAO.Recordset

10:     On Error GoTo HandleError

20:     If gbolAuditUsers Then
30:         rstData = dbsDatabase.OpenRecordset("tblAudit", DAO.RecordsetTypeEnum.dbOpenDynaset)
40:         rstData.AddNew()
50:         rstData.Fields("strName").Value = strUsersName
60:         rstData.Fields("strLocation").Value = strOpt
70:         rstData.Fields("strLastChangeBy").Value = Format(Now, conDATEFORMAT) & " by " & Trim(strBy)
80:         rstData.Update()
90:         rstData.Close()
100:        rstData = Nothing
        End If

        Exit Sub
HandleError:
        ' The same retry, skip or report rule as the other handlers.
        Select Case gfErrorRoutine(Err.Number)
            Case 0
                Resume
            Case 1
                Resume Next
            Case 3
                Call gUnexpectedError("frmSERVER.msUpdateAudit")
        End Select
    End Sub
End Class
