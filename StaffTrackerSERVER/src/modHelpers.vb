Option Strict Off
Option Explicit On

Imports Org.BouncyCastle.Crypto.Engines
Imports Org.BouncyCastle.Crypto.Parameters

''' <summary>
''' Helpers modMain calls: the file test, Blowfish over strings (the cipher is BouncyCastle's) and
''' the string, byte and hex conversions. A string stands for bytes one character a byte, by its
''' ANSI code (Asc/Chr, code page 1252).
''' </summary>
Module modHelpers

    ' Key set by blf_KeyInit for the blf_StringEnc/blf_StringDec calls that follow it. Each
    ' request thread keeps its own, so requests using different keys at once don't mix them.
    <ThreadStatic()> Private mobjBlowfishKey As KeyParameter

    ' True when a file exists at strPath (Windows backslashes allowed); False for "", Nothing or
    ' a bad path.
    Public Function gfFileExists(ByVal strPath As String) As Boolean
        gfFileExists = System.IO.File.Exists(Replace(strPath, "\", "/"))
    End Function

    ' Set the Blowfish key for the following blf_StringEnc/blf_StringDec calls
    Public Sub blf_KeyInit(ByVal bytKey() As Byte)
        mobjBlowfishKey = New KeyParameter(bytKey)
    End Sub

    ' Blowfish ECB encrypt. Padding always adds 1 to 8 characters, each holding the count, so
    ' 8 characters give 16 and 16 give 24.
    Public Function blf_StringEnc(ByVal strText As String) As String
        Dim intPad As Integer

        intPad = 8 - Len(strText) Mod 8
        blf_StringEnc = mfBlowfish(True, strText & New String(Chr(intPad), intPad))
    End Function

    ' Blowfish ECB decrypt of whole 8-character blocks; the padding is dropped when the last
    ' character holds a count of 1 to 8.
    Public Function blf_StringDec(ByVal strText As String) As String
        Dim strPlain As String
        Dim intPad As Integer

        strPlain = mfBlowfish(False, strText)
        If strPlain <> "" Then
            intPad = Asc(Right(strPlain, 1))
            If intPad >= 1 And intPad <= 8 Then strPlain = Left(strPlain, Len(strPlain) - intPad)
        End If
        blf_StringDec = strPlain
    End Function

    Private Function mfBlowfish(ByVal bolEncrypt As Boolean, ByVal strText As String) As String
        Dim objEngine As New BlowfishEngine
        Dim bytData() As Byte
        Dim bytOut(7) As Byte
        Dim intBlock, intCounter As Integer
        Dim sbOut As New System.Text.StringBuilder

        objEngine.Init(bolEncrypt, mobjBlowfishKey)
        bytData = cv_BytesFromString(strText)
        For intBlock = 0 To bytData.Length \ 8 - 1
            objEngine.ProcessBlock(bytData, intBlock * 8, bytOut, 0)
            For intCounter = 0 To 7
                sbOut.Append(Chr(bytOut(intCounter)))
            Next intCounter
        Next intBlock
        mfBlowfish = sbOut.ToString()
    End Function

    ' One byte a character: its ANSI code
    Public Function cv_BytesFromString(ByVal strText As String) As Byte()
        Dim bytOut(Len(strText) - 1) As Byte
        Dim intCounter As Integer

        For intCounter = 1 To Len(strText)
            bytOut(intCounter - 1) = Asc(Mid(strText, intCounter, 1))
        Next intCounter
        cv_BytesFromString = bytOut
    End Function

    ' Two uppercase hex digits a character
    Public Function cv_HexFromString(ByVal strText As String) As String
        Dim intCounter As Integer
        Dim sbOut As New System.Text.StringBuilder

        For intCounter = 1 To Len(strText)
            sbOut.Append(Right("0" & Hex(Asc(Mid(strText, intCounter, 1)) And &HFF), 2))
        Next intCounter
        cv_HexFromString = sbOut.ToString()
    End Function

    ' One character for each two hex digits; a pair of spaces gives Chr(0)
    Public Function cv_StringFromHex(ByVal strHex As String) As String
        Dim intCounter As Integer
        Dim sbOut As New System.Text.StringBuilder

        For intCounter = 1 To Len(strHex) - 1 Step 2
            sbOut.Append(Chr(Val("&H" & Mid(strHex, intCounter, 2))))
        Next intCounter
        cv_StringFromHex = sbOut.ToString()
    End Function

End Module
