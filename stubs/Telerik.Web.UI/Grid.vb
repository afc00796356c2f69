' Stand-in for the commercial Telerik UI for ASP.NET AJAX controls, written from this project's callers.
' Data grid: an HTML table of the bound rows with bound, button, edit-command and template columns,
' data keys, selection, sorting and a template edit/insert form; rows are rebuilt from view state on postback.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

#Region "Columns"

    ''' <summary>A grid column; its settings are kept in view state.</summary>
    <ParseChildren(True), PersistChildren(False)>
    Public MustInherit Class GridColumn
        Implements IStateManager

        Private ReadOnly _state As New StateBag()

        Protected ReadOnly Property ViewState As StateBag
            Get
                Return _state
            End Get
        End Property

        Protected Function GetValue(Of T)(key As String, defaultValue As T) As T
            Dim v As Object = _state(key)
            Return If(v Is Nothing, defaultValue, CType(v, T))
        End Function

        Public Property HeaderText As String
            Get
                Return GetValue("HeaderText", "")
            End Get
            Set(value As String)
                _state("HeaderText") = value
            End Set
        End Property

        Public Property UniqueName As String
            Get
                Return GetValue("UniqueName", "")
            End Get
            Set(value As String)
                _state("UniqueName") = value
            End Set
        End Property

        Public Property SortExpression As String
            Get
                Return GetValue("SortExpression", "")
            End Get
            Set(value As String)
                _state("SortExpression") = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return GetValue("Visible", True)
            End Get
            Set(value As Boolean)
                _state("Visible") = value
            End Set
        End Property

        ''' <summary>The name GetColumn and the item indexer look for.</summary>
        Friend Overridable ReadOnly Property Key As String
            Get
                Return UniqueName
            End Get
        End Property

        Friend Overridable ReadOnly Property SortField As String
            Get
                Return SortExpression
            End Get
        End Property

        ''' <summary>Creates the cell's controls (same on binding and on rebuilding from view state).</summary>
        Friend Overridable Sub InitializeCell(cell As TableCell, item As GridItem)
        End Sub

        ''' <summary>Fills the cell from the data item while binding.</summary>
        Friend Overridable Sub BindCell(cell As TableCell, dataItem As Object, culture As CultureInfo)
        End Sub

        ''' <summary>Sets render-time content of the cell (command buttons).</summary>
        Friend Overridable Sub PrepareCell(cell As TableCell, grid As RadGrid, itemIndex As Integer)
        End Sub

        Private ReadOnly Property IsTrackingViewState As Boolean Implements IStateManager.IsTrackingViewState
            Get
                Return CType(_state, IStateManager).IsTrackingViewState
            End Get
        End Property

        Private Sub LoadViewState(state As Object) Implements IStateManager.LoadViewState
            CType(_state, IStateManager).LoadViewState(state)
        End Sub

        Private Function SaveViewState() As Object Implements IStateManager.SaveViewState
            Return CType(_state, IStateManager).SaveViewState()
        End Function

        Private Sub TrackViewState() Implements IStateManager.TrackViewState
            CType(_state, IStateManager).TrackViewState()
        End Sub
    End Class

    Public Class GridBoundColumn
        Inherits GridColumn

        Public Property DataField As String
            Get
                Return GetValue("DataField", "")
            End Get
            Set(value As String)
                ViewState("DataField") = value
            End Set
        End Property

        Public Property DataFormatString As String
            Get
                Return GetValue("DataFormatString", "")
            End Get
            Set(value As String)
                ViewState("DataFormatString") = value
            End Set
        End Property

        Friend Overrides ReadOnly Property Key As String
            Get
                Return If(UniqueName <> "", UniqueName, DataField)
            End Get
        End Property

        Friend Overrides ReadOnly Property SortField As String
            Get
                Return If(SortExpression <> "", SortExpression, DataField)
            End Get
        End Property

        Friend Overrides Sub BindCell(cell As TableCell, dataItem As Object, culture As CultureInfo)
            Dim value As Object = If(DataField <> "" AndAlso dataItem IsNot Nothing, DataBinder.Eval(dataItem, DataField), Nothing)
            Dim text As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then
                text = ""
            ElseIf DataFormatString <> "" Then
                text = String.Format(culture, DataFormatString, value)
            Else
                text = Convert.ToString(value, culture)
            End If
            cell.Text = If(text = "", "&nbsp;", text)
        End Sub
    End Class

    Public Class GridTemplateColumn
        Inherits GridColumn

        Private _itemTemplate As ITemplate

        <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(GridDataItem)), Browsable(False)>
        Public Property ItemTemplate As ITemplate
            Get
                Return _itemTemplate
            End Get
            Set(value As ITemplate)
                _itemTemplate = value
            End Set
        End Property

        Friend Overrides Sub InitializeCell(cell As TableCell, item As GridItem)
            If _itemTemplate IsNot Nothing Then _itemTemplate.InstantiateIn(cell)
        End Sub
    End Class

    ''' <summary>A column of submit buttons raising a command for their row.</summary>
    Public Class GridButtonColumn
        Inherits GridColumn

        Public Property CommandName As String
            Get
                Return GetValue("CommandName", "")
            End Get
            Set(value As String)
                ViewState("CommandName") = value
            End Set
        End Property

        Public Property Text As String
            Get
                Return GetValue("Text", "")
            End Get
            Set(value As String)
                ViewState("Text") = value
            End Set
        End Property

        Public Property ConfirmText As String
            Get
                Return GetValue("ConfirmText", "")
            End Get
            Set(value As String)
                ViewState("ConfirmText") = value
            End Set
        End Property

        Friend Overridable ReadOnly Property ButtonText As String
            Get
                Return Text
            End Get
        End Property

        Friend Overrides Sub PrepareCell(cell As TableCell, grid As RadGrid, itemIndex As Integer)
            cell.Text = grid.CommandButton(CommandName, itemIndex, ButtonText, ConfirmText)
        End Sub
    End Class

    Public Class GridEditCommandColumn
        Inherits GridButtonColumn

        Public Sub New()
            CommandName = "Edit"
        End Sub

        Public Property EditText As String
            Get
                Return GetValue("EditText", "Edit")
            End Get
            Set(value As String)
                ViewState("EditText") = value
            End Set
        End Property

        Friend Overrides ReadOnly Property ButtonText As String
            Get
                Return EditText
            End Get
        End Property
    End Class

    Public Class GridColumnCollection
        Inherits Collection(Of GridColumn)
    End Class

#End Region

#Region "Table view, settings, sorting"

    Public Enum GridEditFormType
        AutoGenerated
        Template
        WebUserControl
    End Enum

    Public Enum GridCommandItemDisplay
        None
        Top
        Bottom
        TopAndBottom
    End Enum

    Public Enum GridSortOrder
        None
        Ascending
        Descending
    End Enum

    <ParseChildren(True), PersistChildren(False)>
    Public Class GridEditFormSettings
        Private _formTemplate As ITemplate

        Public Property EditFormType As GridEditFormType = GridEditFormType.Template

        <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(GridEditFormItem), BindingDirection.TwoWay), Browsable(False)>
        Public Property FormTemplate As ITemplate
            Get
                Return _formTemplate
            End Get
            Set(value As ITemplate)
                _formTemplate = value
            End Set
        End Property
    End Class

    Public Class GridSortExpression
        Public Property FieldName As String = ""
        Public Property SortOrder As GridSortOrder = GridSortOrder.Ascending
    End Class

    Public Class GridSortExpressionCollection
        Inherits Collection(Of GridSortExpression)

        Public Sub AddSortExpression(expression As GridSortExpression)
            Add(expression)
        End Sub
    End Class

    ''' <summary>The grid's table: columns, keys, edit form settings and the grid state the callers reach through it.</summary>
    <ParseChildren(True), PersistChildren(False)>
    Public Class GridTableView
        Friend Owner As RadGrid

        Friend Sub New(owner As RadGrid)
            Me.Owner = owner
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Columns As New GridColumnCollection()

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property EditFormSettings As New GridEditFormSettings()

        <TypeConverter(GetType(StringArrayConverter))>
        Public Property DataKeyNames As String() = New String() {}

        ''' <summary>The data keys each row carries to the client (attributes data-&lt;name&gt;).</summary>
        <TypeConverter(GetType(StringArrayConverter))>
        Public Property ClientDataKeyNames As String() = New String() {}

        Public Property CommandItemDisplay As GridCommandItemDisplay = GridCommandItemDisplay.None

        Public Property NoMasterRecordsText As String = "No records to display."

        Public ReadOnly Property SortExpressions As New GridSortExpressionCollection()

        Public Property IsItemInserted As Boolean

        Public ReadOnly Property Items As GridDataItemCollection
            Get
                Return Owner.Items
            End Get
        End Property

        Public Function GetColumnSafe(uniqueName As String) As GridColumn
            Return Columns.FirstOrDefault(Function(c) String.Equals(c.Key, uniqueName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function GetColumn(uniqueName As String) As GridColumn
            Dim c As GridColumn = GetColumnSafe(uniqueName)
            If c Is Nothing Then Throw New ArgumentException("Column '" & uniqueName & "' not found.", NameOf(uniqueName))
            Return c
        End Function

        ''' <summary>Puts the two-way bound values (Bind) of the item's form template into newValues.</summary>
        Public Sub ExtractValuesFromItem(newValues As IDictionary, item As GridEditableItem)
            Dim bindable As IBindableTemplate = TryCast(EditFormSettings.FormTemplate, IBindableTemplate)
            If bindable Is Nothing OrElse item Is Nothing Then Return
            Dim values As IOrderedDictionary = bindable.ExtractValues(item)
            For Each k As Object In values.Keys
                newValues(k) = values(k)
            Next
        End Sub

        Public Sub Rebind()
            Owner.Rebind()
        End Sub
    End Class

#End Region

#Region "Items"

    Public Enum GridItemType
        Header
        Item
        EditFormItem
        CommandItem
    End Enum

    ''' <summary>A row of the grid (naming container of its cells' controls).</summary>
    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer, IDataItemContainer

        Friend ReadOnly Grid As RadGrid
        Private ReadOnly _itemIndex As Integer
        Private ReadOnly _itemType As GridItemType
        Friend BoundDataItem As Object

        Friend Sub New(grid As RadGrid, itemIndex As Integer, itemType As GridItemType)
            Me.Grid = grid
            _itemIndex = itemIndex
            _itemType = itemType
        End Sub

        Public ReadOnly Property ItemType As GridItemType
            Get
                Return _itemType
            End Get
        End Property

        Public ReadOnly Property ItemIndex As Integer
            Get
                Return _itemIndex
            End Get
        End Property

        Public ReadOnly Property DataSetIndex As Integer
            Get
                Return _itemIndex
            End Get
        End Property

        Public ReadOnly Property DataItem As Object Implements IDataItemContainer.DataItem
            Get
                Return BoundDataItem
            End Get
        End Property

        Private ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex
            Get
                Return _itemIndex
            End Get
        End Property

        Private ReadOnly Property DisplayIndex As Integer Implements IDataItemContainer.DisplayIndex
            Get
                Return _itemIndex
            End Get
        End Property

        Public ReadOnly Property OwnerTableView As GridTableView
            Get
                Return Grid.MasterTableView
            End Get
        End Property

        Public Overridable ReadOnly Property IsInEditMode As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable Property Selected As Boolean
            Get
                Return False
            End Get
            Set(value As Boolean)
            End Set
        End Property

        Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
            Dim ce As CommandEventArgs = TryCast(args, CommandEventArgs)
            If ce Is Nothing OrElse String.IsNullOrEmpty(ce.CommandName) Then Return False
            Grid.HandleCommand(Me, source, ce)
            Return True
        End Function
    End Class

    Public Class GridEditableItem
        Inherits GridItem

        Friend Sub New(grid As RadGrid, itemIndex As Integer, itemType As GridItemType)
            MyBase.New(grid, itemIndex, itemType)
        End Sub

        ''' <summary>The data key values of the row, as JSON: {"Name":"value",…}.</summary>
        Public ReadOnly Property KeyValues As String
            Get
                Dim names As String() = Grid.MasterTableView.DataKeyNames
                Dim sb As New System.Text.StringBuilder("{")
                For i As Integer = 0 To names.Length - 1
                    If i > 0 Then sb.Append(",")
                    Dim v As Object = GetDataKeyValue(names(i))
                    sb.Append("""").Append(HttpUtility.JavaScriptStringEncode(names(i))).Append(""":""")
                    sb.Append(HttpUtility.JavaScriptStringEncode(Convert.ToString(v, CultureInfo.InvariantCulture))).Append("""")
                Next
                Return sb.Append("}").ToString()
            End Get
        End Property

        Public Function GetDataKeyValue(keyName As String) As Object
            Return Grid.GetDataKeyValue(ItemIndex, keyName)
        End Function
    End Class

    Public Class GridDataItem
        Inherits GridEditableItem

        Friend Sub New(grid As RadGrid, itemIndex As Integer)
            MyBase.New(grid, itemIndex, GridItemType.Item)
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            For Each n As String In Grid.MasterTableView.ClientDataKeyNames
                writer.AddAttribute("data-" & n, Convert.ToString(GetDataKeyValue(n), CultureInfo.InvariantCulture))
            Next
        End Sub

        ''' <summary>The cell of the column with this unique name.</summary>
        Default Public ReadOnly Property Item(columnUniqueName As String) As TableCell
            Get
                Dim col As GridColumn = Grid.MasterTableView.GetColumn(columnUniqueName)
                Return Cells(Grid.MasterTableView.Columns.IndexOf(col))
            End Get
        End Property

        Public Overrides Property Selected As Boolean
            Get
                Return Grid.SelectedIndex = ItemIndex
            End Get
            Set(value As Boolean)
                If value Then
                    Grid.SelectedIndex = ItemIndex
                ElseIf Grid.SelectedIndex = ItemIndex Then
                    Grid.SelectedIndex = -1
                End If
            End Set
        End Property
    End Class

    ''' <summary>The edit form of a row (ItemIndex of that row) or the insert form (ItemIndex -1).</summary>
    Public Class GridEditFormItem
        Inherits GridEditableItem

        Friend Sub New(grid As RadGrid, itemIndex As Integer)
            MyBase.New(grid, itemIndex, GridItemType.EditFormItem)
        End Sub

        Public ReadOnly Property IsInsertItem As Boolean
            Get
                Return ItemIndex < 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsInEditMode As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    Public Class GridDataItemCollection
        Inherits Collection(Of GridDataItem)
    End Class

#End Region

#Region "Events"

    Public Class GridItemEventArgs
        Inherits EventArgs

        Public Sub New(item As GridItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As GridItem
    End Class

    Public Delegate Sub GridItemEventHandler(sender As Object, e As GridItemEventArgs)

    Public Class GridCommandEventArgs
        Inherits CommandEventArgs

        Public Sub New(item As GridItem, commandSource As Object, args As CommandEventArgs)
            MyBase.New(args)
            Me.Item = item
            Me.CommandSource = commandSource
        End Sub

        Public ReadOnly Property Item As GridItem
        Public ReadOnly Property CommandSource As Object
        Public Property Canceled As Boolean
    End Class

    Public Delegate Sub GridCommandEventHandler(sender As Object, e As GridCommandEventArgs)

    Public Class GridSortCommandEventArgs
        Inherits GridCommandEventArgs

        Public Sub New(item As GridItem, commandSource As Object, args As CommandEventArgs, oldOrder As GridSortOrder, newOrder As GridSortOrder)
            MyBase.New(item, commandSource, args)
            OldSortOrder = oldOrder
            NewSortOrder = newOrder
        End Sub

        Public ReadOnly Property SortExpression As String
            Get
                Return CStr(CommandArgument)
            End Get
        End Property

        Public ReadOnly Property OldSortOrder As GridSortOrder
        Public ReadOnly Property NewSortOrder As GridSortOrder
    End Class

    Public Delegate Sub GridSortCommandEventHandler(sender As Object, e As GridSortCommandEventArgs)

#End Region

    ''' <summary>
    ''' Binds DataSource/DataSourceID on DataBind, or asks NeedDataSource first on Rebind, on the first
    ''' request and after commands that change its rows; rebuilds its rows from view state otherwise.
    ''' </summary>
    <ParseChildren(True), PersistChildren(False)>
    Public Class RadGrid
        Inherits DataBoundControl
        Implements INamingContainer, IPostBackDataHandler, IPostBackEventHandler

        Public Event NeedDataSource As EventHandler
        Public Event ItemDataBound As GridItemEventHandler
        Public Event ItemCommand As GridCommandEventHandler
        Public Event EditCommand As GridCommandEventHandler
        Public Event UpdateCommand As GridCommandEventHandler
        Public Event InsertCommand As GridCommandEventHandler
        Public Event DeleteCommand As GridCommandEventHandler
        Public Event SortCommand As GridSortCommandEventHandler
        Public Event SelectedIndexChanged As EventHandler

        Private ReadOnly _tableView As GridTableView
        Private ReadOnly _items As New GridDataItemCollection()
        Private ReadOnly _editIndexes As New List(Of Integer)
        Private _header As GridItem
        Private _formItems As New List(Of GridEditFormItem)
        Private _commandItem As GridItem
        Private _bound As Boolean
        Private _rebindPending As Boolean

        Public Sub New()
            _tableView = New GridTableView(Me)
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property MasterTableView As GridTableView
            Get
                Return _tableView
            End Get
        End Property

        Public ReadOnly Property Columns As GridColumnCollection
            Get
                Return _tableView.Columns
            End Get
        End Property

        Public ReadOnly Property Items As GridDataItemCollection
            Get
                EnsureChildControls()
                Return _items
            End Get
        End Property

        Public ReadOnly Property EditIndexes As List(Of Integer)
            Get
                Return _editIndexes
            End Get
        End Property

        ''' <summary>
        ''' AutoGenerateColumns is stored but never read, so only the declared columns appear; in
        ''' Telerik, true adds a column for each field of the data.
        ''' </summary>
        Public Property AutoGenerateColumns As Boolean

        Public Property AllowSorting As Boolean
            Get
                Return If(CType(ViewState("AllowSorting"), Boolean?), False)
            End Get
            Set(value As Boolean)
                ViewState("AllowSorting") = value
            End Set
        End Property

        Public Property Culture As CultureInfo
            Get
                Dim name As String = CStr(ViewState("Culture"))
                Return If(name Is Nothing, CultureInfo.CurrentCulture, CultureInfo.GetCultureInfo(name))
            End Get
            Set(value As CultureInfo)
                ViewState("Culture") = If(value Is Nothing, Nothing, value.Name)
            End Set
        End Property

        Friend Property SelectedIndex As Integer
            Get
                Return If(CType(ViewState("SelectedIndex"), Integer?), -1)
            End Get
            Set(value As Integer)
                ViewState("SelectedIndex") = value
            End Set
        End Property

        ''' <summary>The (first) data key value of the selected row, else Nothing.</summary>
        Public ReadOnly Property SelectedValue As Object
            Get
                If SelectedIndex < 0 OrElse _tableView.DataKeyNames.Length = 0 Then Return Nothing
                Return GetDataKeyValue(SelectedIndex, _tableView.DataKeyNames(0))
            End Get
        End Property

        Friend Function GetDataKeyValue(itemIndex As Integer, keyName As String) As Object
            Dim keys As Object() = TryCast(ViewState("DataKeys"), Object())
            Dim k As Integer = Array.FindIndex(_tableView.DataKeyNames, Function(n) String.Equals(n, keyName, StringComparison.OrdinalIgnoreCase))
            If keys Is Nothing OrElse k < 0 OrElse itemIndex < 0 OrElse itemIndex >= keys.Length Then Return Nothing
            Return CType(keys(itemIndex), Object())(k)
        End Function

        ''' <summary>Asks NeedDataSource for data (unless a DataSourceID is set) and binds.</summary>
        Public Sub Rebind()
            _rebindPending = False
            If String.IsNullOrEmpty(DataSourceID) Then RaiseEvent NeedDataSource(Me, EventArgs.Empty)
            DataBind()
        End Sub

#Region "State"

        Protected Overrides Sub TrackViewState()
            MyBase.TrackViewState()
            For Each c As IStateManager In _tableView.Columns
                c.TrackViewState()
            Next
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ViewState("EditIndexes") = _editIndexes.ToArray()
            ViewState("Inserted") = _tableView.IsItemInserted
            ViewState("NoRecords") = _tableView.NoMasterRecordsText
            ViewState("Sort") = _tableView.SortExpressions.Select(Function(s) New Object() {s.FieldName, CInt(s.SortOrder)}).ToArray()
            Dim columns As Object() = _tableView.Columns.Select(Function(c) CType(c, IStateManager).SaveViewState()).ToArray()
            Return New Pair(MyBase.SaveViewState(), columns)
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            Dim p As Pair = TryCast(savedState, Pair)
            If p Is Nothing Then
                MyBase.LoadViewState(savedState)
                Return
            End If
            MyBase.LoadViewState(p.First)
            Dim columns As Object() = TryCast(p.Second, Object())
            If columns IsNot Nothing Then
                For i As Integer = 0 To Math.Min(columns.Length, _tableView.Columns.Count) - 1
                    If columns(i) IsNot Nothing Then CType(_tableView.Columns(i), IStateManager).LoadViewState(columns(i))
                Next
            End If
            _editIndexes.Clear()
            If ViewState("EditIndexes") IsNot Nothing Then _editIndexes.AddRange(CType(ViewState("EditIndexes"), Integer()))
            _tableView.IsItemInserted = CBool(If(ViewState("Inserted"), False))
            If ViewState("NoRecords") IsNot Nothing Then _tableView.NoMasterRecordsText = CStr(ViewState("NoRecords"))
            If ViewState("Sort") IsNot Nothing Then
                _tableView.SortExpressions.Clear()
                For Each o As Object() In CType(ViewState("Sort"), Object())
                    _tableView.SortExpressions.Add(New GridSortExpression() With {.FieldName = CStr(o(0)), .SortOrder = CType(o(1), GridSortOrder)})
                Next
            End If
        End Sub

#End Region

#Region "Building rows"

        ''' <summary>Rebuilds the rows of the last binding from view state (no data).</summary>
        Protected Overrides Sub CreateChildControls()
            Dim count As Object = ViewState("ItemCount")
            If count Is Nothing Then
                Controls.Clear()
                Return
            End If
            CreateRows(Enumerable.Repeat(Of Object)(Nothing, CInt(count)), False)
        End Sub

        Protected Overrides Sub PerformDataBinding(data As IEnumerable)
            MyBase.PerformDataBinding(data)
            Dim rows As IEnumerable = If(data, New Object() {})
            If _tableView.SortExpressions.Count > 0 Then rows = SortRows(rows)
            CreateRows(rows, True)
            ChildControlsCreated = True
            _bound = True
        End Sub

        Private Function SortRows(rows As IEnumerable) As IEnumerable
            Dim list As List(Of Object) = rows.Cast(Of Object)().ToList()
            Dim sorts As List(Of GridSortExpression) = _tableView.SortExpressions.Where(Function(s) s.SortOrder <> GridSortOrder.None AndAlso s.FieldName <> "").ToList()
            If sorts.Count = 0 Then Return list
            list.Sort(Function(a, b)
                          For Each s As GridSortExpression In sorts
                              Dim r As Integer = CompareValues(SortValue(a, s.FieldName), SortValue(b, s.FieldName))
                              If r <> 0 Then Return If(s.SortOrder = GridSortOrder.Descending, -r, r)
                          Next
                          Return 0
                      End Function)
            Return list
        End Function

        Private Shared Function SortValue(row As Object, field As String) As Object
            Try
                Dim v As Object = DataBinder.Eval(row, field)
                Return If(TypeOf v Is DBNull, Nothing, v)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Private Shared Function CompareValues(a As Object, b As Object) As Integer
            Try
                Return Comparer.Default.Compare(a, b)
            Catch ex As ArgumentException
                Return String.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCulture)
            End Try
        End Function

        Private Sub CreateRows(rows As IEnumerable, binding As Boolean)
            Controls.Clear()
            ChildControlsCreated = True
            If binding Then ClearChildViewState()
            _items.Clear()
            _formItems.Clear()
            Dim columns As GridColumnCollection = _tableView.Columns
            Dim keys As New List(Of Object)

            _header = New GridItem(Me, -1, GridItemType.Header) With {.ID = "h"}
            Controls.Add(_header)
            For Each col As GridColumn In columns
                Dim cell As New TableHeaderCell()
                _header.Cells.Add(cell)
            Next

            _commandItem = New GridItem(Me, -1, GridItemType.CommandItem) With {.ID = "c"}
            Controls.Add(_commandItem)
            _commandItem.Cells.Add(New TableCell())

            If _tableView.IsItemInserted Then AddFormItem(-1, Nothing, binding)

            Dim index As Integer = 0
            For Each row As Object In rows
                Dim item As New GridDataItem(Me, index) With {.ID = "r" & index}
                Controls.Add(item)
                For Each col As GridColumn In columns
                    Dim cell As New TableCell()
                    item.Cells.Add(cell)
                    col.InitializeCell(cell, item)
                Next
                If binding Then
                    item.BoundDataItem = row
                    Dim culture As CultureInfo = Me.Culture
                    For i As Integer = 0 To columns.Count - 1
                        columns(i).BindCell(item.Cells(i), row, culture)
                    Next
                    keys.Add(_tableView.DataKeyNames.Select(Function(n) KeyValue(row, n)).ToArray())
                    item.DataBind()
                End If
                _items.Add(item)
                If binding Then RaiseEvent ItemDataBound(Me, New GridItemEventArgs(item))
                If _editIndexes.Contains(index) Then AddFormItem(index, row, binding)
                index += 1
            Next
            If binding Then
                ViewState("ItemCount") = index
                ViewState("DataKeys") = keys.ToArray()
                If SelectedIndex >= index Then SelectedIndex = -1
            End If
        End Sub

        Private Shared Function KeyValue(row As Object, name As String) As Object
            Dim v As Object = DataBinder.Eval(row, name)
            Return If(TypeOf v Is DBNull, Nothing, v)
        End Function

        Private Sub AddFormItem(index As Integer, row As Object, binding As Boolean)
            Dim form As New GridEditFormItem(Me, index) With {.ID = If(index < 0, "ins", "e" & index)}
            Controls.Add(form)
            Dim cell As New TableCell()
            form.Cells.Add(cell)
            If _tableView.EditFormSettings.FormTemplate IsNot Nothing Then _tableView.EditFormSettings.FormTemplate.InstantiateIn(cell)
            _formItems.Add(form)
            If binding Then
                form.BoundDataItem = row
                form.DataBind()
                RaiseEvent ItemDataBound(Me, New GridItemEventArgs(form))
            End If
        End Sub

#End Region

#Region "Commands"

        ' The grid's own buttons post "<command>$<item index or column index>" under the grid's name, so
        ' their commands reach the rows present after the page's Load (also when it rebound the grid).
        Private _postedCommand As String

        Friend Function CommandButton(commandName As String, index As Integer, text As String, confirmText As String) As String
            Dim sb As New System.Text.StringBuilder("<button type=""submit""")
            sb.Append(" name=""").Append(HttpUtility.HtmlAttributeEncode(UniqueID)).Append("""")
            sb.Append(" value=""").Append(HttpUtility.HtmlAttributeEncode(commandName & "$" & index.ToString(CultureInfo.InvariantCulture))).Append("""")
            If Not IsEnabled Then sb.Append(" disabled=""disabled""")
            If confirmText <> "" Then sb.Append(" onclick=""").Append(HttpUtility.HtmlAttributeEncode("return confirm('" & HttpUtility.JavaScriptStringEncode(confirmText) & "');")).Append("""")
            Return sb.Append(">").Append(HttpUtility.HtmlEncode(text)).Append("</button>").ToString()
        End Function

        Private Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As String = postCollection(UniqueID)
            If Not String.IsNullOrEmpty(posted) AndAlso posted.Contains("$") AndAlso Page IsNot Nothing Then
                _postedCommand = posted
                Page.RegisterRequiresRaiseEvent(Me)
            End If
            Return False
        End Function

        Private Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        Private Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            If _postedCommand Is Nothing Then Return
            Dim cut As Integer = _postedCommand.LastIndexOf("$"c)
            Dim name As String = _postedCommand.Substring(0, cut)
            Dim index As Integer
            If Not Integer.TryParse(_postedCommand.Substring(cut + 1), NumberStyles.Integer, CultureInfo.InvariantCulture, index) Then Return
            EnsureChildControls()
            If String.Equals(name, "Sort", StringComparison.OrdinalIgnoreCase) Then
                If index < 0 OrElse index >= _tableView.Columns.Count Then Return
                HandleCommand(_header, Me, New CommandEventArgs(name, _tableView.Columns(index).SortField))
            ElseIf index < 0 Then
                HandleCommand(_commandItem, Me, New CommandEventArgs(name, ""))
            Else
                Dim item As GridDataItem = _items.FirstOrDefault(Function(i) i.ItemIndex = index)
                If item IsNot Nothing Then HandleCommand(item, Me, New CommandEventArgs(name, ""))
            End If
        End Sub

        Friend Sub HandleCommand(item As GridItem, source As Object, args As CommandEventArgs)
            Dim name As String = args.CommandName
            If String.Equals(name, "Update", StringComparison.OrdinalIgnoreCase) AndAlso TypeOf item Is GridEditFormItem AndAlso CType(item, GridEditFormItem).IsInsertItem Then name = "PerformInsert"
            Dim e As GridCommandEventArgs
            Dim sortOrder As GridSortOrder
            If String.Equals(name, "Sort", StringComparison.OrdinalIgnoreCase) Then
                Dim field As String = CStr(args.CommandArgument)
                Dim current As GridSortExpression = _tableView.SortExpressions.FirstOrDefault(Function(s) s.FieldName = field)
                Dim oldOrder As GridSortOrder = If(current Is Nothing, GridSortOrder.None, current.SortOrder)
                sortOrder = CType((CInt(oldOrder) + 1) Mod 3, GridSortOrder)
                e = New GridSortCommandEventArgs(item, source, args, oldOrder, sortOrder)
            Else
                e = New GridCommandEventArgs(item, source, args)
            End If
            RaiseEvent ItemCommand(Me, e)
            If e.Canceled Then Return

            Select Case name.ToLowerInvariant()
                Case "edit"
                    _editIndexes.Clear()
                    _editIndexes.Add(item.ItemIndex)
                    _tableView.IsItemInserted = False
                    _rebindPending = True
                    RaiseEvent EditCommand(Me, e)
                Case "cancel"
                    _editIndexes.Clear()
                    _tableView.IsItemInserted = False
                    _rebindPending = True
                Case "initinsert"
                    _editIndexes.Clear()
                    _tableView.IsItemInserted = True
                    _rebindPending = True
                Case "update"
                    RaiseEvent UpdateCommand(Me, e)
                    If Not e.Canceled Then _editIndexes.Clear()
                    _rebindPending = True
                Case "performinsert"
                    RaiseEvent InsertCommand(Me, e)
                    If Not e.Canceled Then _tableView.IsItemInserted = False
                    _rebindPending = True
                Case "delete"
                    _rebindPending = True
                    RaiseEvent DeleteCommand(Me, e)
                Case "select"
                    SelectedIndex = item.ItemIndex
                    RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
                Case "sort"
                    _tableView.SortExpressions.Clear()
                    If sortOrder <> GridSortOrder.None Then _tableView.SortExpressions.Add(New GridSortExpression() With {.FieldName = CStr(args.CommandArgument), .SortOrder = sortOrder})
                    _rebindPending = True
                    RaiseEvent SortCommand(Me, CType(e, GridSortCommandEventArgs))
            End Select
        End Sub

#End Region

#Region "Rendering"

        Protected Overrides Sub OnPreRender(e As EventArgs)
            If _rebindPending OrElse (Not Page.IsPostBack AndAlso Not _bound) Then Rebind()
            MyBase.OnPreRender(e)
        End Sub

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Table
            End Get
        End Property

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            EnsureChildControls()
            Dim columns As GridColumnCollection = _tableView.Columns
            Dim visibleCount As Integer = Math.Max(1, columns.Where(Function(c) c.Visible).Count())
            Dim display As GridCommandItemDisplay = _tableView.CommandItemDisplay

            If _commandItem IsNot Nothing AndAlso (display = GridCommandItemDisplay.Top OrElse display = GridCommandItemDisplay.TopAndBottom) Then RenderCommandItem(writer, visibleCount)
            If _header IsNot Nothing Then
                For i As Integer = 0 To columns.Count - 1
                    Dim cell As TableCell = _header.Cells(i)
                    cell.Visible = columns(i).Visible
                    Dim sortable As Boolean = AllowSorting AndAlso columns(i).SortField <> "" AndAlso TypeOf columns(i) IsNot GridButtonColumn
                    cell.Text = If(sortable, CommandButton("Sort", i, columns(i).HeaderText, ""), HttpUtility.HtmlEncode(columns(i).HeaderText))
                Next
                _header.RenderControl(writer)
            End If

            Dim selected As Integer = SelectedIndex
            For Each c As Control In Controls
                Dim item As GridItem = TryCast(c, GridItem)
                If item Is Nothing OrElse item Is _header OrElse item Is _commandItem Then Continue For
                If TypeOf item Is GridEditFormItem Then
                    item.Cells(0).ColumnSpan = visibleCount
                ElseIf item.Cells.Count = columns.Count Then
                    For i As Integer = 0 To columns.Count - 1
                        item.Cells(i).Visible = columns(i).Visible
                        columns(i).PrepareCell(item.Cells(i), Me, item.ItemIndex)
                    Next
                End If
                If item.ItemIndex = selected AndAlso TypeOf item Is GridDataItem Then item.CssClass = (item.CssClass & " selected").Trim()
                item.RenderControl(writer)
            Next

            If _items.Count = 0 AndAlso Not _tableView.IsItemInserted Then
                writer.RenderBeginTag(HtmlTextWriterTag.Tr)
                writer.AddAttribute(HtmlTextWriterAttribute.Colspan, visibleCount.ToString(CultureInfo.InvariantCulture))
                writer.RenderBeginTag(HtmlTextWriterTag.Td)
                writer.Write(_tableView.NoMasterRecordsText)
                writer.RenderEndTag()
                writer.RenderEndTag()
            End If
            If _commandItem IsNot Nothing AndAlso (display = GridCommandItemDisplay.Bottom OrElse display = GridCommandItemDisplay.TopAndBottom) Then RenderCommandItem(writer, visibleCount)
        End Sub

        Private Sub RenderCommandItem(writer As HtmlTextWriter, span As Integer)
            _commandItem.Cells(0).ColumnSpan = span
            ' The command item holds only a fixed Add new record button, whereas Telerik's default
            ' command item also shows a refresh button.
            _commandItem.Cells(0).Text = CommandButton("InitInsert", -1, "Add new record", "")
            _commandItem.RenderControl(writer)
        End Sub

#End Region

    End Class

End Namespace
