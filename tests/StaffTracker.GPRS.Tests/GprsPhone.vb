Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' A phone on the started GPRS site: it keeps the last page and posts its form back the way a
''' browser does, with every field of the form and the one command or list item used.
''' </summary>
Public Class GprsPhone
    Public Const Url As String = "http://127.0.0.1:8083/mwfrmSplash.aspx"

    Private ReadOnly mClient As New HttpClient
    Private ReadOnly mFields As New Dictionary(Of String, String)

    ''' <summary>The last page, HTML-decoded.</summary>
    Public Property Page As String

    Public Sub Open()
        Show(mClient.GetAsync(Url).Result)
    End Sub

    Public Sub Type(ByVal name As String, ByVal value As String)
        mFields(name) = value
    End Sub

    ''' <summary>Picks the option with this text in a drop-down list.</summary>
    Public Sub Choose(ByVal name As String, ByVal text As String)
        Dim list As String = Regex.Match(Page, "<select name=""" & name & """>(.*?)</select>").Groups(1).Value
        mFields(name) = Regex.Match(list, "<option value=""(\d+)""[^>]*>" & Regex.Escape(text) & "<").Groups(1).Value
    End Sub

    ''' <summary>The texts of a drop-down list's options.</summary>
    Public Function Options(ByVal name As String) As List(Of String)
        Dim list As String = Regex.Match(Page, "<select name=""" & name & """>(.*?)</select>").Groups(1).Value
        Return (From m As Match In Regex.Matches(list, "<option [^>]*>([^<]*)<") Select m.Groups(1).Value).ToList()
    End Function

    Public Sub Click(ByVal command As String)
        mFields(command) = "x"
        Post()
    End Sub

    Public Sub ClickItem(ByVal list As String, ByVal index As Integer)
        mFields("__EVENTTARGET") = list
        mFields("__EVENTARGUMENT") = CStr(index)
        Post()
    End Sub

    Private Sub Post()
        Show(mClient.PostAsync(Url, New FormUrlEncodedContent(mFields)).Result)
    End Sub

    ' Keeps the page and the values its form would post: hidden and text fields, and the
    ' selected option of each drop-down list.
    Private Sub Show(ByVal response As HttpResponseMessage)
        Dim html As String = response.Content.ReadAsStringAsync().Result

        Assert.True(response.IsSuccessStatusCode, html)
        Page = WebUtility.HtmlDecode(html)
        mFields.Clear()
        For Each m As Match In Regex.Matches(html, "<input type=""(?:hidden|text|password)"" name=""([^""]*)""[^>]*?(?: value=""([^""]*)"")?[ />]*>")
            mFields(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For Each m As Match In Regex.Matches(html, "<select name=""([^""]*)"">.*?(?:<option value=""(\d+)"" selected>.*?)?</select>")
            mFields(m.Groups(1).Value) = m.Groups(2).Value
        Next
    End Sub
End Class
