' Stand-in for Infragistics.Win.UltraWinDataSource: an in-memory data source of bands (columns
' and child bands) and rows that the grid shows. SetCount makes empty rows (every value DBNull);
' InitializeDataRow is raised the first time a row's values are read, so that its owner fills it
' on demand. A changed value or row count is reported to the grid unless notifications are
' suspended.
Namespace Infragistics.Win.UltraWinDataSource

    Public Class InitializeDataRowEventArgs
        Inherits EventArgs

        Public Sub New(ByVal row As UltraDataRow)
            Me.Row = row
        End Sub

        Public ReadOnly Property Row() As UltraDataRow
    End Class

    Public Class RowEndEditEventArgs
        Inherits EventArgs
    End Class

    Public Class UltraDataColumn
        Public Sub New(ByVal key As String, ByVal dataType As Type)
            Me.Key = key
            Me.DataType = dataType
        End Sub

        Public ReadOnly Property Key() As String
        Public ReadOnly Property DataType() As Type
    End Class

    Public Class UltraDataColumnsCollection
        Implements IEnumerable

        Private ReadOnly band As UltraDataBand
        Private ReadOnly columns As New List(Of UltraDataColumn)

        Friend Sub New(ByVal band As UltraDataBand)
            Me.band = band
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return columns.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraDataColumn
            Get
                Return columns(index)
            End Get
        End Property

        ''' <summary>
        ''' A key that is already present is added again here, and lookups by key then find the
        ''' first such column; Infragistics rejects a duplicate key.
        ''' </summary>
        Public Function Add(ByVal key As String, ByVal dataType As Type) As UltraDataColumn
            Dim column As New UltraDataColumn(key, dataType)
            columns.Add(column)
            band.OnStructureChanged()
            Return column
        End Function

        Public Function Exists(ByVal key As String) As Boolean
            Return IndexOf(key) >= 0
        End Function

        ''' <summary>The index of the column with this key (ignoring case), or -1.</summary>
        Friend Function IndexOf(ByVal key As String) As Integer
            Return columns.FindIndex(Function(c) String.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return columns.GetEnumerator()
        End Function
    End Class

    Public Class UltraDataBandsCollection
        Implements IEnumerable

        Private ReadOnly parent As UltraDataBand
        Private ReadOnly bands As New List(Of UltraDataBand)

        Friend Sub New(ByVal parent As UltraDataBand)
            Me.parent = parent
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return bands.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraDataBand
            Get
                Return bands(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As UltraDataBand
            Get
                Return bands.Find(Function(b) b.Key = key)
            End Get
        End Property

        Public Function Add(ByVal key As String) As UltraDataBand
            Dim band As New UltraDataBand(key, parent.DataSource, parent)
            bands.Add(band)
            parent.OnStructureChanged()
            Return band
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return bands.GetEnumerator()
        End Function
    End Class

    Public Class UltraDataBand
        Private ReadOnly mColumns As UltraDataColumnsCollection
        Private ReadOnly mChildBands As UltraDataBandsCollection

        Friend Sub New(ByVal key As String, ByVal dataSource As UltraDataSource, ByVal parentBand As UltraDataBand)
            Me.Key = key
            Me.DataSource = dataSource
            Me.ParentBand = parentBand
            mColumns = New UltraDataColumnsCollection(Me)
            mChildBands = New UltraDataBandsCollection(Me)
        End Sub

        Public ReadOnly Property Key() As String
        Public ReadOnly Property DataSource() As UltraDataSource
        Public ReadOnly Property ParentBand() As UltraDataBand

        Public ReadOnly Property Columns() As UltraDataColumnsCollection
            Get
                Return mColumns
            End Get
        End Property

        Public ReadOnly Property ChildBands() As UltraDataBandsCollection
            Get
                Return mChildBands
            End Get
        End Property

        Friend Sub OnStructureChanged()
            DataSource.OnChanged(Nothing)
        End Sub
    End Class

    ''' <summary>The rows of a band under one parent row (or at the top), in order.</summary>
    Public Class UltraDataRowsCollection
        Implements IEnumerable

        Private ReadOnly rows As New List(Of UltraDataRow)

        Friend Sub New(ByVal band As UltraDataBand, ByVal parentRow As UltraDataRow)
            Me.Band = band
            Me.ParentRow = parentRow
        End Sub

        Public ReadOnly Property Band() As UltraDataBand
        Public ReadOnly Property ParentRow() As UltraDataRow
        Public Property Tag() As Object

        ''' <summary>Counts changes of the row set, so that a view knows when to read it again.</summary>
        Friend Property Version() As Integer

        Public ReadOnly Property Count() As Integer
            Get
                Return rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraDataRow
            Get
                Return rows(index)
            End Get
        End Property

        Friend Function IndexOf(ByVal row As UltraDataRow) As Integer
            Return rows.IndexOf(row)
        End Function

        ''' <summary>Makes the collection hold count rows: new rows are empty, rows past count are dropped.</summary>
        Public Sub SetCount(ByVal count As Integer)
            If count < rows.Count Then rows.RemoveRange(count, rows.Count - count)
            While rows.Count < count
                rows.Add(New UltraDataRow(Me))
            End While
            Changed()
        End Sub

        Public Sub Clear()
            SetCount(0)
        End Sub

        Friend Sub Remove(ByVal row As UltraDataRow)
            rows.Remove(row)
            Changed()
        End Sub

        ''' <summary>Empties every row (and its child rows), so that InitializeDataRow fills it again when it is next read.</summary>
        Public Sub ResetCachedValues()
            For Each row As UltraDataRow In rows
                row.Reset()
            Next
            Changed()
        End Sub

        Private Sub Changed()
            Version += 1
            Band.DataSource.OnChanged(Nothing)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return rows.GetEnumerator()
        End Function
    End Class

    Public Class UltraDataRow
        Private ReadOnly mParentCollection As UltraDataRowsCollection
        Private values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private childRows As New Dictionary(Of UltraDataBand, UltraDataRowsCollection)
        Private initialized As Boolean

        Friend Sub New(ByVal parentCollection As UltraDataRowsCollection)
            mParentCollection = parentCollection
        End Sub

        Public ReadOnly Property ParentCollection() As UltraDataRowsCollection
            Get
                Return mParentCollection
            End Get
        End Property

        Public ReadOnly Property Band() As UltraDataBand
            Get
                Return mParentCollection.Band
            End Get
        End Property

        Public ReadOnly Property DataSource() As UltraDataSource
            Get
                Return Band.DataSource
            End Get
        End Property

        Public ReadOnly Property ParentRow() As UltraDataRow
            Get
                Return mParentCollection.ParentRow
            End Get
        End Property

        Public ReadOnly Property Index() As Integer
            Get
                Return mParentCollection.IndexOf(Me)
            End Get
        End Property

        ''' <summary>The value of a column, by key or index; DBNull until set. Reading a row first raises InitializeDataRow.</summary>
        Default Public Property Item(ByVal column As Object) As Object
            Get
                If Not initialized Then
                    initialized = True
                    DataSource.OnInitializeDataRow(Me)
                End If
                Dim value As Object = Nothing
                If values.TryGetValue(ColumnKey(column), value) Then Return value
                Return DBNull.Value
            End Get
            Set(ByVal value As Object)
                Dim key As String = ColumnKey(column)
                ' A number given as text is kept as the number its column holds.
                Dim type As Type = Band.Columns(Band.Columns.IndexOf(key)).DataType
                If TypeOf value Is String AndAlso type.IsPrimitive Then value = Convert.ChangeType(value, type)
                values(key) = value
                DataSource.OnChanged(Me)
            End Set
        End Property

        Private Function ColumnKey(ByVal column As Object) As String
            If TypeOf column Is String Then
                If Not Band.Columns.Exists(column) Then Throw New ArgumentException("No column " & CStr(column))
                Return column
            End If
            Return Band.Columns(CInt(column)).Key
        End Function

        ''' <summary>The rows of a child band (by key, index or band) under this row.</summary>
        Public Function GetChildRows(ByVal childBand As Object) As UltraDataRowsCollection
            Dim b As UltraDataBand = TryCast(childBand, UltraDataBand)
            If b Is Nothing Then b = If(TypeOf childBand Is String, Band.ChildBands(CStr(childBand)), Band.ChildBands(CInt(childBand)))
            If b Is Nothing Then Return Nothing
            Dim rows As UltraDataRowsCollection = Nothing
            If Not childRows.TryGetValue(b, rows) Then
                rows = New UltraDataRowsCollection(b, Me)
                childRows(b) = rows
            End If
            Return rows
        End Function

        Friend Sub Reset()
            values.Clear()
            initialized = False
            For Each rows As UltraDataRowsCollection In childRows.Values
                rows.ResetCachedValues()
            Next
        End Sub
    End Class

    Public Class UltraDataSource
        Inherits Component

        Private ReadOnly mBand As UltraDataBand
        Private ReadOnly mRows As UltraDataRowsCollection
        Private suspended As Integer
        Public Event InitializeDataRow(ByVal sender As Object, ByVal e As InitializeDataRowEventArgs)

        ''' <summary>Raised for a changed row, or with Nothing when rows or columns changed.</summary>
        Friend Event DataChanged As Action(Of UltraDataRow)

        Public Sub New()
            mBand = New UltraDataBand("Band 0", Me, Nothing)
            mRows = New UltraDataRowsCollection(mBand, Nothing)
        End Sub

        Public Sub New(ByVal container As IContainer)
            Me.New()
            container.Add(Me)
        End Sub

        Public ReadOnly Property Band() As UltraDataBand
            Get
                Return mBand
            End Get
        End Property

        Public ReadOnly Property Rows() As UltraDataRowsCollection
            Get
                Return mRows
            End Get
        End Property

        Public Sub ResetCachedValues()
            mRows.ResetCachedValues()
        End Sub

        Public Sub SuspendBindingNotifications()
            suspended += 1
        End Sub

        ''' <summary>Ends a suspension; with refresh, the grid reads all rows again.</summary>
        Public Sub ResumeBindingNotifications(ByVal refresh As Boolean)
            suspended = Math.Max(suspended - 1, 0)
            If refresh Then OnChanged(Nothing)
        End Sub

        Friend Sub OnChanged(ByVal row As UltraDataRow)
            If suspended = 0 Then RaiseEvent DataChanged(row)
        End Sub

        Friend Sub OnInitializeDataRow(ByVal row As UltraDataRow)
            RaiseEvent InitializeDataRow(Me, New InitializeDataRowEventArgs(row))
        End Sub
    End Class

End Namespace
