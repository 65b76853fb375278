Imports StaffTrackerSERVER
Imports Xunit

' How the server reads the due back and the "yyyy/MM/dd HH:mm:ss by name" stamps of tblLocation.
Public Class ServerDateTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own frmServer, freed by
    ''' Dispose.
    ''' </summary>
    Private ReadOnly mForm As New frmServer()

    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Dispose()
    End Sub

    <Theory>
    <InlineData("14:30", True)>
    <InlineData("Other", False)>
    <InlineData("", False)>
    Public Sub ADueBackIsATimeOrNot(ByVal strDueBack As String, ByVal bolTime As Boolean)
        ' "14:30" is read as a time; "Other" and an empty due-back are not.
        Assert.Equal(bolTime, mForm.bolValidTime(strDueBack))
    End Sub

    <Theory>
    <InlineData("2024/05/01 09:15:00 by Alice Walker", "2024/05/01")>
    <InlineData("", "01/01/2000")>
    Public Sub AStampGivesItsDate(ByVal strStamp As String, ByVal strDate As String)
        ' The date is the stamp's leading yyyy/MM/dd part; an empty stamp gives 01/01/2000.
        Assert.Equal(strDate, mForm.gfGetDateFromStr(strStamp))
    End Sub
End Class
