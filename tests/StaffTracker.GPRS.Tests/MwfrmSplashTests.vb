Imports System.Reflection
Imports Mono.Data.Sqlite
Imports StaffTracker.GPRS
Imports Xunit

''' <summary>
''' The jobs of the phone page, over HTTP against the started site (bash start.sh gprs). Status
''' changes are made on the rows of Carol Jones (cjones, empty password) and Bob Smith, which are
''' put back afterwards.
''' </summary>
Public Class MwfrmSplashTests
    ''' <summary>
    ''' The tests share the databases of the running site: four levels up from the test binaries is
    ''' the web project's Data folder, so every read and write here lands in the same files the site
    ''' uses.
    ''' </summary>
    Private Shared ReadOnly DataDir As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../StaffTracker.WEB/src/Data"))

    <Fact>
    Public Sub Welcome_ShowsTheLicensedCustomer()
        Dim phone As New GprsPhone

        phone.Open()

        ' Query gives only the first row, so this checks the first customer name in tblRego; an
        ' empty table gives an empty array and the index fails the test.
        Assert.Contains("Licensed to: " & Query("StaffTrackerSystem.mdb", "SELECT Cust_Name FROM tblRego")(0), phone.Page)
    End Sub

    <Fact>
    Public Sub LogIn_RightPassword_ShowsMyCurrentStatus()
        Dim phone As GprsPhone = LogIn("Alice Walker", "admin")

        ' The page must show the status stored in the admin row, and offer lstNewStatus, which
        ' only a logged-in phone gets.
        Assert.Contains("Current status: " & Query("StaffTracker.mdb", "SELECT strLocation FROM tblLocation WHERE strF2='admin'")(0), phone.Page)
        Assert.Contains("lstNewStatus", phone.Page)
    End Sub

    <Fact>
    Public Sub LogIn_WrongPassword_AsksAgain()
        Dim phone As GprsPhone = LogIn("Alice Walker", "wrong")

        Assert.Contains("Invalid login, please retry:", phone.Page)
        Assert.Contains("btnLogin", phone.Page)
    End Sub

    <Fact>
    Public Sub ChangeStatus_GoneForDay_SavesAtOnceWithTheComment()
        ' KeptRows takes its snapshot before any change, and Using puts the rows back even when an
        ' assertion throws.
        Using New KeptRows("cjones")
            Dim phone As GprsPhone = LogIn("Carol Jones", "")

            phone.Type("txtComments", "At the dentist")
            ' The comment is typed first because ClickItem posts every kept field along with the
            ' list item; per the assertion, item 4 is Gone for Day, which needs no due-back step.
            phone.ClickItem("lstNewStatus", 4)

            Assert.Contains("Updated status: Gone for Day", phone.Page)
            Dim row = Query("StaffTracker.mdb", "SELECT strLocation, strDueBack, strComments, strLastChangeBy FROM tblLocation WHERE strF2='cjones'")
            ' The stamp in the fourth column holds the time of saving, so only its ending is
            ' checked.
            Assert.Equal({"Gone for Day", "", "At the dentist"}, row.Take(3).ToArray())
            Assert.EndsWith(" by cjones (Via GPRS)", row(3))
        End Using
    End Sub

    <Fact>
    Public Sub ChangeStatus_Out_SavesWithTheDueBackTimeChosen()
        Using New KeptRows("cjones")
            Dim phone As GprsPhone = LogIn("Carol Jones", "")

            phone.Type("txtComments", "Client visit")
            phone.ClickItem("lstNewStatus", 1)
            ' The second offered time is read from the page and chosen by its text, and Choose
            ' posts that option's number.
            Dim dueBack As String = phone.Options("cboDueBack")(1)
            phone.Choose("cboDueBack", dueBack)
            phone.Click("btnUpdateArrival")

            Assert.Contains("Updated status: Out until " & dueBack, phone.Page)
            Assert.Equal({"Out", dueBack, "Client visit"}, Query("StaffTracker.mdb", "SELECT strLocation, strDueBack, strComments FROM tblLocation WHERE strF2='cjones'"))
        End Using
    End Sub

    <Fact>
    Public Sub WhoIsIn_ListsThoseInOrInAMeetingOnly()
        Using New KeptRows("cjones", "bsmith")
            ' Query also runs updates: the reader finds no row and an empty array comes back.
            Query("StaffTracker.mdb", "UPDATE tblLocation SET strLocation='Meeting' WHERE strF2='cjones'")
            Query("StaffTracker.mdb", "UPDATE tblLocation SET strLocation='Out' WHERE strF2='bsmith'")
            Dim phone As New GprsPhone

            phone.Open()
            ' Item 1 of lstMenu is the in-list, where LogIn uses item 0.
            phone.ClickItem("lstMenu", 1)

            Assert.Contains("Carol Jones - Meeting", phone.Page)
            Assert.DoesNotContain("Bob Smith", phone.Page)
        End Using
    End Sub

    ' The due-back times offered start from the time of day rounded down to the quarter hour.
    <Theory>
    <InlineData(14, 0), InlineData(15, 15), InlineData(30, 30), InlineData(45, 45)>
    Public Sub intRoundTo15_RoundsDownToTheQuarterHour(ByVal intMin As Integer, ByVal intExpected As Integer)
        ' intRoundTo15 is a non-public instance method, so it is reached by reflection on a page
        ' built with no request; for example 14 gives 0 and 30 stays 30.
        Dim roundTo15 As MethodInfo = GetType(mwfrmSplash).GetMethod("intRoundTo15", BindingFlags.NonPublic Or BindingFlags.Instance)

        Assert.Equal(intExpected, roundTo15.Invoke(New mwfrmSplash, New Object() {intMin}))
    End Sub

    ''' <summary>
    ''' The order matters: Choose reads cboUser from the current page, which only exists after menu
    ''' item 0 has been posted.
    ''' </summary>
    Private Shared Function LogIn(ByVal name As String, ByVal password As String) As GprsPhone
        Dim phone As New GprsPhone

        phone.Open()
        phone.ClickItem("lstMenu", 0)
        phone.Choose("cboUser", name)
        phone.Type("txtPassword", password)
        phone.Click("btnLogin")
        Return phone
    End Function

    ' Runs SQL on a database of the web app's Data folder; gives the first row's values as text.
    Private Shared Function Query(ByVal db As String, ByVal sql As String, ParamArray values() As String) As String()
        ' Parameters have no names, so they bind to the ? marks in the order given.
        Using conn As New SqliteConnection("Data Source=" & IO.Path.Combine(DataDir, db) & ";Journal Mode=WAL"), comm As New SqliteCommand(sql, conn)
            For Each v As String In values
                comm.Parameters.AddWithValue(Nothing, v)
            Next
            conn.Open()
            Using dr As SqliteDataReader = comm.ExecuteReader()
                If Not dr.Read() Then Return New String() {}
                Return Enumerable.Range(0, dr.FieldCount).Select(Function(i) CStr(If(dr.IsDBNull(i), Nothing, dr.GetValue(i)))).ToArray()
            End Using
        End Using
    End Function

    ' Keeps the status of some staff's tblLocation rows, and puts it back when disposed.
    Private Class KeptRows
        Implements IDisposable

        ''' <summary>
        ''' This order must match the first four ? marks of the UPDATE in Dispose.
        ''' </summary>
        Private Const Columns As String = "strLocation, strDueBack, strComments, strLastChangeBy"
        Private ReadOnly mRows As New Dictionary(Of String, String())

        Public Sub New(ParamArray staffIds() As String)
            For Each id As String In staffIds
                mRows(id) = Query("StaffTracker.mdb", "SELECT " & Columns & " FROM tblLocation WHERE strF2=?", id)
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each row In mRows
                ' The row's id is appended as the last value, for the WHERE clause.
                Query("StaffTracker.mdb", "UPDATE tblLocation SET strLocation=?, strDueBack=?, strComments=?, strLastChangeBy=? WHERE strF2=?", row.Value.Concat({row.Key}).ToArray())
            Next
        End Sub
    End Class
End Class
