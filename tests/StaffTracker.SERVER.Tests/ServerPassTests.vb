Imports System.IO
Imports Mono.Data.Sqlite
Imports StaffTrackerSERVER
Imports Xunit

' A pass of the server (frmServer.msHandleExpired) on databases made afresh in a temp folder from
' the shipped SQL, with the settings its seed gives (prompt delay 2 hours, auditing on, audit kept
' 7 days), opened by the server's own OpenDatabases as at start-up.
Public Class ServerPassTests
    Implements IDisposable

    Private ReadOnly mDir As String = Path.Combine(Path.GetTempPath(), "st-server-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly mForm As frmServer

    Friend Shared ReadOnly ShippedData As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../StaffTracker.WEB/src/Data/")

    ' Makes the two databases afresh in strDir from the shipped SQL.
    Friend Shared Sub MakeDatabases(ByVal strDir As String)
        Directory.CreateDirectory(strDir)
        For Each strDb As String In {"StaffTracker", "StaffTrackerSystem"}
            Exec(Path.Combine(strDir, strDb & ".mdb"), File.ReadAllText(ShippedData & strDb & ".sql"))
        Next
    End Sub

    Public Sub New()
        MakeDatabases(mDir)
        ' What modMain.Main leaves when it has read the INI file and tblSystem
        WEB_DIR = mDir & "/"
        ContFN = mDir & "/StaffTracker.mdb"
        gstrDatabaseName = mDir & "/StaffTrackerSystem.mdb"
        gintPromptDelay = 2
        gbolAuditUsers = True
        gintAuditMaxAge = 1
        mForm = New frmServer()
        mForm.OpenDatabases()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Dispose()
        Directory.Delete(mDir, True)
    End Sub

    ' Runs one pass on its own thread, so an error report (a modal MsgBox) fails the test instead
    ' of hanging it.
    Private Sub RunPass()
        Dim t As New Threading.Thread(AddressOf mForm.msHandleExpired) With {.IsBackground = True}
        t.Start()
        Assert.True(t.Join(30000), "The pass did not end: it is showing an error.")
    End Sub

    Private Shared Function Stamp(ByVal dteWhen As Date) As String
        Return Format(dteWhen, "yyyy/MM/dd HH:mm:ss") & " by Tester"
    End Function

    Friend Shared Function Exec(ByVal strDb As String, ByVal strSql As String, ParamArray values() As Object) As List(Of String)
        Dim rows As New List(Of String)
        Using cn As New SqliteConnection("Data Source=" & strDb & ";Journal Mode=WAL"), cmd As New SqliteCommand(strSql, cn)
            cn.Open()
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@" & i, values(i))
            Next
            Using dr As SqliteDataReader = cmd.ExecuteReader()
                While dr.Read()
                    Dim fields(dr.FieldCount - 1) As Object
                    dr.GetValues(fields)
                    rows.Add(String.Join("|", fields))
                End While
            End Using
        End Using
        Return rows
    End Function

    Private Sub AddLocation(ByVal strName As String, ByVal strStaffId As Object, ByVal strLocation As String, ByVal dteWhen As Date, Optional ByVal strDueBack As String = "", Optional ByVal strComments As String = "")
        Exec(ContFN, "INSERT INTO tblLocation (strName, strF2, strLocation, strLastChangeBy, strDueBack, strComments) VALUES (@0, @1, @2, @3, @4, @5)",
             strName, strStaffId, strLocation, Stamp(dteWhen), strDueBack, strComments)
    End Sub

    ' "location|due back|comments" of the row named strName, or Nothing when it is gone.
    Private Function Status(ByVal strName As String) As String
        Return Exec(ContFN, "SELECT strLocation, strDueBack, strComments FROM tblLocation WHERE strName = @0", strName).FirstOrDefault()
    End Function

    Private Sub AddAudit(ByVal strName As String, ByVal intDaysAgo As Integer)
        Exec(ContFN, "INSERT INTO tblAudit (strName, strLocation, strLastChangeBy) VALUES (@0, 'In', @1)", strName, Stamp(Now.AddDays(-intDaysAgo)))
    End Sub

    <Fact>
    Public Sub APassClearsRowsOfNoStaffExpiresStaleStatusesAndPrunesTheAuditLog()
        ' Only the time of day of a due back is compared, so none has passed in a day's first 15 minutes.
        Dim strDueBackPast As String = If(Now.Hour = 0, "00:00", Format(Now.AddHours(-1), "HH:mm"))
        AddLocation("Nobody", "left-long-ago", "In", Now)
        AddLocation("In Since Morning", "admin", "In", Now.AddHours(-5), "", "at my desk")
        AddLocation("Late Back", "admin", "Out", Now.AddMinutes(-10), strDueBackPast, "lunch")
        AddLocation("Gone Yesterday", "admin", "Gone for Day", Now.AddDays(-1))
        AddLocation("Logged Off", "admin", "Logged Out", Now, "Other", "home")
        AddAudit("Eight Days", 8)
        AddAudit("Seven Days", 7)

        RunPass()

        Assert.Null(Status("Nobody"))
        Assert.Equal("Unknown||", Status("In Since Morning"))
        Assert.Equal(If(Now.TimeOfDay.TotalMinutes > 15, "Unknown||", "Out|" & strDueBackPast & "|lunch"), Status("Late Back"))
        Assert.Equal("Unknown||", Status("Gone Yesterday"))
        Assert.Equal("Logged Out||", Status("Logged Off"))
        Assert.Matches("^\d{4}/\d\d/\d\d \d\d:\d\d:\d\d by System$", Exec(ContFN, "SELECT strLastChangeBy FROM tblLocation WHERE strName = 'In Since Morning'").Single())
        Assert.Equal({"Gone Yesterday|Unknown", "In Since Morning|Unknown", "Seven Days|In"},
                     Exec(ContFN, "SELECT strName, strLocation FROM tblAudit WHERE strName NOT LIKE '%Back' ORDER BY strName").ToArray())
    End Sub

    ' Hours count as hour boundaries passed, and expire a status past the prompt delay plus one
    ' (here 3); Break never does, and Gone for Day only once the day has changed.
    <Theory>
    <InlineData("In", 3, "In")>
    <InlineData("Break", 30, "Break")>
    <InlineData("Gone for Day", 0, "Gone for Day")>
    Public Sub StatusesExpireByTheirRules(ByVal strLocation As String, ByVal intHoursAgo As Integer, ByVal strExpected As String)
        AddLocation("Tester", "admin", strLocation, Now.AddHours(-intHoursAgo))

        RunPass()

        Assert.StartsWith(strExpected & "|", Status("Tester"))
    End Sub

    <Fact>
    Public Sub StaffAddedWhileTheServerRunsKeepTheirRowAndRowsWithNoStaffIdGo()
        Exec(gstrDatabaseName, "INSERT INTO tblStaff ([Staff ID], Surname) VALUES ('newcomer', 'New')")
        AddLocation("New Comer", "newcomer", "In", Now)
        AddLocation("No Id", DBNull.Value, "In", Now)

        RunPass()

        Assert.Equal("In||", Status("New Comer"))
        Assert.Null(Status("No Id"))
    End Sub

    ' The web adds a new staff member's row with no due back (wfrmMaintainStaff), which the pass reads.
    <Fact>
    Public Sub ARowAddedByTheWebWithoutADueBackDoesNotStopThePass()
        Exec(ContFN, "INSERT INTO tblLocation (strLocation, strName, strLastChangeBy, strF2) VALUES ('Unknown', 'Web Added', @0, 'admin')", Stamp(Now))
        AddAudit("Eight Days", 8)

        RunPass()

        Assert.Empty(Exec(ContFN, "SELECT * FROM tblAudit WHERE strName = 'Eight Days'"))
    End Sub

    ' The walk through tblStaff then starts with "No current record" (3021), which the pass skips.
    <Fact>
    Public Sub WithNoStaffLeftThePassRemovesEveryLocationRow()
        Exec(gstrDatabaseName, "DELETE FROM tblStaff")

        RunPass()

        Assert.Empty(Exec(ContFN, "SELECT * FROM tblLocation"))
    End Sub

    <Fact>
    Public Sub NoAuditRowIsWrittenWhenAuditingIsOff()
        gbolAuditUsers = False
        AddLocation("Tester", "admin", "In", Now.AddHours(-5))

        RunPass()

        Assert.Equal("Unknown||", Status("Tester"))
        Assert.Empty(Exec(ContFN, "SELECT * FROM tblAudit"))
    End Sub

    ' Setting 0 keeps every audit row; setting 6 keeps a year.
    <Theory>
    <InlineData(0, 400, True)>
    <InlineData(6, 365, True)>
    <InlineData(6, 366, False)>
    Public Sub TheAuditLogKeepsTheDaysItsSettingNames(ByVal intSetting As Integer, ByVal intDaysAgo As Integer, ByVal bolKept As Boolean)
        gintAuditMaxAge = intSetting
        AddAudit("Tester", intDaysAgo)

        RunPass()

        Assert.Equal(bolKept, Exec(ContFN, "SELECT * FROM tblAudit").Any())
    End Sub
End Class
