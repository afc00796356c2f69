Option Strict On
Option Explicit On


Namespace Resources.RadGrid
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Web.Application.StronglyTypedResourceProxyBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class Main
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources.RadGrid.Main", Global.System.Reflection.Assembly.Load("App_GlobalResources"))
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Add new Record.
        '''</summary>
        Friend Shared ReadOnly Property AddNewRecordImageUrl() As String
            Get
                Return ResourceManager.GetString("AddNewRecordImageUrl", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Add new record.
        '''</summary>
        Friend Shared ReadOnly Property AddNewRecordText() As String
            Get
                Return ResourceManager.GetString("AddNewRecordText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to AVG:.
        '''</summary>
        Friend Shared ReadOnly Property AggregateFunctionAvg() As String
            Get
                Return ResourceManager.GetString("AggregateFunctionAvg", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Count:.
        '''</summary>
        Friend Shared ReadOnly Property AggregateFunctionCount() As String
            Get
                Return ResourceManager.GetString("AggregateFunctionCount", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Count (distinct):.
        '''</summary>
        Friend Shared ReadOnly Property AggregateFunctionCountDistinct() As String
            Get
                Return ResourceManager.GetString("AggregateFunctionCountDistinct", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Custom:.
        '''</summary>
        Friend Shared ReadOnly Property AggregateFunctionCustom() As String
            Get
                Return ResourceManager.GetString("AggregateFunctionCustom", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to First:.
        '''</summary>
        Friend Shared ReadOnly Property AggregateFunctionFirst() As String
            Get
                Return ResourceManager.GetString("AggregateFunctionFirst", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Last:.
        '''</summary>
        Friend Shared ReadOnly Property AggregateFunctionLast() As String
            Get
                Return ResourceManager.GetString("AggregateFunctionLast", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Max:.
        '''</summary>
        Friend Shared ReadOnly Property AggregateFunctionMax() As String
            Get
                Return ResourceManager.GetString("AggregateFunctionMax", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Min:.
        '''</summary>
        Friend Shared ReadOnly Property AggregateFunctionMin() As String
            Get
                Return ResourceManager.GetString("AggregateFunctionMin", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sum:.
        '''</summary>
        Friend Shared ReadOnly Property AggregateFunctionSum() As String
            Get
                Return ResourceManager.GetString("AggregateFunctionSum", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (BETWEEN).
        '''</summary>
        Friend Shared ReadOnly Property BetweenText() As String
            Get
                Return ResourceManager.GetString("BetweenText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel changes.
        '''</summary>
        Friend Shared ReadOnly Property CancelChangesText() As String
            Get
                Return ResourceManager.GetString("CancelChangesText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel.
        '''</summary>
        Friend Shared ReadOnly Property CancelText() As String
            Get
                Return ResourceManager.GetString("CancelText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Details Table.
        '''</summary>
        Friend Shared ReadOnly Property Caption() As String
            Get
                Return ResourceManager.GetString("Caption", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Apply page size.
        '''</summary>
        Friend Shared ReadOnly Property ChangePageSizeButtonToolTip() As String
            Get
                Return ResourceManager.GetString("ChangePageSizeButtonToolTip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Pager change table.
        '''</summary>
        Friend Shared ReadOnly Property ChangePageSizeComboBoxTableSummary() As String
            Get
                Return ResourceManager.GetString("ChangePageSizeComboBoxTableSummary", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Change page size.
        '''</summary>
        Friend Shared ReadOnly Property ChangePageSizeComboBoxToolTip() As String
            Get
                Return ResourceManager.GetString("ChangePageSizeComboBoxToolTip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Page size:.
        '''</summary>
        Friend Shared ReadOnly Property ChangePageSizeLabelText() As String
            Get
                Return ResourceManager.GetString("ChangePageSizeLabelText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Change.
        '''</summary>
        Friend Shared ReadOnly Property ChangePageSizeLinkButtonText() As String
            Get
                Return ResourceManager.GetString("ChangePageSizeLinkButtonText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Type size and press ENTER.
        '''</summary>
        Friend Shared ReadOnly Property ChangePageSizeTextBoxToolTip() As String
            Get
                Return ResourceManager.GetString("ChangePageSizeTextBoxToolTip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Close.
        '''</summary>
        Friend Shared ReadOnly Property CloseText() As String
            Get
                Return ResourceManager.GetString("CloseText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Collapse.
        '''</summary>
        Friend Shared ReadOnly Property CollapseTooltip() As String
            Get
                Return ResourceManager.GetString("CollapseTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Width: {0}px.
        '''</summary>
        Friend Shared ReadOnly Property ColumnResizeTooltipFormatString() As String
            Get
                Return ResourceManager.GetString("ColumnResizeTooltipFormatString", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (CONTAINS).
        '''</summary>
        Friend Shared ReadOnly Property ContainsText() As String
            Get
                Return ResourceManager.GetString("ContainsText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Custom.
        '''</summary>
        Friend Shared ReadOnly Property CustomText() As String
            Get
                Return ResourceManager.GetString("CustomText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Delete.
        '''</summary>
        Friend Shared ReadOnly Property DeleteText() As String
            Get
                Return ResourceManager.GetString("DeleteText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (DOES NOT CONTAIN).
        '''</summary>
        Friend Shared ReadOnly Property DoesNotContainText() As String
            Get
                Return ResourceManager.GetString("DoesNotContainText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Drag a column header here to group grid&apos;s data by this column.
        '''</summary>
        Friend Shared ReadOnly Property DragToGroupOrReorder() As String
            Get
                Return ResourceManager.GetString("DragToGroupOrReorder", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Drag to resize.
        '''</summary>
        Friend Shared ReadOnly Property DragToResize() As String
            Get
                Return ResourceManager.GetString("DragToResize", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Drop here to reorder.
        '''</summary>
        Friend Shared ReadOnly Property DropHereToReorder() As String
            Get
                Return ResourceManager.GetString("DropHereToReorder", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Edit.
        '''</summary>
        Friend Shared ReadOnly Property EditText() As String
            Get
                Return ResourceManager.GetString("EditText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (ENDS WITH).
        '''</summary>
        Friend Shared ReadOnly Property EndsWithText() As String
            Get
                Return ResourceManager.GetString("EndsWithText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (EQUALS).
        '''</summary>
        Friend Shared ReadOnly Property EqualToText() As String
            Get
                Return ResourceManager.GetString("EqualToText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Expand.
        '''</summary>
        Friend Shared ReadOnly Property ExpandTooltip() As String
            Get
                Return ResourceManager.GetString("ExpandTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export to csv.
        '''</summary>
        Friend Shared ReadOnly Property ExportToCsvImageUrl() As String
            Get
                Return ResourceManager.GetString("ExportToCsvImageUrl", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to CSV.
        '''</summary>
        Friend Shared ReadOnly Property ExportToCsvText() As String
            Get
                Return ResourceManager.GetString("ExportToCsvText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export to Excel.
        '''</summary>
        Friend Shared ReadOnly Property ExportToExcelImageUrl() As String
            Get
                Return ResourceManager.GetString("ExportToExcelImageUrl", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Excel.
        '''</summary>
        Friend Shared ReadOnly Property ExportToExcelText() As String
            Get
                Return ResourceManager.GetString("ExportToExcelText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export to PDF.
        '''</summary>
        Friend Shared ReadOnly Property ExportToPdfImageUrl() As String
            Get
                Return ResourceManager.GetString("ExportToPdfImageUrl", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to PDF.
        '''</summary>
        Friend Shared ReadOnly Property ExportToPdfText() As String
            Get
                Return ResourceManager.GetString("ExportToPdfText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export to Word.
        '''</summary>
        Friend Shared ReadOnly Property ExportToWordImageUrl() As String
            Get
                Return ResourceManager.GetString("ExportToWordImageUrl", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Word.
        '''</summary>
        Friend Shared ReadOnly Property ExportToWordText() As String
            Get
                Return ResourceManager.GetString("ExportToWordText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Filter expression.
        '''</summary>
        Friend Shared ReadOnly Property FilterExpression() As String
            Get
                Return ResourceManager.GetString("FilterExpression", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Click here to apply filter expression.
        '''</summary>
        Friend Shared ReadOnly Property FilterImageToolTip() As String
            Get
                Return ResourceManager.GetString("FilterImageToolTip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to First page.
        '''</summary>
        Friend Shared ReadOnly Property FirstPageText() As String
            Get
                Return ResourceManager.GetString("FirstPageText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Go to the first page.
        '''</summary>
        Friend Shared ReadOnly Property FirstPageToolTip() As String
            Get
                Return ResourceManager.GetString("FirstPageToolTip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Go to page:.
        '''</summary>
        Friend Shared ReadOnly Property GoToPageLabelText() As String
            Get
                Return ResourceManager.GetString("GoToPageLabelText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Go.
        '''</summary>
        Friend Shared ReadOnly Property GoToPageLinkButtonText() As String
            Get
                Return ResourceManager.GetString("GoToPageLinkButtonText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Type page number and press ENTER.
        '''</summary>
        Friend Shared ReadOnly Property GoToPageTextBoxToolTip() As String
            Get
                Return ResourceManager.GetString("GoToPageTextBoxToolTip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (EQUAL OR GREATER THAN).
        '''</summary>
        Friend Shared ReadOnly Property GreaterThanOrEqualToText() As String
            Get
                Return ResourceManager.GetString("GreaterThanOrEqualToText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (GREATER THAN).
        '''</summary>
        Friend Shared ReadOnly Property GreaterThanText() As String
            Get
                Return ResourceManager.GetString("GreaterThanText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to , .
        '''</summary>
        Friend Shared ReadOnly Property GroupByFieldsSeparator() As String
            Get
                Return ResourceManager.GetString("GroupByFieldsSeparator", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Group by {0} continued....
        '''</summary>
        Friend Shared ReadOnly Property GroupContinuedFormatString() As String
            Get
                Return ResourceManager.GetString("GroupContinuedFormatString", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Group by: {0} (continues...).
        '''</summary>
        Friend Shared ReadOnly Property GroupContinuesFormatString() As String
            Get
                Return ResourceManager.GetString("GroupContinuesFormatString", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Drag here a column header to group by that column.
        '''</summary>
        Friend Shared ReadOnly Property GroupPanelText() As String
            Get
                Return ResourceManager.GetString("GroupPanelText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to {0}.
        '''</summary>
        Friend Shared ReadOnly Property GroupSplitDisplayFormat() As String
            Get
                Return ResourceManager.GetString("GroupSplitDisplayFormat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to {0} ({1}).
        '''</summary>
        Friend Shared ReadOnly Property GroupSplitFormat() As String
            Get
                Return ResourceManager.GetString("GroupSplitFormat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Aggregates.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuAggregates() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuAggregates", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to AND.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuAndLabel() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuAndLabel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Average.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuAvgAggregateText() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuAvgAggregateText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Best fit.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuBestFitText() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuBestFitText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Clear.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuClearButton() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuClearButton", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Columns.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuColumns() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuColumns", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Count.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuCountAggregateText() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuCountAggregateText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Count Distinct.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuCountDistinctAggregateText() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuCountDistinctAggregateText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Custom.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuCustomAggregateText() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuCustomAggregateText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Filter.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuFilterButton() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuFilterButton", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Filter.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuFilterItemText() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuFilterItemText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to First.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuFirstAggregateText() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuFirstAggregateText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Freeze column.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuFreeze() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuFreeze", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Group By This Column.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuGroupBy() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuGroupBy", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Last.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuLastAggregateText() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuLastAggregateText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Max.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuMaxAggregateText() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuMaxAggregateText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Min.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuMinAggregateText() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuMinAggregateText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to None.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuNoneAggregateText() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuNoneAggregateText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Rows.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuRowsLabel() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuRowsLabel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sort ascending.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuSortAsc() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuSortAsc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Clear Sorting.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuSortClear() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuSortClear", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sort descending.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuSortDesc() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuSortDesc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sum.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuSumAggregateText() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuSumAggregateText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Un-freeze column.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuUnfreeze() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuUnfreeze", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Ungroup By This Column.
        '''</summary>
        Friend Shared ReadOnly Property HeaderContextMenuUnGroupBy() As String
            Get
                Return ResourceManager.GetString("HeaderContextMenuUnGroupBy", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Collapse sub-tables in this column.
        '''</summary>
        Friend Shared ReadOnly Property HierarchyCollapseTooltip() As String
            Get
                Return ResourceManager.GetString("HierarchyCollapseTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Expand sub-tables in this column.
        '''</summary>
        Friend Shared ReadOnly Property HierarchyExpandTooltip() As String
            Get
                Return ResourceManager.GetString("HierarchyExpandTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Close.
        '''</summary>
        Friend Shared ReadOnly Property HierarchySelfCollapseTooltip() As String
            Get
                Return ResourceManager.GetString("HierarchySelfCollapseTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open.
        '''</summary>
        Friend Shared ReadOnly Property HierarchySelfExpandTooltip() As String
            Get
                Return ResourceManager.GetString("HierarchySelfExpandTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insert.
        '''</summary>
        Friend Shared ReadOnly Property InsertText() As String
            Get
                Return ResourceManager.GetString("InsertText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (IS EMPTY).
        '''</summary>
        Friend Shared ReadOnly Property IsEmptyText() As String
            Get
                Return ResourceManager.GetString("IsEmptyText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (IS NULL).
        '''</summary>
        Friend Shared ReadOnly Property IsNullText() As String
            Get
                Return ResourceManager.GetString("IsNullText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Last page.
        '''</summary>
        Friend Shared ReadOnly Property LastPageText() As String
            Get
                Return ResourceManager.GetString("LastPageText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Go to the last page.
        '''</summary>
        Friend Shared ReadOnly Property LastPageToolTip() As String
            Get
                Return ResourceManager.GetString("LastPageToolTip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (LESS OR EQUAL THAN).
        '''</summary>
        Friend Shared ReadOnly Property LessThanOrEqualToText() As String
            Get
                Return ResourceManager.GetString("LessThanOrEqualToText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (LESS THAN).
        '''</summary>
        Friend Shared ReadOnly Property LessThanText() As String
            Get
                Return ResourceManager.GetString("LessThanText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Loading...
        '''</summary>
        Friend Shared ReadOnly Property LoadingText() As String
            Get
                Return ResourceManager.GetString("LoadingText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Manage Columns.
        '''</summary>
        Friend Shared ReadOnly Property MobileColumnsViewDescription() As String
            Get
                Return ResourceManager.GetString("MobileColumnsViewDescription", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Columns.
        '''</summary>
        Friend Shared ReadOnly Property MobileColumnsViewTitle() As String
            Get
                Return ResourceManager.GetString("MobileColumnsViewTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Edit.
        '''</summary>
        Friend Shared ReadOnly Property MobileEditViewTitle() As String
            Get
                Return ResourceManager.GetString("MobileEditViewTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to View Options.
        '''</summary>
        Friend Shared ReadOnly Property MobileFilterViewOptionsText() As String
            Get
                Return ResourceManager.GetString("MobileFilterViewOptionsText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Filter by {0}.
        '''</summary>
        Friend Shared ReadOnly Property MobileFilterViewTitleFormat() As String
            Get
                Return ResourceManager.GetString("MobileFilterViewTitleFormat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Value.
        '''</summary>
        Friend Shared ReadOnly Property MobileFilterViewValueText() As String
            Get
                Return ResourceManager.GetString("MobileFilterViewValueText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insert.
        '''</summary>
        Friend Shared ReadOnly Property MobileInsertViewTitle() As String
            Get
                Return ResourceManager.GetString("MobileInsertViewTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt; Back.
        '''</summary>
        Friend Shared ReadOnly Property MobileViewBackButtonText() As String
            Get
                Return ResourceManager.GetString("MobileViewBackButtonText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel.
        '''</summary>
        Friend Shared ReadOnly Property MobileViewCancelButtonText() As String
            Get
                Return ResourceManager.GetString("MobileViewCancelButtonText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Done.
        '''</summary>
        Friend Shared ReadOnly Property MobileViewDoneButtonText() As String
            Get
                Return ResourceManager.GetString("MobileViewDoneButtonText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Groups.
        '''</summary>
        Friend Shared ReadOnly Property MobileViewGroupsText() As String
            Get
                Return ResourceManager.GetString("MobileViewGroupsText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Next frozen column.
        '''</summary>
        Friend Shared ReadOnly Property NextFrozenColumnText() As String
            Get
                Return ResourceManager.GetString("NextFrozenColumnText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Click for more pages.
        '''</summary>
        Friend Shared ReadOnly Property NextPagesToolTip() As String
            Get
                Return ResourceManager.GetString("NextPagesToolTip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Next.
        '''</summary>
        Friend Shared ReadOnly Property NextPageText() As String
            Get
                Return ResourceManager.GetString("NextPageText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Go to the next page.
        '''</summary>
        Friend Shared ReadOnly Property NextPageToolTip() As String
            Get
                Return ResourceManager.GetString("NextPageToolTip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (No records to display).
        '''</summary>
        Friend Shared ReadOnly Property NoDetailRecordsText() As String
            Get
                Return ResourceManager.GetString("NoDetailRecordsText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No filter applied.
        '''</summary>
        Friend Shared ReadOnly Property NoFilterText() As String
            Get
                Return ResourceManager.GetString("NoFilterText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (No records to display).
        '''</summary>
        Friend Shared ReadOnly Property NoMasterRecordsText() As String
            Get
                Return ResourceManager.GetString("NoMasterRecordsText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (NOT BETWEEN).
        '''</summary>
        Friend Shared ReadOnly Property NotBetweenText() As String
            Get
                Return ResourceManager.GetString("NotBetweenText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (DOES NOT EQUAL).
        '''</summary>
        Friend Shared ReadOnly Property NotEqualToText() As String
            Get
                Return ResourceManager.GetString("NotEqualToText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (IS NOT EMPTY).
        '''</summary>
        Friend Shared ReadOnly Property NotIsEmptyText() As String
            Get
                Return ResourceManager.GetString("NotIsEmptyText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (IS NOT NULL).
        '''</summary>
        Friend Shared ReadOnly Property NotIsNullText() As String
            Get
                Return ResourceManager.GetString("NotIsNullText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to of.
        '''</summary>
        Friend Shared ReadOnly Property PageOfLabelText() As String
            Get
                Return ResourceManager.GetString("PageOfLabelText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Page &lt;strong&gt;{0}&lt;/strong&gt; of &lt;strong&gt;{1}&lt;/strong&gt;.
        '''</summary>
        Friend Shared ReadOnly Property PagerTextFormat() As String
            Get
                Return ResourceManager.GetString("PagerTextFormat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Page {0} of {1}.
        '''</summary>
        Friend Shared ReadOnly Property PagerTooltipFormatString() As String
            Get
                Return ResourceManager.GetString("PagerTooltipFormatString", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Page size:.
        '''</summary>
        Friend Shared ReadOnly Property PageSizeLabelText() As String
            Get
                Return ResourceManager.GetString("PageSizeLabelText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Previous frozen column.
        '''</summary>
        Friend Shared ReadOnly Property PrevFrozenColumnText() As String
            Get
                Return ResourceManager.GetString("PrevFrozenColumnText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Click for previous pages.
        '''</summary>
        Friend Shared ReadOnly Property PrevPagesToolTip() As String
            Get
                Return ResourceManager.GetString("PrevPagesToolTip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Previous.
        '''</summary>
        Friend Shared ReadOnly Property PrevPageText() As String
            Get
                Return ResourceManager.GetString("PrevPageText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Go to the previous page.
        '''</summary>
        Friend Shared ReadOnly Property PrevPageToolTip() As String
            Get
                Return ResourceManager.GetString("PrevPageToolTip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Print.
        '''</summary>
        Friend Shared ReadOnly Property PrintGridText() As String
            Get
                Return ResourceManager.GetString("PrintGridText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to From:.
        '''</summary>
        Friend Shared ReadOnly Property RangeFilteringFromText() As String
            Get
                Return ResourceManager.GetString("RangeFilteringFromText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to To:.
        '''</summary>
        Friend Shared ReadOnly Property RangeFilteringToText() As String
            Get
                Return ResourceManager.GetString("RangeFilteringToText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Refresh.
        '''</summary>
        Friend Shared ReadOnly Property Refresh() As String
            Get
                Return ResourceManager.GetString("Refresh", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Refresh.
        '''</summary>
        Friend Shared ReadOnly Property RefreshImageUrl() As String
            Get
                Return ResourceManager.GetString("RefreshImageUrl", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Grid doesn&apos;t contain the resource.
        '''</summary>
        Friend Shared ReadOnly Property ReservedResource() As String
            Get
                Return ResourceManager.GetString("ReservedResource", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save changes.
        '''</summary>
        Friend Shared ReadOnly Property SaveChangesText() As String
            Get
                Return ResourceManager.GetString("SaveChangesText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Decrease value.
        '''</summary>
        Friend Shared ReadOnly Property SliderDecreaseText() As String
            Get
                Return ResourceManager.GetString("SliderDecreaseText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Drag.
        '''</summary>
        Friend Shared ReadOnly Property SliderDragText() As String
            Get
                Return ResourceManager.GetString("SliderDragText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Increase value.
        '''</summary>
        Friend Shared ReadOnly Property SliderIncreaseText() As String
            Get
                Return ResourceManager.GetString("SliderIncreaseText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sorted: Ascending.
        '''</summary>
        Friend Shared ReadOnly Property SortedAscToolTip() As String
            Get
                Return ResourceManager.GetString("SortedAscToolTip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sorted: Descending.
        '''</summary>
        Friend Shared ReadOnly Property SortedDescToolTip() As String
            Get
                Return ResourceManager.GetString("SortedDescToolTip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Click to sort ascending.
        '''</summary>
        Friend Shared ReadOnly Property SortToolTip() As String
            Get
                Return ResourceManager.GetString("SortToolTip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (STARTS WITH).
        '''</summary>
        Friend Shared ReadOnly Property StartsWithText() As String
            Get
                Return ResourceManager.GetString("StartsWithText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Ready.
        '''</summary>
        Friend Shared ReadOnly Property StatusReadyText() As String
            Get
                Return ResourceManager.GetString("StatusReadyText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Details Table.
        '''</summary>
        Friend Shared ReadOnly Property Summary() As String
            Get
                Return ResourceManager.GetString("Summary", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Ungroup button.
        '''</summary>
        Friend Shared ReadOnly Property UnGroupButtonTooltip() As String
            Get
                Return ResourceManager.GetString("UnGroupButtonTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Click here to ungroup.
        '''</summary>
        Friend Shared ReadOnly Property UnGroupTooltip() As String
            Get
                Return ResourceManager.GetString("UnGroupTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Update.
        '''</summary>
        Friend Shared ReadOnly Property UpdateText() As String
            Get
                Return ResourceManager.GetString("UpdateText", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
