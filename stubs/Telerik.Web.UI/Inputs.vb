' Stand-in for the commercial Telerik UI for ASP.NET AJAX controls, written from this project's callers.
' Simple inputs: label, text boxes, check box, button, link, date and colour pickers (plain HTML).
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    Public Class RadLabel
        Inherits Label
    End Class

    ''' <summary>An asp:TextBox with an optional label and an empty message (placeholder).</summary>
    Public Class RadTextBox
        Inherits TextBox

        Public Property Label As String
            Get
                Return If(CStr(ViewState("Label")), "")
            End Get
            Set(value As String)
                ViewState("Label") = value
            End Set
        End Property

        Public Property EmptyMessage As String
            Get
                Return If(CStr(ViewState("EmptyMessage")), "")
            End Get
            Set(value As String)
                ViewState("EmptyMessage") = value
            End Set
        End Property

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            If EmptyMessage <> "" Then writer.AddAttribute("placeholder", EmptyMessage)
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            If Label <> "" Then
                writer.AddAttribute(HtmlTextWriterAttribute.For, ClientID)
                writer.RenderBeginTag(HtmlTextWriterTag.Label)
                writer.Write(HttpUtility.HtmlEncode(Label))
                writer.RenderEndTag()
                writer.Write(" ")
            End If
            ' No indentation inside a textarea: the browser would post it back as part of the text.
            Dim indent As Integer = writer.Indent
            writer.Indent = 0
            MyBase.Render(writer)
            writer.Indent = indent
        End Sub
    End Class

    ''' <summary>A RadTextBox holding a number.</summary>
    Public Class RadNumericTextBox
        Inherits RadTextBox

        Public Property Value As Double?
            Get
                Dim d As Double
                If Double.TryParse(Text, NumberStyles.Float, CultureInfo.CurrentCulture, d) OrElse
                   Double.TryParse(Text, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
                Return Nothing
            End Get
            Set(value As Double?)
                Text = If(value.HasValue, value.Value.ToString(CultureInfo.CurrentCulture), "")
            End Set
        End Property
    End Class

    ''' <summary>Check box with a nullable Checked; raises CheckedChanged and Click when the posted state changed.</summary>
    <DefaultEvent("CheckedChanged")>
    Public Class RadCheckBox
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Event CheckedChanged As EventHandler
        Public Event Click As EventHandler

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Span)
        End Sub

        Public Property Checked As Boolean?
            Get
                Return If(CType(ViewState("Checked"), Boolean?), False)
            End Get
            Set(value As Boolean?)
                ViewState("Checked") = value.GetValueOrDefault()
            End Set
        End Property

        Public Property Text As String
            Get
                Return If(CStr(ViewState("Text")), "")
            End Get
            Set(value As String)
                ViewState("Text") = value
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

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            If Page IsNot Nothing AndAlso IsEnabled Then Page.RegisterRequiresPostBack(Me)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "checkbox")
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID & "_input")
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            If Checked.Value Then writer.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
            If Not IsEnabled Then writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            If AutoPostBack AndAlso Page IsNot Nothing Then writer.AddAttribute(HtmlTextWriterAttribute.Onclick, Page.ClientScript.GetPostBackEventReference(Me, ""))
            writer.RenderBeginTag(HtmlTextWriterTag.Input)
            writer.RenderEndTag()
            If Text <> "" Then
                writer.AddAttribute(HtmlTextWriterAttribute.For, ClientID & "_input")
                writer.RenderBeginTag(HtmlTextWriterTag.Label)
                writer.Write(Text)
                writer.RenderEndTag()
            End If
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            If Not IsEnabled Then Return False
            Dim posted As Boolean = postCollection(postDataKey) IsNot Nothing
            If posted = Checked.Value Then Return False
            Checked = posted
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Enum RadButtonType
        StandardButton
        LinkButton
        ToggleButton
    End Enum

    Public Enum ButtonToggleType
        None
        CheckBox
        Radio
    End Enum

    ''' <summary>
    ''' Submit button (a &lt;button&gt; holding ContentTemplate or Text) raising Click and Command (bubbled
    ''' to grids); with ToggleType CheckBox/Radio a check box / radio raising CheckedChanged and Click.
    ''' </summary>
    <ParseChildren(True), PersistChildren(False), DefaultEvent("Click")>
    Public Class RadButton
        Inherits WebControl
        Implements IPostBackDataHandler, IPostBackEventHandler, INamingContainer

        Public Event Click As EventHandler
        Public Event Command As CommandEventHandler
        Public Event CheckedChanged As EventHandler

        Private _contentTemplate As ITemplate

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Button)
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(RadButton)), Browsable(False)>
        Public Property ContentTemplate As ITemplate
            Get
                Return _contentTemplate
            End Get
            Set(value As ITemplate)
                _contentTemplate = value
            End Set
        End Property

        Public Property Text As String
            Get
                Return If(CStr(ViewState("Text")), "")
            End Get
            Set(value As String)
                ViewState("Text") = value
            End Set
        End Property

        Public Property CommandName As String
            Get
                Return If(CStr(ViewState("CommandName")), "")
            End Get
            Set(value As String)
                ViewState("CommandName") = value
            End Set
        End Property

        Public Property CommandArgument As String
            Get
                Return If(CStr(ViewState("CommandArgument")), "")
            End Get
            Set(value As String)
                ViewState("CommandArgument") = value
            End Set
        End Property

        Public Property CausesValidation As Boolean
            Get
                Return If(CType(ViewState("CausesValidation"), Boolean?), True)
            End Get
            Set(value As Boolean)
                ViewState("CausesValidation") = value
            End Set
        End Property

        Public Property ValidationGroup As String
            Get
                Return If(CStr(ViewState("ValidationGroup")), "")
            End Get
            Set(value As String)
                ViewState("ValidationGroup") = value
            End Set
        End Property

        Public Property ButtonType As RadButtonType
            Get
                Return If(CType(ViewState("ButtonType"), RadButtonType?), RadButtonType.StandardButton)
            End Get
            Set(value As RadButtonType)
                ViewState("ButtonType") = value
            End Set
        End Property

        Public Property ToggleType As ButtonToggleType
            Get
                Return If(CType(ViewState("ToggleType"), ButtonToggleType?), ButtonToggleType.None)
            End Get
            Set(value As ButtonToggleType)
                ViewState("ToggleType") = value
            End Set
        End Property

        Public Property GroupName As String
            Get
                Return If(CStr(ViewState("GroupName")), "")
            End Get
            Set(value As String)
                ViewState("GroupName") = value
            End Set
        End Property

        Public Property Checked As Boolean
            Get
                Return If(CType(ViewState("Checked"), Boolean?), False)
            End Get
            Set(value As Boolean)
                ViewState("Checked") = value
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

        Private ReadOnly Property IsToggle As Boolean
            Get
                Return ToggleType <> ButtonToggleType.None
            End Get
        End Property

        ' Radios of one group share this post name (scoped like asp:RadioButton).
        Private ReadOnly Property RadioName As String
            Get
                If GroupName = "" Then Return UniqueID
                Dim i As Integer = UniqueID.LastIndexOf("$"c)
                Return If(i >= 0, UniqueID.Substring(0, i + 1), "") & GroupName
            End Get
        End Property

        Protected Overrides Sub OnInit(e As EventArgs)
            MyBase.OnInit(e)
            EnsureChildControls()
        End Sub

        Protected Overrides Sub CreateChildControls()
            Controls.Clear()
            If _contentTemplate IsNot Nothing Then _contentTemplate.InstantiateIn(Me)
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            If Page IsNot Nothing AndAlso IsToggle AndAlso IsEnabled Then Page.RegisterRequiresPostBack(Me)
        End Sub

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            If Not IsToggle Then
                MyBase.Render(writer)
                Return
            End If
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID)
            If CssClass <> "" Then writer.AddAttribute(HtmlTextWriterAttribute.Class, CssClass)
            writer.RenderBeginTag(HtmlTextWriterTag.Span)
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID & "_input")
            If ToggleType = ButtonToggleType.Radio Then
                writer.AddAttribute(HtmlTextWriterAttribute.Type, "radio")
                writer.AddAttribute(HtmlTextWriterAttribute.Name, RadioName)
                writer.AddAttribute(HtmlTextWriterAttribute.Value, UniqueID)
            Else
                writer.AddAttribute(HtmlTextWriterAttribute.Type, "checkbox")
                writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            End If
            If Checked Then writer.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
            If Not IsEnabled Then writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            If AutoPostBack AndAlso Page IsNot Nothing Then writer.AddAttribute(HtmlTextWriterAttribute.Onclick, Page.ClientScript.GetPostBackEventReference(Me, ""))
            writer.RenderBeginTag(HtmlTextWriterTag.Input)
            writer.RenderEndTag()
            writer.AddAttribute(HtmlTextWriterAttribute.For, ClientID & "_input")
            writer.RenderBeginTag(HtmlTextWriterTag.Label)
            If HasControls() Then RenderChildren(writer) Else writer.Write(Text)
            writer.RenderEndTag()
            writer.RenderEndTag()
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "submit")
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.AddAttribute(HtmlTextWriterAttribute.Value, Text)
            ' The group's client validators run before the post, as asp:Button has them run.
            If CausesValidation AndAlso Page IsNot Nothing AndAlso Page.GetValidators(ValidationGroup).Count > 0 Then
                writer.AddAttribute(HtmlTextWriterAttribute.Onclick, Page.ClientScript.GetPostBackEventReference(
                    New PostBackOptions(Me) With {.PerformValidation = True, .ValidationGroup = ValidationGroup, .ClientSubmit = False}, True))
            End If
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            If HasControls() Then RenderChildren(writer) Else writer.Write(HttpUtility.HtmlEncode(Text))
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            If Not IsToggle Then
                If postCollection(UniqueID) IsNot Nothing AndAlso Page IsNot Nothing Then Page.RegisterRequiresRaiseEvent(Me)
                Return False
            End If
            If Not IsEnabled Then Return False
            Dim now As Boolean
            If ToggleType = ButtonToggleType.Radio Then
                now = postCollection(RadioName) = UniqueID
            Else
                now = postCollection(UniqueID) IsNot Nothing
            End If
            If now = Checked Then Return False
            Checked = now
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            If IsToggle Then Return
            If CausesValidation AndAlso Page IsNot Nothing Then Page.Validate(ValidationGroup)
            RaiseEvent Click(Me, EventArgs.Empty)
            Dim args As New CommandEventArgs(CommandName, CommandArgument)
            RaiseEvent Command(Me, args)
            RaiseBubbleEvent(Me, args)
        End Sub
    End Class

    ''' <summary>A link.</summary>
    Public Class RadLinkButton
        Inherits HyperLink
    End Class

    ''' <summary>Date input (&lt;input type="date"&gt;) with a nullable SelectedDate.</summary>
    Public Class RadDatePicker
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Event SelectedDateChanged As Calendar.SelectedDateChangedEventHandler

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Input)
        End Sub

        Public Property SelectedDate As Date?
            Get
                Return CType(ViewState("SelectedDate"), Date?)
            End Get
            Set(value As Date?)
                ViewState("SelectedDate") = value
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

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            ' This stub renders the browser's native date input, posting and showing the value as
            ' yyyy-MM-dd, whereas the real RadDatePicker renders a text box with a button that
            ' opens a pop-up calendar.
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "date")
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.AddAttribute(HtmlTextWriterAttribute.Value, If(SelectedDate.HasValue, SelectedDate.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), ""))
            If AutoPostBack AndAlso Page IsNot Nothing Then writer.AddAttribute(HtmlTextWriterAttribute.Onchange, Page.ClientScript.GetPostBackEventReference(Me, ""))
            MyBase.AddAttributesToRender(writer)
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As String = postCollection(postDataKey)
            If posted Is Nothing OrElse Not IsEnabled Then Return False
            Dim newDate As Date? = Nothing
            Dim d As Date
            If Date.TryParseExact(posted.Trim(), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, d) OrElse
               (posted.Trim() <> "" AndAlso Date.TryParse(posted, CultureInfo.CurrentCulture, DateTimeStyles.None, d)) Then newDate = d.Date
            Dim old As Date? = SelectedDate
            If Nullable.Equals(old, newDate) Then Return False
            SelectedDate = newDate
            _oldDate = old
            Return True
        End Function

        Private _oldDate As Date?

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent SelectedDateChanged(Me, New Calendar.SelectedDateChangedEventArgs(_oldDate, SelectedDate))
        End Sub
    End Class

    ''' <summary>Colour input (&lt;input type="color"&gt;).</summary>
    Public Class RadColorPicker
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Input)
        End Sub

        Public Property SelectedColor As Color
            Get
                Return If(CType(ViewState("SelectedColor"), Color?), Color.Empty)
            End Get
            Set(value As Color)
                ViewState("SelectedColor") = value
            End Set
        End Property

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            Dim c As Color = SelectedColor
            ' This stub renders the browser's native colour input, whereas the real RadColorPicker
            ' draws its own palette of preset colours.
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "color")
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.AddAttribute(HtmlTextWriterAttribute.Value, String.Format("#{0:x2}{1:x2}{2:x2}", c.R, c.G, c.B))
            MyBase.AddAttributesToRender(writer)
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As String = postCollection(postDataKey)
            If String.IsNullOrEmpty(posted) Then Return False
            Try
                Dim c As Color = ColorTranslator.FromHtml(posted)
                If c.ToArgb() <> SelectedColor.ToArgb() Then SelectedColor = c
            Catch ex As Exception
            End Try
            ' This always returns False, so a posted colour that differs is stored silently and no
            ' change event follows, unlike the real RadColorPicker, which raises a ColorChanged
            ' server event; text that ColorTranslator cannot parse is swallowed and leaves
            ' SelectedColor as it was.
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class

End Namespace

Namespace Telerik.Web.UI.Calendar

    Public Delegate Sub SelectedDateChangedEventHandler(sender As Object, e As SelectedDateChangedEventArgs)

    Public Class SelectedDateChangedEventArgs
        Inherits EventArgs

        Public Sub New(oldDate As Date?, newDate As Date?)
            Me.OldDate = oldDate
            Me.NewDate = newDate
        End Sub

        Public ReadOnly Property OldDate As Date?
        Public ReadOnly Property NewDate As Date?
    End Class

End Namespace
