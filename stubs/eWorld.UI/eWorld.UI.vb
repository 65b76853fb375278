' Stand-in for the eWorld.UI web controls library (namespace eWorld.UI, the project's root
' namespace), which no package source serves: CalendarPopup, TimePicker and CollapsablePanel with
' only the members Staff Tracker.WEB uses. Each renders an HTML input (or a panel with a hidden
' state field) and takes its value back from the postback.

' An HTML <input> of a date or time type: it shows its value in the first of its formats and
' takes back a posted value given in any of them.
Public MustInherit Class DateTimeInput
    Inherits WebControl
    Implements IPostBackDataHandler

    Private ReadOnly mstrType As String
    Private ReadOnly mintStyles As DateTimeStyles
    Private ReadOnly mstrFormats() As String

    Protected Sub New(ByVal strType As String, ByVal intStyles As DateTimeStyles, ByVal ParamArray strFormats() As String)
        MyBase.New(HtmlTextWriterTag.Input)
        mstrType = strType
        mintStyles = intStyles
        mstrFormats = strFormats
    End Sub

    Protected Property DateTimeValue() As DateTime
        Get
            Return CDate(ViewState("DateTimeValue"))
        End Get
        Set(ByVal Value As DateTime)
            ViewState("DateTimeValue") = Value
        End Set
    End Property

    Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Type, mstrType)
        writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
        writer.AddAttribute(HtmlTextWriterAttribute.Value, DateTimeValue.ToString(mstrFormats(0), CultureInfo.InvariantCulture))
        MyBase.AddAttributesToRender(writer)
    End Sub

    Private Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
        Dim datPosted As DateTime

        If DateTime.TryParseExact(postCollection(postDataKey), mstrFormats, CultureInfo.InvariantCulture, mintStyles, datPosted) Then
            DateTimeValue = datPosted
        End If
        Return False
    End Function

    Private Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
    End Sub
End Class

' A date box: <input type="date">
Public Class CalendarPopup
    Inherits DateTimeInput

    Public Sub New()
        MyBase.New("date", DateTimeStyles.None, "yyyy-MM-dd")
    End Sub

    Public Property SelectedDate() As DateTime
        Get
            Return DateTimeValue
        End Get
        Set(ByVal Value As DateTime)
            DateTimeValue = Value
        End Set
    End Property
End Class

' A time box: <input type="time">; the time comes back on day 1 (as CDate("08:00 AM") gives)
Public Class TimePicker
    Inherits DateTimeInput

    Public Sub New()
        MyBase.New("time", DateTimeStyles.NoCurrentDateDefault, "HH:mm", "HH:mm:ss")
    End Sub

    Public Property SelectedTime() As DateTime
        Get
            Return DateTimeValue
        End Get
        Set(ByVal Value As DateTime)
            DateTimeValue = Value
        End Set
    End Property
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
