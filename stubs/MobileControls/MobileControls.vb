' Stand-in for ASP.NET Mobile Controls (System.Web.Mobile.dll: System.Web.UI.MobileControls and
' System.Web.Mobile), which Mono ships empty. Only what the GPRS page uses, rendered as plain HTML:
' a MobilePage shows its active Form alone, and the controls keep their state across postbacks.
Imports System.Collections
Imports System.Web
Imports System.Web.UI

Namespace System.Web.Mobile

    ''' <summary>The browser capabilities MobilePage gives Request.Browser.</summary>
    Public Class MobileCapabilities
        Inherits HttpBrowserCapabilities
    End Class

End Namespace

Namespace System.Web.UI.MobileControls

    ''' <summary>
    ''' A page of Forms of which only the active one renders. A Form raises Activate each time it
    ''' becomes active; the active Form is kept across postbacks.
    ''' </summary>
    Public Class MobilePage
        Inherits Page

        Private mActiveForm As Form

        Public Property ActiveForm() As Form
            Get
                ' Nothing until a Form is set, so no Form renders before then; the real MobilePage
                ' makes the first Form active by default.
                Return mActiveForm
            End Get
            Set(ByVal Value As Form)
                If Value Is mActiveForm Then Exit Property
                ' The Form that stops being active gets no Deactivate event in this stub, unlike
                ' the real Form, which has one.
                mActiveForm = Value
                Value.OnActivate(EventArgs.Empty)
            End Set
        End Property

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            Request.Browser = New System.Web.Mobile.MobileCapabilities With {.Capabilities = Request.Browser.Capabilities}
            MyBase.OnInit(e)
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Return New Pair(MyBase.SaveViewState(), If(mActiveForm Is Nothing, Nothing, mActiveForm.UniqueID))
        End Function

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            Dim p As Pair = savedState
            MyBase.LoadViewState(p.First)
            If p.Second IsNot Nothing Then mActiveForm = FindControl(p.Second)
        End Sub
    End Class

    ''' <summary>An HTML form that renders only while it is its page's ActiveForm.</summary>
    Public Class Form
        Inherits HtmlControls.HtmlForm

        Public Event Activate As EventHandler

        Friend Sub OnActivate(ByVal e As EventArgs)
            RaiseEvent Activate(Me, e)
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            If CType(Page, MobilePage).ActiveForm Is Me Then MyBase.Render(writer)
        End Sub
    End Class

    Public Class Label
        Inherits Control

        Public Property Text() As String
            Get
                Return If(CStr(ViewState("Text")), "")
            End Get
            Set(ByVal Value As String)
                ViewState("Text") = Value
            End Set
        End Property

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write(HttpUtility.HtmlEncode(Text) & "<br>")
        End Sub
    End Class

    ''' <summary>A text field; with Password="True" its text is neither shown nor kept in ViewState.</summary>
    Public Class TextBox
        Inherits Control
        Implements IPostBackDataHandler

        Public Property Text() As String
            Get
                Return If(CStr(ViewState("Text")), "")
            End Get
            Set(ByVal Value As String)
                ViewState("Text") = Value
            End Set
        End Property

        Public Property Size() As Integer
            Get
                Return If(ViewState("Size"), 0)
            End Get
            Set(ByVal Value As Integer)
                ViewState("Size") = Value
            End Set
        End Property

        Public Property Password() As Boolean

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Text = postCollection(postDataKey)
            ' Always False, so no change event follows, where the real TextBox raises TextChanged.
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        Protected Overrides Function SaveViewState() As Object
            If Password Then ViewState.SetItemDirty("Text", False)
            Return MyBase.SaveViewState()
        End Function

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<input type=""" & If(Password, "password", "text") & """ name=""" & UniqueID & """")
            If Not Password Then writer.Write(" value=""" & HttpUtility.HtmlAttributeEncode(Text) & """")
            If Size > 0 Then writer.Write(" size=""" & Size & """")
            writer.Write("><br>")
        End Sub
    End Class

    ''' <summary>A submit button that raises Click.</summary>
    Public Class Command
        Inherits Control
        Implements IPostBackEventHandler

        Public Event Click As EventHandler

        ''' <summary>
        ''' Not kept in ViewState in this stub, so text set in code is lost on postback, unlike the
        ''' real Command.
        ''' </summary>
        Public Property Text() As String

        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<input type=""submit"" name=""" & UniqueID & """ value=""" & HttpUtility.HtmlAttributeEncode(Text) & """><br>")
        End Sub
    End Class

    Public Class MobileListItem
        Public Property Text() As String
        Public Property Value() As String
        Public Property Selected() As Boolean
    End Class

    Public Class MobileListItemCollection
        Private ReadOnly mItems As New Generic.List(Of MobileListItem)

        Default Public ReadOnly Property Item(ByVal index As Integer) As MobileListItem
            Get
                Return mItems(index)
            End Get
        End Property

        ''' <summary>
        ''' Friend in this stub, where the real collection's Count is public.
        ''' </summary>
        Friend ReadOnly Property Count() As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Public Sub Add(ByVal item As MobileListItem)
            mItems.Add(item)
        End Sub

        Public Sub Add(ByVal item As String)
            mItems.Add(New MobileListItem With {.Text = item, .Value = item})
        End Sub

        Public Sub Clear()
            mItems.Clear()
        End Sub
    End Class

    Public Class ListCommandEventArgs
        Inherits EventArgs

        Private ReadOnly mListItem As MobileListItem

        Public Sub New(ByVal item As MobileListItem)
            mListItem = item
        End Sub

        Public ReadOnly Property ListItem() As MobileListItem
            Get
                Return mListItem
            End Get
        End Property
    End Class

    Public Delegate Sub ListCommandEventHandler(ByVal sender As Object, ByVal e As ListCommandEventArgs)

    ''' <summary>Lets a List's markup hold &lt;Item Text="..." Value="..." /&gt; elements.</summary>
    Public Class ListControlBuilder
        Inherits ControlBuilder

        Public Overrides Function GetChildControlType(ByVal tagName As String, ByVal attribs As IDictionary) As Type
            If String.Compare(tagName, "Item", True) = 0 Then Return GetType(MobileListItem)
            Return MyBase.GetChildControlType(tagName, attribs)
        End Function
    End Class

    ''' <summary>
    ''' A list of items. With an ItemCommand handler each item is a link that posts the form back and
    ''' raises ItemCommand; without one the items are plain lines.
    ''' </summary>
    <ControlBuilder(GetType(ListControlBuilder))> _
    Public Class List
        Inherits Control
        Implements IPostBackEventHandler

        ''' <summary>
        ''' The items are not kept in ViewState in this stub, so items added in code are gone after
        ''' a postback, unlike the real List.
        ''' </summary>
        Private ReadOnly mItems As New MobileListItemCollection

        Public Event ItemCommand As ListCommandEventHandler

        Public ReadOnly Property Items() As MobileListItemCollection
            Get
                Return mItems
            End Get
        End Property

        Protected Overrides Sub AddParsedSubObject(ByVal obj As Object)
            If TypeOf obj Is MobileListItem Then mItems.Add(CType(obj, MobileListItem))
        End Sub

        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            RaiseEvent ItemCommand(Me, New ListCommandEventArgs(mItems(CInt(eventArgument))))
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            For i As Integer = 0 To mItems.Count - 1
                If ItemCommandEvent Is Nothing Then
                    writer.Write(HttpUtility.HtmlEncode(mItems(i).Text) & "<br>")
                Else
                    writer.Write("<a href=""" & HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackClientHyperlink(Me, CStr(i))) & """>" & HttpUtility.HtmlEncode(mItems(i).Text) & "</a><br>")
                End If
            Next
        End Sub
    End Class

    ''' <summary>A drop-down list whose items and selection are kept across postbacks.</summary>
    Public Class SelectionList
        Inherits Control
        Implements IPostBackDataHandler

        Private ReadOnly mItems As New MobileListItemCollection

        Public ReadOnly Property Items() As MobileListItemCollection
            Get
                Return mItems
            End Get
        End Property

        Public Property SelectedIndex() As Integer
            Get
                For i As Integer = 0 To mItems.Count - 1
                    If mItems(i).Selected Then Return i
                Next
                Return -1
            End Get
            Set(ByVal Value As Integer)
                For i As Integer = 0 To mItems.Count - 1
                    mItems(i).Selected = (i = Value)
                Next
            End Set
        End Property

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            SelectedIndex = CInt(postCollection(postDataKey))
            ' Always False, so no SelectedIndexChanged event follows, as it would with the real
            ' SelectionList.
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Dim items As New ArrayList
            For i As Integer = 0 To mItems.Count - 1
                items.Add(New Triplet(mItems(i).Text, mItems(i).Value, mItems(i).Selected))
            Next
            Return New Pair(MyBase.SaveViewState(), items)
        End Function

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            Dim p As Pair = savedState
            MyBase.LoadViewState(p.First)
            mItems.Clear()
            For Each t As Triplet In CType(p.Second, ArrayList)
                mItems.Add(New MobileListItem With {.Text = t.First, .Value = t.Second, .Selected = t.Third})
            Next
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<select name=""" & UniqueID & """>")
            For i As Integer = 0 To mItems.Count - 1
                writer.Write("<option value=""" & i & """" & If(mItems(i).Selected, " selected", "") & ">" & HttpUtility.HtmlEncode(mItems(i).Text) & "</option>")
            Next
            writer.Write("</select><br>")
        End Sub
    End Class

End Namespace
