Module modErrorHandler
    'Declares and sets the database and its workspace
    Public gbolDebug As Short
    Public gintAction As Short
    Public gstrMessage As String
    Public DAODBEngine_definst As DAO.DBEngine = New DAO.DBEngine
    Public dbsMain As DAO.Database
    Public dbsDatabase As DAO.Database
    Public wksDbsMain As DAO.Workspace
    Public wksDbsDatabase As DAO.Workspace
    Public StaffTable As DAO.Recordset
    Public StaffMst As DAO.Recordset

    Public Sub gUnexpectedError(ByRef strRtn As String, Optional ByRef strVar As Object = Nothing)
        Dim strMessage As String
        Dim strDescription As String
        Dim intError As Short
        Dim strSource As String
        Dim intErrorLine As Short
        Dim intMsgType As MsgBoxStyle
        Dim DAOError As DAO.Error
        ' Erl and Err are read before anything else, since the On Error statement below resets Err
        ' and these details would be lost.
        intErrorLine = Erl()
        strDescription = Err.Description
        intError = Err.Number

        'Connection Error with ODBC source test and connection test return
        'DBEngine object errors
        If (Err.Number > 2420 And Err.Number < 3661) Then
            ' The engine error collection is consulted only for error numbers 2421 to 3660.
            If DAODBEngine_definst.Errors.Count > 0 Then
                ' Each pass overwrites the previous values, so only the last error in the
                ' collection is reported.
                For Each DAOError In DAODBEngine_definst.Errors
                    strDescription = DAOError.Description
                    intError = DAOError.Number
                    strSource = DAOError.Source
                Next DAOError
            End If
        End If
        'Default message condtruction
        On Error Resume Next
        ' Resume Next lets the message still be built when there is no active form or the variable
        ' cannot be compared.
        strMessage = "AN UNEXPECTED ERROR HAS OCCURED"
        If strVar <> vbNullString Then strMessage = strMessage & vbLf & "Variable - " & strVar
        'Checks for an active form to identify
        If Form.ActiveForm.Name <> vbNullString Then strMessage = strMessage & vbLf & "Form - " & Form.ActiveForm.Name
        strMessage = strMessage & vbLf & "Routine - " & strRtn & vbLf & "Line - " & CStr(intErrorLine) & vbLf & "Error - " & CStr(intError) & " " & strDescription & vbLf
        If Len(strSource) > 0 Then strMessage = strMessage & vbLf & "Source = " & strSource
        intMsgType = MsgBoxStyle.Critical
        modErrorHandler.gDisplayMessage(strMessage, intMsgType)
        Err.Clear()
        ' Restores the normal pointer in case the failing routine left a wait cursor showing.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Public Sub gDisplayMessage(ByRef strText As String, Optional ByRef intMsgType As MsgBoxStyle = MsgBoxStyle.Information)
        'Displays a message message with different titles to differentiate
        'errors, warnings and information
        Dim strHeader As String
        strHeader = modMain.gstrSystem
        'Select type of message and adjust heading for error or warning
        Select Case intMsgType
            Case MsgBoxStyle.Critical
                strHeader = modMain.gstrSystem & " Error"
            Case MsgBoxStyle.Exclamation
                strHeader = modMain.gstrSystem & " Warning"
            Case MsgBoxStyle.Information
                strHeader = modMain.gstrSystem & " Information"
        End Select
        MsgBox(strText, intMsgType, strHeader)
    End Sub

    Public Function gfErrorRoutine(ByVal intError As Integer) As Integer
        'Tells an error handler how to go on after the error intError:
        '0 retries the failing statement, 1 skips it, 3 reports it through gUnexpectedError
        Select Case intError
            Case 3186, 3187, 3188, 3197, 3218, 3260
                'Record locking errors clear once the other user is done, so the statement is tried again
                gfErrorRoutine = 0
            Case 3021, 3167
                'No current record or a deleted one: a walk through the rows goes on with the next
                gfErrorRoutine = 1
            Case Else
                gfErrorRoutine = 3
        End Select
    End Function
End Module
