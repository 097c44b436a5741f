' Stand-in for Infragistics.Win.UltraWinGrid: the grid on a standard DataGridView in virtual mode.
' The grid shows an UltraDataSource (its bands: child rows under an expanded parent row) or a
' list of objects (one column per property). Rows can be sorted by a header click, grouped by a
' column (each group a group-by row), selected and activated; InitializeRow lets the owner style a
' row before it is first shown and again after its data changed. The first column shows +/- for
' a row that can be expanded; a click on it expands or collapses the row. Cells are edited in the
' grid's text box; the column's Editor reports that edit.
Namespace Infragistics.Win.UltraWinGrid

    Public Enum Activation
        AllowEdit
        ActivateOnly
        NoEdit
        Disabled
    End Enum

    Public Enum AllowAddNew
        [Default]
        No
        Yes
    End Enum

    Public Enum AllowColMoving
        [Default]
        NotAllowed
        WithinBand
    End Enum

    Public Enum AllowColSwapping
        [Default]
        NotAllowed
        WithinBand
    End Enum

    Public Enum AllowRowSummaries
        [Default]
        [False]
        [True]
    End Enum

    Public Enum AutoFitStyle
        None
        ResizeAllColumns
    End Enum

    Public Enum CellClickAction
        [Default]
        Edit
        RowSelect
    End Enum

    Public Enum ColumnAutoSizeMode
        [Default]
        None
        VisibleRows
        AllRowsInBand
    End Enum

    Public Enum HeaderClickAction
        [Default]
        [Select]
        SortSingle
        SortMulti
        ExternalSortSingle
        ExternalSortMulti
    End Enum

    Public Enum RowSizing
        [Default]
        Fixed
        Free
    End Enum

    Public Enum ScrollBounds
        ScrollToLastItem
        ScrollToFill
    End Enum

    Public Enum ScrollStyle
        [Default]
        Deferred
        Immediate
    End Enum

    Public Enum SelectType
        [Default]
        None
        [Single]
        Extended
    End Enum

    Public Enum SortIndicator
        None
        Ascending
        Descending
        Disabled
    End Enum

    Public Enum TabNavigation
        NextCell
        NextControl
    End Enum

    Public Enum UltraGridAction
        EnterEditMode
        ExitEditMode
    End Enum

    Public Enum ViewStyle
        SingleBand
        MultiBand
    End Enum

    Public Enum ViewStyleBand
        Vertical
        OutlookGroupBy
    End Enum

#Region "Event args"

    Public Class BandEventArgs
        Inherits EventArgs

        Public Sub New(ByVal band As UltraGridBand)
            Me.Band = band
        End Sub

        Public ReadOnly Property Band() As UltraGridBand
    End Class

    Public Class CancelableRowEventArgs
        Inherits CancelEventArgs

        Public Sub New(ByVal row As UltraGridRow)
            Me.Row = row
        End Sub

        Public ReadOnly Property Row() As UltraGridRow
    End Class

    Public Class CellEventArgs
        Inherits EventArgs

        Public Sub New(ByVal cell As UltraGridCell)
            Me.Cell = cell
        End Sub

        Public ReadOnly Property Cell() As UltraGridCell
    End Class

    Public Class InitializeRowEventArgs
        Inherits EventArgs

        Public Sub New(ByVal row As UltraGridRow, ByVal reInitialize As Boolean)
            Me.Row = row
            Me.ReInitialize = reInitialize
        End Sub

        Public ReadOnly Property Row() As UltraGridRow
        Public ReadOnly Property ReInitialize() As Boolean
    End Class

    Public Class InitializeGroupByRowEventArgs
        Inherits EventArgs

        Public Sub New(ByVal row As UltraGridGroupByRow)
            Me.Row = row
        End Sub

        Public ReadOnly Property Row() As UltraGridGroupByRow
    End Class

    Public Class InitializeRowsCollectionEventArgs
        Inherits EventArgs

        Public Sub New(ByVal rows As RowsCollection)
            Me.Rows = rows
        End Sub

        Public ReadOnly Property Rows() As RowsCollection
    End Class

    ''' <summary>
    ''' The args carry nothing here, whereas the real AfterSelectChangeEventArgs has a Type property
    ''' that tells whether rows, cells or columns changed selection.
    ''' </summary>
    Public Class AfterSelectChangeEventArgs
        Inherits EventArgs
    End Class

#End Region

#Region "Layout"

    Public Class ColumnHeader
        Private ReadOnly column As UltraGridColumn
        Private mCaption As String

        Friend Sub New(ByVal column As UltraGridColumn)
            Me.column = column
        End Sub

        Public Property VisiblePosition() As Integer

        Public Property Caption() As String
            Get
                Return If(mCaption, column.Key)
            End Get
            Set(ByVal value As String)
                mCaption = value
                column.Changed()
            End Set
        End Property
    End Class

    Public Class UltraGridColumn
        Private mWidth As Integer
        Private mHidden As Boolean
        Private mValueList As ValueList
        Private mSortIndicator As SortIndicator
        Private mEditor As EmbeddableEditorBase
        Friend Band As UltraGridBand
        Friend IsGroupByColumn As Boolean

        Public Sub New(ByVal key As String)
            Me.Key = key
            Header = New ColumnHeader(Me)
            DataType = GetType(Object)
        End Sub

        Public ReadOnly Property Key() As String
        Public Property DataType() As Type
        Public ReadOnly Property Header() As ColumnHeader

        Public Property Width() As Integer
            Get
                Return mWidth
            End Get
            Set(ByVal value As Integer)
                mWidth = value
                Changed()
            End Set
        End Property

        Public Property Hidden() As Boolean
            Get
                Return mHidden
            End Get
            Set(ByVal value As Boolean)
                mHidden = value
                Changed()
            End Set
        End Property

        ''' <summary>Shows each value as the text of its item in this list.</summary>
        Public Property ValueList() As ValueList
            Get
                Return mValueList
            End Get
            Set(ByVal value As ValueList)
                mValueList = value
                Changed()
            End Set
        End Property

        ''' <summary>Ascending or Descending sorts the band's rows by this column.</summary>
        Public Property SortIndicator() As SortIndicator
            Get
                Return mSortIndicator
            End Get
            Set(ByVal value As SortIndicator)
                mSortIndicator = value
                If Band IsNot Nothing Then Band.SortedColumns.OnSortChanged(Me)
            End Set
        End Property

        ''' <summary>The editor of this column's cells.</summary>
        Public ReadOnly Property Editor() As EmbeddableEditorBase
            Get
                If mEditor Is Nothing AndAlso Grid IsNot Nothing Then
                    Dim index As Func(Of Integer) = Function() Grid.ColumnIndex(Me)
                    mEditor = If(DataType Is GetType(Date), New DateTimeEditor(Grid, index), New EmbeddableEditorBase(Grid, index, DataType))
                End If
                Return mEditor
            End Get
        End Property

        Friend ReadOnly Property Grid() As UltraGrid
            Get
                If Band Is Nothing Then Return Nothing
                Return Band.Grid
            End Get
        End Property

        Friend Sub Changed()
            If Grid IsNot Nothing Then Grid.OnColumnChanged(Me)
        End Sub
    End Class

    Public Class ColumnsCollection
        Implements IEnumerable

        Private ReadOnly band As UltraGridBand
        Private ReadOnly columns As New List(Of UltraGridColumn)

        Friend Sub New(ByVal band As UltraGridBand)
            Me.band = band
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return columns.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As UltraGridColumn
            Get
                Dim found As UltraGridColumn = Find(key)
                If found Is Nothing Then Throw New KeyNotFoundException("No column with key " & key)
                Return found
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
            Get
                Return columns(index)
            End Get
        End Property

        Public Function Exists(ByVal key As String) As Boolean
            Return Find(key) IsNot Nothing
        End Function

        Friend Function Find(ByVal key As String) As UltraGridColumn
            Return columns.Find(Function(c) String.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub AddRange(ByVal newColumns() As Object)
            For Each column As UltraGridColumn In newColumns
                Add(column)
            Next
        End Sub

        Friend Sub Add(ByVal column As UltraGridColumn)
            column.Band = band
            columns.Add(column)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return columns.GetEnumerator()
        End Function
    End Class

    ''' <summary>The columns a band is sorted by, in order; group-by columns come first.</summary>
    Public Class SortedColumnsCollection
        Implements IEnumerable

        Private ReadOnly band As UltraGridBand
        Private ReadOnly columns As New List(Of UltraGridColumn)

        Friend Sub New(ByVal band As UltraGridBand)
            Me.band = band
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return columns.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
            Get
                Return columns(index)
            End Get
        End Property

        ''' <summary>Sorts by this column too, descending or not; groupBy also groups the rows by its value.</summary>
        Public Sub Add(ByVal key As String, ByVal descending As Boolean, ByVal groupBy As Boolean)
            Dim column As UltraGridColumn = band.Columns(key)
            column.IsGroupByColumn = groupBy
            column.SortIndicator = If(descending, SortIndicator.Descending, SortIndicator.Ascending)
        End Sub

        Public Sub Clear()
            For Each column As UltraGridColumn In columns.ToArray()
                column.IsGroupByColumn = False
                column.SortIndicator = SortIndicator.None
            Next
        End Sub

        Friend Sub OnSortChanged(ByVal column As UltraGridColumn)
            columns.Remove(column)
            If column.SortIndicator = SortIndicator.Ascending OrElse column.SortIndicator = SortIndicator.Descending Then
                If column.IsGroupByColumn Then columns.Insert(columns.FindAll(Function(c) c.IsGroupByColumn).Count, column) Else columns.Add(column)
            Else
                column.IsGroupByColumn = False
            End If
            If band.Grid IsNot Nothing Then band.Grid.OnSortChanged()
        End Sub

        Friend ReadOnly Property GroupByColumn() As UltraGridColumn
            Get
                Return columns.Find(Function(c) c.IsGroupByColumn)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return columns.GetEnumerator()
        End Function
    End Class

    Public Class UltraGridBand
        Friend Grid As UltraGrid

        ''' <summary>
        ''' The index argument is ignored here. In the real constructor it is the index of the
        ''' parent band (-1 for the top band), which places the band in the band hierarchy.
        ''' </summary>
        Public Sub New(ByVal key As String, ByVal index As Integer)
            Me.Key = key
            Columns = New ColumnsCollection(Me)
            SortedColumns = New SortedColumnsCollection(Me)
        End Sub

        Public ReadOnly Property Key() As String
        Public ReadOnly Property Columns() As ColumnsCollection
        Public ReadOnly Property SortedColumns() As SortedColumnsCollection

        ''' <summary>Compares two rows of the band by its sorted columns.</summary>
        Friend Function CompareRows(ByVal a As UltraGridRow, ByVal b As UltraGridRow) As Integer
            For Each column As UltraGridColumn In SortedColumns
                Dim result As Integer = CompareValues(a.GetValue(column.Key), b.GetValue(column.Key))
                If column.SortIndicator = SortIndicator.Descending Then result = -result
                If result <> 0 Then Return result
            Next
            Return 0
        End Function

        Friend Shared Function CompareValues(ByVal x As Object, ByVal y As Object) As Integer
            Dim xNull As Boolean = x Is Nothing OrElse IsDBNull(x), yNull As Boolean = y Is Nothing OrElse IsDBNull(y)
            If xNull OrElse yNull Then Return If(xNull, 0, 1) - If(yNull, 0, 1)
            If x.GetType() Is y.GetType() AndAlso TypeOf x Is IComparable Then Return CType(x, IComparable).CompareTo(y)
            Return String.Compare(x.ToString(), y.ToString(), StringComparison.CurrentCultureIgnoreCase)
        End Function
    End Class

    Public Class BandsCollection
        Private ReadOnly bands As New List(Of UltraGridBand)

        Public ReadOnly Property Count() As Integer
            Get
                Return bands.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridBand
            Get
                Return bands(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As UltraGridBand
            Get
                Return bands.Find(Function(b) b.Key = key)
            End Get
        End Property

        Friend Sub Add(ByVal band As UltraGridBand)
            bands.Add(band)
        End Sub

        Friend Sub Clear()
            bands.Clear()
        End Sub
    End Class

    ''' <summary>Takes the bands that the designer lays out; their columns keep their settings when data is bound.</summary>
    Public Class BandsSerializer
        Private ReadOnly layout As UltraGridLayout

        Friend Sub New(ByVal layout As UltraGridLayout)
            Me.layout = layout
        End Sub

        Public Sub Add(ByVal band As UltraGridBand)
            layout.Designed.Add(band)
        End Sub
    End Class

    Public Class GroupByBox
        ''' <summary>
        ''' Hidden is only stored here, because this grid draws no group-by box. The real grid shows
        ''' a box above the rows, where columns can be dragged to group by them, and Hidden hides
        ''' that box. Grouping here comes only from SortedColumns.Add with groupBy set, together
        ''' with ViewStyleBand.
        ''' </summary>
        Public Property Hidden() As Boolean
    End Class

    ''' <summary>
    ''' Of these settings, the grid here reads only RowSelectors, SelectTypeRow, AllowUpdate and
    ''' HeaderClickAction. The others are stored and change nothing. In the real override they do
    ''' take effect: for example, AllowAddNew and AllowDelete govern adding and deleting rows,
    ''' AllowRowFiltering shows filter icons, and CellClickAction decides whether a click edits a
    ''' cell or selects the row.
    ''' </summary>
    Public Class UltraGridOverride
        Public Property ActiveRowAppearance() As Appearance
        Public Property AllowAddNew() As AllowAddNew
        Public Property AllowColMoving() As AllowColMoving
        Public Property AllowColSwapping() As AllowColSwapping
        Public Property AllowDelete() As DefaultableBoolean
        Public Property AllowRowFiltering() As DefaultableBoolean
        Public Property AllowRowSummaries() As AllowRowSummaries
        Public Property AllowUpdate() As DefaultableBoolean
        Public Property CellClickAction() As CellClickAction
        Public Property ColumnAutoSizeMode() As ColumnAutoSizeMode
        Public ReadOnly Property HeaderAppearance() As New Appearance
        Public Property HeaderClickAction() As HeaderClickAction
        Public ReadOnly Property RowAppearance() As New Appearance
        Public Property RowSelectors() As DefaultableBoolean
        Public Property RowSizing() As RowSizing
        Public Property SelectTypeCell() As SelectType
        Public Property SelectTypeCol() As SelectType
        Public Property SelectTypeRow() As SelectType
    End Class

    Public Class VisibleRow
        Friend Sub New(ByVal row As UltraGridRow)
            Me.Row = row
        End Sub

        Public ReadOnly Property Row() As UltraGridRow
    End Class

    ''' <summary>The grid's visible area; VisibleRows are the rows in view.</summary>
    Public Class RowScrollRegion
        Private ReadOnly grid As UltraGrid

        Friend Sub New(ByVal grid As UltraGrid)
            Me.grid = grid
        End Sub

        Public ReadOnly Property VisibleRows() As IEnumerable
            Get
                Return grid.VisibleRows().Select(Function(r) New VisibleRow(r)).ToList()
            End Get
        End Property
    End Class

    Public Class RowScrollRegionsCollection
        Private ReadOnly region As RowScrollRegion

        Friend Sub New(ByVal grid As UltraGrid)
            region = New RowScrollRegion(grid)
        End Sub

        ''' <summary>
        ''' The index is ignored, and the same single region comes back for any value. The real grid
        ''' can be split into several row scroll regions, each with its own rows in view.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As RowScrollRegion
            Get
                Return region
            End Get
        End Property
    End Class

    Public Class UltraGridLayout
        Private ReadOnly grid As UltraGrid
        Private mViewStyleBand As ViewStyleBand
        Friend ReadOnly Designed As New List(Of UltraGridBand)

        Friend Sub New(ByVal grid As UltraGrid)
            Me.grid = grid
            BandsSerializer = New BandsSerializer(Me)
            RowScrollRegions = New RowScrollRegionsCollection(grid)
            UIElement = New UIElement() With {.Resolver = AddressOf grid.ElementAt}
        End Sub

        Public ReadOnly Property Bands() As New BandsCollection
        Public ReadOnly Property BandsSerializer() As BandsSerializer
        Public ReadOnly Property CaptionAppearance() As New Appearance
        Public ReadOnly Property GroupByBox() As New GroupByBox
        Public ReadOnly Property Override() As New UltraGridOverride
        Public ReadOnly Property RowScrollRegions() As RowScrollRegionsCollection
        Public ReadOnly Property UIElement() As UIElement
        Public ReadOnly Property ValueLists() As New ValueListsCollection
        Public Property AutoFitStyle() As AutoFitStyle
        ''' <summary>
        ''' ScrollBounds, ScrollStyle and TabNavigation are only stored here and change no
        ''' behaviour. CaptionAppearance is likewise unused, since this grid shows no caption. The
        ''' real grid uses these settings to scroll, to move the Tab key between cells or controls,
        ''' and to style its caption.
        ''' </summary>
        Public Property ScrollBounds() As ScrollBounds
        Public Property ScrollStyle() As ScrollStyle
        Public Property TabNavigation() As TabNavigation
        Public Property ViewStyle() As ViewStyle = ViewStyle.MultiBand

        ''' <summary>OutlookGroupBy groups the top rows by the band's group-by column.</summary>
        Public Property ViewStyleBand() As ViewStyleBand
            Get
                Return mViewStyleBand
            End Get
            Set(ByVal value As ViewStyleBand)
                mViewStyleBand = value
                grid.OnSortChanged()
            End Set
        End Property
    End Class

#End Region

#Region "Rows"

    ''' <summary>A row's cells by column key.</summary>
    Public Class CellsCollection
        Private ReadOnly row As UltraGridRow

        Friend Sub New(ByVal row As UltraGridRow)
            Me.row = row
        End Sub

        ''' <summary>
        ''' A new cell object is made on each read here, so two reads of the same cell give
        ''' different objects. The real collection keeps one cell object per column of the row and
        ''' hands that same object back each time.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal key As String) As UltraGridCell
            Get
                Return New UltraGridCell(row, row.Band.Columns(key))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridCell
            Get
                Return New UltraGridCell(row, row.Band.Columns(index))
            End Get
        End Property
    End Class

    Public Class UltraGridCell
        Friend Sub New(ByVal row As UltraGridRow, ByVal column As UltraGridColumn)
            Me.Row = row
            Me.Column = column
        End Sub

        Public ReadOnly Property Row() As UltraGridRow
        Public ReadOnly Property Column() As UltraGridColumn

        ''' <summary>
        ''' Value is read-only here, whereas the real UltraGridCell.Value can also be set to change
        ''' the cell's value. In this grid, values reach the data only through an edit in the grid,
        ''' in OnCellValuePushed.
        ''' </summary>
        Public ReadOnly Property Value() As Object
            Get
                Return Row.GetValue(Column.Key)
            End Get
        End Property

        ''' <summary>Whether the cell's value was changed in the grid since its row became active.</summary>
        Public ReadOnly Property DataChanged() As Boolean
            Get
                Return Row.ChangedKeys.Contains(Column.Key) OrElse (IsInEditMode AndAlso Row.Grid.IsCurrentCellDirty)
            End Get
        End Property

        Public ReadOnly Property EditorResolved() As EmbeddableEditorBase
            Get
                Return Column.Editor
            End Get
        End Property

        Public ReadOnly Property IsInEditMode() As Boolean
            Get
                Return Column.Editor IsNot Nothing AndAlso Column.Editor.IsInEditMode AndAlso Row.IsActiveRow
            End Get
        End Property

        ''' <summary>Makes this the active cell.</summary>
        Public Sub Activate()
            Row.Grid.ActivateCell(Row, Column)
        End Sub
    End Class

    Public Class UltraGridChildBand
        Friend Sub New(ByVal band As UltraGridBand, ByVal rows As RowsCollection)
            Me.Band = band
            Me.Rows = rows
        End Sub

        Public ReadOnly Property Band() As UltraGridBand
        Public ReadOnly Property Rows() As RowsCollection
    End Class

    Public Class ChildBandsCollection
        Implements IEnumerable

        Private ReadOnly bands As New List(Of UltraGridChildBand)

        Friend Sub New(ByVal bands As IEnumerable(Of UltraGridChildBand))
            Me.bands.AddRange(bands)
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return bands.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridChildBand
            Get
                Return bands(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return bands.GetEnumerator()
        End Function
    End Class

    Public Class UltraGridRow
        Friend ReadOnly Grid As UltraGrid
        Friend ReadOnly Owner As RowsCollection
        Private ReadOnly mListObject As Object
        Friend IsExpanded As Boolean
        Private mChildBands As ChildBandsCollection
        Friend NeedsInitialize As Boolean = True
        Friend Initializing, InitializedOnce As Boolean
        Friend ReadOnly ChangedKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal owner As RowsCollection, ByVal listObject As Object)
            Me.Owner = owner
            Grid = owner.Grid
            mListObject = listObject
        End Sub

        Public ReadOnly Property Band() As UltraGridBand
            Get
                Return Owner.Band
            End Get
        End Property

        ''' <summary>The data row or list item that the row shows.</summary>
        Public ReadOnly Property ListObject() As Object
            Get
                Return mListObject
            End Get
        End Property

        Public ReadOnly Property Appearance() As New Appearance
        Public ReadOnly Property RowSelectorAppearance() As New Appearance
        Public Property Activation() As Activation

        Public ReadOnly Property Cells() As CellsCollection
            Get
                Return New CellsCollection(Me)
            End Get
        End Property

        ''' <summary>The position of the row among its sibling rows, as shown.</summary>
        Public ReadOnly Property Index() As Integer
            Get
                Return Owner.IndexOf(Me)
            End Get
        End Property

        Public ReadOnly Property ParentRow() As UltraGridRow
            Get
                Return Owner.ParentRow
            End Get
        End Property

        Public ReadOnly Property IsActiveRow() As Boolean
            Get
                Return Grid.ActiveRow Is Me
            End Get
        End Property

        Public ReadOnly Property Activated() As Boolean
            Get
                Return IsActiveRow
            End Get
        End Property

        Public Property Selected() As Boolean
            Get
                Return Grid.IsRowSelected(Me)
            End Get
            Set(ByVal value As Boolean)
                Grid.SelectRow(Me, value)
            End Set
        End Property

        ''' <summary>Whether the child rows are shown; expanding raises BeforeRowExpanded, which may cancel it.</summary>
        Public Property Expanded() As Boolean
            Get
                Return IsExpanded
            End Get
            Set(ByVal value As Boolean)
                If IsExpanded = value Then Return
                ' Only expanding raises an event here: collapsing raises none, and no After event
                ' follows either change. The real grid also raises BeforeRowCollapsed,
                ' AfterRowExpanded and AfterRowCollapsed.
                If value Then
                    Dim e As New CancelableRowEventArgs(Me)
                    Grid.OnBeforeRowExpanded(e)
                    If e.Cancel Then Return
                End If
                IsExpanded = value
                Grid.OnRowsChanged()
            End Set
        End Property

        ''' <summary>The rows of each child band under this row.</summary>
        Public Overridable ReadOnly Property ChildBands() As ChildBandsCollection
            Get
                Dim dataRow As UltraWinDataSource.UltraDataRow = TryCast(mListObject, UltraWinDataSource.UltraDataRow)
                If dataRow Is Nothing OrElse dataRow.Band.ChildBands.Count = 0 Then Return Nothing
                If mChildBands Is Nothing Then
                    Dim list As New List(Of UltraGridChildBand)
                    For Each childBand As UltraWinDataSource.UltraDataBand In dataRow.Band.ChildBands
                        Dim band As UltraGridBand = Grid.DisplayLayout.Bands(childBand.Key)
                        list.Add(New UltraGridChildBand(band, New RowsCollection(Grid, band, Me, dataRow.GetChildRows(childBand))))
                    Next
                    mChildBands = New ChildBandsCollection(list)
                End If
                Return mChildBands
            End Get
        End Property

        ''' <summary>Whether the row has child rows to show.</summary>
        Friend Overridable ReadOnly Property HasChildren() As Boolean
            Get
                If Grid.DisplayLayout.ViewStyle = ViewStyle.SingleBand OrElse ChildBands Is Nothing Then Return False
                For Each childBand As UltraGridChildBand In ChildBands
                    If childBand.Rows.Count > 0 Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>The value of a column of the data row or list item.</summary>
        Friend Overridable Function GetValue(ByVal key As String) As Object
            Dim column As UltraGridColumn = Band.Columns(key)
            Dim dataRow As UltraWinDataSource.UltraDataRow = TryCast(mListObject, UltraWinDataSource.UltraDataRow)
            If dataRow IsNot Nothing Then Return If(dataRow.Band.Columns.Exists(key), dataRow(key), DBNull.Value)
            Dim p As PropertyDescriptor = TypeDescriptor.GetProperties(mListObject).Find(key, True)
            Return If(p Is Nothing, Nothing, p.GetValue(mListObject))
        End Function

        Friend Sub SetValue(ByVal key As String, ByVal value As Object)
            Dim dataRow As UltraWinDataSource.UltraDataRow = TryCast(mListObject, UltraWinDataSource.UltraDataRow)
            If dataRow IsNot Nothing Then
                dataRow(key) = value
            Else
                TypeDescriptor.GetProperties(mListObject).Find(key, True).SetValue(mListObject, value)
            End If
            ChangedKeys.Add(key)
        End Sub

        ''' <summary>Shows the row's values again.</summary>
        Public Sub Refresh()
            Grid.InvalidateGridRow(Me)
        End Sub

        ''' <summary>Removes the row and its data row or list item.</summary>
        Public Sub Delete(ByVal displayPrompt As Boolean)
            ' displayPrompt is ignored, so the row is removed without asking. The real Delete asks
            ' the user to confirm when displayPrompt is True.
            Dim dataRow As UltraWinDataSource.UltraDataRow = TryCast(mListObject, UltraWinDataSource.UltraDataRow)
            If dataRow IsNot Nothing Then
                dataRow.ParentCollection.Remove(dataRow)
            Else
                Owner.SourceList.Remove(mListObject)
                Grid.ListVersion += 1
                Grid.OnRowsChanged()
            End If
        End Sub
    End Class

    ''' <summary>A row that stands for the rows with the same value in the group-by column.</summary>
    Public Class UltraGridGroupByRow
        Inherits UltraGridRow

        Private ReadOnly mRows As RowsCollection

        Friend Sub New(ByVal owner As RowsCollection, ByVal value As Object, ByVal members As List(Of UltraGridRow))
            MyBase.New(owner, Nothing)
            mRows = New RowsCollection(owner.Grid, owner.Band, Me, members)
            Description = String.Format("{0} ({1})", value, members.Count)
            IsExpanded = True
        End Sub

        Public Property Description() As String

        Public ReadOnly Property Rows() As RowsCollection
            Get
                Return mRows
            End Get
        End Property

        Public Overrides ReadOnly Property ChildBands() As ChildBandsCollection
            Get
                Return New ChildBandsCollection({New UltraGridChildBand(Band, mRows)})
            End Get
        End Property

        Friend Overrides ReadOnly Property HasChildren() As Boolean
            Get
                Return True
            End Get
        End Property

        Friend Overrides Function GetValue(ByVal key As String) As Object
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' The rows of a band under a parent row (or at the top), sorted by the band's sorted columns
    ''' and, at the top of a grouped grid, grouped. The rows are read again from their source
    ''' whenever it or the sort changed.
    ''' </summary>
    Public Class RowsCollection
        Implements IEnumerable

        Friend ReadOnly Grid As UltraGrid
        Friend ReadOnly Band As UltraGridBand
        Private ReadOnly mParentRow As UltraGridRow
        Private ReadOnly dataRows As UltraWinDataSource.UltraDataRowsCollection
        Friend ReadOnly SourceList As IList
        Private ReadOnly fixedRows As List(Of UltraGridRow)
        Private rows As New List(Of UltraGridRow)
        Private byObject As New Dictionary(Of Object, UltraGridRow)
        Private builtVersion As Integer = -1
        Private builtSortVersion As Integer = -1
        Private announced As Boolean

        Friend Sub New(ByVal grid As UltraGrid, ByVal band As UltraGridBand, ByVal parentRow As UltraGridRow, ByVal source As Object)
            Me.Grid = grid
            Me.Band = band
            mParentRow = parentRow
            dataRows = TryCast(source, UltraWinDataSource.UltraDataRowsCollection)
            fixedRows = TryCast(source, List(Of UltraGridRow))
            SourceList = If(dataRows Is Nothing AndAlso fixedRows Is Nothing, TryCast(source, IList), Nothing)
        End Sub

        Public ReadOnly Property ParentRow() As UltraGridRow
            Get
                Return mParentRow
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return Current.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridRow
            Get
                Return Current(index)
            End Get
        End Property

        Friend Function IndexOf(ByVal row As UltraGridRow) As Integer
            Return Current.IndexOf(row)
        End Function

        ''' <summary>The rows, read again if the source or the sort changed since they were read.</summary>
        Private ReadOnly Property Current() As List(Of UltraGridRow)
            Get
                Dim version As Integer = If(dataRows Is Nothing, Grid.ListVersion, dataRows.Version)
                If version <> builtVersion OrElse Grid.SortVersion <> builtSortVersion Then
                    builtVersion = version
                    builtSortVersion = Grid.SortVersion
                    Build()
                End If
                Return rows
            End Get
        End Property

        Private Sub Build()
            Dim list As New List(Of UltraGridRow)
            If fixedRows IsNot Nothing Then
                list.AddRange(fixedRows)
            Else
                Dim oldRows As Dictionary(Of Object, UltraGridRow) = byObject
                byObject = New Dictionary(Of Object, UltraGridRow)
                Dim source As IEnumerable = If(dataRows, SourceList)
                If source IsNot Nothing Then
                    For Each item As Object In source
                        Dim row As UltraGridRow = Nothing
                        If Not oldRows.TryGetValue(item, row) Then row = New UltraGridRow(Me, item)
                        byObject(item) = row
                        list.Add(row)
                    Next
                End If
            End If
            ' With an external sort the rows keep the order of their source; the indicators only show it.
            If Band.SortedColumns.Count > 0 AndAlso Grid.DisplayLayout.Override.HeaderClickAction < HeaderClickAction.ExternalSortSingle Then
                Dim keyed = list.Select(Function(r, i) New KeyValuePair(Of Integer, UltraGridRow)(i, r)).ToList()
                keyed.Sort(Function(a, b)
                               Dim result As Integer = Band.CompareRows(a.Value, b.Value)
                               Return If(result <> 0, result, a.Key.CompareTo(b.Key))
                           End Function)
                list = keyed.Select(Function(p) p.Value).ToList()
            End If
            Dim groupBy As UltraGridColumn = Band.SortedColumns.GroupByColumn
            If mParentRow Is Nothing AndAlso groupBy IsNot Nothing AndAlso Grid.DisplayLayout.ViewStyleBand = ViewStyleBand.OutlookGroupBy Then
                Dim groups As New List(Of UltraGridRow)
                Dim i As Integer = 0
                While i < list.Count
                    Dim value As Object = list(i).GetValue(groupBy.Key)
                    Dim members As New List(Of UltraGridRow)
                    While i < list.Count AndAlso UltraGridBand.CompareValues(list(i).GetValue(groupBy.Key), value) = 0
                        members.Add(list(i))
                        i += 1
                    End While
                    groups.Add(New UltraGridGroupByRow(Me, value, members))
                End While
                list = groups
            End If
            rows = list
            For Each row As UltraGridRow In rows
                If TypeOf row Is UltraGridGroupByRow Then Grid.OnInitializeGroupByRow(row)
            Next
            If Not announced Then
                announced = True
                Grid.OnInitializeRowsCollection(Me)
            End If
        End Sub

        ''' <summary>The row that shows this data row, if it has been made.</summary>
        Friend Function RowFor(ByVal item As Object) As UltraGridRow
            Dim row As UltraGridRow = Nothing
            byObject.TryGetValue(item, row)
            Return row
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Current.GetEnumerator()
        End Function
    End Class

    Public Class SelectedRowsCollection
        Implements IEnumerable

        Private ReadOnly grid As UltraGrid

        Friend Sub New(ByVal grid As UltraGrid)
            Me.grid = grid
        End Sub

        Private ReadOnly Property Rows() As List(Of UltraGridRow)
            Get
                Return grid.SelectedRowList()
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridRow
            Get
                Return Rows(index)
            End Get
        End Property

        Public Function Contains(ByVal row As UltraGridRow) As Boolean
            Return Rows.Contains(row)
        End Function

        Public Sub Clear()
            grid.ClearSelection()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Rows.GetEnumerator()
        End Function
    End Class

    Public Class Selected
        Friend Sub New(ByVal grid As UltraGrid)
            Rows = New SelectedRowsCollection(grid)
        End Sub

        Public ReadOnly Property Rows() As SelectedRowsCollection
    End Class

#End Region

    ''' <summary>
    ''' The grid. Its DataGridView rows are the shown rows: the top rows, each followed by the rows
    ''' of its child bands while it is expanded. Their values are read when they are drawn.
    ''' </summary>
    Public Class UltraGrid
        Inherits DataGridView
        Implements ISupportInitialize

        ''' <summary>
        ''' This grid is a DataGridView, so it also has that class's members, such as CurrentCell,
        ''' RowCount, VirtualMode and its own Columns collection. The real UltraGrid does not derive
        ''' from DataGridView and has none of these; its columns are reached through its bands.
        ''' </summary>
        Private mDataSource As Object
        Private mRows As RowsCollection
        Private lastActive, pendingActive As UltraGridRow
        Private shown As New List(Of UltraGridRow)
        Private refreshPending, refreshing, updating, hasExpander As Boolean
        Private ReadOnly fonts As New Dictionary(Of String, Font)
        Friend ListVersion, SortVersion As Integer

        Public Event AfterEnterEditMode As EventHandler
        Public Event AfterRowActivate As EventHandler
        Public Event AfterSelectChange(ByVal sender As Object, ByVal e As AfterSelectChangeEventArgs)
        Public Event AfterSortChange(ByVal sender As Object, ByVal e As BandEventArgs)
        Public Event BeforeEnterEditMode(ByVal sender As Object, ByVal e As CancelEventArgs)
        Public Event BeforeRowDeactivate(ByVal sender As Object, ByVal e As CancelEventArgs)
        Public Event BeforeRowExpanded(ByVal sender As Object, ByVal e As CancelableRowEventArgs)
        Public Event CellChange(ByVal sender As Object, ByVal e As CellEventArgs)
        Public Event InitializeGroupByRow(ByVal sender As Object, ByVal e As InitializeGroupByRowEventArgs)
        Public Event InitializeRow(ByVal sender As Object, ByVal e As InitializeRowEventArgs)
        Public Event InitializeRowsCollection(ByVal sender As Object, ByVal e As InitializeRowsCollectionEventArgs)

        Public Sub New()
            DisplayLayout = New UltraGridLayout(Me)
            Selected = New Selected(Me)
            VirtualMode = True
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            SelectionMode = DataGridViewSelectionMode.FullRowSelect
            BackgroundColor = SystemColors.Window
            Dim band As New UltraGridBand("Band 0", 0) With {.Grid = Me}
            DisplayLayout.Bands.Add(band)
            mRows = New RowsCollection(Me, band, Nothing, Nothing)
        End Sub

        Public ReadOnly Property DisplayLayout() As UltraGridLayout
        Public ReadOnly Property Selected() As Selected

        Public Shadows ReadOnly Property Rows() As RowsCollection
            Get
                Return mRows
            End Get
        End Property

        ''' <summary>An UltraDataSource or a list of objects.</summary>
        Public Shadows Property DataSource() As Object
            Get
                Return mDataSource
            End Get
            Set(ByVal value As Object)
                Dim oldSource As UltraWinDataSource.UltraDataSource = TryCast(mDataSource, UltraWinDataSource.UltraDataSource)
                If oldSource IsNot Nothing Then RemoveHandler oldSource.DataChanged, AddressOf Source_DataChanged
                ' Only an UltraDataSource or an IList is bound here. A DataTable or DataSet is not
                ' an IList, so it shows no rows and gives no columns from its data. The real grid
                ' binds such sources through IListSource.
                mDataSource = value
                Dim ds As UltraWinDataSource.UltraDataSource = TryCast(value, UltraWinDataSource.UltraDataSource)
                If ds IsNot Nothing Then AddHandler ds.DataChanged, AddressOf Source_DataChanged
                BindBands()
            End Set
        End Property

#Region "Binding"

        ''' <summary>Makes a band per data band (or one for the list) with a column per data column or property.</summary>
        Private Sub BindBands()
            Dim layout As UltraGridLayout = DisplayLayout
            Dim ds As UltraWinDataSource.UltraDataSource = TryCast(mDataSource, UltraWinDataSource.UltraDataSource)
            Dim bands As New List(Of UltraGridBand)
            If ds IsNot Nothing Then
                AddBands(ds.Band, bands)
            Else
                Dim band As UltraGridBand = If(layout.Designed.FirstOrDefault(), layout.Bands(0))
                Dim list As IList = TryCast(mDataSource, IList)
                If list IsNot Nothing AndAlso list.Count > 0 AndAlso band.Columns.Count = 0 Then
                    For Each p As PropertyDescriptor In TypeDescriptor.GetProperties(list(0))
                        band.Columns.Add(New UltraGridColumn(p.Name) With {.DataType = p.PropertyType})
                    Next
                End If
                bands.Add(band)
            End If
            layout.Bands.Clear()
            For Each band As UltraGridBand In bands
                band.Grid = Me
                layout.Bands.Add(band)
            Next
            Dim source As Object = If(ds IsNot Nothing, CObj(ds.Rows), mDataSource)
            mRows = New RowsCollection(Me, bands(0), Nothing, source)
            ListVersion += 1
            BuildColumns()
        End Sub

        ''' <summary>Adds the grid band of a data band (keeping a band of the same key), then those of its child bands.</summary>
        Private Sub AddBands(ByVal dataBand As UltraWinDataSource.UltraDataBand, ByVal bands As List(Of UltraGridBand))
            Dim band As UltraGridBand = DisplayLayout.Designed.Find(Function(b) b.Key = dataBand.Key)
            If band Is Nothing Then band = DisplayLayout.Bands(dataBand.Key)
            If band Is Nothing Then band = New UltraGridBand(dataBand.Key, bands.Count)
            For Each dataColumn As UltraWinDataSource.UltraDataColumn In dataBand.Columns
                Dim column As UltraGridColumn = band.Columns.Find(dataColumn.Key)
                If column Is Nothing Then
                    column = New UltraGridColumn(dataColumn.Key)
                    band.Columns.Add(column)
                End If
                column.DataType = If(dataColumn.DataType, GetType(Object))
            Next
            bands.Add(band)
            For Each child As UltraWinDataSource.UltraDataBand In dataBand.ChildBands
                AddBands(child, bands)
            Next
        End Sub

        ''' <summary>Makes the DataGridView columns for the top band's columns that are not hidden.</summary>
        Private Sub BuildColumns()
            Dim band As UltraGridBand = DisplayLayout.Bands(0)
            Columns.Clear()
            hasExpander = DisplayLayout.Bands.Count > 1 OrElse DisplayLayout.ViewStyleBand = ViewStyleBand.OutlookGroupBy
            If hasExpander Then Columns.Add(New DataGridViewTextBoxColumn With {.Width = 20, .ReadOnly = True, .Resizable = DataGridViewTriState.False})
            Dim ordered As List(Of UltraGridColumn) = band.Columns.Cast(Of UltraGridColumn)().Select(Function(c, i) New With {c, i}).OrderBy(Function(x) x.c.Header.VisiblePosition).ThenBy(Function(x) x.i).Select(Function(x) x.c).ToList()
            For Each column As UltraGridColumn In ordered
                Dim t As Type = column.DataType
                Dim view As DataGridViewColumn
                If GetType(Image).IsAssignableFrom(t) OrElse t Is GetType(Icon) Then
                    view = New DataGridViewImageColumn With {.ValuesAreIcons = t Is GetType(Icon)}
                    view.DefaultCellStyle.NullValue = Nothing
                ElseIf t Is GetType(Boolean) Then
                    view = New DataGridViewCheckBoxColumn
                Else
                    view = New DataGridViewTextBoxColumn
                End If
                view.Name = column.Key
                view.Tag = column
                view.SortMode = DataGridViewColumnSortMode.Programmatic
                view.ValueType = t
                Columns.Add(view)
                ApplyColumn(column, view)
            Next
            If DisplayLayout.AutoFitStyle = AutoFitStyle.ResizeAllColumns Then AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            RefreshRows()
        End Sub

        Private Sub ApplyColumn(ByVal column As UltraGridColumn, ByVal view As DataGridViewColumn)
            view.HeaderText = column.Header.Caption
            view.Visible = Not column.Hidden
            If column.Width > 0 Then view.Width = column.Width
            view.HeaderCell.SortGlyphDirection = If(column.SortIndicator = SortIndicator.Ascending, SortOrder.Ascending, If(column.SortIndicator = SortIndicator.Descending, SortOrder.Descending, SortOrder.None))
        End Sub

        Friend Function ColumnIndex(ByVal column As UltraGridColumn) As Integer
            For Each view As DataGridViewColumn In Columns
                If view.Tag Is column Then Return view.Index
            Next
            Return -1
        End Function

        Friend Sub OnColumnChanged(ByVal column As UltraGridColumn)
            Dim index As Integer = ColumnIndex(column)
            If index >= 0 Then ApplyColumn(column, Columns(index))
            Invalidate()
        End Sub

        Friend Sub OnSortChanged()
            SortVersion += 1
            For Each view As DataGridViewColumn In Columns
                If view.Tag IsNot Nothing Then ApplyColumn(view.Tag, view)
            Next
            If DisplayLayout.Bands.Count > 0 AndAlso hasExpander <> (DisplayLayout.Bands.Count > 1 OrElse DisplayLayout.ViewStyleBand = ViewStyleBand.OutlookGroupBy) Then BuildColumns() Else OnRowsChanged()
        End Sub

        ''' <summary>A data row changed (row given) or the rows or columns changed (Nothing).</summary>
        Private Sub Source_DataChanged(ByVal dataRow As UltraWinDataSource.UltraDataRow)
            If dataRow Is Nothing Then
                If Not BandsMatch(CType(mDataSource, UltraWinDataSource.UltraDataSource).Band, 0) Then
                    BindBands()
                Else
                    OnRowsChanged()
                End If
                Return
            End If
            Dim row As UltraGridRow = FindRow(dataRow)
            If row Is Nothing OrElse row.Initializing Then Return
            row.NeedsInitialize = True
            InvalidateGridRow(row)
        End Sub

        ''' <summary>Whether the grid has a band with each column of this data band and of its child bands.</summary>
        Private Function BandsMatch(ByVal dataBand As UltraWinDataSource.UltraDataBand, ByVal index As Integer) As Boolean
            Dim band As UltraGridBand = DisplayLayout.Bands(dataBand.Key)
            If band Is Nothing Then Return False
            For Each dataColumn As UltraWinDataSource.UltraDataColumn In dataBand.Columns
                If Not band.Columns.Exists(dataColumn.Key) Then Return False
            Next
            For Each child As UltraWinDataSource.UltraDataBand In dataBand.ChildBands
                If Not BandsMatch(child, index + 1) Then Return False
            Next
            Return True
        End Function

        Private Function FindRow(ByVal dataRow As UltraWinDataSource.UltraDataRow) As UltraGridRow
            If dataRow.ParentRow Is Nothing Then Return mRows.RowFor(dataRow)
            Dim parent As UltraGridRow = FindRow(dataRow.ParentRow)
            If parent Is Nothing OrElse parent.ChildBands Is Nothing Then Return Nothing
            For Each childBand As UltraGridChildBand In parent.ChildBands
                Dim row As UltraGridRow = childBand.Rows.RowFor(dataRow)
                If row IsNot Nothing Then Return row
            Next
            Return Nothing
        End Function

#End Region

#Region "Shown rows"

        ''' <summary>The rows changed: the shown rows are made again soon (at once if the grid has no window yet).</summary>
        Friend Sub OnRowsChanged()
            If refreshPending Then Return
            refreshPending = True
            If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf RefreshRows)) Else RefreshRows()
        End Sub

        ''' <summary>Makes the shown rows again if they changed, keeping the active and selected rows.</summary>
        Private Sub RefreshRows()
            If refreshing OrElse updating Then Return
            refreshPending = False
            refreshing = True
            Try
                Dim active As UltraGridRow = ActiveRow
                Dim activeColumn As Integer = If(CurrentCell Is Nothing, -1, CurrentCell.ColumnIndex)
                Dim selectedRows As List(Of UltraGridRow) = SelectedRowList()
                Dim list As New List(Of UltraGridRow)
                AddShown(mRows, list)
                shown = list
                If MyBase.Rows.Count <> list.Count Then RowCount = list.Count
                ApplyOverride()
                Dim activeIndex As Integer = shown.IndexOf(active)
                If activeIndex >= 0 AndAlso activeColumn >= 0 AndAlso activeColumn < Columns.Count AndAlso Columns(activeColumn).Visible Then
                    CurrentCell = MyBase.Rows(activeIndex).Cells(activeColumn)
                ElseIf CurrentCell IsNot Nothing Then
                    CurrentCell = Nothing
                End If
                ClearSelection()
                For Each row As UltraGridRow In selectedRows
                    Dim index As Integer = shown.IndexOf(row)
                    If index >= 0 Then MyBase.Rows(index).Selected = True
                Next
                Invalidate()
            Finally
                refreshing = False
            End Try
        End Sub

        Private Sub AddShown(ByVal rows As RowsCollection, ByVal list As List(Of UltraGridRow))
            For Each row As UltraGridRow In rows
                list.Add(row)
                If row.Expanded AndAlso row.HasChildren Then
                    For Each childBand As UltraGridChildBand In row.ChildBands
                        AddShown(childBand.Rows, list)
                    Next
                End If
            Next
        End Sub

        ''' <summary>Makes the shown rows now if a change is waiting.</summary>
        Private Sub FlushRows()
            If refreshPending Then RefreshRows()
        End Sub

        Private Function ShownRow(ByVal index As Integer) As UltraGridRow
            If index < 0 OrElse index >= shown.Count Then Return Nothing
            Return shown(index)
        End Function

        Private Function Level(ByVal row As UltraGridRow) As Integer
            Dim n As Integer = 0
            While row.ParentRow IsNot Nothing
                row = row.ParentRow
                n += 1
            End While
            Return n
        End Function

        ''' <summary>Raises InitializeRow for a row before it is first drawn, and again after its data changed.</summary>
        Private Sub EnsureInitialized(ByVal row As UltraGridRow)
            If Not row.NeedsInitialize OrElse row.Initializing OrElse TypeOf row Is UltraGridGroupByRow Then Return
            row.NeedsInitialize = False
            row.Initializing = True
            Try
                Dim dataRow As UltraWinDataSource.UltraDataRow = TryCast(row.ListObject, UltraWinDataSource.UltraDataRow)
                If dataRow IsNot Nothing AndAlso dataRow.Band.Columns.Count > 0 Then dataRow(0).ToString()
                RaiseEvent InitializeRow(Me, New InitializeRowEventArgs(row, row.InitializedOnce))
            Finally
                row.Initializing = False
                row.InitializedOnce = True
            End Try
            Dim index As Integer = shown.IndexOf(row)
            If index >= 0 AndAlso Not row.RowSelectorAppearance.BackColor.IsEmpty Then MyBase.Rows(index).HeaderCell.Style.BackColor = row.RowSelectorAppearance.BackColor
        End Sub

        Protected Overrides Sub OnCellValueNeeded(ByVal e As DataGridViewCellValueEventArgs)
            MyBase.OnCellValueNeeded(e)
            Dim row As UltraGridRow = ShownRow(e.RowIndex)
            If row Is Nothing Then Return
            Dim column As UltraGridColumn = Columns(e.ColumnIndex).Tag
            If column Is Nothing Then
                e.Value = If(row.HasChildren, If(row.Expanded, "-", "+"), "")
                Return
            End If
            If TypeOf row Is UltraGridGroupByRow Then
                If e.ColumnIndex = FirstTextColumn() Then e.Value = CType(row, UltraGridGroupByRow).Description
                Return
            End If
            EnsureInitialized(row)
            Dim value As Object = row.GetValue(column.Key)
            If column.ValueList IsNot Nothing Then value = column.ValueList.GetText(value)
            If (TypeOf Columns(e.ColumnIndex) Is DataGridViewImageColumn) <> (TypeOf value Is Image OrElse TypeOf value Is Icon) Then value = Nothing
            e.Value = If(IsDBNull(value), Nothing, value)
        End Sub

        Private Function FirstTextColumn() As Integer
            For Each view As DataGridViewColumn In Columns
                If view.Visible AndAlso view.Tag IsNot Nothing AndAlso TypeOf view Is DataGridViewTextBoxColumn Then Return view.Index
            Next
            Return -1
        End Function

        Protected Overrides Sub OnCellValuePushed(ByVal e As DataGridViewCellValueEventArgs)
            MyBase.OnCellValuePushed(e)
            Dim row As UltraGridRow = ShownRow(e.RowIndex)
            Dim column As UltraGridColumn = Columns(e.ColumnIndex).Tag
            If row Is Nothing OrElse column Is Nothing Then Return
            Dim value As Object = e.Value
            If value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "") Then
                value = DBNull.Value
            ElseIf column.DataType IsNot GetType(Object) AndAlso Not column.DataType.IsInstanceOfType(value) Then
                value = Convert.ChangeType(value, column.DataType)
            End If
            row.SetValue(column.Key, value)
        End Sub

        ''' <summary>Gives each cell its row's colours and font, and indents the rows of child bands.</summary>
        Protected Overrides Sub OnCellFormatting(ByVal e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            Dim row As UltraGridRow = ShownRow(e.RowIndex)
            If row Is Nothing Then Return
            Dim look As Appearance = row.Appearance
            If Not look.BackColor.IsEmpty Then e.CellStyle.BackColor = look.BackColor
            If Not look.ForeColor.IsEmpty Then e.CellStyle.ForeColor = look.ForeColor
            If TypeOf row Is UltraGridGroupByRow Then look.FontData.Bold = DefaultableBoolean.True
            Dim key As String = String.Join("|", look.FontData.Bold, look.FontData.Italic, look.FontData.SizeInPoints, e.CellStyle.Font)
            Dim font As Font = Nothing
            If Not fonts.TryGetValue(key, font) Then
                font = look.FontData.Apply(If(e.CellStyle.Font, Me.Font))
                fonts(key) = font
            End If
            e.CellStyle.Font = font
            If e.ColumnIndex = FirstTextColumn() AndAlso row.ParentRow IsNot Nothing AndAlso TypeOf row.ParentRow IsNot UltraGridGroupByRow Then
                e.CellStyle.Padding = New Padding(16 * Level(row), 0, 0, 0)
            End If
        End Sub

        ''' <summary>The rows in view, top to bottom.</summary>
        Friend Function VisibleRows() As List(Of UltraGridRow)
            FlushRows()
            Dim list As New List(Of UltraGridRow)
            If MyBase.Rows.Count = 0 Then Return list
            Dim first As Integer = Math.Max(FirstDisplayedScrollingRowIndex, 0)
            For i As Integer = first To Math.Min(first + DisplayedRowCount(True), shown.Count) - 1
                list.Add(shown(i))
            Next
            Return list
        End Function

        Friend Sub InvalidateGridRow(ByVal row As UltraGridRow)
            Dim index As Integer = shown.IndexOf(row)
            If index >= 0 AndAlso index < MyBase.Rows.Count Then InvalidateRow(index)
        End Sub

        ''' <summary>The row, cell and column at a point in client coordinates.</summary>
        Friend Function ElementAt(ByVal point As Point) As UIElement
            Dim hit As HitTestInfo = HitTest(point.X, point.Y)
            Dim row As UltraGridRow = ShownRow(hit.RowIndex)
            Dim column As UltraGridColumn = If(hit.ColumnIndex >= 0, TryCast(Columns(hit.ColumnIndex).Tag, UltraGridColumn), Nothing)
            Dim cell As UltraGridCell = If(row IsNot Nothing AndAlso column IsNot Nothing AndAlso TypeOf row IsNot UltraGridGroupByRow, New UltraGridCell(row, column), Nothing)
            Return New UIElement(cell, row, column) With {.Resolver = AddressOf ElementAt}
        End Function

#End Region

#Region "Active and selected rows"

        ''' <summary>The row of the current cell; setting it shows the row (expanding its parents) and makes it current.</summary>
        Public Property ActiveRow() As UltraGridRow
            Get
                FlushRows()
                If CurrentCell Is Nothing Then Return Nothing
                Return ShownRow(CurrentCell.RowIndex)
            End Get
            Set(ByVal value As UltraGridRow)
                ActivateCell(value, Nothing)
            End Set
        End Property

        Public ReadOnly Property ActiveCell() As UltraGridCell
            Get
                Dim row As UltraGridRow = ActiveRow
                If row Is Nothing OrElse TypeOf row Is UltraGridGroupByRow Then Return Nothing
                Dim column As UltraGridColumn = Columns(CurrentCell.ColumnIndex).Tag
                If column Is Nothing Then Return Nothing
                Return New UltraGridCell(row, column)
            End Get
        End Property

        Friend Sub ActivateCell(ByVal row As UltraGridRow, ByVal column As UltraGridColumn)
            If row Is Nothing Then
                CurrentCell = Nothing
                Return
            End If
            Dim parent As UltraGridRow = row.ParentRow
            While parent IsNot Nothing
                parent.Expanded = True
                parent = parent.ParentRow
            End While
            If refreshPending OrElse Not shown.Contains(row) Then RefreshRows()
            Dim index As Integer = shown.IndexOf(row)
            If index < 0 Then Return
            Dim columnIndex As Integer = If(column Is Nothing, -1, Me.ColumnIndex(column))
            If columnIndex < 0 Then columnIndex = If(CurrentCell IsNot Nothing, CurrentCell.ColumnIndex, FirstTextColumn())
            If columnIndex < 0 OrElse Not Columns(columnIndex).Visible Then columnIndex = FirstTextColumn()
            If columnIndex < 0 Then Return
            CurrentCell = MyBase.Rows(index).Cells(columnIndex)
            If Not IsHandleCreated Then pendingActive = row
        End Sub

        ''' <summary>A row made active before the grid had a window is made active again once it has one.</summary>
        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            Dim row As UltraGridRow = pendingActive
            pendingActive = Nothing
            If row IsNot Nothing Then BeginInvoke(New MethodInvoker(Sub() ActivateCell(row, Nothing)))
        End Sub

        ''' <summary>
        ''' Mono's grid binds anew when its binding context changes and makes its first row current;
        ''' a grid taken off its form (its tab page taken away) activates no row then.
        ''' </summary>
        Protected Overrides Sub OnBindingContextChanged(ByVal e As EventArgs)
            Dim wasRefreshing As Boolean = refreshing
            refreshing = refreshing OrElse FindForm() Is Nothing
            Try
                MyBase.OnBindingContextChanged(e)
            Finally
                refreshing = wasRefreshing
            End Try
        End Sub

        Friend Function SelectedRowList() As List(Of UltraGridRow)
            Dim list As New List(Of UltraGridRow)
            For i As Integer = 0 To Math.Min(shown.Count, MyBase.Rows.Count) - 1
                If MyBase.Rows(i).Selected Then list.Add(shown(i))
            Next
            Return list
        End Function

        Friend Function IsRowSelected(ByVal row As UltraGridRow) As Boolean
            Dim index As Integer = shown.IndexOf(row)
            Return index >= 0 AndAlso index < MyBase.Rows.Count AndAlso MyBase.Rows(index).Selected
        End Function

        Friend Sub SelectRow(ByVal row As UltraGridRow, ByVal value As Boolean)
            FlushRows()
            Dim index As Integer = shown.IndexOf(row)
            If index >= 0 Then MyBase.Rows(index).Selected = value
        End Sub

        Protected Overrides Sub OnCurrentCellChanged(ByVal e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            Dim row As UltraGridRow = ActiveRow
            If row Is lastActive Then Return
            If lastActive IsNot Nothing Then lastActive.ChangedKeys.Clear()
            lastActive = row
            If Not refreshing Then RaiseEvent AfterRowActivate(Me, EventArgs.Empty)
        End Sub

        ''' <summary>BeforeRowDeactivate comes before the current cell moves to another row (Mono's grid raises no RowValidating); a cancel keeps the row.</summary>
        Protected Overrides Function SetCurrentCellAddressCore(ByVal columnIndex As Integer, ByVal rowIndex As Integer, ByVal setAnchorCellAddress As Boolean, ByVal validateCurrentCell As Boolean, ByVal throughMouseClick As Boolean) As Boolean
            If Not refreshing AndAlso CurrentCellAddress.Y >= 0 AndAlso rowIndex <> CurrentCellAddress.Y Then
                Dim args As New CancelEventArgs
                RaiseEvent BeforeRowDeactivate(Me, args)
                If args.Cancel Then Return False
            End If
            Return MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick)
        End Function

        Protected Overrides Sub OnSelectionChanged(ByVal e As EventArgs)
            MyBase.OnSelectionChanged(e)
            If Not refreshing Then RaiseEvent AfterSelectChange(Me, New AfterSelectChangeEventArgs)
        End Sub

#End Region

#Region "Clicks and editing"

        ''' <summary>A click on the first column expands or collapses the row.</summary>
        Protected Overrides Sub OnCellClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellClick(e)
            Dim row As UltraGridRow = ShownRow(e.RowIndex)
            If row IsNot Nothing AndAlso e.ColumnIndex >= 0 AndAlso Columns(e.ColumnIndex).Tag Is Nothing AndAlso row.HasChildren Then row.Expanded = Not row.Expanded
        End Sub

        ''' <summary>A header click sorts by the column (with Ctrl, in addition to the others) and raises AfterSortChange.</summary>
        Protected Overrides Sub OnColumnHeaderMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
            MyBase.OnColumnHeaderMouseClick(e)
            Dim column As UltraGridColumn = TryCast(Columns(e.ColumnIndex).Tag, UltraGridColumn)
            ' With HeaderClickAction.Select, a header click does nothing here, whereas the real
            ' grid selects the column.
            If column Is Nothing OrElse DisplayLayout.Override.HeaderClickAction = HeaderClickAction.Select Then Return
            Dim band As UltraGridBand = DisplayLayout.Bands(0)
            ' A column whose indicator is SortIndicator.Disabled is still sorted by a header click
            ' here, like any other column. In the real grid, Disabled keeps a header click from
            ' sorting that column.
            Dim indicator As SortIndicator = If(column.SortIndicator = SortIndicator.Ascending, SortIndicator.Descending, SortIndicator.Ascending)
            If Not ((DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti OrElse DisplayLayout.Override.HeaderClickAction = HeaderClickAction.ExternalSortMulti) AndAlso (ModifierKeys And Keys.Control) = Keys.Control) Then
                For Each other As UltraGridColumn In band.SortedColumns.Cast(Of UltraGridColumn)().ToList()
                    If other IsNot column AndAlso Not other.IsGroupByColumn Then other.SortIndicator = SortIndicator.None
                Next
            End If
            column.SortIndicator = indicator
            RaiseEvent AfterSortChange(Me, New BandEventArgs(band))
        End Sub

        Public Sub PerformAction(ByVal action As UltraGridAction)
            ' Every action other than EnterEditMode ends the edit here. The real PerformAction
            ' carries out each value of a much longer action enumeration, which includes moving
            ' between rows and cells.
            If action = UltraGridAction.EnterEditMode Then BeginEdit(True) Else EndEdit()
        End Sub

        Protected Overrides Sub OnCellBeginEdit(ByVal e As DataGridViewCellCancelEventArgs)
            MyBase.OnCellBeginEdit(e)
            Dim row As UltraGridRow = ShownRow(e.RowIndex)
            ' Only NoEdit and Disabled block editing here, and rows with either setting can still
            ' be made active. In the real grid, ActivateOnly also blocks editing (the cell can be
            ' activated and its text copied but not changed), and Disabled rows cannot be
            ' activated at all.
            If row Is Nothing OrElse TypeOf row Is UltraGridGroupByRow OrElse Columns(e.ColumnIndex).Tag Is Nothing OrElse _
                DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False OrElse row.Activation = Activation.Disabled OrElse row.Activation = Activation.NoEdit Then
                e.Cancel = True
                Return
            End If
            Dim args As New CancelEventArgs
            RaiseEvent BeforeEnterEditMode(Me, args)
            e.Cancel = args.Cancel
        End Sub

        Protected Overrides Sub OnEditingControlShowing(ByVal e As DataGridViewEditingControlShowingEventArgs)
            MyBase.OnEditingControlShowing(e)
            RemoveHandler e.Control.TextChanged, AddressOf Editor_TextChanged
            AddHandler e.Control.TextChanged, AddressOf Editor_TextChanged
            RaiseEvent AfterEnterEditMode(Me, EventArgs.Empty)
        End Sub

        Private Sub Editor_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim cell As UltraGridCell = ActiveCell
            If cell Is Nothing OrElse Not IsCurrentCellInEditMode Then Return
            cell.Column.Editor.OnValueChanged()
            RaiseEvent CellChange(Me, New CellEventArgs(cell))
        End Sub

        Protected Overrides Sub OnCellValidating(ByVal e As DataGridViewCellValidatingEventArgs)
            MyBase.OnCellValidating(e)
            Dim cell As UltraGridCell = ActiveCell
            If IsCurrentCellInEditMode AndAlso cell IsNot Nothing Then e.Cancel = cell.Column.Editor.OnBeforeExitEditMode(False)
        End Sub

        Protected Overrides Sub OnCellEndEdit(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellEndEdit(e)
            Dim column As UltraGridColumn = TryCast(Columns(e.ColumnIndex).Tag, UltraGridColumn)
            If column IsNot Nothing Then column.Editor.OnAfterExitEditMode()
        End Sub

        ''' <summary>
        ''' Escape cancels an edit through its column's editor, which raises the exit of edit mode; the
        ''' grid keeps the focus, as after an edit that ends normally.
        ''' </summary>
        Protected Overrides Function ProcessDataGridViewKey(ByVal e As KeyEventArgs) As Boolean
            If e.KeyCode <> Keys.Escape OrElse Not IsCurrentCellInEditMode OrElse ActiveCell Is Nothing Then Return MyBase.ProcessDataGridViewKey(e)
            ActiveCell.Column.Editor.ExitEditMode(True, False)
            Focus()
            Return True
        End Function

#End Region

#Region "Events raised by the rows"

        Friend Sub OnBeforeRowExpanded(ByVal e As CancelableRowEventArgs)
            RaiseEvent BeforeRowExpanded(Me, e)
        End Sub

        Friend Sub OnInitializeGroupByRow(ByVal row As UltraGridGroupByRow)
            RaiseEvent InitializeGroupByRow(Me, New InitializeGroupByRowEventArgs(row))
        End Sub

        Friend Sub OnInitializeRowsCollection(ByVal rows As RowsCollection)
            RaiseEvent InitializeRowsCollection(Me, New InitializeRowsCollectionEventArgs(rows))
        End Sub

#End Region

        Public Sub BeginUpdate()
            ' Here only the rebuild of the shown rows waits until EndUpdate, and the grid keeps
            ' painting. The real BeginUpdate stops painting until EndUpdate is called.
            updating = True
        End Sub

        Public Sub EndUpdate()
            updating = False
            RefreshRows()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ''' <summary>Shows the columns of the designed band until data is bound.</summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If DisplayLayout.Designed.Count > 0 AndAlso mDataSource Is Nothing Then DataSource = Nothing
        End Sub

        Private Sub ApplyOverride()
            Dim o As UltraGridOverride = DisplayLayout.Override
            If RowHeadersVisible <> (o.RowSelectors <> DefaultableBoolean.False) Then RowHeadersVisible = Not RowHeadersVisible
            ' SelectType.None and Default both leave multi-select on here, so rows can still be
            ' selected. The real grid allows no row selection with None.
            If MultiSelect <> (o.SelectTypeRow <> SelectType.Single) Then MultiSelect = Not MultiSelect
            If [ReadOnly] <> (o.AllowUpdate = DefaultableBoolean.False) Then [ReadOnly] = Not [ReadOnly]
        End Sub

    End Class

End Namespace
