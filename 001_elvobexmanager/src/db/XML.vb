' Serialises selected tree nodes, their subtrees and their attached items into a clipboard XML
' string, and rebuilds them from such a string inside a database transaction. Copy writes one Node
' element per selected ID under an Elvobex_Clipboard root. InternalCopy recurses through children,
' and CopyRefInfo, CreateTextNode and CreateDataNode fill each Item element. Paste parses the
' string and calls InternalPaste for every top-level Node element; InternalPaste creates or reuses
' the item, adds a node record and recurses into nested Node elements, and Paste then attaches the
' new root under the target parent. Both directions find child elements by position through
' XMLNodeEnum, itembegin and XMLItemEnum, so the write order in the copy methods must match those
' enums.
Imports System.Xml
Imports System.Xml.XPath


Namespace DB
    Public Class XML
        ''' <summary>
        ''' Shared by all four copy and paste methods: set on cancel or on a failure, and checked
        ''' after every recursive call so that each level unwinds; Copy and Paste reset it at their
        ''' start.
        ''' </summary>
        Private myError As Boolean  'Gibt an, ob ein Fehlerzusand aufgetreten ist
        ''' <summary>
        ''' GUIDs of existing items that Replace mode reused and overwrote; cleared at the start of
        ''' Paste and handed to trans.ConflictList on success.
        ''' </summary>
        Private myConflictList As New ArrayList
        ''' <summary>
        ''' Number of descendants InternalCopy serialised under the current top-level node; written
        ''' as the AnzahlKinder attribute that Paste uses to size its progress bar.
        ''' </summary>
        Private myAnzahlKnoten As Integer
        ''' <summary>
        ''' Recursion depth of InternalCopy; only depth 1 (the direct children of a selected node)
        ''' drives the progress bar, so nested levels do not move it.
        ''' </summary>
        Private myRekDeep As Integer
        ''' <summary>
        ''' Progress UI taken from the database at the start of Copy or Paste and reused by the
        ''' recursive helpers for cancel checks and updates.
        ''' </summary>
        Private myProgress As [lib].IProgressUI
        ''' <summary>
        ''' NodeID of the first record InternalPaste creates for the current top-level element,
        ''' which is the root of the pasted subtree; Paste resets it to 0 before each element and
        ''' treats 0 as nothing created.
        ''' </summary>
        Public RootNodeID As Integer = 0

        ''' <summary>
        ''' Index of the Item element inside a Node element: it follows the ten node fields at
        ''' positions 0 to 9 of XMLNodeEnum, and nested Node elements start right after it.
        ''' </summary>
        Private Const itembegin As Integer = 10

        ''' <summary>
        ''' Returns the clipboard XML for the given node IDs, or Nothing when the user cancels. Each
        ''' selected node gets its own top-level Node element holding the ten fields, an optional
        ''' Item and its whole subtree. Database access errors are rethrown unchanged; other errors
        ''' are wrapped in a Catastrophe. The progress text casts Nodes to NodeIdList, so the
        ''' argument must be that type.
        ''' </summary>
        Function Copy(ByVal DB As DbMain, ByVal Nodes As IEnumerable, ByVal sourceBasePath As String) As String
            Dim XmlDoc As New XmlDocument
            Dim XmlRoot As XmlElement
            Dim XmlData As System.Xml.XmlElement
            Dim Wert As System.Xml.XmlText
            Dim Ergebnis As System.Xml.XmlElement  'XML-Element, der das Ergebnis der Copy Methode zurückliefert
            Dim NodeCursor As Cursor = Nothing
            Dim bHyperlinksEnabled As Boolean = DB.Properties.IsHyperlinkEnabled

            Dim itemCursor As Cursor = Nothing
            Dim icon As ImageUnion
            Dim Count As Decimal = 0

            ' Reset so that a cancel left over from an earlier run on this instance does not abort
            ' this one at once.
            myError = False

            Try

                itemCursor = DB.CreateCursor(DataFeaturesEnum.dtNone, CursorType.ctStatic)
                itemCursor.FetchItemsTable()
                NodeCursor = DB.CreateCursor(DataFeaturesEnum.dtNone, CursorType.ctStatic)
                NodeCursor.FetchNodesTable()
                myProgress = DB.GetProgressUI
                ' ChildNodes(0) of a document loaded from this one-element string is the root
                ' element itself.
                XmlDoc.LoadXml("<Elvobex_Clipboard/>")
                XmlRoot = XmlDoc.ChildNodes(0)

                ' Stored on the root and read back by Paste.
                XmlRoot.SetAttribute("sourceBasePath", sourceBasePath)

                myProgress.BeginUI(True)
                For Each NodeID As Integer In Nodes
                    ' Checked before every selected node; on cancel the partly built document is
                    ' cleared and Nothing tells the caller that no clipboard data exists.
                    If myProgress.QueryCancel Or myError Then
                        myError = True
                        myProgress.EndUI()
                        XmlDoc.RemoveAll()
                        Return Nothing 'Wenn Abgebrochen wurde
                    End If
                    Count += 1
                    myProgress.SetInfo(languages.Languages.GetString(2000, Count, CType(Nodes, NodeIdList).Count))
                    ' Restarted for every selected node, so AnzahlKinder counts only that node's
                    ' own descendants.
                    myAnzahlKnoten = 0

                    ' The id attribute is a label only; Paste reads the fields by position and
                    ' does not use it.
                    Ergebnis = XmlDoc.CreateElement("Node")
                    Ergebnis.SetAttribute("id", NodeID.ToString)

                    NodeCursor.MoveToNodeID(NodeID)
                    With NodeCursor.StructureRec
                        .TryLock(ReadWriteEnum.rwRead, True)

                        ' The ten field elements below must keep this exact order, because
                        ' InternalPaste reads them by the indices in XMLNodeEnum (id 0 through
                        ' ItemGUID 9).
                        XmlData = XmlDoc.CreateElement("id")
                        Wert = XmlDoc.CreateTextNode(.NodeID.ToString)
                        XmlData.AppendChild(Wert)
                        Ergebnis.AppendChild(XmlData)

                        XmlData = XmlDoc.CreateElement("parentid")
                        Wert = XmlDoc.CreateTextNode(.ParentID.ToString)
                        XmlData.AppendChild(Wert)
                        Ergebnis.AppendChild(XmlData)

                        XmlData = XmlDoc.CreateElement("pos")
                        Wert = XmlDoc.CreateTextNode(.Pos.ToString)
                        XmlData.AppendChild(Wert)
                        Ergebnis.AppendChild(XmlData)

                        XmlData = XmlDoc.CreateElement("Fertile")
                        Wert = XmlDoc.CreateTextNode(.Fertile.ToString)
                        XmlData.AppendChild(Wert)
                        Ergebnis.AppendChild(XmlData)

                        XmlData = XmlDoc.CreateElement("structelem")
                        Wert = XmlDoc.CreateTextNode(.StructElem.ToString)
                        XmlData.AppendChild(Wert)
                        Ergebnis.AppendChild(XmlData)

                        XmlData = XmlDoc.CreateElement("listelem")
                        Wert = XmlDoc.CreateTextNode(.ListElem.ToString)
                        XmlData.AppendChild(Wert)
                        Ergebnis.AppendChild(XmlData)

                        ' Named NodeReadOnly here but ReadOnly in InternalCopy; Paste reads index
                        ' 6 by position only, so the name does not matter there.
                        XmlData = XmlDoc.CreateElement("NodeReadOnly")
                        Wert = XmlDoc.CreateTextNode(.NodeReadOnlyFlag.ToString)
                        XmlData.AppendChild(Wert)
                        Ergebnis.AppendChild(XmlData)

                        XmlData = XmlDoc.CreateElement("listchildren")
                        Wert = XmlDoc.CreateTextNode(.ListChildren.ToString)
                        XmlData.AppendChild(Wert)
                        Ergebnis.AppendChild(XmlData)

                        XmlData = XmlDoc.CreateElement("structchildren")
                        Wert = XmlDoc.CreateTextNode(.StructChildren.ToString)
                        XmlData.AppendChild(Wert)
                        Ergebnis.AppendChild(XmlData)

                        ' For a node without an item the element is left with no text child;
                        ' InternalPaste takes a text-less ItemGUID element to mean a plain node
                        ' with no Item element at itembegin.
                        XmlData = XmlDoc.CreateElement("ItemGUID")
                        If .ItemGUID IsNot ZeroGUID Then
                            Wert = XmlDoc.CreateTextNode(.ItemGUID.ToString("B"))
                            XmlData.AppendChild(Wert)
                        End If
                        Ergebnis.AppendChild(XmlData)

                    End With

                    If Not (NodeCursor.StructureRec.ItemGUID Is ZeroGUID) Then
                        itemCursor.MoveToGUID(NodeCursor.StructureRec.ItemGUID)

                        Dim ItemNode As XmlElement
                        ItemNode = XmlDoc.CreateElement("Item")

                        ' The Item element must be attached to Ergebnis before CopyRefInfo runs,
                        ' because for softlinks CopyRefInfo writes into its parent's node fields
                        ' through parent.ParentNode.
                        Ergebnis.AppendChild(ItemNode)

                        With itemCursor.StructureRec
                            .TryLock(ReadWriteEnum.rwRead, True)

                            ' Item children are written in XMLItemEnum order: guid 0 here,
                            ' CopyRefInfo adds positions 1 to 12, and ReadOnly, KeyWords and Icon
                            ' take 13, 14 and 15.
                            XmlData = XmlDoc.CreateElement("guid")
                            Wert = XmlDoc.CreateTextNode(.GUID.ToString("B"))
                            XmlData.AppendChild(Wert)
                            ItemNode.AppendChild(XmlData)

                            'Tragen die Inhaltsdaten als RefInfo ein (Target, TargetType, Path, RefDate etc)
                            CopyRefInfo(DB, ItemNode, XmlDoc, .LockedCopy, bHyperlinksEnabled)

                            XmlData = XmlDoc.CreateElement("ReadOnly")
                            Wert = XmlDoc.CreateTextNode(.ReadOnlyFlag.ToString)
                            XmlData.AppendChild(Wert)
                            ItemNode.AppendChild(XmlData)

                            XmlData = XmlDoc.CreateElement("KeyWords")
                            Wert = XmlDoc.CreateTextNode("")
                            XmlData.AppendChild(Wert)
                            ItemNode.AppendChild(XmlData)


                            ' The icon bytes are Base64-encoded inside a CDATA section;
                            ' InternalPaste decodes them with Convert.FromBase64String.
                            XmlData = XmlDoc.CreateElement("Icon")
                            icon = .Icon
                            Dim cdata As XmlCDataSection
                            cdata = XmlDoc.CreateCDataSection(Convert.ToBase64String(icon.ToBinary))

                            XmlData.AppendChild(cdata) 'In ein CDATA Section does the trick
                            ItemNode.AppendChild(XmlData)

                        End With
                    End If

                    ' The depth is reset so that the first InternalCopy level counts as 1 and sets
                    ' the progress maximum.
                    myRekDeep = 0
                    ' InternalCopy appends the subtree to Ergebnis and returns that same element,
                    ' so XmlData is the finished Node element unless the copy was cancelled.
                    XmlData = InternalCopy(DB, NodeID, XmlDoc, Ergebnis, bHyperlinksEnabled)

                    If myError Then Return Nothing 'Wenn Abgebrochen wurde

                    XmlDoc.DocumentElement.AppendChild(XmlData)
                    ' The attribute goes on the element just appended; for example, a selected
                    ' node with 2 children and 1 grandchild gets AnzahlKinder = 3.
                    CType(XmlDoc.DocumentElement.LastChild, XmlElement).SetAttribute("AnzahlKinder", myAnzahlKnoten)
                Next
                myProgress.EndUI()
                Copy = XmlDoc.OuterXml
            Catch dae As DBAccessException
                Copy = Nothing 'Wenn Abgebrochen wurde
                Throw
            Catch ex As Exception
                Copy = Nothing 'Wenn Abgebrochen wurde
                Throw New [lib].ex.Catastrophe("Fataler Fehler:" & vbNewLine & ex.Message, ex)
            Finally
                ' The cursors are closed on every exit path, including an early return on cancel.
                If itemCursor IsNot Nothing AndAlso itemCursor.IsOpen Then itemCursor.Close()
                If NodeCursor IsNot Nothing AndAlso NodeCursor.IsOpen Then NodeCursor.Close()
            End Try
        End Function

        ''' <summary>
        ''' Appends one Node element for each child of Start to Knoten and recurses depth-first into
        ''' children that have their own children, so nesting in the XML mirrors the tree. It
        ''' returns Knoten on success. On cancel it returns a placeholder element at the level where
        ''' the cancel was seen, and Nothing from every level above. myAnzahlKnoten grows by one for
        ''' each record visited.
        ''' </summary>
        Function InternalCopy(ByVal DB As DbMain, ByVal Start As Integer, ByRef Wurzel As XmlDocument, ByVal Knoten As XmlElement, ByVal bHyperlinksEnabled As Boolean) As XmlElement
            Dim NodeCursor As Cursor = Nothing
            Dim Record As StructureRecord
            Dim XmlNode As XmlElement
            Dim XmlData As XmlElement
            Dim Icon As ImageUnion
            Dim Wert As XmlText

            Dim Stream As New IO.MemoryStream

            Try
                ' Each recursion level opens its own static cursor over the children and closes it
                ' in Finally.
                NodeCursor = DB.TreeModel.FetchChildren(Start, DataFeaturesEnum.dtNone, CursorType.ctStatic)

                myRekDeep += 1
                ' At the first level the maximum is the number of direct children, and
                ' UpdateProgress below advances by one per direct child. For example, 4 children
                ' give steps of one quarter, whatever the size of their subtrees.
                If myRekDeep = 1 Then myProgress.SetMaxProgress(NodeCursor.RecordCount(), True)

                For Each Record In NodeCursor
                    ' The cancel check runs for every record at every depth, so a cancel inside a
                    ' deep subtree stops the whole copy.
                    If myProgress.QueryCancel Or myError Then
                        myError = True
                        myProgress.EndUI()
                        ' The placeholder is never appended: callers see myError and discard it.
                        Return Wurzel.CreateElement("nix")
                    End If
                    myAnzahlKnoten += 1
                    If myRekDeep = 1 Then myProgress.UpdateProgress(1)
                    ' Same ten fields and order as in Copy, so nested nodes and top-level nodes
                    ' are read with the same XMLNodeEnum indices.
                    XmlNode = Wurzel.CreateElement("Node")

                    With Record

                        .TryLock(ReadWriteEnum.rwRead, True)

                        XmlNode.SetAttribute("id", .NodeID.ToString)

                        XmlData = Wurzel.CreateElement("id")
                        Wert = Wurzel.CreateTextNode(.NodeID.ToString)
                        XmlData.AppendChild(Wert)
                        XmlNode.AppendChild(XmlData)

                        XmlData = Wurzel.CreateElement("parentid")
                        Wert = Wurzel.CreateTextNode(.ParentID.ToString)
                        XmlData.AppendChild(Wert)
                        XmlNode.AppendChild(XmlData)

                        XmlData = Wurzel.CreateElement("pos")
                        Wert = Wurzel.CreateTextNode(.Pos.ToString)
                        XmlData.AppendChild(Wert)
                        XmlNode.AppendChild(XmlData)

                        XmlData = Wurzel.CreateElement("Fertile")
                        Wert = Wurzel.CreateTextNode(.Fertile.ToString)
                        XmlData.AppendChild(Wert)
                        XmlNode.AppendChild(XmlData)

                        XmlData = Wurzel.CreateElement("structelem")
                        Wert = Wurzel.CreateTextNode(.StructElem.ToString)
                        XmlData.AppendChild(Wert)
                        XmlNode.AppendChild(XmlData)

                        XmlData = Wurzel.CreateElement("listelem")
                        Wert = Wurzel.CreateTextNode(.ListElem.ToString)
                        XmlData.AppendChild(Wert)
                        XmlNode.AppendChild(XmlData)

                        XmlData = Wurzel.CreateElement("ReadOnly")
                        Wert = Wurzel.CreateTextNode(.NodeReadOnlyFlag.ToString)
                        XmlData.AppendChild(Wert)
                        XmlNode.AppendChild(XmlData)

                        XmlData = Wurzel.CreateElement("listchildren")
                        Wert = Wurzel.CreateTextNode(.ListChildren.ToString)
                        XmlData.AppendChild(Wert)
                        XmlNode.AppendChild(XmlData)

                        XmlData = Wurzel.CreateElement("structchildren")
                        Wert = Wurzel.CreateTextNode(.StructChildren.ToString)
                        XmlData.AppendChild(Wert)
                        XmlNode.AppendChild(XmlData)

                        ' Unlike Copy, the GUID text is written without a zero check here; whether
                        ' InternalPaste sees an Item depends on this element having a text child.
                        XmlData = Wurzel.CreateElement("ItemGUID")
                        Wert = Wurzel.CreateTextNode(.ItemGUID.ToString("B"))
                        XmlData.AppendChild(Wert)
                        XmlNode.AppendChild(XmlData)

                    End With

                    ' The record from FetchChildren carries both node and item fields (GUID,
                    ' ReadOnlyFlag, Icon, Note), so no separate item cursor is needed at this
                    ' level.
                    If Record.ItemGUID.ToString.Equals("") = False Then
                        Dim ItemNode As XmlElement
                        Dim itemIDnode As XmlElement
                        ItemNode = Wurzel.CreateElement("Item")
                        itemIDnode = Wurzel.CreateElement("guid")

                        ' Attached before CopyRefInfo for the same reason as in Copy: the softlink
                        ' branch there reaches the node fields through the Item's parent.
                        XmlNode.AppendChild(ItemNode)

                        Wert = Wurzel.CreateTextNode(Record.GUID.ToString("B"))
                        itemIDnode.AppendChild(Wert)
                        ItemNode.AppendChild(itemIDnode)

                        'Tragen die Inhaltsdaten als RefInfo ein (Target, TargetType, Path, RefDate etc)
                        CopyRefInfo(DB, ItemNode, Wurzel, Record, bHyperlinksEnabled)

                        XmlData = Wurzel.CreateElement("ReadOnly")
                        Wert = Wurzel.CreateTextNode(Record.ReadOnlyFlag.ToString)
                        XmlData.AppendChild(Wert)
                        ItemNode.AppendChild(XmlData)

                        XmlData = Wurzel.CreateElement("KeyWords")
                        Wert = Wurzel.CreateTextNode("")
                        XmlData.AppendChild(Wert)
                        ItemNode.AppendChild(XmlData)

                        XmlData = Wurzel.CreateElement("Icon")
                        Icon = Record.Icon
                        Dim cdata As XmlCDataSection
                        cdata = Wurzel.CreateCDataSection(Convert.ToBase64String(Icon.ToBinary))

                        XmlData.AppendChild(cdata) 'In ein CDATA Section does the trick
                        ItemNode.AppendChild(XmlData)

                    End If

                    ' The node is appended before its children are copied into it, so each child
                    ' ends up nested inside its own parent element.
                    Knoten.AppendChild(XmlNode)

                    If Record.HasChildNodes Then
                        ' The recursive call returns XmlNode itself; appending it again to Knoten
                        ' moves it within the same parent, where it is already the last child, so
                        ' the order does not change.
                        XmlData = InternalCopy(DB, Record.NodeID, Wurzel, XmlNode, bHyperlinksEnabled)
                        If myError Then Return Nothing 'Wenn Abgebrochen wurde
                        Knoten.AppendChild(XmlData)
                    End If
                Next

                ' Only decremented on the normal path; a cancel leaves the depth wrong, but Copy
                ' resets it before the next selected node.
                myRekDeep -= 1

                Return Knoten
            Catch dae As DBAccessException
                Throw
            Finally
                If NodeCursor IsNot Nothing Then NodeCursor.Close()
            End Try

        End Function

        ''' <summary>
        ''' Appends the Item children at positions 1 to 12 of XMLItemEnum from the record's document
        ''' info. A softlink is not copied as a link: its target is resolved and turned into a
        ''' hyperlink to this project, or into a plain normal entry, so the pasted copy does not
        ''' depend on the source link.
        ''' </summary>
        Sub CopyRefInfo(ByVal db As DbMain, ByVal parent As XmlElement, ByVal doc As XmlDocument, ByVal record As StructureRecord, ByVal bHyperlinksEnabled As Boolean)
            Dim di As DocInfoManagerDb

            di = New DocInfoManagerDb(db)
            di.ReadFromDb(record)

            ' For a softlink, tmp receives the resolved target. At the end of this branch the text
            ' of the Node element's child at index 3 (Fertile in XMLNodeEnum) is set to True,
            ' which needs the Item to be attached already to a Node that has all ten fields.
            If di.TargetType = TargetTypeEnum.Softlink Then
                'Wenn es ein Softlink ist
                'Den Link auflösen und dessen Ziel kopieren
                Dim tmp As DocInfoManagerDb = New DocInfoManagerDb(db)
                Dim HLink As HyperlinkInfo
                Dim Link As StructureRecord
                HLink = HyperlinkInfo.FromString(record.Target)
                Link = db.TreeModel.ResolveSoftlink(record, tmp)
                Link = Nothing
                'Wird benötigt, um den Dereferenzierer nach dem Cursor aufräumen zu lassen.
                GC.Collect()
                ' An image link target becomes a normal entry with no target, which keeps only the
                ' target's display name as the title.
                If tmp.TargetType = TargetTypeEnum.Imagelink Then
                    di.DocType = DocTypeEnum.Normal
                    di.Target = ""
                    di.TargetType = TargetTypeEnum.None
                    di.SpecialDisplayName = tmp.DisplayName
                Else
                    ' With hyperlinks enabled, the stored link string gets this database's project
                    ' ID and title as the structure, so the pasted entry points back into the
                    ' source project.
                    If bHyperlinksEnabled Then
                        di.TargetType = TargetTypeEnum.Hyperlink
                        HLink.StructureID = db.GetProjectID
                        HLink.StructureName = db.GetTitle
                        di.Target = HLink.ToString
                    Else
                        ' Without hyperlinks, the entry becomes a normal item whose title is the
                        ' localized CopiedSoftlink text built from the target's display name.
                        di.DocType = DocTypeEnum.Normal
                        di.Target = ""
                        di.TargetType = TargetTypeEnum.None
                        di.SpecialDisplayName = languages.Languages.GetString("CopiedSoftlink", CObj(tmp.DisplayName))
                    End If
                End If

                'das ResolvedSoftlink Icon einsetzen
                parent.ParentNode.ChildNodes(3).ChildNodes(0).Value = CStr(True)
            End If

            ' A missing reference date stays Nothing, and CreateDataNode with enableEmptyNode True
            ' then writes an empty RefDate element, which InternalPaste skips.
            Dim sRefDate As String
            If record.RefDate Is Nothing Then
                sRefDate = Nothing
            Else
                sRefDate = CDate(record.RefDate).ToString
            End If

            ' The order of these calls fixes positions 1 to 12 of XMLItemEnum: Target, TargetType,
            ' Path, RefDate, Text (Note), SortPriority, Provider, SourceProvider, SourcePath,
            ' DocType, title and textFormat.
            CreateTextNode("Target", di.Target, doc, parent)
            CreateTextNode("TargetType", CInt(di.TargetType).ToString, doc, parent)
            ' Enum-typed values are written as their integer codes, and free-text values go into
            ' CDATA so that characters such as < and & need no escaping.
            CreateDataNode("Path", di.GlobalDocPath, doc, parent, False)
            CreateDataNode("RefDate", sRefDate, doc, parent, True)
            CreateDataNode("Text", record.Note, doc, parent, enableEmptyNode:=False)
            CreateTextNode("SortPriority", record.Priority.ToString, doc, parent)
            CreateTextNode("Provider", CInt(di.ProviderID).ToString, doc, parent)
            CreateTextNode("SourceProvider", CInt(di.SourceProviderID).ToString, doc, parent)
            CreateDataNode("SourcePath", di.SourcePath, doc, parent, enableEmptyNode:=False)
            CreateTextNode("DocType", CInt(di.DocType).ToString, doc, parent)
            CreateDataNode("title", di.SpecialDisplayName, doc, parent, enableEmptyNode:=False)
            CreateTextNode("textFormat", CInt(record.TextFormat).ToString, doc, parent)
        End Sub

        ''' <summary>
        ''' Appends an element named name under parent with value as an escaped text child.
        ''' </summary>
        Public Sub CreateTextNode(ByVal name As String, ByVal value As String, ByVal doc As XmlDocument, ByVal parent As XmlElement)
            Dim node As XmlElement
            node = doc.CreateElement(name)
            Dim text As XmlText
            text = doc.CreateTextNode(value)
            node.AppendChild(text)
            parent.AppendChild(node)
        End Sub

        ''' <summary>
        ''' Appends an element named name under parent. Its value goes into a CDATA section, except
        ''' when the value is Nothing and enableEmptyNode is True; then the element has no child.
        ''' Paste reads a childless element as a value that is not set.
        ''' </summary>
        Public Sub CreateDataNode(ByVal name As String, ByVal value As String, ByVal doc As XmlDocument, ByVal parent As XmlElement, ByVal enableEmptyNode As Boolean)
            Dim node As XmlElement
            node = doc.CreateElement(name)
            'text is datasection for text to escape special chars '<'..'>'...
            If value IsNot Nothing OrElse Not enableEmptyNode Then
                Dim text As XmlCDataSection
                text = doc.CreateCDataSection(value)
                node.AppendChild(text)
            End If
            parent.AppendChild(node)
        End Sub

        ''' <summary>
        ''' Chooses what InternalPaste does when an item with the clipboard GUID already exists.
        ''' CreateNew shares it if every compared field matches and otherwise makes a new item with
        ''' a fresh GUID. Replace shares it if the fields match and otherwise overwrites it with the
        ''' clipboard values and records a conflict. ForceNew always makes a new item.
        ''' </summary>
        Enum ClipboardPasteModeEnum
            Replace
            CreateNew
            ForceNew
        End Enum
        ''' <summary>
        ''' Inserts every top-level Node element of XMLCode under ParentID within trans and returns
        ''' True when at least one subtree was created. It returns False on cancel, when no node was
        ''' pasted, or when myError is set; these paths roll back. On an exception it rolls back,
        ''' sets the caller's trans to Nothing and rethrows. On success the transaction is left open
        ''' with its results set on it.
        ''' </summary>
        Public Function Paste(ByRef trans As Transaction, ByVal XMLCode As String, ByVal ParentID As Integer, Optional ByVal SiblingID As Object = Nothing, Optional ByVal Mode As ClipboardPasteModeEnum = ClipboardPasteModeEnum.CreateNew) As Boolean
            'Fügt einen XML Code in die Datenbank hinzu
            Dim NodeCounter As Integer
            Dim XmlDoc As New XmlDocument
            Dim XmlRoot As XmlElement

            Dim NewNodesList As New NodeIdList
            Dim sourceBasePath As String
            Dim ActionList As List(Of UndoRedo.UndoAction)
            Dim DB As DbMain
            Dim NodeCursor As Cursor = Nothing
            Dim itemCursor As Cursor = Nothing
            Dim StructureCursor As Cursor
            Dim bTextOnly As Boolean
            Dim bListOnly As Boolean

            DB = trans.db

            'XML umwandeln und Root-Knoten hernemehmen
            Try
                ' Malformed XML is reported as XMLOperationException before any transaction
                ' begins.
                XmlDoc.LoadXml(XMLCode)
                XmlRoot = XmlDoc.ChildNodes(0)
                sourceBasePath = XmlRoot.GetAttribute("sourceBasePath")
            Catch ex As XmlException
                Throw New XMLOperationException("Ungültige XML-Struktur", ex)
            End Try

            myProgress = DB.GetProgressUI
            myError = False
            myConflictList.Clear()

            myProgress.BeginUI(True)
            ' Everything from here on runs inside trans, so every later failure path calls
            ' Rollback.
            trans.Begin()

            Try
                ' Both cursors need write access because InternalPaste adds and updates item and
                ' node records through them.
                itemCursor = DB.CreateCursor(DataFeaturesEnum.dtNone, CursorType.ctDynamicWithWriteAccess)
                itemCursor.FetchItemsTable()

                NodeCursor = DB.CreateCursor(DataFeaturesEnum.dtNone, CursorType.ctDynamicWithWriteAccess)

                NodeCursor.FetchNodesTable()

                For NodeCounter = 0 To XmlDoc.ChildNodes(0).ChildNodes.Count - 1
                    myProgress.SetInfo(languages.Languages.GetString(2001, NodeCounter + 1, XmlDoc.ChildNodes(0).ChildNodes.Count))

                    ' The maximum is AnzahlKinder + 1 (the descendants plus the top-level node);
                    ' for example, AnzahlKinder = 3 gives a maximum of 4.
                    myProgress.SetMaxProgress(CDbl(CType(XmlDoc.ChildNodes(0).ChildNodes(NodeCounter), XmlElement).GetAttribute("AnzahlKinder")) + 1, True)
                    If myProgress.QueryCancel Or myError Then
                        trans.Rollback()
                        myError = True
                        myProgress.EndUI()
                        Return False 'Wenn Abgebrochen wurde
                    End If

                    ' Reset before each top-level element, so a 0 after InternalPaste means that
                    ' element created nothing.
                    RootNodeID = 0

                    Dim nodeElem As XmlElement

                    ' The structelem and listelem texts are converted into the Boolean flags by
                    ' CopyXmlValue. The flags are declared outside the loop, so an empty element
                    ' keeps the previous element's value.
                    nodeElem = CType(XmlDoc.ChildNodes(0).ChildNodes(NodeCounter), XmlElement)
                    CopyXmlValue(nodeElem, XMLNodeEnum.StructElem, bTextOnly)
                    CopyXmlValue(nodeElem, XMLNodeEnum.ListElem, bListOnly)

                    ' Elements the user may not edit are skipped silently; if all are skipped, the
                    ' transaction is rolled back below.
                    If bTextOnly And Not DB.UserAccess.EditStructure Then
                        Continue For
                    End If

                    If bListOnly And Not DB.UserAccess.EditList Then
                        Continue For
                    End If

                    ' The new subtree root gets parent 0 here and is attached to its real parent
                    ' only by AttachNode below.
                    InternalPaste(trans, NodeCursor, itemCursor, nodeElem, 0, Mode, 0)

                    If RootNodeID Then
                        NewNodesList.Add(RootNodeID)
                        ' Without a sibling, every root is attached with Nothing as sibling. With
                        ' a sibling, the first root is placed relative to SiblingID and each later
                        ' root relative to the root pasted just before it, so the clipboard order
                        ' is kept.
                        If SiblingID Is Nothing Then
                            DB.TreeModel.AttachNode(trans, RootNodeID, ParentID, False, SiblingID)
                        Else
                            If NewNodesList.Count > 1 Then
                                DB.TreeModel.AttachNode(trans, RootNodeID, ParentID, False, NewNodesList(NewNodesList.Count - 2))
                            Else
                                DB.TreeModel.AttachNode(trans, RootNodeID, ParentID, False, SiblingID)
                            End If
                        End If
                    End If

                Next

                If Not myError Then
                    trans.ConflictList = myConflictList
                    trans.NewNodesList = NewNodesList
                    trans.Mode = Mode
                    myProgress.EndUI()
                    ' Skipped elements or empty input give an empty list; the transaction is then
                    ' rolled back so nothing partial stays.
                    If NewNodesList.Count = 0 Then
                        trans.Rollback()
                        Return False
                    Else
                        Return True
                    End If

                Else
                    trans.Rollback()
                    Return False
                End If

            Catch ex As Exception
                trans.Rollback()
                myProgress.EndUI()
                ' trans is ByRef, so the caller's reference is cleared after the rollback.
                trans = Nothing
                Throw
            Finally
                If itemCursor IsNot Nothing AndAlso itemCursor.IsOpen Then itemCursor.Close()
                If NodeCursor IsNot Nothing AndAlso NodeCursor.IsOpen Then NodeCursor.Close()
            End Try
        End Function

        ''' <summary>
        ''' Creates the item (if any) and the node record for one Node element, then recurses into
        ''' the nested Node elements with the new NodeID as their parent. Node IDs and parent IDs
        ''' stored in the XML are ignored; the nesting alone decides the new structure. An error
        ''' sets myError and is rethrown.
        ''' </summary>
        Private Sub InternalPaste(ByVal trans As Transaction, ByVal nodeCursor As Cursor, ByVal itemCursor As Cursor, ByRef xmlNode As XmlElement, ByVal parentID As Integer, ByVal mode As ClipboardPasteModeEnum, ByVal level As Integer)

            Dim childID As Integer = parentID
            Dim db As DbMain = trans.db

            ' A text child in the ItemGUID field means the node carries an item, which is the Item
            ' element at index itembegin.
            If xmlNode.ChildNodes(XMLNodeEnum.ItemGUID).ChildNodes.Count Then
                'Wenn ein Eintrag erfasst wird (NodeRecord.TargetID <> 0) 'Item abspeichern 
                Dim strukturCopy As StructureRecord
                If myProgress.QueryCancel Or myError Then
                    myError = True
                    myProgress.EndUI()
                    Exit Sub 'Wenn Abgebrochen wurde
                End If
                ' Progress advances only for nodes that carry an item.
                myProgress.UpdateProgress(1)
                Try
                    Dim xmlItem As XmlNode
                    xmlItem = xmlNode.ChildNodes(itembegin)
                    With xmlItem
                        ' Looks the item up by the clipboard GUID; strukturCopy is then loaded
                        ' with the values that follow.
                        itemCursor.Seek(.ChildNodes(XMLItemEnum.GUID).ChildNodes(0).Value)
                        strukturCopy = itemCursor.StructureRec 'Werte zwischenspeichern
                        ' No item with this GUID exists in the target database, so a blank one is
                        ' added that keeps the clipboard GUID and starts with one referencing
                        ' node.
                        If Not itemCursor.HasRecord Then
                            trans.UndoActionInfoFlag = UndoRedo.UndoActionModeEnum.CreateBranch 'Nur sicherheitshalber den aktuellen Move speichern
                            itemCursor.AddNewBlank()
                            itemCursor.StructureRec.ParentCount = 1
                            If .ChildNodes(XMLItemEnum.GUID).ChildNodes.Count Then
                                itemCursor.StructureRec.GUID = New [lib].GuidString(.ChildNodes(XMLItemEnum.GUID).ChildNodes(0).Value)
                            End If
                        Else
                            strukturCopy.TryLock(ReadWriteEnum.rwModify, False)

                            ' Every listed clipboard field is compared with the existing item; And
                            ' evaluates all of them. Only a full match outside ForceNew lets the
                            ' item be shared.
                            If Not (mode = ClipboardPasteModeEnum.ForceNew) And _
                               .ChildNodes(XMLItemEnum.TargetType).ChildNodes(0).Value = strukturCopy.TargetType And _
                               .ChildNodes(XMLItemEnum.SortPriority).ChildNodes(0).Value = strukturCopy.Priority And _
                               .ChildNodes(XMLItemEnum.Provider).ChildNodes(0).Value = strukturCopy.Provider And _
                               .ChildNodes(XMLItemEnum.SourceProvider).ChildNodes(0).Value = strukturCopy.SourceProvider And _
                               .ChildNodes(XMLItemEnum.SourcePath).ChildNodes(0).Value = strukturCopy.SourcePath And _
                               .ChildNodes(XMLItemEnum.DocType).ChildNodes(0).Value = strukturCopy.DocType And _
                               .ChildNodes(XMLItemEnum.Title).ChildNodes(0).Value = strukturCopy.Title And _
                               .ChildNodes(XMLItemEnum.TextFormat).ChildNodes(0).Value = strukturCopy.TextFormat And _
                               .ChildNodes(XMLItemEnum.ReadOnlyFlag).ChildNodes(0).Value = strukturCopy.ReadOnlyFlag And _
                               .ChildNodes(XMLItemEnum.Note).ChildNodes(0).Value = strukturCopy.Note Then
                                'Entspricht dem vorhandenem Datensatz 

                                strukturCopy.CancelLock()

                                ' A shared item only gains one more parent reference; Exit Try
                                ' skips the field copy below, so the existing item keeps its data
                                ' unchanged.
                                strukturCopy.TryLock(ReadWriteEnum.rwUndoMove, False)
                                trans.UndoActionInfoFlag = UndoRedo.UndoActionModeEnum.CreateBranch  'Nur sicherheitshalber den aktuellen Move speichern
                                strukturCopy.ParentCount = strukturCopy.ParentCount + 1
                                strukturCopy.Update(False, False)
                                Exit Try 'Nur die Knotenzugehörigkeit modifizieren 
                                'InsertItem wurde nicht aufgerufen.
                            Else
                                ' The dirty state is cleared before the record is changed for
                                ' Replace or new-item mode.
                                strukturCopy.ResetDirty()

                                If mode = ClipboardPasteModeEnum.Replace Then
                                    'Den gleichen Eintrag benutzen 

                                    myConflictList.Add(.ChildNodes(XMLItemEnum.GUID).ChildNodes(0).Value)

                                    trans.UndoActionInfoFlag = UndoRedo.UndoActionModeEnum.CreateBranch 'Nur sicherheitshalber den aktuellen Move speichern
                                    strukturCopy.ParentCount = strukturCopy.ParentCount + 1
                                Else
                                    'Neu sichern 
                                    itemCursor.AddNewBlank()
                                    ' In CreateNew and ForceNew mode a new item record gets a
                                    ' fresh GUID and a single parent reference.
                                    trans.UndoActionInfoFlag = UndoRedo.UndoActionModeEnum.CreateBranch 'Nur sicherheitshalber den aktuellen Move speichern 

                                    strukturCopy.ParentCount = 1

                                    strukturCopy.GUID = [lib].GuidString.FromGuid(Guid.NewGuid)
                                    ' The new GUID is written back into both the node's ItemGUID
                                    ' field and the Item's guid field; the node creation below
                                    ' reads ItemGUID, so the new node points at the new item and
                                    ' not at the existing one.
                                    xmlNode.ChildNodes(XMLNodeEnum.ItemGUID).ChildNodes(XMLItemEnum.GUID).Value = strukturCopy.GUID.ToString("B")
                                    .ChildNodes(XMLItemEnum.GUID).ChildNodes(0).Value = strukturCopy.GUID.ToString("B")
                                End If
                            End If
                        End If

                        ' CopyXmlValue changes a field only when its XML element has a child, so
                        ' empty clipboard elements leave the record's current or blank values in
                        ' place.
                        CopyXmlValue(CType(xmlItem, XmlElement), XMLItemEnum.Target, strukturCopy.Target)
                        CopyXmlValue(CType(xmlItem, XmlElement), XMLItemEnum.TargetType, strukturCopy.TargetType)
                        CopyXmlValue(CType(xmlItem, XmlElement), XMLItemEnum.Path, strukturCopy.Path)
                        CopyXmlValue(CType(xmlItem, XmlElement), XMLItemEnum.RefDate, strukturCopy.RefDate)
                        CopyXmlValue(CType(xmlItem, XmlElement), XMLItemEnum.SortPriority, strukturCopy.Priority)
                        CopyXmlValue(CType(xmlItem, XmlElement), XMLItemEnum.Provider, strukturCopy.Provider)
                        CopyXmlValue(CType(xmlItem, XmlElement), XMLItemEnum.SourceProvider, strukturCopy.SourceProvider)
                        CopyXmlValue(CType(xmlItem, XmlElement), XMLItemEnum.SourcePath, strukturCopy.SourcePath)
                        CopyXmlValue(CType(xmlItem, XmlElement), XMLItemEnum.DocType, strukturCopy.DocType)
                        CopyXmlValue(CType(xmlItem, XmlElement), XMLItemEnum.Title, strukturCopy.Title)
                        Dim TextFormat As Object
                        ' GetXmlValue returns Nothing for an empty textFormat element, which sends
                        ' this case to the Else branch.
                        TextFormat = GetXmlValue(CType(xmlItem, XmlElement), XMLItemEnum.TextFormat)
                        ' When the clipboard format equals RichText, the record gets PlainText as
                        ' its format and the note is passed through PlainText2HTML.
                        If TextFormat IsNot Nothing AndAlso TextFormat = TextFormatEnum.RichText Then
                            strukturCopy.TextFormat = TextFormatEnum.PlainText
                            Dim TextNote As Object
                            CopyXmlValue(CType(xmlItem, XmlElement), XMLItemEnum.Note, TextNote)
                            strukturCopy.Note = [lib].Util.PlainText2HTML(CType(TextNote, String))
                        Else
                            CopyXmlValue(CType(xmlItem, XmlElement), XMLItemEnum.TextFormat, strukturCopy.TextFormat)
                            CopyXmlValue(CType(xmlItem, XmlElement), XMLItemEnum.Note, strukturCopy.Note)
                        End If

                        CopyXmlValue(CType(xmlItem, XmlElement), XMLItemEnum.KeyWords, "")

                        ' The icon is set only when the Icon element has content, and it is
                        ' decoded from the Base64 text written by Copy.
                        If .ChildNodes(XMLItemEnum.Icon).ChildNodes.Count Then
                            itemCursor.StructureRec.Icon = ImageUnion.FromBinary(Convert.FromBase64String(.ChildNodes(XMLItemEnum.Icon).ChildNodes(0).Value))
                        End If

                        itemCursor.StructureRec.SetReadOnly()
                        itemCursor.StructureRec.Update(False, False)

                    End With
                Catch ex As Exception
                    ' The item lock is released before the error goes up, and myError makes the
                    ' other levels stop.
                    itemCursor.StructureRec.CancelLock()
                    myError = True
                    Throw
                End Try
            End If

            'NodeCursor statt ItemCursor
            nodeCursor.AddNewBlank()
            With nodeCursor.StructureRec
                ' parentID is 0 for the top-level element and the new NodeID of the enclosing
                ' element for nested ones.
                .ParentID = parentID
                ' The fields ID and ParentID at positions 0 and 1, and the read-only flag at
                ' position 6, are not read back; the read-only state is set by SetNodeReadOnly
                ' below.
                CopyXmlValue(xmlNode, XMLNodeEnum.Pos, .Pos)
                CopyXmlValue(xmlNode, XMLNodeEnum.Fertile, .Fertile)
                CopyXmlValue(xmlNode, XMLNodeEnum.StructElem, .StructElem)
                CopyXmlValue(xmlNode, XMLNodeEnum.ListElem, .ListElem)
                CopyXmlValue(xmlNode, XMLNodeEnum.ListChildren, .ListChildren)
                CopyXmlValue(xmlNode, XMLNodeEnum.StructChildren, .StructChildren)
                ' The node is linked to the item only when ItemGUID has text, and that text is the
                ' GUID possibly rewritten above.
                If xmlNode.ChildNodes(XMLNodeEnum.ItemGUID).ChildNodes.Count Then
                    .ItemGUID = New [lib].GuidString(xmlNode.ChildNodes(XMLNodeEnum.ItemGUID).ChildNodes(0).Value)
                End If
            End With

            nodeCursor.StructureRec.SetNodeReadOnly()
            nodeCursor.StructureRec.Update(False, False)

            'The Aktion in UndoStack as Master marked
            'Only necessary when pasted one Node
            'Action to UndoActionList
            If level = 0 Then
                ' Only the top-level node's undo action is added to the transaction's action list
                ' and marked CreateBranch, so the whole pasted subtree is handled as one undo
                ' step.
                Dim action As UndoRedo.UndoAction
                action = nodeCursor.LastUndoAction
                action.UndoActionMode = UndoRedo.UndoActionModeEnum.CreateBranch
                trans.ActionList.Add(action)
            End If

            ' The NodeID is read after Update, so the new record's ID is used as the parent for
            ' the children.
            nodeCursor.StructureRec.TryLock(ReadWriteEnum.rwRead, True)
            childID = nodeCursor.StructureRec.NodeID

            ' The top-level node is created before any of its children, so the first ID stored
            ' here is the root of the pasted subtree.
            If RootNodeID = 0 Then
                RootNodeID = childID
            End If

            Dim xmlCount As Integer
            ' Child Node elements follow the ten node fields and, when the node has an entry, the
            ' Item element at itembegin. The nesting decides the new parent, not the stored parentid: each child
            ' gets the childID of the node just created.
            For xmlCount = If(xmlNode.ChildNodes(XMLNodeEnum.ItemGUID).ChildNodes.Count > 0, itembegin + 1, itembegin) To xmlNode.ChildNodes.Count - 1
                InternalPaste(trans, nodeCursor, itemCursor, CType(xmlNode.ChildNodes(xmlCount), XmlElement), childID, mode, level + 1)
            Next

        End Sub

        ''' <summary>
        ''' Returns the Value of the element's first child at position xmlItem, or Nothing when the
        ''' element is empty.
        ''' </summary>
        Private Function GetXmlValue(ByVal xmlNode As XmlElement, ByVal xmlItem As Integer) As Object
            If xmlNode.ChildNodes(xmlItem).ChildNodes.Count Then
                Return xmlNode.ChildNodes(xmlItem).ChildNodes(0).Value
            End If
        End Function

        ''' <summary>
        ''' Writes the Value of the element's first child at position xmlItem into target, and
        ''' leaves target unchanged when the element is empty. Because target is ByRef Object,
        ''' properties passed in such as .Pos are copied in and written back after the call, with
        ''' the string converted to the property's type.
        ''' </summary>
        Private Sub CopyXmlValue(ByVal xmlNode As XmlElement, ByVal xmlItem As Integer, ByRef target As Object)
            If xmlNode.ChildNodes(xmlItem).ChildNodes.Count Then
                target = xmlNode.ChildNodes(xmlItem).ChildNodes(0).Value
            End If
        End Sub

        ''' <summary>
        ''' Positions of the children inside an Item element, in the order Copy and InternalCopy
        ''' write them; Note (5) is the element named Text and Title (11) is title.
        ''' </summary>
        Enum XMLItemEnum
            GUID = 0
            Target = 1
            TargetType = 2
            Path = 3
            RefDate = 4
            Note = 5
            SortPriority = 6
            Provider = 7
            SourceProvider = 8
            SourcePath = 9
            DocType = 10
            Title = 11
            TextFormat = 12
            ReadOnlyFlag = 13
            KeyWords = 14
            Icon = 15
        End Enum

        ''' <summary>
        ''' Positions of the ten field elements at the start of every Node element; ItemGUID at 9 is
        ''' followed by the Item element at itembegin (10).
        ''' </summary>
        Enum XMLNodeEnum
            ID = 0
            ParentID = 1
            Pos = 2
            Fertile = 3
            StructElem = 4
            ListElem = 5
            ReadOnlyFlag = 6
            ListChildren = 7
            StructChildren = 8
            ItemGUID = 9
        End Enum

    End Class


End Namespace
