Imports System.IO
Imports System.Windows.Forms
Imports StaffTrackerSERVER
Imports Xunit

' The server's start and close as the program runs them: its window, in an AppDomain of a copy of
' its bin\ in a site folder (whose path it cuts to find the site) with data from the shipped SQL.
Public Class ServerStartTests
    Inherits MarshalByRefObject

    Private mForm As frmServer

    ' The window shown on a site whose tblLocation holds a row of no staff.
    Private Shared Function Started() As ServerStartTests
        Dim strDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & "/"
        FileIO.FileSystem.CopyDirectory(AppDomain.CurrentDomain.BaseDirectory, strDir & "bin")
        ServerPassTests.MakeDatabases(strDir & "Data")
        ServerPassTests.Exec(strDir & "Data/StaffTracker.mdb", "INSERT INTO tblLocation (strName, strF2, strLocation) VALUES ('Nobody', 'gone', 'In')")
        File.WriteAllText(strDir & "Data/Staff Tracker.ini", File.ReadAllText(ServerPassTests.ShippedData & "Staff Tracker.ini.template").Replace("@WEB_DIR@", strDir))
        Dim ad As AppDomain = AppDomain.CreateDomain(strDir, Nothing, New AppDomainSetup With {.ApplicationBase = strDir & "bin"})
        Started = CType(ad.CreateInstanceAndUnwrap(GetType(ServerStartTests).Assembly.FullName, GetType(ServerStartTests).FullName), ServerStartTests)
        Started.Show()
    End Function

    Public Sub Show()
        mForm = New frmServer()
        mForm.Show()
    End Sub

    ' The window's text, and the rows of no staff left after its first pass.
    Public Function Shown() As String
        Return mForm.Label1.Text & ServerPassTests.Exec(modMain.ContFN, "SELECT COUNT(*) FROM tblLocation WHERE strF2 = 'gone'")(0)
    End Function

    ' Closes the window, answering its "Quit" question; whether the window is gone.
    Public Function CloseAnswering(ByVal answer As DialogResult) As Boolean
        Dim t As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.Text = "Quit" Then t.Enabled = False : f.DialogResult = answer : Exit For
                               Next
                           End Sub
        mForm.Close()
        t.Dispose()
        Return mForm.IsDisposed
    End Function

    <Fact>
    Public Sub Start_ShowsItIsRunningAndRunsTheFirstPass()
        Assert.Equal("Staff Tracker Server is now running.0", Started().Shown())
    End Sub

    <Fact>
    Public Sub Close_AsksFirst()
        Dim win As ServerStartTests = Started()

        Assert.False(win.CloseAnswering(DialogResult.No))
        Assert.True(win.CloseAnswering(DialogResult.Yes))
    End Sub

End Class
