Imports System.Globalization
Imports System.IO
Imports StaffTracker.WEB
Imports Xunit

' modMain.Main(), the start of every page: the INI file, the two databases (through the Jet
' stand-in StaffTracker.WEB.dll holds) and their upgrade. Each test runs on its own copy of the
' shipped data, made from its SQL in a temporary site folder.
Public Class MainTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own random temporary folder, because xUnit builds a new instance
    ''' for every test. The trailing "/" is needed because every path below is made by plain
    ''' concatenation.
    ''' </summary>
    Private ReadOnly mstrWebDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & "/"

    Public Sub New()
        Dim strShipped As String = WebSite.SiteDir() & "Data/"

        Directory.CreateDirectory(mstrWebDir & "Data")
        Sqlite(mstrWebDir & "Data/StaffTrackerSystem.mdb", File.ReadAllText(strShipped & "StaffTrackerSystem.sql"))
        Sqlite(mstrWebDir & "Data/StaffTracker.mdb", File.ReadAllText(strShipped & "StaffTracker.sql"))
        File.WriteAllText(mstrWebDir & "Data/Staff Tracker.ini", File.ReadAllText(strShipped & "Staff Tracker.ini.template").Replace("@WEB_DIR@", mstrWebDir))
        modMain.WEB_DIR = mstrWebDir
    End Sub

    ''' <summary>
    ''' xUnit calls Dispose after each test. The recursive delete removes the databases and the INI
    ''' together.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mstrWebDir, True)
    End Sub

    ' Runs SQL on an SQLite file with the sqlite3 program; its output
    Private Shared Function Sqlite(ByVal strFile As String, ByVal strSql As String) As String
        ' -bail makes sqlite3 stop at the first failing statement and exit with a non-zero code,
        ' which the ExitCode assertion turns into a test failure. The quotes keep paths with
        ' spaces whole.
        Dim psi As New ProcessStartInfo("sqlite3", "-bail """ & strFile & """") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            p.StandardInput.Write(strSql)
            ' Closing standard input ends the script so sqlite3 can exit. Reading all output
            ' before WaitForExit keeps a full output pipe from blocking both processes.
            p.StandardInput.Close()
            ' sqlite3's default output joins columns with "|" and prints NULL as nothing. Trim
            ' drops the final newline, so a row of 2.29 and NULL comes back as "2.29|".
            Sqlite = p.StandardOutput.ReadToEnd().Trim()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
    End Function

    <Fact>
    Public Sub Main_OnTheShippedData_ReadsTheSettingsAndRegistration()
        ' Passing gstrErrorMsg as the assertion message shows Main's own reason when it returns
        ' False.
        Assert.True(modMain.Main(), modMain.gstrErrorMsg)

        Assert.Equal(mstrWebDir & "Data/StaffTrackerSystem.mdb", modMain.gstrDatabaseName)
        Assert.Equal(mstrWebDir & "Data/StaffTracker.mdb", modMain.ContFN)
        Assert.Equal(2S, modMain.gintPromptDelay)
        Assert.Equal("Example Pty Ltd", modMain.Cust_Name)
        Assert.Equal(30S, modMain.Cust_NagDays)
    End Sub

    ''' <summary>
    ''' Each missing file gives its own message, with {0} filled in with the site folder. The
    ''' expected INI path mixes "\" and "/" exactly as the messages build it. StartsWith leaves any
    ''' later text unchecked.
    ''' </summary>
    <Theory>
    <InlineData("Staff Tracker.ini", "The master system configure file '{0}Data\Staff Tracker.ini' could not be found.")>
    <InlineData("StaffTrackerSystem.mdb", "The master system database '{0}Data/StaffTrackerSystem.mdb' could not be found.")>
    <InlineData("StaffTracker.mdb", "The Master Database '{0}Data/StaffTracker.mdb' cannot be found.")>
    Public Sub Main_FileMissing_FailsWithItsMessage(ByVal strFile As String, ByVal strMessage As String)
        File.Delete(mstrWebDir & "Data/" & strFile)

        Assert.False(modMain.Main())
        Assert.StartsWith(String.Format(strMessage, mstrWebDir), modMain.gstrErrorMsg)
    End Sub

    ' The upgrade is the same where the culture writes decimals with a comma (de-DE).
    <Theory>
    <InlineData("en-US")>
    <InlineData("de-DE")>
    Public Sub Main_DatabasesAt227_UpgradesBothTo229(ByVal strCulture As String)
        ' CurrentCulture is a per-thread setting. It is restored in the Finally so that de-DE
        ' cannot leak into other tests, even if Main throws.
        Dim ciOld As CultureInfo = CultureInfo.CurrentCulture

        ' Takes the system database back to its 2.27 form by removing strBaseTimeZone and setting
        ' the version number.
        Sqlite(mstrWebDir & "Data/StaffTrackerSystem.mdb",
            "ALTER TABLE tblSystem DROP COLUMN strBaseTimeZone; UPDATE tblSystem SET dblDataBaseVersion = 2.27;")
        ' Takes the staff database back to 2.27 by dropping the five tblMessage columns and adding
        ' the unique strName index on tblLocation. The upgrade has to undo both.
        Sqlite(mstrWebDir & "Data/StaffTracker.mdb",
            "ALTER TABLE tblMessage DROP COLUMN strCompany; ALTER TABLE tblMessage DROP COLUMN strEmail; " &
            "ALTER TABLE tblMessage DROP COLUMN strContactMethod; ALTER TABLE tblMessage DROP COLUMN strActionRequested; " &
            "ALTER TABLE tblMessage DROP COLUMN bolUrgent; CREATE UNIQUE INDEX strName ON tblLocation (strName); " &
            "UPDATE tblSystem SET dblDatabaseVersion = 2.27;")

        CultureInfo.CurrentCulture = New CultureInfo(strCulture)
        Try
            Assert.True(modMain.Main(), modMain.gstrErrorMsg)
        Finally
            CultureInfo.CurrentCulture = ciOld
        End Try

        ' "2.29|" means the version now reads 2.29 and strBaseTimeZone exists again but is empty.
        ' Under -bail, a missing column would fail the query outright.
        Assert.Equal("2.29|", Sqlite(mstrWebDir & "Data/StaffTrackerSystem.mdb", "SELECT dblDataBaseVersion, strBaseTimeZone FROM tblSystem;"))
        ' The count of 0 shows the strName index is gone. The tblMessage query prints no rows, so
        ' it checks only, through -bail, that all five columns are back.
        Assert.Equal("2.29|0", Sqlite(mstrWebDir & "Data/StaffTracker.mdb",
            "SELECT dblDatabaseVersion, (SELECT COUNT(*) FROM sqlite_master WHERE name = 'strName') FROM tblSystem; " &
            "SELECT strCompany, strEmail, strContactMethod, strActionRequested, bolUrgent FROM tblMessage;"))
    End Sub

    <Fact>
    Public Sub Main_DatabaseAtAVersionWithNoUpgrade_FailsWithTheUpgradeMessage()
        ' No upgrade step starts at 2.26, so Main stops with the not-upgraded message.
        Sqlite(mstrWebDir & "Data/StaffTrackerSystem.mdb", "UPDATE tblSystem SET dblDataBaseVersion = 2.26;")

        Assert.False(modMain.Main())
        Assert.StartsWith("The System Database has not been upgraded to version 2.2.9", modMain.gstrErrorMsg)
    End Sub

    <Fact>
    Public Sub Main_AnUpgradeStepFails_KeepsItsError()
        ' The 2.28 step adds tblMessage columns that the shipped database already has
        Sqlite(mstrWebDir & "Data/StaffTrackerSystem.mdb", "UPDATE tblSystem SET dblDataBaseVersion = 2.28;")
        Sqlite(mstrWebDir & "Data/StaffTracker.mdb", "UPDATE tblSystem SET dblDatabaseVersion = 2.28;")

        Assert.False(modMain.Main())
        ' The failing step's own error text is kept inside the quotes, and it names the column it
        ' could not add.
        Assert.StartsWith("Unable to upgrade the databases from version 2.28. The error was '", modMain.gstrErrorMsg)
        Assert.Contains("strCompany", modMain.gstrErrorMsg)
    End Sub

End Class
