' Declares ANSI Win32 calls for reading and writing INI-style profile strings, and wraps
' GetUserName to return the logged-on Windows account name.
Option Strict Off
Option Explicit On

Module modWinApi
	
	Declare Function GetPrivateProfileString Lib "kernel32"  Alias "GetPrivateProfileStringA"(ByVal  lpApplicationName As String,    ByVal lpKeyName As String,    ByVal lpDefault As String,    ByVal  lpReturnedString As String, ByVal nSize As Integer,    ByVal lpFileName As String) As Integer
	
	Declare Function WritePrivateProfileString Lib "kernel32"  Alias "WritePrivateProfileStringA"(ByVal lpApplicationName As String,    ByVal  lpKeyName As String,    ByVal lpString As String,    ByVal lpFileName As String) As Integer
	
	Private Declare Function GetUserName Lib "advapi32.dll"  Alias "GetUserNameA"(ByVal lpBuffer As String, ByRef nSize As Integer) As Integer
	
	Public Function getWindowsUserName() As String
		Dim lpBuff As String
		Dim lSize As Integer
		Dim lReturn As Integer
		getWindowsUserName = ""
		' The API writes into this preallocated 255-character buffer, and lSize, passed ByRef,
		' tells it the capacity.
		lpBuff = Space(255)
		lSize = 255
		lReturn = GetUserName(lpBuff, lSize)
		' A zero return means the call failed, so the initial result is kept.
		If lReturn <> 0 Then
			' The name ends at the first null character, so only the text before it is kept.
			getWindowsUserName = Left(lpBuff, InStr(lpBuff, Chr(0)) - 1)
		End If
	End Function
End Module
