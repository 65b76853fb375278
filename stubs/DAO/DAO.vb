' Stands in for DAO (Microsoft's Data Access Objects for Jet, a COM library), with only the members
' Staff Tracker Server calls. It works on the same SQLite files as the System.Data.OleDb stand-in,
' through Mono.Data.Sqlite. The workgroup user and password are not checked. A recordset reads its
' rows when it opens (or at Requery), so, as in a Jet dynaset, rows added later are not in it.
' Errors come as COMException(message, &H800A0000 Or number), so Err.Number is the DAO number.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace DAO

    Public Enum RecordsetTypeEnum
        dbOpenTable = 1
        dbOpenDynaset = 2
    End Enum

    Public Enum WorkspaceTypeEnum
        dbUseJet = 2
    End Enum

    Public Class [Error]
        Public Number As Integer
        Public Description As String
        Public Source As String
    End Class

    Public Class DBEngine
        ' A program has one engine, so every DBEngine holds the errors of the last failing call.
        Private Shared ReadOnly mErrors As New List(Of [Error])
        ''' <summary>
        ''' Setting SystemDB does nothing in this stub, whereas DAO uses it to name the workgroup
        ''' information file.
        ''' </summary>
        Public SystemDB As String

        Public ReadOnly Property Errors() As List(Of [Error])
            Get
                Return mErrors
            End Get
        End Property

        Public Function CreateWorkspace(ByVal Name As String, ByVal UserName As String, ByVal Password As String, Optional ByVal UseType As Object = Nothing) As Workspace
            Return New Workspace()
        End Function

        Friend Shared Sub Raise(ByVal Number As Integer, ByVal Description As String, ByVal Source As String)
            mErrors.Clear()
            mErrors.Add(New [Error] With {.Number = Number, .Description = Description, .Source = Source})
            Throw New COMException(Description, &H800A0000 Or Number)
        End Sub

        ' SQLite's busy and locked errors are Jet's "currently locked" (3218); others pass on as they are.
        Friend Shared Sub RaiseLocked(ByVal ex As SqliteException, ByVal Source As String)
            If ex.ErrorCode = SQLiteErrorCode.Busy OrElse ex.ErrorCode = SQLiteErrorCode.Locked Then
                Raise(3218, "Could not update; currently locked.", Source)
            End If
        End Sub
    End Class

    Public Class Workspace
        Public Function OpenDatabase(ByVal Name As String, Optional ByVal Options As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing, Optional ByVal Connect As Object = Nothing) As Database
            Dim strFile As String = Name.Replace("\", "/")
            If Not IO.File.Exists(strFile) Then DBEngine.Raise(3024, "Could not find file '" & Name & "'.", "DAO.Workspace")
            Return New Database(strFile)
        End Function
    End Class

    Public Class Database
        Friend ReadOnly Connection As SqliteConnection

        Friend Sub New(ByVal strFile As String)
            Connection = New SqliteConnection("Data Source=" & strFile & ";Journal Mode=WAL")
            Connection.Open()
        End Sub

        ' Name is a table name or a SELECT on one table; both kinds of recordset can be changed.
        Public Function OpenRecordset(ByVal Name As String, Optional ByVal Type As Object = Nothing) As Recordset
            ' The Type argument is ignored here, so dbOpenTable behaves like a dynaset. DAO would
            ' open a table-type recordset instead.
            Return New Recordset(Connection, Name)
        End Function
    End Class

    Public Class Recordset
        Private ReadOnly mConnection As SqliteConnection
        Private ReadOnly mTable As String
        Private ReadOnly mSql As String
        Private ReadOnly mColumns As New List(Of String)    ' column 0 is the rowid
        Private ReadOnly mRows As New List(Of Object())     ' a deleted row is Nothing
        Private mPos As Integer
        Private mBuffer As Object()                         ' the row being edited or added
        Private mChanged As Boolean()
        Private mAdding As Boolean

        Friend Sub New(ByVal cn As SqliteConnection, ByVal Name As String)
            mConnection = cn
            If Name.Trim().Contains(" ") Then
                mTable = Regex.Match(Name, "\bfrom\s+\[?([^\]\s;]+)", RegexOptions.IgnoreCase).Groups(1).Value
                mSql = Regex.Replace(Name, "^\s*select\s", "SELECT rowid, ", RegexOptions.IgnoreCase)
            Else
                mTable = Name
                mSql = "SELECT rowid, * FROM [" & Name & "]"
            End If
            Requery()
        End Sub

        Public Sub Requery()
            mRows.Clear()
            mColumns.Clear()
            mBuffer = Nothing
            mPos = 0
            Try
                Using cmd As New SqliteCommand(mSql, mConnection), dr As SqliteDataReader = cmd.ExecuteReader()
                    For i As Integer = 0 To dr.FieldCount - 1
                        mColumns.Add(dr.GetName(i))
                    Next
                    While dr.Read()
                        Dim row(dr.FieldCount - 1) As Object
                        dr.GetValues(row)
                        mRows.Add(row)
                    End While
                End Using
            Catch ex As SqliteException
                DBEngine.RaiseLocked(ex, "DAO.Recordset")
                Throw
            End Try
        End Sub

        Public ReadOnly Property RecordCount() As Integer
            Get
                ' This counts every row that has not been deleted. DAO counts only the rows
                ' accessed so far in a dynaset, until MoveLast.
                Return mRows.FindAll(Function(r) r IsNot Nothing).Count
            End Get
        End Property

        Public ReadOnly Property EOF() As Boolean
            Get
                Return mPos >= mRows.Count
            End Get
        End Property

        Public Sub MoveFirst()
            If mRows.Count = 0 Then DBEngine.Raise(3021, "No current record.", "DAO.Recordset")
            mBuffer = Nothing
            mPos = 0
        End Sub

        ' After Delete the deleted row stays current until this moves on.
        Public Sub MoveNext()
            If EOF Then DBEngine.Raise(3021, "No current record.", "DAO.Recordset")
            mBuffer = Nothing
            mPos += 1
        End Sub

        Public ReadOnly Property Fields(ByVal Name As String) As Field
            Get
                Dim i As Integer = mColumns.FindIndex(1, Function(c) String.Equals(c, Name, StringComparison.OrdinalIgnoreCase))
                If i < 0 Then DBEngine.Raise(3265, "Item not found in this collection.", "DAO.Fields")
                Return New Field(Me, i)
            End Get
        End Property

        Private Function Current() As Object()
            If EOF Then DBEngine.Raise(3021, "No current record.", "DAO.Recordset")
            If mRows(mPos) Is Nothing Then DBEngine.Raise(3167, "Record is deleted.", "DAO.Recordset")
            Return mRows(mPos)
        End Function

        Friend Function GetValue(ByVal i As Integer) As Object
            If mBuffer IsNot Nothing Then Return mBuffer(i)
            Return Current()(i)
        End Function

        Friend Sub SetValue(ByVal i As Integer, ByVal Value As Object)
            If mBuffer Is Nothing Then DBEngine.Raise(3020, "Update or CancelUpdate without AddNew or Edit.", "DAO.Field")
            mBuffer(i) = If(Value, DBNull.Value)
            mChanged(i) = True
        End Sub

        Public Sub Edit()
            mBuffer = CType(Current().Clone(), Object())
            mChanged = New Boolean(mColumns.Count - 1) {}
            mAdding = False
        End Sub

        Public Sub AddNew()
            mBuffer = New Object(mColumns.Count - 1) {}
            For i As Integer = 0 To mBuffer.Length - 1
                mBuffer(i) = DBNull.Value
            Next
            mChanged = New Boolean(mColumns.Count - 1) {}
            mAdding = True
        End Sub

        ' Writes only the fields that were set, so other users' changes to the other fields stay.
        Public Sub Update()
            If mBuffer Is Nothing Then DBEngine.Raise(3020, "Update or CancelUpdate without AddNew or Edit.", "DAO.Recordset")
            Dim names As New List(Of String), values As New List(Of String)
            Using cmd As New SqliteCommand("", mConnection)
                For i As Integer = 1 To mColumns.Count - 1
                    If mChanged(i) Then
                        names.Add("[" & mColumns(i) & "]")
                        values.Add("@p" & i)
                        cmd.Parameters.AddWithValue("@p" & i, mBuffer(i))
                    End If
                Next
                If mAdding Then
                    cmd.CommandText = "INSERT INTO [" & mTable & "] (" & String.Join(", ", names) & ") VALUES (" & String.Join(", ", values) & ")"
                Else
                    cmd.CommandText = "UPDATE [" & mTable & "] SET (" & String.Join(", ", names) & ") = (" & String.Join(", ", values) & ") WHERE rowid = @id"
                    cmd.Parameters.AddWithValue("@id", mBuffer(0))
                End If
                Execute(cmd)
            End Using
            If Not mAdding Then mRows(mPos) = mBuffer
            mBuffer = Nothing
        End Sub

        Public Sub Delete()
            Using cmd As New SqliteCommand("DELETE FROM [" & mTable & "] WHERE rowid = @id", mConnection)
                cmd.Parameters.AddWithValue("@id", Current()(0))
                Execute(cmd)
            End Using
            mRows(mPos) = Nothing
            mBuffer = Nothing
        End Sub

        Public Sub Close()
            ' After Close this stub just reports EOF, whereas DAO raises an error on any further
            ' use of a closed recordset.
            mRows.Clear()
            mBuffer = Nothing
        End Sub

        Private Sub Execute(ByVal cmd As SqliteCommand)
            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqliteException
                DBEngine.RaiseLocked(ex, "DAO.Recordset")
                Throw
            End Try
        End Sub
    End Class

    Public Class Field
        Private ReadOnly mRecordset As Recordset
        Private ReadOnly mIndex As Integer

        Friend Sub New(ByVal rs As Recordset, ByVal i As Integer)
            mRecordset = rs
            mIndex = i
        End Sub

        Public Property Value() As Object
            Get
                Return mRecordset.GetValue(mIndex)
            End Get
            Set(ByVal v As Object)
                mRecordset.SetValue(mIndex, v)
            End Set
        End Property
    End Class

End Namespace
