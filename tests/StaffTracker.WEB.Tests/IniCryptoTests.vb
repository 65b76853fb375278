Imports System.IO
Imports StaffTracker.WEB
Imports Xunit

' modMain's INI access (through the Win32 stand-in), its encryption of the INI's impersonation
' details, and the licence code check, as StaffTracker.WEB.dll holds them.
Public Class IniCryptoTests

    ' An INI file path as modMain builds it: a folder, then "Data\Staff Tracker.ini"
    Private Function NewIniPath() As String
        Dim strDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(strDir, "Data"))
        Return strDir & "/Data\Staff Tracker.ini"
    End Function

    <Fact>
    Public Sub IniRead_MissingOrEmptyKey_IsFalse()
        Dim strValue As String = "old"
        modMain.giniPath = NewIniPath()
        File.WriteAllText(modMain.giniPath.Replace("\", "/"), "[System]" & vbCrLf & "ExitURL=" & vbCrLf)

        Assert.False(modMain.gIniRead("System", "ContDBPath", strValue))
        Assert.Null(strValue)
        Assert.False(modMain.gIniRead("System", "ExitURL", strValue))
    End Sub

    <Fact>
    Public Sub EncryptString_DecryptsBackToTheText()
        Dim strEncrypted As String = modMain.mfEncryptString("OFFICE\jbloggs", 130)

        Assert.Equal(320, Len(strEncrypted))
        Assert.Equal("OFFICE\jbloggs", modMain.mfExtractEncText(modMain.mfDecryptString(strEncrypted, 130)))
    End Sub

    <Fact>
    Public Sub CheckAuthoCode_CodesNotIssuedForTheRecord_IsFalse()
        modMain.Cust_Name = "Example Pty Ltd"
        modMain.Cust_Add1 = "1 Main Street"
        modMain.Cust_Add2 = "Adelaide SA 5000"
        modMain.Cust_Phone = "08 8000 0000"
        modMain.Cust_Fax = "08 8000 0001"
        modMain.RegoNo = "WLOC-0001"
        modMain.Cust_IsDemo = 0
        modMain.Cust_NagDays = 30
        modMain.Cust_AuthoNo(0) = "0123456789ABCDEF"
        modMain.Cust_AuthoNo(1) = "0123456789ABCDEF"
        modMain.Cust_AuthoNo(4) = "0123456789ABCDEF"

        Assert.False(modMain.gfCheckAuthoCode(5))
    End Sub

End Class
