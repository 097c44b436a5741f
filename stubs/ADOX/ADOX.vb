' Stand-in for ADOX (ADO Extensions for DDL): Catalog, Table, Column and Index over the ADODB
' stand-in. Renaming a bound table or column renames it in the file; appending a column or an
' index adds it at once. A table appended without columns is created with its first column. A GUID
' column whose "Jet OLEDB:AutoGenerate" property is True gets a new GUID in every row, and in each
' row added later.
Namespace ADOX

    Public Enum DataTypeEnum
        adSmallInt = 2
        adInteger = 3
        adDouble = 5
        adDate = 7
        adBoolean = 11
        adGUID = 72
        adVarWChar = 202
        adLongVarWChar = 203
        adLongVarBinary = 205
    End Enum

    Public Enum ColumnAttributesEnum
        adColFixed = 1
        adColNullable = 2
    End Enum

    Public Enum AllowNullsEnum
        adIndexNullsAllow = 0
    End Enum

    Public Class [Property]
        Public Property Name As String
        Public Property Value As Object
    End Class

    Public Class Properties
        Private ReadOnly mItems As New List(Of [Property])

        ''' <summary>
        ''' An unknown name adds a new empty property here, where ADOX raises an error for a name
        ''' the provider does not have.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Name As String) As [Property]
            Get
                Dim found As [Property] = mItems.Find(Function(p) p.Name.Equals(Name, StringComparison.OrdinalIgnoreCase))
                If found Is Nothing Then
                    found = New [Property] With {.Name = Name}
                    mItems.Add(found)
                End If
                Return found
            End Get
        End Property

        ''' <summary>
        ''' Does nothing in this stub; ADOX reloads the provider's properties.
        ''' </summary>
        Public Sub Refresh()
        End Sub
    End Class

    Public Class Catalog
        Private mTables As Tables
        Public Property ActiveConnection As ADODB.Connection

        Public ReadOnly Property Tables As Tables
            Get
                If mTables Is Nothing Then mTables = New Tables(Me)
                Return mTables
            End Get
        End Property

        Friend Function Fail(ByVal text As String) As COMException
            Return ActiveConnection.Fail(3265, 3265, text)
        End Function
    End Class

    Public Class Tables
        Private ReadOnly mCatalog As Catalog

        Friend Sub New(ByVal catalog As Catalog)
            mCatalog = catalog
        End Sub

        ''' <summary>An existing table, by name in any case.</summary>
        Default Public ReadOnly Property Item(ByVal Name As String) As Table
            Get
                Using reader As SqliteDataReader = mCatalog.ActiveConnection.Query("SELECT name FROM sqlite_master WHERE type = 'table' AND name = @p0 COLLATE NOCASE", Name)
                    If reader.Read() Then Return New Table With {.Catalog = mCatalog, .Created = True, .mName = reader.GetString(0)}
                End Using
                Throw mCatalog.Fail("Item cannot be found in the collection corresponding to the requested name or ordinal.")
            End Get
        End Property

        Public Sub Append(ByVal Item As Table)
            Item.Catalog = mCatalog
            For Each c As Column In Item.Columns.Pending
                Item.Columns.Append(c)
            Next
            Item.Columns.Pending.Clear()
        End Sub
    End Class

    Public Class Table
        Friend Catalog As Catalog
        Friend Created As Boolean
        Friend mName As String
        Private mColumns As Columns
        Private mIndexes As Indexes

        Public Property Name As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                If Created Then Catalog.ActiveConnection.Run("ALTER TABLE " & Quote(mName) & " RENAME TO " & Quote(value))
                mName = value
            End Set
        End Property

        Public ReadOnly Property Columns As Columns
            Get
                If mColumns Is Nothing Then mColumns = New Columns(Me)
                Return mColumns
            End Get
        End Property

        Public ReadOnly Property Indexes As Indexes
            Get
                If mIndexes Is Nothing Then mIndexes = New Indexes(Me)
                Return mIndexes
            End Get
        End Property

        Friend Shared Function Quote(ByVal name As String) As String
            Return "[" & name & "]"
        End Function
    End Class

    Public Class Columns
        Private ReadOnly mTable As Table
        Friend ReadOnly Pending As New List(Of Column)

        Friend Sub New(ByVal table As Table)
            mTable = table
        End Sub

        Default Public ReadOnly Property Item(ByVal Name As String) As Column
            Get
                Using reader As SqliteDataReader = mTable.Catalog.ActiveConnection.Query("SELECT name FROM pragma_table_info(@p0) WHERE name = @p1 COLLATE NOCASE", mTable.Name, Name)
                    If reader.Read() Then Return New Column With {.Table = mTable, .mName = reader.GetString(0)}
                End Using
                Throw mTable.Catalog.Fail("Item cannot be found in the collection corresponding to the requested name or ordinal.")
            End Get
        End Property

        ''' <summary>Adds a column (a Column, or a name with a type and size) to the table.</summary>
        Public Sub Append(ByVal Item As Object, Optional ByVal Type As DataTypeEnum = DataTypeEnum.adVarWChar, Optional ByVal DefinedSize As Integer = 0)
            Dim col As Column = TryCast(Item, Column)
            If col Is Nothing Then col = New Column With {.Name = CStr(Item), .Type = Type, .DefinedSize = DefinedSize}
            If mTable.Catalog Is Nothing Then
                Pending.Add(col)
                Return
            End If
            Dim conn As ADODB.Connection = mTable.Catalog.ActiveConnection
            Dim def As String = Table.Quote(col.Name) & " " & col.JetType()
            If mTable.Created Then
                conn.Execute("ALTER TABLE " & Table.Quote(mTable.Name) & " ADD COLUMN " & def)
            Else
                conn.Execute("CREATE TABLE " & Table.Quote(mTable.Name) & " (" & def & ")")
                mTable.Created = True
            End If
            col.Table = mTable
            If col.Type = DataTypeEnum.adGUID AndAlso True.Equals(col.Properties("Jet OLEDB:AutoGenerate").Value) Then
                conn.Run("UPDATE " & Table.Quote(mTable.Name) & " SET " & Table.Quote(col.Name) & " = " & ADODB.Engine.NewGuidSql)
                conn.RebuildTable(mTable.Name, Function(defs) defs.ConvertAll(
                    Function(d) If(ADODB.Connection.Defines(d, col.Name), d & " DEFAULT " & ADODB.Engine.NewGuidSql, d)))
            End If
        End Sub

        Public Sub Delete(ByVal Item As String)
            mTable.Catalog.ActiveConnection.Run("ALTER TABLE " & Table.Quote(mTable.Name) & " DROP COLUMN " & Table.Quote(Item))
        End Sub
    End Class

    Public Class Column
        Friend Table As Table
        Friend mName As String
        Private ReadOnly mProperties As New Properties()

        Public Property Type As DataTypeEnum = DataTypeEnum.adVarWChar
        Public Property DefinedSize As Integer
        ''' <summary>
        ''' Not read by this stub, so every column is created without NOT NULL; in ADOX a Jet column
        ''' without adColNullable refuses nulls.
        ''' </summary>
        Public Property Attributes As ColumnAttributesEnum
        ''' <summary>
        ''' Not read by this stub: a column's provider properties are reachable here without first
        ''' setting it.
        ''' </summary>
        Public Property ParentCatalog As Catalog

        Public Property Name As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                If Table IsNot Nothing Then Table.Catalog.ActiveConnection.Run("ALTER TABLE " & Table.Quote(Table.Name) & " RENAME COLUMN " & Table.Quote(mName) & " TO " & Table.Quote(value))
                mName = value
            End Set
        End Property

        ''' <summary>"Jet OLEDB:AutoGenerate" and "Default"; a default set on a stored column is kept only here.</summary>
        Public ReadOnly Property Properties As Properties
            Get
                Return mProperties
            End Get
        End Property

        Friend Function JetType() As String
            Select Case Type
                Case DataTypeEnum.adSmallInt : Return "SHORT"
                Case DataTypeEnum.adInteger : Return "LONG"
                Case DataTypeEnum.adDouble : Return "DOUBLE"
                Case DataTypeEnum.adDate : Return "DATETIME"
                Case DataTypeEnum.adBoolean : Return "BIT"
                Case DataTypeEnum.adGUID : Return "GUID"
                Case DataTypeEnum.adLongVarWChar : Return "MEMO"
                Case DataTypeEnum.adLongVarBinary : Return "LONGBINARY"
                Case Else : Return "TEXT(" & If(DefinedSize > 0, DefinedSize, 255) & ")"
            End Select
        End Function
    End Class

    Public Class Indexes
        Private ReadOnly mTable As Table

        Friend Sub New(ByVal table As Table)
            mTable = table
        End Sub

        Public Sub Append(ByVal Item As Index)
            mTable.Catalog.ActiveConnection.Execute("CREATE INDEX " & Table.Quote(Item.Name) & " ON " & Table.Quote(mTable.Name) & " (" & String.Join(", ", Item.Columns.Names.ConvertAll(AddressOf Table.Quote)) & ")")
        End Sub
    End Class

    Public Class Index
        Public Property Name As String
        Public Property IndexNulls As AllowNullsEnum
        Public ReadOnly Property Columns As New IndexColumns()
    End Class

    Public Class IndexColumns
        Friend ReadOnly Names As New List(Of String)

        Public Sub Append(ByVal Item As String)
            Names.Add(Item)
        End Sub
    End Class

End Namespace
