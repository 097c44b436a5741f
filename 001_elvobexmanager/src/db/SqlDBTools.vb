' Checks for, builds and version-gates the SQL Server schema this manager uses. DbStructureExists
' probes the Information table for rows. CreateDBStructure drops and recreates six tables from the
' private DDL builder functions, then adds three indices. ConvertDatabase compares the stored
' database version against a fixed threshold. All work goes through the DbMain passed in, and the
' module keeps no state of its own.
Imports elvobex.manager.db.SQLServer

Namespace db
	''' <summary>
	''' Provides various functions for manipulating the DB structure in Sql Server
	''' Dependent on the DBVersion of the DB!
	''' </summary>
	''' <remarks>
	''' </remarks>
	Module SqlDBTools

		''' <summary>
		''' Returns True only when the Information table holds at least one row. A missing table or
		''' any error while opening the recordset is swallowed and gives False.
		''' </summary>
		Public Function DbStructureExists(ByVal db As DbMain) As Boolean
			Dim lngResult As Integer

			' The hints for a forward-only cursor are appended to the SELECT so the probe reads
			' the table in a single pass.
			Dim sqlHints As String = db.SqlTableHints(GlobalDeclarations.CursorType.ForwardOnly)

			Dim rsDocs As ADODB.Recordset
			Try
				rsDocs = db.CreateGenericRS(False, True)
				rsDocs.Open("SELECT * FROM Information " & sqlHints)
				lngResult = rsDocs.RecordCount
			Catch
				' Catch exception and set lngResult to 0
				' Actually not to nice, but SQL Server doesn't seem to produce any better errors handlers!
			Finally
				Try
					' Close is wrapped in its own Try so that a failure here, for example when the
					' recordset never opened, does not escape the Finally block.
					rsDocs.Close()
				Catch ex As Exception
					' Ignore errors in Finally Block
				End Try
				rsDocs = Nothing
				GC.Collect()
			End Try

			' For example, three rows give 3 > 0, which is True. When an exception is caught,
			' lngResult keeps its default of 0 and the result is False.
			Return lngResult > 0

		End Function

		''' <summary>
		''' Creates the database structure but only if the basic elements aren't there.
		''' </summary>
		''' <param name="db">db where the structure will be created</param>
		''' <returns>true if successful</returns>
		''' <remarks>
		''' Does create additional indices and the like. Also worth to notice
		''' that we do not give a GUID here explicitly as the server will
		''' create it automatically. 
		''' </remarks>
		''' <history>
		''' 05/04/03 new
		''' </history>
		Public Function CreateDBStructure(ByRef db As DbMain) As Boolean
			' Each table is dropped before it is created, so running this on an existing database
			' replaces the tables and discards their data. Type 'U' limits the check to user
			' tables.
			Try
				db.Execute("IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[Nodes]') AND type in (N'U')) DROP TABLE [Nodes]")
				db.Execute("IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[Items]') AND type in (N'U')) DROP TABLE [Items]")
				db.Execute("IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[Information]') AND type in (N'U')) DROP TABLE [Information]")
				db.Execute("IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[Log]') AND type in (N'U')) DROP TABLE [Log]")
				db.Execute("IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[Switchboard Items]') AND type in (N'U')) DROP TABLE [Switchboard Items]")
				db.Execute("IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[Structures]') AND type in (N'U')) DROP TABLE [Structures]")

				' None of this DDL declares foreign keys, so the order in which the tables are
				' created does not matter.
				db.Execute(getNodesString())
				db.Execute(getItemsString())
				db.Execute(getInformationString())
				db.Execute(getLogString())
				db.Execute(getStructuresString())
				db.Execute(getSwitchboardItemsString())

				Dim strCreateString As String
				' Add indices

				' Index anlegen: Nodes
				strCreateString = "CREATE NONCLUSTERED INDEX [Nodes_Index_StructureID] ON [Nodes]([NodeStructureID] ASC) WITH (PAD_INDEX  = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, IGNORE_DUP_KEY = OFF, ONLINE = OFF) ON [PRIMARY]"
				' The indices must come after the CREATE TABLE statements because they reference
				' those tables and columns.
				db.Execute(strCreateString)

				' Index anlegen: Items
				strCreateString = "CREATE NONCLUSTERED INDEX [Items_Index_StructureID] ON [Items]([ItemStructureID] ASC) WITH (PAD_INDEX  = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, IGNORE_DUP_KEY = OFF, ONLINE = OFF) ON [PRIMARY]"
				db.Execute(strCreateString)
				' Index anlegen: Items Path
				strCreateString = "CREATE NONCLUSTERED INDEX [Items_Index_Path] ON [Items]([Path] ASC) WITH (PAD_INDEX  = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, IGNORE_DUP_KEY = OFF, ONLINE = OFF) ON [PRIMARY]"
				' The index follows the column's CI_AI collation, so lookups on Path ignore both
				' case and accents.
				db.Execute(strCreateString)

				' The function name is assigned as the return value; the Catch path returns False
				' instead.
				CreateDBStructure = True

			Catch exp As Exception
				' Any failure is reported and the function returns False. Statements that already
				' ran stay applied, because no transaction is opened here.
				elvobex.lib.AppServices.DebugDisplayException(db.AppWindow, exp, GlobalDeclarations.NormDebug, False)
				Return False
			End Try
		End Function

		Private Function getNodesString() As String
			' ID has no IDENTITY, so every insert must supply it. ItemGUID defaults to newid().
			' ListChildren, StructChildren and NodeStructureID have no defaults and must also be
			' given.
			Return "CREATE TABLE [Nodes]([ID] [int] NOT NULL," & _
				"[ParentID] [int] NULL DEFAULT ((0))," & _
				"[Pos] [float] NULL DEFAULT ((0))," & _
				"[NodeReadOnly] [smallint] NULL DEFAULT ((0))," & _
				"[ItemGUID] [uniqueidentifier] NOT NULL DEFAULT (newid())," & _
				"[Fertile] [bit] NOT NULL DEFAULT ((0))," & _
				"[ListChildren] [smallint] NOT NULL," & _
				"[StructChildren] [smallint] NOT NULL," & _
				"[StructElem] [bit] NOT NULL DEFAULT ((0))," & _
				"[ListElem] [bit] NOT NULL DEFAULT ((0))," & _
				"[NodeStructureID] [smallint] NOT NULL," & _
				"CONSTRAINT [Nodes_PK] PRIMARY KEY CLUSTERED ([ID] ASC) " & _
				"WITH (PAD_INDEX  = OFF, IGNORE_DUP_KEY = OFF) ON [PRIMARY]) ON [PRIMARY]"
		End Function

		Private Function getItemsString() As String
			' Items is clustered on GUID, which defaults to newid(). Path is nvarchar(400) with
			' the Latin1_General_CI_AI collation, so comparisons on it ignore case and accents.
			Return "CREATE TABLE [Items]([Target] [nvarchar](250) NULL, " & _
				"[SortPriority] [int] NULL DEFAULT ((0))," & _
				"[Text] [ntext] NULL," & _
				"[RefDate] [datetime] NULL," & _
				"[ReadOnly] [smallint] NULL DEFAULT ((0))," & _
				"[TargetType] [int] NULL," & _
				"[DocType] [int] NULL," & _
				"[Title] [nvarchar](200) NULL," & _
				"[TextFormat] [smallint] NOT NULL," & _
				"[GUID] [uniqueidentifier] NOT NULL DEFAULT (newid())," & _
				"[ParentCount] [smallint] NOT NULL," & _
				"[Path] [nvarchar](" & 400 & ") COLLATE Latin1_General_CI_AI NULL," & _
				"[Icon] [image] NULL," & _
				"[Provider] [smallint] NOT NULL," & _
				"[SourceProvider] [smallint] NOT NULL DEFAULT ((0))," & _
				"[SourcePath] [nvarchar](max) NULL," & _
				"[ItemStructureID] [smallint] NOT NULL," & _
				"CONSTRAINT [guid] PRIMARY KEY CLUSTERED ([GUID] ASC) " & _
				"WITH (PAD_INDEX  = OFF, IGNORE_DUP_KEY = OFF) ON [PRIMARY]) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
		End Function

		Private Function getInformationString() As String
			' Information is the table DbStructureExists counts rows in. Its ID is an IDENTITY
			' column starting at 1, so inserts leave it out.
			Return "CREATE TABLE [Information](" & _
				"[ID] [int] IDENTITY(1,1) NOT NULL," & _
				"[Parameter] [nvarchar](250) NULL," & _
				"[Wert1] [nvarchar](250) NULL," & _
				"[Wert2] [ntext]  NULL," & _
				"[Wert3] [int] NULL DEFAULT ((0))," & _
				"[Binary] [image] NULL," & _
				"[StructureID] [smallint] NULL DEFAULT ((0))," & _
				"CONSTRAINT [Information_PK] PRIMARY KEY NONCLUSTERED ([ID] ASC)" & _
				"WITH (PAD_INDEX  = OFF, IGNORE_DUP_KEY = OFF) ON [PRIMARY]" & _
				")ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
		End Function

		Private Function getLogString() As String
			' Log declares no primary key, so duplicate rows are allowed. GUID defaults to
			' newid().
			Return "CREATE TABLE [Log](" & _
				"[Date] [datetime] NOT NULL," & _
				"[Action] [smallint] NOT NULL," & _
				"[Mode] [smallint] NOT NULL," & _
				"[User] [nvarchar](30) NOT NULL," & _
				"[NodeID] [int] NOT NULL," & _
				"[GUID] [uniqueidentifier] NOT NULL DEFAULT (newid())" & _
				") ON [PRIMARY]"
		End Function

		Private Function getStructuresString() As String
			' StructureID is an IDENTITY column starting at 1 with step 1. StructureName is
			' required.
			Return "CREATE TABLE [Structures](" & _
				"[StructureID] [int] IDENTITY(1,1) NOT NULL," & _
				"[StructureName] [nvarchar](200) NOT NULL," & _
				"[Category] [nvarchar](200) NULL" & _
				") ON [PRIMARY]"
		End Function

		Private Function getSwitchboardItemsString() As String
			' The key is the pair SwitchboardID and ItemNumber, so one switchboard cannot hold two
			' rows with the same ItemNumber.
			Return "CREATE TABLE [Switchboard Items](" & _
				"[SwitchboardID] [int] NOT NULL," & _
				"[ItemNumber] [smallint] NOT NULL DEFAULT ((0))," & _
				"[ItemText] [nvarchar](255) NULL," & _
				"[Command] [smallint] NULL," & _
				"[Argument] [nvarchar](255) NULL," & _
				"CONSTRAINT [Switchboard_Items_PK] PRIMARY KEY NONCLUSTERED ([SwitchboardID] ASC,[ItemNumber] ASC) " & _
				"WITH (PAD_INDEX  = OFF, IGNORE_DUP_KEY = OFF) ON [PRIMARY]" & _
				") ON [PRIMARY]"
		End Function

#Disable Warning
		''' <summary>
		''' Converts the database to the current version
		''' </summary>
		''' <param name="db">Db to convert</param>
		''' <param name="progressUI">IProgressUI</param>
		''' <returns>True=sucessful</returns>
		''' <remarks></remarks>
		Public Function ConvertDatabase(ByRef db As DbMain, ByVal progressUI As elvobex.lib.IProgressUI) As Boolean

			progressUI.SetInfo("Convert Database")
			' The version string comes from the SQL Server connection wrapper and is used only in
			' the comparison below.
			Dim myVer As String = db.SqlServerConnection.getDBVersion()

			' A stored version such as "3.50.0100", if VerLessThan reports it below "4.00.0170",
			' sets the progress maximum to 2 and the function returns True.
			If elvobex.lib.Util.VerLessThan(myVer, "4.00.0170") Then
				progressUI.SetMaxProgress(2, True)
			Else
				' A version of "4.00.0170" or any other value not reported as lower is thrown to
				' the caller as an exception rather than returned as False.
				Throw New System.Exception("Die Datenbank hat eine nicht konvertierbare Version!")
			End If

			' On Error Resume Next

			Return True
		End Function
#Enable Warning
	End Module
End Namespace
