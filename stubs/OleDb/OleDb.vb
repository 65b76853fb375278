' Stand-in for System.Data.OleDb with the Microsoft Jet 4.0 provider (Access .mdb databases), which
' Mono lacks: its OleDb throws NotImplementedException, even from OleDbConnection's finalizer.
' The database that "Data Source" names is an SQLite file, reached through Mono.Data.Sqlite. Only the
' members the Staff Tracker programs call are here. The Jet SQL they send is translated where SQLite
' differs, parameters are positional "?" as in Jet, and values come back with Jet's types: Yes/No as
' Boolean, Integer as Short, Long and COUNT() as Integer, Double, Date/Time as Date, Text as String.
' The schema gives text columns COLLATE NOCASE, so text compares without regard to case as in Jet.
' The workgroup, user and passwords of the connection string are not checked.
Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Enum OleDbType
        VarWChar = 202
    End Enum

    Public Class OleDbException
        Inherits Global.System.Data.Common.DbException

        Friend Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class OleDbConnection
        Implements IDisposable

        Private mConnection As SqliteConnection

        Public Property ConnectionString As String

        Shared Sub New()
            ' The Jet functions the programs' SQL uses
            SqliteFunction.RegisterFunction(GetType(JetLeft))
            SqliteFunction.RegisterFunction(GetType(JetMid))
            SqliteFunction.RegisterFunction(GetType(JetDateValue))
            SqliteFunction.RegisterFunction(GetType(JetTimeValue))
        End Sub

        Public Sub Open()
            Dim strFile As String

            If mConnection IsNot Nothing Then
                Throw New InvalidOperationException("The connection is already open.")
            End If
            ' The path may be written with backslashes
            strFile = Regex.Match(ConnectionString & "", "(?:^|;)\s*Data Source\s*=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim
            strFile = strFile.Replace("\"c, IO.Path.DirectorySeparatorChar)
            ' SQLite would create a missing file
            If Not IO.File.Exists(strFile) Then
                Throw New OleDbException("Could not find file '" & strFile & "'.", Nothing)
            End If
            Try
                mConnection = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = strFile}.ToString & ";Journal Mode=WAL")
                mConnection.Open()
            Catch ex As SqliteException
                mConnection = Nothing
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Sub

        ' The connection can be opened again after Close or Dispose.
        Public Sub Close()
            If mConnection IsNot Nothing Then
                mConnection.Dispose()
                mConnection = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Friend ReadOnly Property Sqlite As SqliteConnection
            Get
                If mConnection Is Nothing Then
                    Throw New InvalidOperationException("The connection is not open.")
                End If
                Sqlite = mConnection
            End Get
        End Property
    End Class

    Public Class OleDbCommand

        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Function ExecuteReader() As OleDbDataReader
            Dim cmd As SqliteCommand = mfMakeCommand()

            Try
                ExecuteReader = New OleDbDataReader(cmd, cmd.ExecuteReader())
            Catch ex As SqliteException
                cmd.Dispose()
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = mfMakeCommand()
                Try
                    ExecuteNonQuery = cmd.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw New OleDbException(ex.Message, ex)
                End Try
            End Using
        End Function

        ' The SQLite command for the text, with the parameters bound in the order they were added
        Private Function mfMakeCommand() As SqliteCommand
            Dim cmd As SqliteCommand = Connection.Sqlite.CreateCommand()
            Dim objValue As Object

            cmd.CommandText = mfTranslate(CommandText)
            For Each prm As OleDbParameter In Parameters.List
                objValue = prm.Value
                If objValue Is Nothing Then
                    cmd.Dispose()
                    Throw New OleDbException("No value given for one or more required parameters.", Nothing)
                End If
                ' Jet keeps True as -1
                If TypeOf objValue Is Boolean Then objValue = If(objValue, -1, 0)
                cmd.Parameters.Add(New SqliteParameter With {.Value = objValue})
            Next
            mfMakeCommand = cmd
        End Function

        ' Jet SQL to SQLite SQL. String literals and [names] are kept as they are.
        Private Shared Function mfTranslate(ByVal strSql As String) As String
            Dim strParts() As String = Regex.Split(strSql, "('(?:[^']|'')*'|\[[^\]]*\])")
            Dim i As Integer

            For i = 0 To UBound(strParts) Step 2
                strParts(i) = Regex.Replace(strParts(i), "^\s*DELETE\s+\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase)
                ' A named constraint is kept as an index of that name
                strParts(i) = Regex.Replace(strParts(i), "^\s*ALTER\s+TABLE\s+\S+\s+DROP\s+CONSTRAINT\s+", "DROP INDEX ", RegexOptions.IgnoreCase)
                strParts(i) = Regex.Replace(strParts(i), "\bTEXT\s*\(\s*\d+\s*\)", "$0 COLLATE NOCASE", RegexOptions.IgnoreCase)
                strParts(i) = Regex.Replace(strParts(i), "\bTrue\b", "-1", RegexOptions.IgnoreCase)
                strParts(i) = Regex.Replace(strParts(i), "\bFalse\b", "0", RegexOptions.IgnoreCase)
                strParts(i) = Regex.Replace(strParts(i), "#([^#]*)#", AddressOf mfDateLiteral)
                ' LEFT is a keyword in SQLite: the function is called by its quoted name
                strParts(i) = Regex.Replace(strParts(i), "\bLeft\s*\(", "[Left](", RegexOptions.IgnoreCase)
            Next
            mfTranslate = String.Join("", strParts)
        End Function

        ' Jet reads a #date# literal as US month/day/year first
        Private Shared Function mfDateLiteral(ByVal m As Match) As String
            Dim dteValue As Date

            If Not JetText.ToDate(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture, dteValue) Then Return m.Value
            mfDateLiteral = "'" & dteValue.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
        End Function
    End Class

    Public Class OleDbParameter

        Public Property Value As Object

        Friend Sub New()
        End Sub

        ' Jet binds parameters by position, so the name is not kept.
        Public Sub New(ByVal name As String, ByVal value As Object)
            Me.Value = value
        End Sub
    End Class

    Public Class OleDbParameterCollection

        Friend ReadOnly List As New Collections.Generic.List(Of OleDbParameter)

        Public Function Add(ByVal value As OleDbParameter) As OleDbParameter
            List.Add(value)
            Add = value
        End Function

        Public Function Add(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Add = Add(New OleDbParameter(parameterName, value))
        End Function

        ' The column decides how SQLite keeps the value, so the type is not kept.
        Public Function Add(ByVal parameterName As String, ByVal oleDbType As OleDbType) As OleDbParameter
            Add = Add(New OleDbParameter)
        End Function

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            AddWithValue = Add(New OleDbParameter(parameterName, value))
        End Function
    End Class

    Public Class OleDbDataReader

        Private mCommand As SqliteCommand
        Private mReader As SqliteDataReader

        Friend Sub New(ByVal cmd As SqliteCommand, ByVal rdr As SqliteDataReader)
            mCommand = cmd
            mReader = rdr
        End Sub

        Public Function Read() As Boolean
            Try
                Read = mReader.Read()
            Catch ex As SqliteException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function

        Public Sub Close()
            mReader.Close()
            mCommand.Dispose()
        End Sub

        Public Function IsDBNull(ByVal ordinal As Integer) As Boolean
            IsDBNull = mReader.IsDBNull(ordinal)
        End Function

        Public Function GetString(ByVal ordinal As Integer) As String
            GetString = DirectCast(GetValue(ordinal), String)
        End Function

        Public Function GetInt16(ByVal ordinal As Integer) As Short
            GetInt16 = DirectCast(GetValue(ordinal), Short)
        End Function

        Public Function GetInt32(ByVal ordinal As Integer) As Integer
            GetInt32 = DirectCast(GetValue(ordinal), Integer)
        End Function

        Public Function GetDouble(ByVal ordinal As Integer) As Double
            GetDouble = DirectCast(GetValue(ordinal), Double)
        End Function

        Public Function GetBoolean(ByVal ordinal As Integer) As Boolean
            GetBoolean = DirectCast(GetValue(ordinal), Boolean)
        End Function

        Public Function GetDateTime(ByVal ordinal As Integer) As Date
            GetDateTime = DirectCast(GetValue(ordinal), Date)
        End Function

        Friend ReadOnly Property FieldCount As Integer
            Get
                FieldCount = mReader.FieldCount
            End Get
        End Property

        Friend Function GetName(ByVal ordinal As Integer) As String
            GetName = mReader.GetName(ordinal)
        End Function

        ' Jet's type for the column's declared type; Object for an expression
        Friend Function GetFieldType(ByVal ordinal As Integer) As Type
            Select Case Regex.Replace(UCase(mReader.GetDataTypeName(ordinal)), "\W.*", "")
                Case "BIT" : GetFieldType = GetType(Boolean)
                Case "SMALLINT" : GetFieldType = GetType(Short)
                Case "INTEGER" : GetFieldType = GetType(Integer)
                Case "DOUBLE" : GetFieldType = GetType(Double)
                Case "DATETIME" : GetFieldType = GetType(Date)
                Case "TEXT" : GetFieldType = GetType(String)
                Case Else : GetFieldType = GetType(Object)
            End Select
        End Function

        Friend Function GetValue(ByVal ordinal As Integer) As Object
            Dim typValue As Type = GetFieldType(ordinal)

            If mReader.IsDBNull(ordinal) Then
                GetValue = DBNull.Value
            ElseIf typValue Is GetType(Date) Then
                ' Text written to a Date/Time column, read as Jet read it when storing it
                Dim dteValue As Date
                If Not JetText.ToDate(mReader.GetString(ordinal), Globalization.CultureInfo.CurrentCulture, dteValue) Then
                    Throw New InvalidCastException("'" & mReader.GetString(ordinal) & "' is no date.")
                End If
                GetValue = dteValue
            ElseIf typValue IsNot GetType(Object) Then
                GetValue = Convert.ChangeType(mReader.GetValue(ordinal), typValue)
            Else
                ' Jet has no 64-bit integers: COUNT() and other whole numbers are Long
                GetValue = mReader.GetValue(ordinal)
                If TypeOf GetValue Is Long Then GetValue = CInt(GetValue)
            End If
        End Function
    End Class

    Public Class OleDbDataAdapter

        Public Property SelectCommand As OleDbCommand
        Public Property InsertCommand As OleDbCommand
        Public Property UpdateCommand As OleDbCommand
        Public Property DeleteCommand As OleDbCommand

        ' Adds the rows of SelectCommand to the DataSet's table "Table", with the columns it lacks.
        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Dim rdr As OleDbDataReader = SelectCommand.ExecuteReader()
            Dim tbl As DataTable = dataSet.Tables("Table")
            Dim row As DataRow
            Dim i As Integer

            Fill = 0
            If tbl Is Nothing Then tbl = dataSet.Tables.Add("Table")
            For i = 0 To rdr.FieldCount - 1
                If Not tbl.Columns.Contains(rdr.GetName(i)) Then tbl.Columns.Add(rdr.GetName(i), rdr.GetFieldType(i))
            Next
            While rdr.Read()
                row = tbl.NewRow()
                For i = 0 To rdr.FieldCount - 1
                    row(rdr.GetName(i)) = rdr.GetValue(i)
                Next
                tbl.Rows.Add(row)
                Fill = Fill + 1
            End While
            rdr.Close()
            tbl.AcceptChanges()
        End Function
    End Class

    ' Jet's Left(text, length)
    <SqliteFunction(Name:="Left", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class JetLeft
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If Convert.IsDBNull(args(0)) Then Return DBNull.Value
            Invoke = Microsoft.VisualBasic.Left(CStr(args(0)), CInt(args(1)))
        End Function
    End Class

    ' Jet's Mid(text, start, length)
    <SqliteFunction(Name:="Mid", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Friend Class JetMid
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If Convert.IsDBNull(args(0)) Then Return DBNull.Value
            Invoke = Microsoft.VisualBasic.Mid(CStr(args(0)), CInt(args(1)), CInt(args(2)))
        End Function
    End Class

    ' Jet's DateValue(text): the date, as sortable text. Text that is no date gives Null (an
    ' exception must not leave the SQLite call-back).
    <SqliteFunction(Name:="DateValue", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetDateValue
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim dteValue As Date

            If Not JetText.ToDate(args(0).ToString, Globalization.CultureInfo.CurrentCulture, dteValue) Then Return DBNull.Value
            Invoke = dteValue.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

    ' Jet's TimeValue(text): the time of day as sortable text, or Null as DateValue
    <SqliteFunction(Name:="TimeValue", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetTimeValue
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim dteValue As Date

            If Not JetText.ToDate(args(0).ToString, Globalization.CultureInfo.CurrentCulture, dteValue) Then Return DBNull.Value
            Invoke = dteValue.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

    Friend NotInheritable Class JetText

        ' Text to a date as Jet reads it: in the order of culFirst, or else as month/day/year or as
        ' day/month/year, whichever is a date. False when it is no date.
        Friend Shared Function ToDate(ByVal strText As String, ByVal culFirst As Globalization.CultureInfo, ByRef dteValue As Date) As Boolean
            For Each cul As Globalization.CultureInfo In {culFirst, Globalization.CultureInfo.InvariantCulture, Globalization.CultureInfo.GetCultureInfo("en-GB")}
                If Date.TryParse(strText, cul, Globalization.DateTimeStyles.None, dteValue) Then Return True
            Next
            ToDate = False
        End Function
    End Class

End Namespace
