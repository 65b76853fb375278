' Starts up a web application's server side and holds its process-wide state. Main reads the INI
' options, checks the system database version (upgrading it one step at a time where a script
' exists), confirms the contact database version, then loads the registration row.
' gfCheckAuthoCode later derives authorisation codes from those registration fields and sets the
' SysRego and gbolPremiumOk flags. Every database connection string comes from
' gfGetDBConnectionString, which first runs gfImpersonate. gfImpersonate reads credentials that
' mfEncryptString stores in the INI file and mfDecryptString with mfExtractEncText recover. The
' remaining helpers read reader fields, read and write INI entries, and build HTML pieces.
Option Strict Off
Option Explicit On 

Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System

''' <summary>
''' Module fields are shared: one copy per process, so every request served by this application sees
''' and changes the same values.
''' </summary>
Module modMain

    ' Win API to allow for impersonation
    Public Declare Auto Function LogonUser Lib "advapi32.dll" (ByVal lpszUsername As String, _
                 ByVal lpszDomain As String, ByVal lpszPassword As String, _
         ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, ByRef phToken As Integer) As Boolean
    Public Declare Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As Boolean

    ''' <summary>
    ''' Read from tblSystem by mfCheckSysDbVersion, along with the next five options.
    ''' </summary>
    Public gstrDomain As String                 ' Domain
    Public gstrEmail As String                  ' Email Address to send e-mail from in the MAIL FROM: field
    ''' <summary>
    ''' A stored value of 0 is raised to 1 when the options are read, which is what enforces the
    ''' minimum.
    ''' </summary>
    Public gintPromptDelay As Short             ' Number of hours to delay prompting the user to log in again (minimum of 1)
    Public gbolForceDueBack As Boolean          ' Is Due Back Time field mandatory
    Public gbolAuditUsers As Boolean            ' Audit User event logs
    Public gintAuditMaxAge As Short             ' Maximum age of User Audit trail events to be retained (in days)

    Public Const COPYW As String = "©"
    Public Const conSYSTEMNAME As String = "Staff Tracker.WEB"
    Public Const COPYR As String = "2001-2004 PririBex (SA) Pty Ltd"
    Public Const ACN As String = "ACN 000 000 000"

    ' Progress monitor position constants
    Public Const conIN As Short = 0             'In
    Public Const conOUT As Short = 1            'Out
    Public Const conMEETING As Short = 2        'In a meeting
    Public Const conDONOTDISTURB As Short = 3   'Do not disturb
    Public Const conGONE As Short = 4           'Gone for the day
    Public Const conOTHER As Short = 5          'Somewhere else
    Public Const conLOGGEDOUT As Short = 6      'Logged out

    ''' <summary>
    ''' Four-digit year first, with a 24-hour clock.
    ''' </summary>
    Public Const conDATEFORMAT As String = "yyyy/MM/dd HH:mm:ss"

    Public Const conALLSTAFF As String = "All Staff"

    ' Key used to encrypt and decrypt the impersonation details held in the INI file
    Private Const strKey1 As String = Chr(19) & "Thank-you for your e-mail" & Chr(23)

    ''' <summary>
    ''' All four are Strings. WEB_DIR is used as a prefix with "Data\" and "bin\" appended directly,
    ''' so it must end with a path separator.
    ''' </summary>
    Public WEB_DIR, CONTDB_PATH, SYS_PATH, PSM_PATH As String

    ''' <summary>
    ''' Also serves as the result text of startup: each startup step either leaves it empty or
    ''' writes the reason it stopped.
    ''' </summary>
    Public gstrErrorMsg As String               ' Error message to display if menu form cannot start up
    Public gbolDebug As Boolean                 ' Is System running in debug mode
    Public gstrSystem As String                 ' In CoMan, DESIGNER, MODULE or CUSTOMISED mode
    Public Cust_Name As String                  ' Customer name (Customer Rego record)
    Public Cust_Add1 As String                  ' Customer address line 1 (Customer Rego record)
    Public Cust_Add2 As String                  ' Customer address line 2 (Customer Rego record)
    Public Cust_Phone As String                 ' Customer Phone (Customer Rego record)
    Public Cust_Fax As String                   ' Customer Fax (Customer Rego record)
    Public RegoNo As String                     ' Registration number (Customer Rego record)
    Public gintNumUser As Short                 ' Numberof authorised users (Customer Rego record)
    ''' <summary>
    ''' Declared with upper bound 4, so it holds five codes, indexes 0 to 4, matching the five
    ''' sections gfCheckAuthoCode computes.
    ''' </summary>
    Public Cust_AuthoNo(4) As String            ' Authorisation Code
    ''' <summary>
    ''' Flag string: gfCheckAuthoCode resets it to four characters, and each position becomes Chr(1)
    ''' or Chr(0) according to whether the matching authorisation section matched.
    ''' </summary>
    Public SysRego As String                    ' Registered Functions
    Public Cust_IsDemo As Short                 ' Demo version? (Customer Rego record)
    Public Cust_NagDays As Short                ' Number of days before a Receipt can be check overdue
    ''' <summary>
    ''' Mirrors position 4 of SysRego. It is set only by gfCheckAuthoCode, so it stays False until
    ''' that runs.
    ''' </summary>
    Public gbolPremiumOk As Boolean             ' Flag to indicate whether premium options are registered or not

    Public Const strErrorMessage1 As String = "Sorry, this feature is only available to registered users who have the Premium Option enabled." _
        & "<p>If you would like to purchase additional features, please visit the <A HREF='javascript:void(0)' onClick=""fullscreen('www.stafftracker.example')"">Staff Tracker</A> web site.<p>"

    Public CurrentOpName As String
    Public CurrentOpPhone As String
    Public SuperRights As Short

    Public ContactsDBName As String
    Public ContactsDBPath As String
    Public ContFN As String

    ' User variables
    Public UserId, UserPassword, UserSurname, UserFirstName, UserPhone As String
    Public UserSuper As Short

    Public bytRecordLockingFileHandle As Byte

    Public gstrDatabaseName As String           ' Name of the backend Database (minus the path)
    Public gstrDatabasePath As String           ' Path of the backend Database (minus the db name)
    Public gstrAlternateINI As String           ' Name of the alternate INI file to use
    Public giniPath As String                   ' Full path of the INI file to use

    ''' <summary>
    ''' Returns False only when the main code (section 0) does not match. Once it matches, the
    ''' result is True, and sections 1 to 4 only set flags. It reads the Cust_* and RegoNo globals,
    ''' so mfReadRego must have run first. intNumUsers is taken from the caller rather than from
    ''' gintNumUser.
    ''' </summary>
    Public Function gfCheckAuthoCode(ByRef intNumUsers As Short) As Boolean

        Dim l As Short
        Dim intAuthoSectionCounter As Short
        Dim intAuthorisationCounter As Short
        Dim strSubKey As String
        Dim lngAuthoCodeSection((5)) As String
        Dim strShowDisplay As String
        Dim strBlowfishKey As String
        Dim strAuthoString As String
        Dim bytBlowfishKey() As Byte

        Dim bolregister_check As Boolean

        On Error GoTo errHandler

        gfCheckAuthoCode = False

        ' Four placeholder characters, so that the Mid$ statements below can overwrite positions 1
        ' to 4 in place.
        SysRego = "    "

        ' Subkey layout: a demo flag byte, nag days, the user count, the executable's major and
        ' minor file version, 27 zero bytes, then the customer name, address, phone, fax and
        ' registration number run together. Changing any of these fields changes every derived
        ' code.
        If Cust_IsDemo Then
            strSubKey = Chr(1)
        Else
            strSubKey = Chr(0)
        End If

        strSubKey = strSubKey & Chr(Cust_NagDays)
        strSubKey = strSubKey & Chr(intNumUsers)
        strSubKey = strSubKey & Chr(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart)
        strSubKey = strSubKey & Chr(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart)
        strSubKey = strSubKey & New String(Chr(0), 27)
        strSubKey = strSubKey & Cust_Name & Cust_Add1 & Cust_Add2 & Cust_Phone & Cust_Fax & RegoNo

        ' Counts 16-character blocks, rounding up and adding a whole block on exact multiples. For
        ' example, 40 characters of customer text make a length of 5+27+40=72, so Int(4.5)+1=5
        ' blocks, reading 80 characters. A length of 64 gives 5 blocks, the last one all padding.
        intAuthoSectionCounter = Int(Len(strSubKey) / 16) + 1
        ' Sixteen zero bytes of padding, so the last block's Mid reads never run past the end of
        ' the string.
        strSubKey = strSubKey & New String(Chr(0), 16)

        strShowDisplay = Chr(19) & "Please inform you dealer." & Chr(23) & Chr(218)

        bytBlowfishKey = cv_BytesFromString(strShowDisplay)

        ' This key is used for every blf_StringEnc call in this function. mfEncryptString and
        ' mfDecryptString reinitialise with their own key, so calls to them in between would
        ' change what these calls produce.
        blf_KeyInit(bytBlowfishKey)

        strBlowfishKey = New String(Chr(0), 16)

        ' Chained hashing. Each 16-character block is XORed into the running value, the result is
        ' encrypted, and its first 16 characters become the running value for the next block. The
        ' final value therefore depends on every byte of the subkey and on the order of the bytes.
        For l = 0 To intAuthoSectionCounter - 1
            For intAuthorisationCounter = 1 To 16
                Mid$(strBlowfishKey, intAuthorisationCounter, 1) = Chr(Asc(Mid$(strBlowfishKey, intAuthorisationCounter, 1)) Xor Asc(Mid(strSubKey, l * 16 + intAuthorisationCounter, 1)))
            Next intAuthorisationCounter

            strAuthoString = blf_StringEnc(strBlowfishKey)

            strBlowfishKey = Left$(strAuthoString, 16)
        Next l

        ' Section 0 is the hex form of the first 8 characters of the final chained value. It is
        ' compared without trimming, unlike the other sections.
        lngAuthoCodeSection(0) = cv_HexFromString(Left$(strAuthoString, 8))

        ' Sections 1 to 4 each XOR the same final chained value with a different fixed fill byte
        ' before one more encryption. This gives four independent codes from one chain.
        strBlowfishKey = New String(Chr(161), 16)

        For intAuthorisationCounter = 1 To 16
            Mid$(strBlowfishKey, intAuthorisationCounter, 1) = Chr(Asc(Mid$(strBlowfishKey, intAuthorisationCounter, 1)) Xor Asc(Mid(strAuthoString, intAuthorisationCounter, 1)))
        Next intAuthorisationCounter

        lngAuthoCodeSection(1) = cv_HexFromString(Left$(blf_StringEnc(strBlowfishKey), 8))

        strBlowfishKey = New String(Chr(162), 16)

        For intAuthorisationCounter = 1 To 16
            Mid$(strBlowfishKey, intAuthorisationCounter, 1) = Chr(Asc(Mid$(strBlowfishKey, intAuthorisationCounter, 1)) Xor Asc(Mid(strAuthoString, intAuthorisationCounter, 1)))
        Next intAuthorisationCounter

        lngAuthoCodeSection(2) = cv_HexFromString(Left$(blf_StringEnc(strBlowfishKey), 8))

        strBlowfishKey = New String(Chr(163), 16)

        For intAuthorisationCounter = 1 To 16
            Mid$(strBlowfishKey, intAuthorisationCounter, 1) = Chr(Asc(Mid$(strBlowfishKey, intAuthorisationCounter, 1)) Xor Asc(Mid(strAuthoString, intAuthorisationCounter, 1)))
        Next intAuthorisationCounter

        lngAuthoCodeSection(3) = cv_HexFromString(Left$(blf_StringEnc(strBlowfishKey), 8))

        strBlowfishKey = New String(Chr(164), 16)

        For intAuthorisationCounter = 1 To 16
            Mid$(strBlowfishKey, intAuthorisationCounter, 1) = Chr(Asc(Mid$(strBlowfishKey, intAuthorisationCounter, 1)) Xor Asc(Mid(strAuthoString, intAuthorisationCounter, 1)))
        Next intAuthorisationCounter

        lngAuthoCodeSection(4) = cv_HexFromString(Left$(blf_StringEnc(strBlowfishKey), 8))

        ' A failed main code leaves SysRego as four spaces and gbolPremiumOk unchanged.
        If lngAuthoCodeSection(0) <> Cust_AuthoNo(0) Then
            Exit Function
        Else
            gfCheckAuthoCode = True

            ' Stored codes are right-trimmed before comparing, so trailing spaces in the database
            ' do not prevent a match.
            If lngAuthoCodeSection(1) = RTrim(Cust_AuthoNo(1)) Then
                Mid$(SysRego, 1, 1) = Chr(1)
                bolregister_check = True
            Else
                Mid$(SysRego, 1, 1) = Chr(0)
                bolregister_check = False
            End If

            If lngAuthoCodeSection(2) = RTrim(Cust_AuthoNo(2)) Then
                Mid$(SysRego, 2, 1) = Chr(1)
            Else
                Mid$(SysRego, 2, 1) = Chr(0)
            End If

            If lngAuthoCodeSection(3) = RTrim(Cust_AuthoNo(3)) Then
                Mid$(SysRego, 3, 1) = Chr(1)
            Else
                Mid$(SysRego, 3, 1) = Chr(0)
            End If

            ' Enable all premium functionality
            If lngAuthoCodeSection(4) = RTrim(Cust_AuthoNo(4)) Then
                Mid$(SysRego, 4, 1) = Chr(1)
                gbolPremiumOk = True
            Else
                Mid$(SysRego, 4, 1) = Chr(0)
                gbolPremiumOk = False
            End If

            ' And binds tighter than Or, so this reads as (prefix "wloc" and section 1 matched) or
            ' (prefix "vloc" and section 1 matched). The prefix test ignores case.
            If (VB.Left(LCase(RegoNo), 4) = "wloc") And bolregister_check = True Or (VB.Left(LCase(RegoNo), 4) = "vloc") And bolregister_check = True Then
                Mid$(SysRego, 6, 1) = Chr(1)
            End If

            Exit Function
        End If

' Any runtime error in the steps above lands here and makes the function return True.
errHandler:
        gfCheckAuthoCode = True

    End Function

    ''' <summary>
    ''' Formats the modification time of the web DLL under WEB_DIR as a long date. If the file
    ''' cannot be read, it falls back to the current date, so it always returns text.
    ''' </summary>
    Public Function mfGetExeDate() As String

        On Error GoTo ErrHandler

        mfGetExeDate = VB.Format$(FileDateTime(WEB_DIR & "bin\StaffTracker.WEB.dll"), "Long Date")

        Exit Function
ErrHandler:
        mfGetExeDate = VB.Format$(Now, "Long Date")
    End Function

    ' Read in the customer's registration details
    ' This is needed to be read before the authorisation codes are validated and the product instance is initialised.
    Private Function mfReadRego() As Boolean
        ' The connection is disposed both after reading and in Finally, so it is released on both
        ' the success and the failure path. Repeated Dispose on a connection is harmless.
        Dim cnRego As New OleDbConnection
        Dim comRego As New OleDbCommand
        Dim drRego As OleDbDataReader

        mfReadRego = False

        Try
            cnRego.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            cnRego.Open()
            comRego.CommandText = "SELECT [Cust_Name], [Cust_Add1], [Cust_Add2], [Cust_Phone], [Cust_Fax], [RegoNo], [intNumUser], [Cust_Autho0], [Cust_Autho1], [Cust_Autho4], [IsDemo], [NagDays] FROM tblRego"
            comRego.Connection = cnRego

            drRego = comRego.ExecuteReader()

            ' Only the first row of tblRego is used; any further rows are ignored.
            If drRego.Read Then
                Cust_Name = getDBFieldString(drRego, 0)
                Cust_Add1 = getDBFieldString(drRego, 1)
                Cust_Add2 = getDBFieldString(drRego, 2)
                Cust_Phone = getDBFieldString(drRego, 3)
                Cust_Fax = getDBFieldString(drRego, 4)
                RegoNo = getDBFieldString(drRego, 5)
                ' GetInt32 and GetInt16 need the column types to match exactly. A type mismatch
                ' raises an exception other than OleDbException, which escapes this Try and is
                ' handled by Main's On Error handler.
                gintNumUser = drRego.GetInt32(6)
                Cust_AuthoNo(0) = getDBFieldString(drRego, 7)
                ' Column Cust_Autho1 feeds index 1 and column Cust_Autho4 feeds index 4. Indexes 2
                ' and 3 are not set here.
                Cust_AuthoNo(1) = getDBFieldString(drRego, 8)

                ' Cust_AuthoNo(4) is populated with the Premium Authorisation code or set to empty
                Cust_AuthoNo(4) = getDBFieldString(drRego, 9)
                ' A Null demo flag reads as False and is stored as 0 in the Short.
                Cust_IsDemo = getDBFieldBool(drRego, 10)
                Cust_NagDays = drRego.GetInt16(11)

                mfReadRego = True
            Else
                gstrErrorMsg = "Registration table was opened, but unable to read the Registration details. " _
                    & "Staff Tracker.WEB is unable to continue."
            End If
            cnRego.Dispose()        ' Implies .Close

        Catch ex As OleDbException
            gstrErrorMsg = "Unable to read the Registration details. " _
                & "Staff Tracker.WEB is unable to continue."
        Finally
            cnRego.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds the text from character codes at run time. Each character's code is reduced by 13
    ''' plus 1.16 times its position, and the Double result is rounded to the nearest Integer when
    ''' assigned. The whole string is then lowercased. gfGetDBConnectionString uses the result as
    ''' the User ID.
    ''' </summary>
    Public Function UserCode() As String

        Dim a As Integer
        Dim strChar6 As Integer
        Dim strTmpUser1 As String

        strTmpUser1 = "Q\Q2Tx" & Chr(130) & Chr(127) & Chr(133)
        For a = 1 To Len(strTmpUser1)
            ' Assigning the Double to an Integer rounds to nearest, with halves going to the even
            ' neighbour, rather than truncating.
            strChar6 = Asc(Mid$(strTmpUser1, a, 1)) - 13 - a * 1.16
            UserCode = UserCode & Chr(strChar6)
        Next

        UserCode = LCase(UserCode)

    End Function

    ''' <summary>
    ''' Same scheme as UserCode but with an offset of 17 and a step of 1.29 per position. Rounding
    ''' is done by PassRound instead of the implicit conversion. The result supplies both passwords
    ''' in the connection string.
    ''' </summary>
    Public Function Password() As String

        Dim strCr8Initz As Integer
        Dim a As Integer
        Dim strTmpPassword As String
        Dim strChar8 As Object

        strTmpPassword = Chr(130) & Chr(121) & Chr(135) & Chr(138) & Chr(128) & Chr(122) & Chr(126) & Chr(128) & Chr(137) & Chr(78) & Chr(83)
        For a = 1 To Len(strTmpPassword)
            strChar8 = Asc(Mid$(strTmpPassword, a, 1)) - 17 - a * 1.29
            strCr8Initz = PassRound(strChar8)
            Password = Password & Chr(strCr8Initz)
        Next

        Password = LCase(Password)

    End Function

    ''' <summary>
    ''' Rounds up only when the fractional part is at least 0.6. For example, 65.6 gives 66 but
    ''' 65.58 gives 65. For negative input, Int floors first, so -2.3 gives a fraction of 0.7 and
    ''' returns -2.
    ''' </summary>
    Private Function PassRound(ByVal InValue As Object) As Integer

        If ((InValue - Int(InValue)) >= 0.6) Then
            PassRound = Int(InValue) + 1
        Else
            PassRound = Int(InValue)
        End If

    End Function

    ' Check that the Master Contact Database exists and is at the current version
    Private Function mfOpenContactDb() As Boolean
        Dim cnContact As New OleDbConnection
        Dim comContact As New OleDbCommand
        Dim drContact As OleDbDataReader
        Dim dblVersion As Double

        mfOpenContactDb = False

        ' Checks that ContFN exists before any connection attempt, so a missing file gets a clear
        ' message instead of a provider error.
        If Not gfFileExists(ContFN) Then
            gstrErrorMsg = "The Master Database '" & ContFN & "' cannot be found. " _
                & "Staff Tracker.WEB cannot operate without that file."
        Else
            Try
                cnContact.ConnectionString = gfGetDBConnectionString(ContFN)
                cnContact.Open()
                comContact.CommandText = "SELECT [dblDatabaseVersion] FROM tblSystem"
                comContact.Connection = cnContact

                drContact = comContact.ExecuteReader()

                If drContact.Read Then
                    dblVersion = drContact.GetDouble(0)
                    ' The expected version is built as major & "." & minor & build, with no dot
                    ' before build. For example, file version 2.2.9 gives "2.29" and Val makes it
                    ' 2.29. Minor and build are run together, so the stored Double must follow the
                    ' same layout.
                    If dblVersion <> Val(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart) Then
                        gstrErrorMsg = "The Master Database '" & ContFN & "' has not been upgraded to " _
                            & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart
                    Else
                        mfOpenContactDb = True
                    End If
                Else
                    gstrErrorMsg = "Unable to confirm Master Database version. " _
                        & "Staff Tracker.WEB is unable to continue."
                End If
                ' Unlike the system database, a mismatch here is only reported. No upgrade is
                ' attempted, because mfCheckSysDbVersion has already upgraded both databases
                ' together.
                cnContact.Dispose()        ' Implies .Close

            Catch ex As OleDbException
                gstrErrorMsg = "Unable to open Master Database. " _
                    & "Staff Tracker.WEB is unable to continue."
            Finally
                cnContact.Dispose()
            End Try
        End If
    End Function

    ' Read the system options and make sure the System Database is at the current version,
    ' upgrading it where possible
    Private Function mfCheckSysDbVersion(ByVal dblDbVersion As String) As Boolean
        Dim cnSystem As New OleDbConnection
        Dim comSystem As New OleDbCommand
        Dim drSystem As OleDbDataReader
        Dim dblVersion As Double

        mfCheckSysDbVersion = False

        ' The message is rewritten after each stage completes. If an OleDb exception is swallowed
        ' by the empty Catch, the message left behind shows how far startup got.
        gstrErrorMsg = "Error during Startup: Master System table was unable to be opened. (" & gstrDatabaseName & ") [" & WEB_DIR & "]. " _
            & "Staff Tracker.WEB is unable to continue."

        Try
            ' Loops until the stored version equals the expected one. Each pass that does not
            ' match runs one upgrade step and rereads. For example, a database at 2.27 with an
            ' application expecting 2.29 takes three passes: 2.27 to 2.28, 2.28 to 2.29, then a
            ' match. The loop stops when an upgrade step has no script for the stored version.
            Do
                cnSystem.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
                cnSystem.Open()

                gstrErrorMsg = "Error during Startup: Master System table was opened. (" & gstrDatabaseName & ") [" & WEB_DIR & "]. " _
                    & "Staff Tracker.WEB is unable to continue."

                comSystem.CommandText = "SELECT [strDomain], [strEmail], [intPromptDelay], [bolForceDueBack], [bolAuditUsers], [intAuditMaxAge], [dblDataBaseVersion] FROM tblSystem"
                comSystem.Connection = cnSystem

                drSystem = comSystem.ExecuteReader()

                gstrErrorMsg = "Error during Startup: Master System table was opened, SELECT statement was executed. (" & gstrDatabaseName & ") [" & WEB_DIR & "]. " _
                    & "Staff Tracker.WEB is unable to continue."

                If Not drSystem.Read Then
                    gstrErrorMsg = "Error during Startup: Master System table was opened, but unable to read the details. (" & gstrDatabaseName & ") [" & WEB_DIR & "]. " _
                        & "Staff Tracker.WEB is unable to continue."
                    Exit Do
                End If

                gstrDomain = getDBFieldString(drSystem, 0)
                gstrEmail = getDBFieldString(drSystem, 1)
                gintPromptDelay = drSystem.GetInt32(2)
                ' Enforces the minimum of one hour for the prompt delay.
                If gintPromptDelay = 0 Then gintPromptDelay = 1
                gbolForceDueBack = getDBFieldBool(drSystem, 3)
                gbolAuditUsers = getDBFieldBool(drSystem, 4)
                gintAuditMaxAge = drSystem.GetInt16(5)
                dblVersion = drSystem.GetDouble(6)

                ' Cleared before the version test. If the upgrade step then returns False without
                ' an exception, the message stays empty and Main supplies its own "not upgraded"
                ' text.
                gstrErrorMsg = ""

                If dblVersion = Val(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart) Then
                    mfCheckSysDbVersion = True
                    Exit Do
                End If

                ' Closed before upgrading, because mfAttemptDBUpgrade opens its own connections to
                ' the same file to alter its schema.
                cnSystem.Close()
                cnSystem.Dispose()

                ' Upgrade the databases by one version and check again
                If Not mfAttemptDBUpgrade(dblVersion.ToString(System.Globalization.CultureInfo.InvariantCulture)) Then
                    mfCheckSysDbVersion = False
                    Exit Function
                End If
            Loop

            cnSystem.Dispose()        ' Implies .Close

        Catch ex As OleDbException
        Finally
            cnSystem.Dispose()
        End Try
    End Function

    ' Upgrade the System and Master databases from the supplied version to the next one
    Private Function mfAttemptDBUpgrade(ByVal strOldVersion As String) As Boolean
        Dim cnSystem As New OleDbConnection
        Dim cnContact As OleDbConnection
        Dim comSystem As New OleDbCommand
        cnContact = New OleDbConnection
        Dim comContact As New OleDbCommand
        Dim strNewVersion As String = ""

        mfAttemptDBUpgrade = False

        Try
            cnSystem.ConnectionString = gfGetDBConnectionString(gstrDatabaseName)
            cnSystem.Open()
            comSystem.Connection = cnSystem

            cnContact.ConnectionString = gfGetDBConnectionString(ContFN)
            cnContact.Open()
            comContact.Connection = cnContact

            ' Matches the exact text form of the stored Double. Any version without a case here
            ' leaves strNewVersion empty and the function returns False, which ends the upgrade
            ' loop in mfCheckSysDbVersion.
            Select Case strOldVersion
                Case "2.27"
                    strNewVersion = "2.28"
                    comSystem.CommandText = "ALTER TABLE tblSystem ADD COLUMN strBaseTimeZone TEXT(255)"
                    comSystem.ExecuteNonQuery()
                    comContact.CommandText = "ALTER TABLE tblLocation DROP CONSTRAINT strName"
                    comContact.ExecuteNonQuery()

                Case "2.28"
                    strNewVersion = "2.29"
                    comContact.CommandText = "ALTER TABLE tblMessage ADD COLUMN strCompany TEXT(200)"
                    comContact.ExecuteNonQuery()
                    comContact.CommandText = "ALTER TABLE tblMessage ADD COLUMN strEmail TEXT(50)"
                    comContact.ExecuteNonQuery()
                    comContact.CommandText = "ALTER TABLE tblMessage ADD COLUMN strContactMethod TEXT(100)"
                    comContact.ExecuteNonQuery()
                    comContact.CommandText = "ALTER TABLE tblMessage ADD COLUMN strActionRequested TEXT(100)"
                    comContact.ExecuteNonQuery()
                    comContact.CommandText = "ALTER TABLE tblMessage ADD COLUMN bolUrgent BIT"
                    comContact.ExecuteNonQuery()
            End Select

            ' The version is written only after every statement of the case has run. A failure
            ' part way leaves earlier ALTERs applied but the old version number in place. The two
            ' UPDATEs run separately, so a failure on the second leaves the two databases
            ' recording different versions.
            If strNewVersion <> "" Then
                comSystem.CommandText = "UPDATE tblSystem SET dblDatabaseVersion=" & strNewVersion
                comSystem.ExecuteNonQuery()
                comContact.CommandText = "UPDATE tblSystem SET dblDatabaseVersion=" & strNewVersion
                comContact.ExecuteNonQuery()

                mfAttemptDBUpgrade = True
            End If

            cnSystem.Dispose()
            cnContact.Dispose()

        Catch ex As OleDbException
            gstrErrorMsg = "Unable to upgrade the databases from version " & strOldVersion & ". " _
                & "The error was '" & ex.Message & "'. " _
                & "Staff Tracker.WEB is unable to continue."
        Finally
            cnSystem.Dispose()
            cnContact.Dispose()
        End Try
    End Function

    ' This should be executed when the application first loads - to register the customer name
    Public Function Main() As Boolean

        gstrErrorMsg = ""

        ' Set Debug mode to be ON if IDE
        gbolDebug = gfInIde()

        ' Also catches exceptions that escape the Try blocks of the called functions, for example
        ' type mismatches in reader calls. These are reported with the runtime error description.
        On Error GoTo ErrInitialise
        ' Obtain the options
        If Not gsGetOptions() Then
            Exit Function
        End If

        If Not mfCheckSysDbVersion(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart) Then
            ' An empty message means the version check failed without giving its own reason, for
            ' example an unsupported version with no upgrade step.
            If gstrErrorMsg = "" Then
                gstrErrorMsg = "The System Database has not been upgraded to version " & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart _
                    & " - Staff Tracker.WEB is unable to continue."
            End If
            Exit Function
        End If

        ' Open the Master Contact Database
        If Not mfOpenContactDb() Then
            Exit Function
        End If

        ' Read in the customer's details from the Registration Table
        If Not mfReadRego() Then
            Exit Function
        End If

        Main = True
        Exit Function

ErrInitialise:
        gstrErrorMsg = "Staff Tracker.WEB encountered an initialisation error during the start up sequence. Please ensure that the 'Staff Tracker.ini' file contains the correct System Drive and Path. " _
            & "The error that occured was '" & VB.Err.Description & "'. " _
            & "Staff Tracker.WEB is unable to continue."
    End Function

    ''' <summary>
    ''' Null fields become empty strings. A non-text column still throws from GetString.
    ''' </summary>
    Public Function getDBFieldString(ByVal dr As OleDbDataReader, ByVal intOrd As Integer) As String
        If dr.IsDBNull(intOrd) Then
            getDBFieldString = ""
        Else
            getDBFieldString = dr.GetString(intOrd)
        End If
    End Function

    ''' <summary>
    ''' Returns text: the DateTime is converted to a String using the current culture's format, and
    ''' Null becomes an empty string.
    ''' </summary>
    Public Function getDBFieldDate(ByVal dr As OleDbDataReader, ByVal intOrd As Integer) As String
        If dr.IsDBNull(intOrd) Then
            getDBFieldDate = ""
        Else
            getDBFieldDate = dr.GetDateTime(intOrd)
        End If
    End Function

    ''' <summary>
    ''' Null is read as False.
    ''' </summary>
    Public Function getDBFieldBool(ByVal dr As OleDbDataReader, ByVal intOrd As Integer) As Boolean
        If dr.IsDBNull(intOrd) Then
            getDBFieldBool = False
        Else
            getDBFieldBool = dr.GetBoolean(intOrd)
        End If
    End Function

    ' Return the database connection string, including system database
    Public Function gfGetDBConnectionString(ByVal strDatabase As String) As String
        Dim strPassword As String

        strPassword = Password()

        ' Trigger impersonation
        gfImpersonate()

        gfGetDBConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" _
            & "Password=" & strPassword & ";" _
            & "User ID=" & UserCode() & ";" _
            & "Data Source=" & strDatabase & ";" _
            & "Jet OLEDB:System database=" & WEB_DIR & "Data\meino.mdw;" _
            & "Mode=Share Deny None;" _
            & "Jet OLEDB:Database Password=" & strPassword & ";"
    End Function


    ' *************************************************************
    ' Purpose   ' Read section of the Windows INI File
    ' Inputs    ' SectionName  -  INI File Section Name
    '           ' ParamName    -  INI File Parameter Name
    ' Outputs   ' ParamValue   -  INI File Parameter Value
    '           ' OK = True, False = Error.
    ' *************************************************************
    Public Function gIniRead(ByRef SectionName As String, ByRef ParamName As String, ByRef ParamValue As String) As Boolean
        ' Call WinApi to read entry from ini file
        Dim strString As String
        ' GetPrivateProfileString returns the number of characters copied, excluding the
        ' terminating null. A value that is present but empty also returns 0, so it is treated the
        ' same as a missing key.
        Dim lngResult As Short
        strString = VB.Space(2048)

        lngResult = modWinApi.GetPrivateProfileString(SectionName, ParamName, "", strString, 2048, giniPath)

        ' Strip the string returned by API to valid length (remove #0 and garbage after)
        If lngResult > 0 Then
            ' The API writes a null terminator into the buffer of spaces, so CtoVBString cuts at
            ' the first null and drops the unused space padding.
            ParamValue = CtoVBString(strString)
            gIniRead = True
        Else
            ' On failure the output is set to Nothing. Callers that test it against "" still treat
            ' it as empty.
            ParamValue = vbNullString
            gIniRead = False
        End If
    End Function

    ' *************************************************************
    ' Purpose   ' Write value to the Windows INI File
    ' Inputs    ' SectionName  -  INI File Section Name
    '           ' ParamName    -  INI File Parameter Name
    ' Outputs   ' ParamValue   -  INI File Parameter Value
    '           ' OK = True, False = Error.
    ' *************************************************************
    Public Function gIniWrite(ByRef SectionName As String, ByRef ParamName As String, ByRef ParamValue As String) As Boolean
        ' Call WinApi to write entry to ini file
        gIniWrite = (modWinApi.WritePrivateProfileString(SectionName, ParamName, ParamValue, giniPath) <> 0)
    End Function

  ' *************************************************************
  ' Purpose   : Extract NULL terminated string from the 
  '             VB assigned string. String in VB starts with natural 
  '             1 up to first null
  ' Inputs    : strText    -  original text
  ' Returns   : strBuffer  -  buffer text
  ' *************************************************************
  Private Function CtoVBString(ByRef strText As String) As String
    ' Keeps everything before the first null character.
    CtoVBString = VB.Left$(strText, InStr(strText, Chr(0)) - 1)
  End Function

    ' ************************************************************************
    ' Retrieve all of the initialisation information from the Options section
    ' of the INI file.
    ' If AlternateINI has been specified, then use that INI file instead.
    ' ************************************************************************
    Public Function gsGetOptions() As Boolean

        Dim bolRet As Boolean

        ' Assume failure
        gsGetOptions = False

        ' Set initial INI path
        giniPath = WEB_DIR & "Data\Staff Tracker.ini"

        If Not gfFileExists(giniPath) Then
            gstrErrorMsg = "The master system configure file '" & giniPath & "' could not be found. " & "Staff Tracker.WEB is unable to start up without this file."
            Exit Function
        End If

        ' Check for the AlternateINI parameter under the Options section
        bolRet = gIniRead("Options", "AlternateINI", gstrAlternateINI)
        ' AlternateINI is read from the default file only. Once it is set, every later read and
        ' write goes to the alternate file, including the ASPSecurity reads in gfImpersonate.
        If gstrAlternateINI <> "" Then
            ' Reset the INI path to the Alternate INI
            giniPath = gstrAlternateINI

            If Not gfFileExists(giniPath) Then
                gstrErrorMsg = "The alternate system configure file '" & giniPath & "' could not be found. " & "Staff Tracker.WEB is unable to start up without this file."
                Exit Function
            End If
        End If

        ' Read results are ignored for these three. A missing entry comes back as Nothing, which
        ' concatenates as empty, and the file existence check below then reports the problem.
        bolRet = gIniRead("Options", "ApplicationPath", gstrDatabasePath)
        bolRet = gIniRead("Options", "DatabaseName", gstrDatabaseName)
        bolRet = gIniRead("Options", "SystemName", gstrSystem)

        ' Build the system database full path
        gstrDatabaseName = gstrDatabasePath & gstrDatabaseName

        ' Checks the full path built from ApplicationPath and DatabaseName together.
        If Not gfFileExists(gstrDatabaseName) Then
            gstrErrorMsg = "The master system database '" & gstrDatabaseName & "' could not be found. " & "Staff Tracker.WEB is unable to start up without this file."
            Exit Function
        End If

        bolRet = gIniRead("System", "SystemPath", SYS_PATH)
        If Not bolRet Then
            gstrErrorMsg = "Cannot find the SystemPath entry in " & giniPath & ". " & _
                "Staff Tracker.WEB is unable to continue."
            Exit Function
        End If

        bolRet = gIniRead("System", "ContDBPath", CONTDB_PATH)
        If Not bolRet Then
            gstrErrorMsg = "Cannot find the ContDBPath entry in " & giniPath & ". " & _
                "Staff Tracker.WEB is unable to continue."
            Exit Function
        End If

        ' The contact database file name is fixed; only its folder comes from the INI file.
        PSM_PATH = SYS_PATH
        ContFN = CONTDB_PATH & "StaffTracker.mdb"

        gsGetOptions = True

    End Function

    ' Impersonate the Windows account given, or the one held (encrypted) in the ASPSecurity
    ' section of the INI file. Returns True if impersonation is not required.
    Public Function gfImpersonate(Optional ByVal bolFirstTime As Boolean = False, Optional ByVal strDom As String = "", Optional ByVal strUser As String = "", Optional ByVal strPass As String = "") As Boolean
        ' Returns False when logon fails or the resulting identity does not match. On success, the
        ' impersonation stays in effect on the current thread, because the context is not undone
        ' here.
        Dim strDomain, strPassword, strUserName, strImpersonate As String
        Dim intToken As Integer
        Dim idImpersonate, idCurrent As System.Security.Principal.WindowsIdentity
        Dim ctxImpersonation As System.Security.Principal.WindowsImpersonationContext
        Dim ptrToken As IntPtr

        gfImpersonate = False

        ' The first-time path uses the credentials passed in, so a caller can test them before
        ' they are saved encrypted to the INI file.
        If bolFirstTime Then
            strDomain = strDom
            strUserName = strUser
            strPassword = strPass
        Else
            gIniRead("ASPSecurity", "Impersonate", strImpersonate)
            ' Compared case-insensitively. Any value other than "yes", including a missing entry,
            ' skips impersonation and returns True.
            If LCase(strImpersonate) = "yes" Then
                gIniRead("ASPSecurity", "eDomain", strDomain)
                ' Each value is decrypted with its own key suffix (129, 130 or 131). The
                ' encrypting side must use the same number for each field.
                If strDomain <> "" Then strDomain = mfExtractEncText(mfDecryptString(strDomain, 129))

                gIniRead("ASPSecurity", "eUser", strUserName)
                If strUserName <> "" Then strUserName = mfExtractEncText(mfDecryptString(strUserName, 130))

                gIniRead("ASPSecurity", "ePassword", strPassword)
                If strPassword <> "" Then strPassword = mfExtractEncText(mfDecryptString(strPassword, 131))
            Else
                ' Impersonation not required
                gfImpersonate = True
                Exit Function
            End If
        End If

        ' Logon type 3 is a network logon and provider 0 is the default provider.
        If LogonUser(strUserName, strDomain, strPassword, 3, 0, intToken) Then
            ptrToken = New IntPtr(intToken)
            idImpersonate = New System.Security.Principal.WindowsIdentity(ptrToken)
            ' The identity holds its own copy of the token, so the logon token can be closed
            CloseHandle(ptrToken)
            ctxImpersonation = idImpersonate.Impersonate()
            idCurrent = System.Security.Principal.WindowsIdentity.GetCurrent()

            ' Check that the impersonation took effect
            If LCase(idCurrent.Name) = LCase(strDomain & "\" & strUserName) Then
                gfImpersonate = True
            Else
                ctxImpersonation.Undo()
            End If
        End If

    End Function

    ' Encrypt up to 80 characters of text, padded out with random characters
    Public Function mfEncryptString(ByVal strData As String, ByVal intX As Integer) As String
        Dim bytKey() As Byte
        Dim strBlocks(9) As String
        Dim intCounter As Short
        Dim strEncrypted, strBlock, strPadding As String
        Dim strKey As String
        Dim rngPadding As New System.Security.Cryptography.RNGCryptoServiceProvider
        Dim bytPadding(79) As Byte

        ' The key is a fixed string plus one character chosen by the caller, so different fields
        ' use different keys.
        strKey = strKey1 & Chr(intX)
        bytKey = cv_BytesFromString(strKey)
        blf_KeyInit(bytKey)

        strBlock = New String(Chr(0), 8)

        ' Random bytes come from the cryptographic generator and are each turned into a character
        ' for the padding.
        rngPadding.GetBytes(bytPadding)
        For intCounter = 0 To 79
            strPadding = strPadding & Chr(bytPadding(intCounter))
        Next intCounter

        strData = Left(strData & "|" & strPadding, 80)

        For intCounter = 0 To 9
            ' Splits the 80 characters into ten 8-character blocks and encrypts each one
            ' separately, with no chaining between blocks.
            strBlock = Mid(strData, intCounter * 8 + 1, 8)
            strEncrypted = blf_StringEnc(strBlock)
            strBlocks(intCounter) = cv_HexFromString(Left(strEncrypted, 16))
        Next intCounter

        mfEncryptString = strBlocks(0) & strBlocks(1) & strBlocks(2) & strBlocks(3) & strBlocks(4) _
            & strBlocks(5) & strBlocks(6) & strBlocks(7) & strBlocks(8) & strBlocks(9)
    End Function

    ' Decrypt text produced by mfEncryptString
    Public Function mfDecryptString(ByVal strData As String, ByVal intX As Integer) As String
        Dim bytKey() As Byte
        Dim strBlocks(9) As String
        Dim intCounter As Short
        Dim strDecrypted As String
        Dim strKey As String

        strKey = strKey1 & Chr(intX)
        bytKey = cv_BytesFromString(strKey)
        blf_KeyInit(bytKey)

        ' Pads or cuts the input to 320 hex characters: ten blocks of 32.
        strData = Left(strData & Space(320), 320)

        For intCounter = 0 To 9
            strBlocks(intCounter) = cv_StringFromHex(Mid(strData, intCounter * 32 + 1, 32))
            strDecrypted = blf_StringDec(strBlocks(intCounter))
            ' Keeps the first 8 characters of each decrypted block. Ten of them rebuild the
            ' 80-character padded text that mfEncryptString encrypted.
            strBlocks(intCounter) = Left(strDecrypted, 8)
        Next intCounter

        mfDecryptString = strBlocks(0) & strBlocks(1) & strBlocks(2) & strBlocks(3) & strBlocks(4) _
            & strBlocks(5) & strBlocks(6) & strBlocks(7) & strBlocks(8) & strBlocks(9)
    End Function

    ' Return the text before the padding separator of decrypted text
    Public Function mfExtractEncText(ByVal strData As String) As String
        Dim intPos As Integer

        ' Finds the first "|", so text that itself contains "|" is cut there. Random padding after
        ' the separator cannot affect the result.
        intPos = InStr(strData, "|")
        ' A separator at position 1 means the original text was empty, which gives "", as does a
        ' missing separator. Surrounding spaces are trimmed.
        If intPos > 1 Then
            mfExtractEncText = Trim(Left(strData, intPos - 1))
        Else
            mfExtractEncText = ""
        End If
    End Function

    ' Determine if the application is running in IDE 
    ' (so that logging can be started and messages displayed
    Public Function gfInIde() As Boolean

        ' True whenever any debugger is attached, not only inside an IDE.
        gfInIde = System.Diagnostics.Debugger.IsAttached

    End Function

    ' Return index of item matching the supplied text into cbo 
    ' returns -1 if not found
    Public Function getCboIndex(ByVal cbo As System.Web.UI.WebControls.DropDownList, ByVal strPattern As String) As Integer

        Dim i As Integer

        getCboIndex = -1
        For i = 0 To cbo.Items.Count - 1

            If cbo.Items(i).ToString() = strPattern Then
                getCboIndex = i
                Exit For
            End If
        Next i

    End Function

    Public Sub msTransferToMainMenu(ByVal obj As Object)

        ' Late-bound: obj must expose a Server property, such as a Page. Option Strict Off allows
        ' this. False discards the current form and query string values.
        obj.Server.Transfer("wfrmLoadMainMenu.aspx", False)

    End Sub

    ' Get the background color for the specified location, and prepare the table data
    Public Function gfGetLocation(ByVal strLoc As String) As String

        Dim strColor As String

        Select Case LCase(strLoc)
            Case "in"
                strColor = "MediumSeaGreen"
            Case "out"
                strColor = "Red"
            Case "meeting"
                strColor = "#4B66A9"
            Case "do not disturb"
                strColor = "Orchid"
            Case "gone for day"
                strColor = "Black"
            Case "unknown"
                strColor = "Gray"
            Case Else
                strColor = "#FF800"
        End Select

        gfGetLocation = "<td width=""110px"" bgcolor=" & strColor & ">" & System.Web.HttpUtility.HtmlEncode(strLoc) & "</td>"

    End Function

End Module
