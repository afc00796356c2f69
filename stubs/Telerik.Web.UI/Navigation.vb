' Stand-in for the commercial Telerik UI for ASP.NET AJAX controls, written from this project's callers.
' Menus and navigation as lists of links; tab strip, multi-page and wizard.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    ''' <summary>An entry of a menu or navigation: text, value, link, visibility and sub-entries.</summary>
    <ParseChildren(True)>
    Public MustInherit Class LinkEntry
        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property NavigateUrl As String = ""
        Public Property Visible As Boolean = True

        Friend MustOverride ReadOnly Property Children As IEnumerable(Of LinkEntry)
    End Class

    ''' <summary>Saves, restores, finds and renders a tree of link entries.</summary>
    Friend Module LinkEntries

        Friend Function Flatten(entries As IEnumerable(Of LinkEntry)) As List(Of LinkEntry)
            Dim all As New List(Of LinkEntry)
            For Each e As LinkEntry In entries
                all.Add(e)
                all.AddRange(Flatten(e.Children))
            Next
            Return all
        End Function

        Friend Function Save(entries As IEnumerable(Of LinkEntry)) As Object
            Return Flatten(entries).Select(Function(e) New Object() {e.Text, e.Value, e.NavigateUrl, e.Visible}).ToArray()
        End Function

        Friend Sub Load(entries As IEnumerable(Of LinkEntry), state As Object)
            Dim saved As Object() = TryCast(state, Object())
            Dim all As List(Of LinkEntry) = Flatten(entries)
            If saved Is Nothing OrElse saved.Length <> all.Count Then Return
            For i As Integer = 0 To all.Count - 1
                Dim o As Object() = CType(saved(i), Object())
                all(i).Text = CStr(o(0))
                all(i).Value = CStr(o(1))
                all(i).NavigateUrl = CStr(o(2))
                all(i).Visible = CBool(o(3))
            Next
        End Sub

        Friend Sub Render(owner As Control, writer As HtmlTextWriter, entries As IEnumerable(Of LinkEntry))
            writer.RenderBeginTag(HtmlTextWriterTag.Ul)
            For Each e As LinkEntry In entries
                If Not e.Visible Then Continue For
                writer.RenderBeginTag(HtmlTextWriterTag.Li)
                If e.NavigateUrl <> "" Then
                    writer.AddAttribute(HtmlTextWriterAttribute.Href, owner.ResolveClientUrl(e.NavigateUrl))
                    writer.RenderBeginTag(HtmlTextWriterTag.A)
                Else
                    writer.RenderBeginTag(HtmlTextWriterTag.Span)
                End If
                writer.Write(e.Text)
                writer.RenderEndTag()
                If e.Children.Any() Then Render(owner, writer, e.Children)
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()
        End Sub
    End Module

    Public Class RadMenuItem
        Inherits LinkEntry

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            Me.Text = text
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Items As New RadMenuItemCollection()

        Friend Overrides ReadOnly Property Children As IEnumerable(Of LinkEntry)
            Get
                Return Items
            End Get
        End Property
    End Class

    Public Class RadMenuItemCollection
        Inherits Collection(Of RadMenuItem)
    End Class

    ''' <summary>A menu rendered as a list of links; item texts, links and visibility kept in view state.</summary>
    <ParseChildren(True), PersistChildren(False)>
    Public Class RadMenu
        Inherits WebControl

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Items As New RadMenuItemCollection()

        Public Function FindItemByValue(value As String) As RadMenuItem
            Return LinkEntries.Flatten(Items).OfType(Of RadMenuItem)().FirstOrDefault(Function(i) i.Value = value)
        End Function

        Public Function FindItemByText(text As String) As RadMenuItem
            Return LinkEntries.Flatten(Items).OfType(Of RadMenuItem)().FirstOrDefault(Function(i) i.Text = text)
        End Function

        Protected Overrides Function SaveViewState() As Object
            Return New Pair(MyBase.SaveViewState(), LinkEntries.Save(Items))
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            Dim p As Pair = TryCast(savedState, Pair)
            If p Is Nothing Then MyBase.LoadViewState(savedState) : Return
            MyBase.LoadViewState(p.First)
            LinkEntries.Load(Items, p.Second)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            LinkEntries.Render(Me, writer, Items)
        End Sub
    End Class

    ''' <summary>Elements of this tag name open the context menu on a right-click.</summary>
    Public Class ContextMenuTagNameTarget
        Public Property TagName As String = ""
    End Class

    ''' <summary>
    ''' A context menu: the same list of links, hidden until a right-click on a target opens it there; a
    ''' click on an item calls the function OnClientItemClicked(menu, args) with args.get_item().get_index()
    ''' and args.get_targetElement() (the right-clicked target).
    ''' </summary>
    Public Class RadContextMenu
        Inherits RadMenu

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Targets As New Collection(Of ContextMenuTagNameTarget)()

        Public Property OnClientItemClicked As String = ""

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
            writer.AddStyleAttribute(HtmlTextWriterStyle.Position, "absolute")
            MyBase.AddAttributesToRender(writer)
        End Sub

        ''' <summary>
        ''' The client-side arguments passed to OnClientItemClicked here offer only
        ''' get_item().get_index() and get_targetElement(). Telerik's own event arguments and item
        ''' objects expose much more, such as the item's text and value, and this stub provides none
        ''' of it.
        ''' </summary>
        Protected Overrides Sub Render(writer As HtmlTextWriter)
            MyBase.Render(writer)
            writer.Write("<script type=""text/javascript"">(function (m, tags, clicked) {" &
                " var target; document.addEventListener('contextmenu', function (e) { var t = tags && e.target.closest(tags); if (!t) return;" &
                " e.preventDefault(); target = t; m.style.left = e.pageX + 'px'; m.style.top = e.pageY + 'px'; m.style.display = 'block'; });" &
                " document.addEventListener('click', function () { m.style.display = 'none'; });" &
                " m.querySelectorAll(':scope > ul > li').forEach(function (li, i) { li.addEventListener('click', function () {" &
                " if (window[clicked]) window[clicked](m, { get_item: function () { return { get_index: function () { return i; } }; }, get_targetElement: function () { return target; } }); }); });" &
                " })(document.getElementById('" & ClientID & "'), '" & String.Join(",", Targets.Select(Function(t) t.TagName)) & "', '" & OnClientItemClicked & "');</script>")
        End Sub
    End Class

    Public Class NavigationNode
        Inherits LinkEntry

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Nodes As New NavigationNodeCollection()

        Friend Overrides ReadOnly Property Children As IEnumerable(Of LinkEntry)
            Get
                Return Nodes
            End Get
        End Property
    End Class

    Public Class NavigationNodeCollection
        Inherits Collection(Of NavigationNode)
    End Class

    ''' <summary>Navigation bar rendered as a list of links.</summary>
    <ParseChildren(True), PersistChildren(False)>
    Public Class RadNavigation
        Inherits WebControl

        Public Sub New()
            MyBase.New("nav")
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Nodes As New NavigationNodeCollection()

        Public Function FindNodeByText(text As String) As NavigationNode
            Return LinkEntries.Flatten(Nodes).OfType(Of NavigationNode)().FirstOrDefault(Function(n) n.Text = text)
        End Function

        Protected Overrides Function SaveViewState() As Object
            Return New Pair(MyBase.SaveViewState(), LinkEntries.Save(Nodes))
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            Dim p As Pair = TryCast(savedState, Pair)
            If p Is Nothing Then MyBase.LoadViewState(savedState) : Return
            MyBase.LoadViewState(p.First)
            LinkEntries.Load(Nodes, p.Second)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            LinkEntries.Render(Me, writer, Nodes)
        End Sub
    End Class

    Public Class RadTab
        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property PageViewID As String = ""
        Public Property Selected As Boolean
    End Class

    Public Class RadTabCollection
        Inherits Collection(Of RadTab)
    End Class

    ''' <summary>Tabs as submit buttons; a click selects the tab and shows its page view in the multi-page.</summary>
    <ParseChildren(True), PersistChildren(False)>
    Public Class RadTabStrip
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Tabs As New RadTabCollection()

        Public Property MultiPageID As String
            Get
                Return If(CStr(ViewState("MultiPageID")), "")
            End Get
            Set(value As String)
                ViewState("MultiPageID") = value
            End Set
        End Property

        ''' <summary>
        ''' With nothing in view state and no tab marked Selected, this stub returns 0. Telerik's
        ''' RadTabStrip returns -1 when no tab is selected.
        ''' </summary>
        Public Property SelectedIndex As Integer
            Get
                Dim v As Integer? = CType(ViewState("SelectedIndex"), Integer?)
                If v.HasValue Then Return v.Value
                For i As Integer = 0 To Tabs.Count - 1
                    If Tabs(i).Selected Then Return i
                Next
                Return 0
            End Get
            Set(value As Integer)
                ViewState("SelectedIndex") = value
            End Set
        End Property

        ''' <summary>
        ''' Each tab click here posts the whole form back. Telerik's RadTabStrip switches tabs on
        ''' the client and posts back only when AutoPostBack is set.
        ''' </summary>
        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For i As Integer = 0 To Tabs.Count - 1
                writer.AddAttribute(HtmlTextWriterAttribute.Type, "submit")
                writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
                writer.AddAttribute(HtmlTextWriterAttribute.Value, i.ToString())
                If i = SelectedIndex Then writer.AddAttribute(HtmlTextWriterAttribute.Class, "selected")
                If Not IsEnabled Then writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
                writer.RenderBeginTag(HtmlTextWriterTag.Button)
                writer.WriteEncodedText(Tabs(i).Text)
                writer.RenderEndTag()
            Next
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim i As Integer
            If Not Integer.TryParse(postCollection(postDataKey), i) OrElse i < 0 OrElse i >= Tabs.Count Then Return False
            SelectedIndex = i
            Dim mp As RadMultiPage = TryCast(If(NamingContainer, Page).FindControl(MultiPageID), RadMultiPage)
            If mp IsNot Nothing Then
                Dim view As Control = If(Tabs(i).PageViewID <> "", mp.FindControl(Tabs(i).PageViewID), Nothing)
                mp.SelectedIndex = If(view IsNot Nothing, mp.Controls.OfType(Of RadPageView)().ToList().IndexOf(CType(view, RadPageView)), i)
            End If
            Return False
        End Function

        ''' <summary>
        ''' This is empty, and LoadPostData always returns False, so it is never called. The stub
        ''' therefore raises no TabClick server event, which Telerik's RadTabStrip offers.
        ''' </summary>
        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class

    ''' <summary>Holds page views; only the selected one is shown.</summary>
    <ParseChildren(False), PersistChildren(True)>
    Public Class RadMultiPage
        Inherits WebControl

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        Public Property SelectedIndex As Integer
            Get
                Return If(CType(ViewState("SelectedIndex"), Integer?), 0)
            End Get
            Set(value As Integer)
                ViewState("SelectedIndex") = value
            End Set
        End Property

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            Dim n As Integer = 0
            For Each c As Control In Controls
                If TypeOf c Is RadPageView Then
                    CType(c, RadPageView).Shown = (n = SelectedIndex)
                    n += 1
                End If
                c.RenderControl(writer)
            Next
        End Sub
    End Class

    <ParseChildren(False), PersistChildren(True)>
    Public Class RadPageView
        Inherits WebControl

        Friend Shown As Boolean = True

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            If Not Shown Then writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
        End Sub
    End Class

    <ParseChildren(False), PersistChildren(True)>
    Public Class RadWizardStep
        Inherits WebControl

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        Public Property Title As String
            Get
                Return If(CStr(ViewState("Title")), "")
            End Get
            Set(value As String)
                ViewState("Title") = value
            End Set
        End Property
    End Class

    ''' <summary>Shows the step titles (the active one marked) and the active step's content.</summary>
    <ParseChildren(True), PersistChildren(False)>
    Public Class RadWizard
        Inherits WebControl

        Private ReadOnly _steps As ChildControlCollection(Of RadWizardStep)

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
            _steps = New ChildControlCollection(Of RadWizardStep)(Me)
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property WizardSteps As ChildControlCollection(Of RadWizardStep)
            Get
                Return _steps
            End Get
        End Property

        Public Property ActiveStepIndex As Integer
            Get
                Return If(CType(ViewState("ActiveStepIndex"), Integer?), 0)
            End Get
            Set(value As Integer)
                ViewState("ActiveStepIndex") = value
            End Set
        End Property

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            writer.RenderBeginTag(HtmlTextWriterTag.Ol)
            For i As Integer = 0 To _steps.Count - 1
                If i = ActiveStepIndex Then writer.AddAttribute(HtmlTextWriterAttribute.Class, "active")
                writer.RenderBeginTag(HtmlTextWriterTag.Li)
                If i = ActiveStepIndex Then writer.RenderBeginTag(HtmlTextWriterTag.Strong)
                writer.WriteEncodedText(_steps(i).Title)
                If i = ActiveStepIndex Then writer.RenderEndTag()
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()
            If ActiveStepIndex >= 0 AndAlso ActiveStepIndex < _steps.Count Then _steps(ActiveStepIndex).RenderControl(writer)
        End Sub
    End Class

End Namespace
