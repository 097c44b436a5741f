' Wraps one ADO recordset over the Structures table, ordered by Category and opened when the
' object is created, with lookup, navigation, renaming, insertion and deletion on it.
' FindCurrentStructure moves the cursor to the row of the owning connection's ActiveStructureId.
' The setters and DeleteStructure act on that row, so each of them runs that search first. Writes
' need an instance created with forWrite True.
Imports ADODB
Imports elvobex.lib

Namespace db
    Partial Public Class SqlServerConnection

        Public Class StructureRecords
            Private myRS As Recordset
            Private myConn As SqlServerConnection

            Public Sub New(ByVal conn As SqlServerConnection, ByVal forWrite As Boolean)
                myConn = conn
                fetchStructures(forWrite)
            End Sub
            ''' <summary>
            ''' An open error is swallowed and leaves myRS unopened; the methods below then fail
            ''' inside their own handlers and report False. The NOWAIT write hint is used for both
            ''' access modes.
            ''' </summary>
            Private Function fetchStructures(ByVal writeAccess As Boolean) As Boolean
                Dim sql As String, hint As String

                hint = myConn.SqlTableHints(GlobalDeclarations.CursorType.cursorWrite)
                myRS = myConn.CreateGenericRS(writeAccess)
                sql = "SELECT * FROM Structures " & hint & " ORDER BY Category"
                Try
                    myRS.Open(sql)
                Catch ex As Exception
                    Exit Function
                End Try
            End Function

            ''' <summary>
            ''' Find searches forward from the current row, hence MoveFirst first; a miss leaves the
            ''' cursor at EOF. MoveFirst on an empty table raises an error, which also ends in False
            ''' through Exit Function. On success the cursor stays on the matching row.
            ''' </summary>
            Public Function FindCurrentStructure() As Boolean
                Try
                    myRS.MoveFirst()
                    myRS.Find("StructureID =" & myConn.ActiveStructureId)
                    If myRS.EOF Or myRS.BOF Then Return False
                Catch ex As Exception
                    Exit Function
                End Try
                Return True
            End Function
            Public Function existStructureWithName(ByVal StructureName As String) As Boolean
                Try
                    myRS.MoveFirst()
                    ' Single quotes in the name are doubled so the Find criterion stays one string
                    ' literal.
                    myRS.Find("StructureName='" & Replace(StructureName, "'", "''") & "'")
                    If myRS.EOF Or myRS.BOF Then Return False
                Catch ex As Exception
                    Exit Function
                End Try
                Return True
            End Function

            Public Function MoveFirst() As Boolean
                Try
                    myRS.MoveFirst()
                    Return True
                Catch
                    Return False
                End Try
            End Function

            ''' <summary>
            ''' Returns True while a row remains; at EOF it falls through and returns the default
            ''' False.
            ''' </summary>
            Public Function MoveNext() As Boolean
                myRS.MoveNext()
                If Not myRS.EOF Then
                    Return True
                End If
            End Function
            Public Function getStructureID() As Short
                getStructureID = myRS.Fields.Item("StructureID").Value
            End Function
            Public Function getStructureName() As String
                getStructureName = myRS.Fields.Item("StructureName").Value
            End Function
            ''' <summary>
            ''' Tries pattern 1, pattern 2 and so on until no structure has that name, so the bare
            ''' pattern is never proposed; with X 1 and X 2 taken, pattern X yields X 3. Without a
            ''' pattern, a localized default name is used.
            ''' </summary>
            Public Function ProposeNewStructureName(Optional ByVal pattern As String = Nothing) As String
                Dim NameExist As Boolean = True, NameCounter As Integer = 0
                Dim StructName As String

                If String.IsNullOrEmpty(pattern) Then
                    pattern = languages.Languages.GetString("SqlImportStructNewName")
                End If

                StructName = pattern
                While NameExist
                    NameCounter = NameCounter + 1
                    StructName = pattern & " " & NameCounter
                    NameExist = existStructureWithName(StructName)
                End While

                Return StructName

            End Function

            Public Function setStructureName(ByVal NewStructureName As String) As Boolean
                If FindCurrentStructure() Then
                    Try
                        myRS.Fields.Item("StructureName").Value = NewStructureName
                        myRS.Update()
                    Catch ex As Exception
                        Return False
                    End Try
                    Return True
                Else
                    Return False
                End If
            End Function
            Public Function getCategory() As String

                Dim StructCat As Object

                StructCat = myRS.Fields.Item("Category").Value
                If IsDBNull(StructCat) Then StructCat = ""
                getCategory = CStr(StructCat)

            End Function
            Public Function setCategory(ByVal NewCategory As String) As String

                If FindCurrentStructure() Then
                    Try
                        myRS.Fields.Item("Category").Value = NewCategory
                        myRS.Update()
                    Catch ex As Exception
                        setCategory = False
                        Exit Function
                    End Try
                    setCategory = True
                Else
                    Return False
                End If

            End Function

            ''' <summary>
            ''' An existing name shows a message and returns Nothing, which as a Short is 0; an
            ''' insert error also gives 0. After Update the StructureID field holds the ID the new
            ''' row received.
            ''' </summary>
            Public Function InsertNewStructure(ByVal StructureName As String, ByVal StructureCategory As String) As Short
                'Creates a new record in the Structures Table
                'Returns the ID of the new structure
                If existStructureWithName(StructureName) Then
                    AppServices.MsgBox2(myConn.myDB.AppWindow, languages.Languages.GetString("SqlImportStructDlgNameExist"), MsgBoxStyle.Exclamation, Nothing)
                    Return Nothing
                End If

                Try
                    myRS.AddNew()
                    myRS.Fields.Item("StructureName").Value = StructureName
                    myRS.Fields.Item("Category").Value = StructureCategory
                    myRS.Update()
                    InsertNewStructure = myRS.Fields.Item("StructureID").Value
                Catch ex As Exception
                    AppServices.DebugDisplayException(myConn.myDB.AppWindow, ex, NormDebug, False, Nothing, True)
                    Return Nothing
                End Try
            End Function
            ''' <summary>
            ''' Deletes only when the active structure is found; otherwise nothing changes.
            ''' </summary>
            Public Function DeleteStructure()
                If FindCurrentStructure() Then myRS.Delete()
            End Function
            Public Sub Close()
                myRS.Close()
                myRS = Nothing
                GC.Collect()
            End Sub
        End Class


    End Class
End Namespace
