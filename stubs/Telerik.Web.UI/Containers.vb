' Stand-in for the commercial Telerik UI for ASP.NET AJAX controls, written from this project's callers.
' Layout and partial-update containers (they render their children), script manager, windows and alerts.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    ''' <summary>A div that renders its children.</summary>
    <ParseChildren(False), PersistChildren(True)>
    Public Class RadContainer
        Inherits WebControl

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub
    End Class

    Public Class RadAjaxPanel
        Inherits RadContainer

        ''' <summary>
        ''' LoadingPanelID is stored but never read, and the panel only renders its children in a
        ''' div, so its controls update through full postbacks rather than the AJAX requests of
        ''' Telerik's panel.
        ''' </summary>
        Public Property LoadingPanelID As String
    End Class

    Public Class RadCodeBlock
        Inherits RadContainer
    End Class

    Public Class RadSplitter
        Inherits RadContainer

        ''' <summary>
        ''' Orientation is never read: the panes and split bars render as plain stacked divs,
        ''' without the sizing and dragging that Telerik's splitter gives them.
        ''' </summary>
        Public Property Orientation As Orientation
    End Class

    Public Class RadPane
        Inherits RadContainer
    End Class

    Public Class RadSplitBar
        Inherits RadContainer
    End Class

    ''' <summary>Items given in markup become child controls of the owner.</summary>
    Public Class ChildControlCollection(Of T As Control)
        Inherits Collection(Of T)

        Private ReadOnly _owner As Control

        Friend Sub New(owner As Control)
            _owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            _owner.Controls.Add(item)
        End Sub
    End Class

    Public Class LayoutColumn
        Inherits RadContainer

        ''' <summary>
        ''' Span is never read, so columns get no width classes and do not lay out side by side
        ''' across the row as they do in Telerik's page layout.
        ''' </summary>
        Public Property Span As Integer
    End Class

    <ParseChildren(True), PersistChildren(False)>
    Public Class LayoutRow
        Inherits RadContainer

        Private ReadOnly _columns As ChildControlCollection(Of LayoutColumn)

        Public Sub New()
            _columns = New ChildControlCollection(Of LayoutColumn)(Me)
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Columns As ChildControlCollection(Of LayoutColumn)
            Get
                Return _columns
            End Get
        End Property
    End Class

    <ParseChildren(True), PersistChildren(False)>
    Public Class RadPageLayout
        Inherits RadContainer

        Private ReadOnly _rows As ChildControlCollection(Of LayoutRow)

        Public Sub New()
            _rows = New ChildControlCollection(Of LayoutRow)(Me)
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Rows As ChildControlCollection(Of LayoutRow)
            Get
                Return _rows
            End Get
        End Property
    End Class

    ''' <summary>Partial updates are not done: renders nothing.</summary>
    Public Class RadAjaxManager
        Inherits WebControl

        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub
    End Class

    ''' <summary>Loading indicator of partial updates: renders nothing.</summary>
    Public Class RadAjaxLoadingPanel
        Inherits WebControl

        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub
    End Class

    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    ''' <summary>Tree view (only looked up by the callers).</summary>
    Public Class RadTreeView
        Inherits WebControl
    End Class

    ''' <summary>
    ''' A window as a &lt;details&gt; box (open when VisibleOnPageLoad) holding its content template, or
    ''' an iframe of NavigateUrl.
    ''' </summary>
    <ParseChildren(True), PersistChildren(False)>
    Public Class RadWindow
        Inherits WebControl
        Implements INamingContainer

        Private _contentTemplate As ITemplate

        Public Sub New()
            MyBase.New("details")
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(RadWindow)), TemplateInstance(TemplateInstance.Single), Browsable(False)>
        Public Property ContentTemplate As ITemplate
            Get
                Return _contentTemplate
            End Get
            Set(value As ITemplate)
                _contentTemplate = value
            End Set
        End Property

        Public Property Title As String
            Get
                Return If(CStr(ViewState("Title")), "")
            End Get
            Set(value As String)
                ViewState("Title") = value
            End Set
        End Property

        Public Property NavigateUrl As String
            Get
                Return If(CStr(ViewState("NavigateUrl")), "")
            End Get
            Set(value As String)
                ViewState("NavigateUrl") = value
            End Set
        End Property

        Public Property VisibleOnPageLoad As Boolean
            Get
                Return If(CType(ViewState("VisibleOnPageLoad"), Boolean?), False)
            End Get
            Set(value As Boolean)
                ViewState("VisibleOnPageLoad") = value
            End Set
        End Property

        Protected Overrides Sub OnInit(e As EventArgs)
            MyBase.OnInit(e)
            EnsureChildControls()
        End Sub

        Protected Overrides Sub CreateChildControls()
            Controls.Clear()
            If _contentTemplate IsNot Nothing Then _contentTemplate.InstantiateIn(Me)
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            If VisibleOnPageLoad Then writer.AddAttribute("open", "open")
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            writer.RenderBeginTag("summary")
            writer.WriteEncodedText(If(Title <> "", Title, ID))
            writer.RenderEndTag()
            If NavigateUrl <> "" Then
                writer.AddAttribute(HtmlTextWriterAttribute.Src, ResolveClientUrl(NavigateUrl))
                writer.AddStyleAttribute(HtmlTextWriterStyle.Width, "100%")
                writer.RenderBeginTag(HtmlTextWriterTag.Iframe)
                writer.RenderEndTag()
            End If
            RenderChildren(writer)
        End Sub
    End Class

    ''' <summary>Holds windows; RadAlert messages are rendered where the manager stands.</summary>
    <ParseChildren(True), PersistChildren(False)>
    Public Class RadWindowManager
        Inherits WebControl

        Private ReadOnly _windows As ChildControlCollection(Of RadWindow)
        Private ReadOnly _alerts As New List(Of String())

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
            _windows = New ChildControlCollection(Of RadWindow)(Me)
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Windows As ChildControlCollection(Of RadWindow)
            Get
                Return _windows
            End Get
        End Property

        ''' <summary>Shows text (HTML) under title on the page being rendered; size, callback and image are not used.</summary>
        Public Sub RadAlert(text As String, width As Integer?, height As Integer?, title As String, clientCallBackFunction As String, imageUrl As String)
            _alerts.Add(New String() {title, text})
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For Each a As String() In _alerts
                writer.AddAttribute(HtmlTextWriterAttribute.Class, "alert")
                writer.AddAttribute("role", "alert")
                writer.RenderBeginTag(HtmlTextWriterTag.Div)
                If Not String.IsNullOrEmpty(a(0)) Then
                    writer.RenderBeginTag(HtmlTextWriterTag.Strong)
                    writer.WriteEncodedText(a(0))
                    writer.RenderEndTag()
                End If
                writer.RenderBeginTag(HtmlTextWriterTag.Div)
                writer.Write(a(1))
                writer.RenderEndTag()
                writer.RenderEndTag()
            Next
            RenderChildren(writer)
        End Sub
    End Class

    ''' <summary>Skins are not applied; with ShowChooser it renders a combo (ID SkinChooser) of skin names.</summary>
    Public Class RadSkinManager
        Inherits WebControl
        Implements INamingContainer

        Private _chooser As RadComboBox

        Public Property ShowChooser As Boolean

        Public Function GetSkinChooser() As Control
            EnsureChildControls()
            Return _chooser
        End Function

        Protected Overrides Sub CreateChildControls()
            Controls.Clear()
            ' Items first: adding the combo to the tree restores its items of the last request.
            _chooser = New RadComboBox() With {.ID = "SkinChooser"}
            For Each s As String In {"Default", "Bootstrap", "Glow", "Material", "Metro", "MetroTouch", "Office2010Black", "Office2010Blue", "Office2010Silver", "Simple", "Sunset"}
                _chooser.Items.Add(New RadComboBoxItem(s, s))
            Next
            Controls.Add(_chooser)
        End Sub

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            If ShowChooser Then _chooser.RenderControl(writer)
        End Sub
    End Class

End Namespace
