''' <summary>
''' Exposes the ANSI Win32 calls for reading and writing INI-file values to other code. It also
''' wraps GetUserName so callers receive the logged-on Windows user name as a trimmed .NET string.
''' </summary>
Module modWinApi
    'GetPrivateProfileString() Win32 API Declaration 
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
       (ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpDefault As String, _
        ByVal lpReturnedString As String, _
        ByVal nSize As Integer, _
        ByVal lpFileName As String) As Integer

    'WritePrivateProfileString() Win32 API Declaration 
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" _
       (ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpString As String, _
        ByVal lpFileName As String) As Integer

    Private Declare Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer

    Public Function getWindowsUserName() As String

        Dim strBuffer As String
        Dim lngLen As Integer
        ' Stays the result when the API call fails, so callers get an empty string rather than an
        ' error.
        getWindowsUserName = ""
        ' Pre-sizes a 255-character buffer for the API to fill, with its capacity passed in
        ' lngLen.
        strBuffer = Space(255)
        lngLen = 255
        If GetUserName(strBuffer, lngLen) Then
            ' Cuts the text at the null terminator, dropping it and the unused padding.
            getWindowsUserName = Left(strBuffer, InStr(strBuffer, Chr(0)) - 1)
        End If
    End Function
End Module
