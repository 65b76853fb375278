' Stand-in for the eWorld.UI web controls library (namespace eWorld.UI, the project's root
' namespace), which no package source serves: CalendarPopup, TimePicker and CollapsablePanel with
' only the members Staff Tracker.WEB uses. Each renders an HTML input (or a panel with a hidden
' state field) and takes its value back from the postback.

' A date box: <input type="date">
Public Class CalendarPopup
    Inherits WebControl
    Implements IPostBackDataHandler

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Input)
    End Sub

    Public Property SelectedDate() As DateTime
        Get
            Return CDate(ViewState("SelectedDate"))
        End Get
        Set(ByVal Value As DateTime)
            ViewState("SelectedDate") = Value
        End Set
    End Property

    Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Type, "date")
        writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
        writer.AddAttribute(HtmlTextWriterAttribute.Value, SelectedDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
        MyBase.AddAttributesToRender(writer)
    End Sub

    Private Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
        Dim datPosted As DateTime

        If DateTime.TryParseExact(postCollection(postDataKey), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, datPosted) Then
            SelectedDate = datPosted
        End If
        Return False
    End Function

    Private Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
    End Sub
End Class

' A time box: <input type="time">; the time comes back on day 1 (as CDate("08:00 AM") gives)
Public Class TimePicker
    Inherits WebControl
    Implements IPostBackDataHandler

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Input)
    End Sub

    Public Property SelectedTime() As DateTime
        Get
            Return CDate(ViewState("SelectedTime"))
        End Get
        Set(ByVal Value As DateTime)
            ViewState("SelectedTime") = Value
        End Set
    End Property

    Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Type, "time")
        writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
        writer.AddAttribute(HtmlTextWriterAttribute.Value, SelectedTime.ToString("HH:mm", CultureInfo.InvariantCulture))
        MyBase.AddAttributesToRender(writer)
    End Sub

    Private Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
        Dim datPosted As DateTime

        If DateTime.TryParseExact(postCollection(postDataKey), New String() {"HH:mm", "HH:mm:ss"}, CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, datPosted) Then
            SelectedTime = datPosted
        End If
        Return False
    End Function

    Private Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
    End Sub
End Class

' A panel whose contents a click on its +/- toggle shows or hides. The state travels in a hidden
' field, so a postback brings back what the user last chose.
Public Class CollapsablePanel
    Inherits Panel
    Implements IPostBackDataHandler

    Public Property Collapsed() As Boolean
        Get
            Return CBool(ViewState("Collapsed"))
        End Get
        Set(ByVal Value As Boolean)
            ViewState("Collapsed") = Value
        End Set
    End Property

    Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Type, "hidden")
        writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
        writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID & "_state")
        writer.AddAttribute(HtmlTextWriterAttribute.Value, IIf(Collapsed, "1", "0"))
        writer.RenderBeginTag(HtmlTextWriterTag.Input)
        writer.RenderEndTag()

        writer.AddAttribute(HtmlTextWriterAttribute.Href, "#")
        writer.AddAttribute(HtmlTextWriterAttribute.Onclick, _
            "var s=document.getElementById('" & ClientID & "_state'),b=document.getElementById('" & ClientID & "_body')," _
            & "c=s.value=='1';s.value=c?'0':'1';b.style.display=c?'':'none';this.innerHTML=c?'-':'+';return false;")
        writer.RenderBeginTag(HtmlTextWriterTag.A)
        writer.Write(IIf(Collapsed, "+", "-"))
        writer.RenderEndTag()

        writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID & "_body")
        If Collapsed Then writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
        writer.RenderBeginTag(HtmlTextWriterTag.Div)
        MyBase.RenderContents(writer)
        writer.RenderEndTag()
    End Sub

    Private Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
        Collapsed = (postCollection(postDataKey) = "1")
        Return False
    End Function

    Private Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
    End Sub
End Class
