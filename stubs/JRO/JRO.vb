' Stand-in for JRO (Jet and Replication Objects): JetEngine.CompactDatabase copies a database into
' a new, compacted file; Replica reports every database as not replicable, as SQLite files are.
Namespace JRO

    Public Enum ReplicaTypeEnum
        jrRepTypeNotReplicable = 0
        jrRepTypeDesignMaster = 1
        jrRepTypeFull = 2
        jrRepTypePartial = 3
        ' The db layer compares ReplicaType with this name for "no replica".
        jrSyncTypeNone = 0
    End Enum

    Public Interface JetEngine
        Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String)
    End Interface

    Public Class JetEngineClass
        Implements JetEngine

        ''' <summary>Writes the source database, opened exclusively, compacted into the destination file.</summary>
        Public Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String) Implements JetEngine.CompactDatabase
            Dim source As New ADODB.Connection With {.ConnectionString = SourceConnection, .Mode = ADODB.ConnectModeEnum.adModeShareExclusive}
            Dim target As Match = Regex.Match(Destconnection, "Data Source=([^;]*)", RegexOptions.IgnoreCase)
            source.Open()
            Try
                If File.Exists(target.Groups(1).Value) Then Throw source.Fail(3204, 1801, "Database '" & target.Groups(1).Value & "' already exists.")
                source.NonQuery("VACUUM INTO @p0", Path.GetFullPath(target.Groups(1).Value))
            Catch ex As SqliteException
                Throw source.Fail(ex)
            Finally
                source.Close()
            End Try
        End Sub
    End Class

    Public Class Replica
        ''' <summary>A connection string or an open connection; only kept.</summary>
        Public Property ActiveConnection As Object

        Public ReadOnly Property ReplicaType As ReplicaTypeEnum
            Get
                Return ReplicaTypeEnum.jrRepTypeNotReplicable
            End Get
        End Property

        Public ReadOnly Property ReplicaId As String
            Get
                Return Guid.Empty.ToString("B").ToUpperInvariant()
            End Get
        End Property

        Public Property DesignMasterID As String = Guid.Empty.ToString("B").ToUpperInvariant()

        ''' <summary>Replicability only matters to replicable databases; here it is not kept.</summary>
        Public Sub SetObjectReplicability(ByVal ObjectName As String, ByVal ObjectType As String, ByVal Replicability As Boolean)
        End Sub
    End Class

End Namespace
