' Stand-in for the commercial Telerik UI for ASP.NET AJAX controls, written from this project's callers.
' Combo box and drop-down list: a <select>, or a text input with a suggestion list when custom text is allowed.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    Public MustInherit Class RadDataBoundControl
        Inherits DataBoundControl
    End Class

    Public Enum RadComboBoxSort
        None
        Ascending
        Descending
    End Enum

    ''' <summary>
    ''' In this stub the item is a plain object. Telerik's RadComboBoxItem is a control, so the
    ''' Attributes collection and other control members it offers are missing here.
    ''' </summary>
    Public Class RadComboBoxItem
        Friend Owner As RadComboBoxItemCollection

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            Me.Text = text
        End Sub

        Public Sub New(text As String, value As String)
            Me.Text = text
            Me.Value = value
        End Sub

        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property IsSeparator As Boolean

        Private _selected As Boolean

        ''' <summary>Selecting an item deselects the other items of its combo.</summary>
        Public Property Selected As Boolean
            Get
                Return _selected
            End Get
            Set(value As Boolean)
                _selected = value
                If value AndAlso Owner IsNot Nothing Then Owner.Deselect(Me)
            End Set
        End Property

        Public Sub Remove()
            If Owner IsNot Nothing Then Owner.Remove(Me)
        End Sub

        ' The key posted for the item: its value, else its text.
        Friend ReadOnly Property PostKey As String
            Get
                Return If(String.IsNullOrEmpty(Value), Text, Value)
            End Get
        End Property
    End Class

    Public Class RadComboBoxItemCollection
        Inherits Collection(Of RadComboBoxItem)

        Public Overloads Sub Add(text As String)
            Add(New RadComboBoxItem(text))
        End Sub

        Public Function FindItemByText(text As String) As RadComboBoxItem
            Return Me.FirstOrDefault(Function(i) i.Text = text)
        End Function

        Public Function FindItemByValue(value As String) As RadComboBoxItem
            Return Me.FirstOrDefault(Function(i) i.Value = value)
        End Function

        Friend Sub Deselect(except As RadComboBoxItem)
            For Each i As RadComboBoxItem In Me
                If i IsNot except Then i.Selected = False
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As RadComboBoxItem)
            item.Owner = Me
            MyBase.InsertItem(index, item)
            If item.Selected Then Deselect(item)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As RadComboBoxItem)
            item.Owner = Me
            MyBase.SetItem(index, item)
        End Sub
    End Class

    Public Delegate Sub RadComboBoxSelectedIndexChangedEventHandler(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)

    Public Class RadComboBoxSelectedIndexChangedEventArgs
        Inherits EventArgs

        Public Sub New(text As String, oldText As String, value As String, oldValue As String)
            Me.Text = text
            Me.OldText = oldText
            Me.Value = value
            Me.OldValue = oldValue
        End Sub

        Public ReadOnly Property Text As String
        Public ReadOnly Property OldText As String
        Public ReadOnly Property Value As String
        Public ReadOnly Property OldValue As String
    End Class

    ''' <summary>
    ''' Items (kept in view state), one selected item, a Text that is the selected item's text or the
    ''' typed/set text; raises SelectedIndexChanged when the posted selection (or typed text) changed.
    ''' </summary>
    <ParseChildren(True), PersistChildren(False), DefaultEvent("SelectedIndexChanged")>
    Public Class RadComboBox
        Inherits RadDataBoundControl
        Implements IPostBackDataHandler, INamingContainer

        Public Event SelectedIndexChanged As RadComboBoxSelectedIndexChangedEventHandler

        Private ReadOnly _items As New RadComboBoxItemCollection()
        Private _headerTemplate As ITemplate
        Private _header As Control
        Private _changeArgs As RadComboBoxSelectedIndexChangedEventArgs

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Items As RadComboBoxItemCollection
            Get
                Return _items
            End Get
        End Property

        <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(RadComboBox)), Browsable(False)>
        Public Property HeaderTemplate As ITemplate
            Get
                Return _headerTemplate
            End Get
            Set(value As ITemplate)
                _headerTemplate = value
            End Set
        End Property

        ''' <summary>The instance of HeaderTemplate (Nothing without one).</summary>
        Public ReadOnly Property Header As Control
            Get
                EnsureChildControls()
                Return _header
            End Get
        End Property

        Public Property EmptyMessage As String
            Get
                Return If(CStr(ViewState("EmptyMessage")), "")
            End Get
            Set(value As String)
                ViewState("EmptyMessage") = value
            End Set
        End Property

        Public Property AllowCustomText As Boolean
            Get
                Return If(CType(ViewState("AllowCustomText"), Boolean?), False)
            End Get
            Set(value As Boolean)
                ViewState("AllowCustomText") = value
            End Set
        End Property

        Public Property AutoPostBack As Boolean
            Get
                Return If(CType(ViewState("AutoPostBack"), Boolean?), False)
            End Get
            Set(value As Boolean)
                ViewState("AutoPostBack") = value
            End Set
        End Property

        Public Property CausesValidation As Boolean
            Get
                Return If(CType(ViewState("CausesValidation"), Boolean?), False)
            End Get
            Set(value As Boolean)
                ViewState("CausesValidation") = value
            End Set
        End Property

        Public Property Sort As RadComboBoxSort
            Get
                Return If(CType(ViewState("Sort"), RadComboBoxSort?), RadComboBoxSort.None)
            End Get
            Set(value As RadComboBoxSort)
                ViewState("Sort") = value
            End Set
        End Property

        Public Property DataTextField As String
            Get
                Return If(CStr(ViewState("DataTextField")), "")
            End Get
            Set(value As String)
                ViewState("DataTextField") = value
            End Set
        End Property

        Public Property DataValueField As String
            Get
                Return If(CStr(ViewState("DataValueField")), "")
            End Get
            Set(value As String)
                ViewState("DataValueField") = value
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                For i As Integer = 0 To _items.Count - 1
                    If _items(i).Selected Then Return i
                Next
                Return -1
            End Get
            Set(value As Integer)
                For i As Integer = 0 To _items.Count - 1
                    _items(i).Selected = (i = value)
                Next
                If value >= 0 AndAlso value < _items.Count Then ViewState("Text") = _items(value).Text
            End Set
        End Property

        Public ReadOnly Property SelectedItem As RadComboBoxItem
            Get
                Dim i As Integer = SelectedIndex
                Return If(i >= 0, _items(i), Nothing)
            End Get
        End Property

        Public Property SelectedValue As String
            Get
                Dim item As RadComboBoxItem = SelectedItem
                Return If(item Is Nothing, "", item.Value)
            End Get
            Set(value As String)
                Dim item As RadComboBoxItem = _items.FindItemByValue(value)
                SelectedIndex = If(item Is Nothing, -1, _items.IndexOf(item))
            End Set
        End Property

        ''' <summary>The selected item's text, else the text typed or set.</summary>
        Public Property Text As String
            Get
                Dim item As RadComboBoxItem = SelectedItem
                If item IsNot Nothing Then Return item.Text
                Return If(CStr(ViewState("Text")), "")
            End Get
            Set(value As String)
                ViewState("Text") = value
                Dim item As RadComboBoxItem = _items.FindItemByText(value)
                If SelectedItem IsNot Nothing AndAlso SelectedItem.Text = value Then Return
                SelectedIndex = If(item Is Nothing, -1, _items.IndexOf(item))
            End Set
        End Property

        Public Function FindItemByText(text As String) As RadComboBoxItem
            Return _items.FindItemByText(text)
        End Function

        Public Function FindItemByValue(value As String) As RadComboBoxItem
            Return _items.FindItemByValue(value)
        End Function

        Public Sub SortItems()
            If Sort = RadComboBoxSort.None Then Return
            Dim sorted As List(Of RadComboBoxItem) = _items.OrderBy(Function(i) i.Text, StringComparer.CurrentCulture).ToList()
            If Sort = RadComboBoxSort.Descending Then sorted.Reverse()
            _items.Clear()
            For Each i As RadComboBoxItem In sorted
                _items.Add(i)
            Next
        End Sub

        ''' <summary>
        ''' This stub always replaces the existing items when data is bound. Telerik's RadComboBox
        ''' keeps them when AppendDataBoundItems is set, and this stub has no such property.
        ''' </summary>
        Protected Overrides Sub PerformDataBinding(data As IEnumerable)
            MyBase.PerformDataBinding(data)
            If data Is Nothing Then Return
            _items.Clear()
            For Each d As Object In data
                Dim text As String = If(DataTextField <> "", Convert.ToString(DataBinder.GetPropertyValue(d, DataTextField)), Convert.ToString(d))
                Dim value As String = If(DataValueField <> "", Convert.ToString(DataBinder.GetPropertyValue(d, DataValueField)), text)
                _items.Add(New RadComboBoxItem(text, value))
            Next
            If Sort <> RadComboBoxSort.None Then SortItems()
            ' The text set or posted before binding selects its item again.
            Dim kept As String = CStr(ViewState("Text"))
            If Not String.IsNullOrEmpty(kept) AndAlso _items.FindItemByText(kept) IsNot Nothing Then _items.FindItemByText(kept).Selected = True
        End Sub

        Protected Overrides Sub OnInit(e As EventArgs)
            MyBase.OnInit(e)
            EnsureChildControls()
        End Sub

        Protected Overrides Sub CreateChildControls()
            Controls.Clear()
            If _headerTemplate IsNot Nothing Then
                _header = New PlaceHolder()
                Controls.Add(_header)
                _headerTemplate.InstantiateIn(_header)
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Dim list As New List(Of Object())
            For Each i As RadComboBoxItem In _items
                list.Add(New Object() {i.Text, i.Value, i.Selected, i.IsSeparator})
            Next
            Return New Pair(MyBase.SaveViewState(), list.ToArray())
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            Dim p As Pair = TryCast(savedState, Pair)
            If p Is Nothing Then
                MyBase.LoadViewState(savedState)
                Return
            End If
            MyBase.LoadViewState(p.First)
            If p.Second IsNot Nothing Then
                _items.Clear()
                For Each o As Object() In CType(p.Second, Object())
                    _items.Add(New RadComboBoxItem(CStr(o(0)), CStr(o(1))) With {.Selected = CBool(o(2)), .IsSeparator = CBool(o(3))})
                Next
            End If
        End Sub

        ''' <summary>
        ''' The outer tag is a span in this stub. Telerik renders its combo box inside a div that
        ''' holds its own input, an arrow and a drop-down list opened by client script.
        ''' </summary>
        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Span
            End Get
        End Property

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            If Page IsNot Nothing AndAlso IsEnabled Then Page.RegisterRequiresPostBack(Me)
        End Sub

        Private Function PostBackScript() As String
            If Not AutoPostBack OrElse Page Is Nothing Then Return Nothing
            Return Page.ClientScript.GetPostBackEventReference(Me, "")
        End Function

        ''' <summary>
        ''' This stub renders a native select, or a text input tied to a datalist when custom text
        ''' is allowed, instead of Telerik's scripted drop-down. Its look, filtering and keyboard
        ''' handling are therefore those of the browser's own elements.
        ''' </summary>
        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            ' The header template is rendered here in a div that always shows before the control.
            ' Telerik places it at the top of the drop-down list, which shows only when the list
            ' is opened.
            If _header IsNot Nothing Then
                writer.RenderBeginTag(HtmlTextWriterTag.Div)
                _header.RenderControl(writer)
                writer.RenderEndTag()
            End If
            Dim script As String = PostBackScript()
            If AllowCustomText Then
                writer.AddAttribute(HtmlTextWriterAttribute.Type, "text")
                writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID & "_Input")
                writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
                writer.AddAttribute(HtmlTextWriterAttribute.Value, Text)
                writer.AddAttribute("list", ClientID & "_List")
                If EmptyMessage <> "" Then writer.AddAttribute("placeholder", EmptyMessage)
                If Not IsEnabled Then writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
                If script IsNot Nothing Then writer.AddAttribute(HtmlTextWriterAttribute.Onchange, script)
                writer.RenderBeginTag(HtmlTextWriterTag.Input)
                writer.RenderEndTag()
                writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID & "_List")
                writer.RenderBeginTag("datalist")
                For Each i As RadComboBoxItem In _items
                    If i.IsSeparator Then Continue For
                    writer.AddAttribute(HtmlTextWriterAttribute.Value, i.Text)
                    writer.RenderBeginTag(HtmlTextWriterTag.Option)
                    writer.RenderEndTag()
                Next
                writer.RenderEndTag()
                Return
            End If
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID & "_Input")
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            If Not IsEnabled Then writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            If script IsNot Nothing Then writer.AddAttribute(HtmlTextWriterAttribute.Onchange, script)
            writer.RenderBeginTag(HtmlTextWriterTag.Select)
            Dim selected As Integer = SelectedIndex
            If selected < 0 Then
                writer.AddAttribute(HtmlTextWriterAttribute.Value, "")
                writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                writer.RenderBeginTag(HtmlTextWriterTag.Option)
                writer.WriteEncodedText(If(Text <> "", Text, EmptyMessage))
                writer.RenderEndTag()
            End If
            For n As Integer = 0 To _items.Count - 1
                Dim i As RadComboBoxItem = _items(n)
                writer.AddAttribute(HtmlTextWriterAttribute.Value, i.PostKey)
                If n = selected Then writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                If i.IsSeparator Then writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
                writer.RenderBeginTag(HtmlTextWriterTag.Option)
                writer.WriteEncodedText(i.Text)
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As String = postCollection(UniqueID)
            If posted Is Nothing OrElse Not IsEnabled Then Return False
            Dim oldText As String = Text, oldValue As String = SelectedValue, oldIndex As Integer = SelectedIndex
            Dim item As RadComboBoxItem
            If AllowCustomText Then
                item = _items.FirstOrDefault(Function(i) i.Text = posted)
            Else
                item = _items.FirstOrDefault(Function(i) i.PostKey = posted)
                If item Is Nothing AndAlso posted <> "" Then Return False
            End If
            Dim newIndex As Integer = If(item Is Nothing, -1, _items.IndexOf(item))
            For i As Integer = 0 To _items.Count - 1
                _items(i).Selected = (i = newIndex)
            Next
            If AllowCustomText OrElse item IsNot Nothing Then ViewState("Text") = If(item Is Nothing, posted, item.Text)
            If newIndex = oldIndex AndAlso Text = oldText Then Return False
            _changeArgs = New RadComboBoxSelectedIndexChangedEventArgs(Text, oldText, SelectedValue, oldValue)
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            If CausesValidation AndAlso Page IsNot Nothing Then Page.Validate()
            RaiseEvent SelectedIndexChanged(Me, _changeArgs)
        End Sub
    End Class

    ''' <summary>
    ''' In this stub DropDownListItem derives from RadComboBoxItem, and RadDropDownList derives from
    ''' RadComboBox. In Telerik both belong to RadDropDownList, a control of its own that does not
    ''' inherit from RadComboBox.
    ''' </summary>
    Public Class DropDownListItem
        Inherits RadComboBoxItem

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            MyBase.New(text)
        End Sub

        Public Sub New(text As String, value As String)
            MyBase.New(text, value)
        End Sub
    End Class

    ''' <summary>A drop-down list: a RadComboBox without custom text.</summary>
    Public Class RadDropDownList
        Inherits RadComboBox
    End Class

End Namespace
