' Collects clipboard and drag-drop format names and shared helpers that read and write drop-effect
' markers on an IDataObject, so that a paste can tell a copy from a move. An instance also tracks
' a per-database internal format name. It takes the main manager on StartApp, builds that name on
' StartDB, and on FinishDB clears the clipboard if it still holds data in that format.
' IsInternalData tests incoming data against the same name.
Imports System
Imports System.IO
Imports System.Windows.Forms

Imports elvobex.lib
Imports elvobex.manager.controls

Friend Class ClipboardClass

    Public Const GenericXMLFormat As String = "XML"

    Public Const NodesFormat As String = "Elvobex Nodes"
    Public Const NodesCountFormat As String = "Elvobex Node Count"

    Public Const UIContextFormat As String = "Elvobex UIContext"
    Public Const OutlookFormat As String = "RenPrivateMessages"

    Public Const NodesHyperlinkFormat As String = "Elvobex Hyperlinks"

    Public Const CutIndicator As String = "NfCutIndicator"

    ''' Shell data format.
    Public Const CFSTR_SHELLIDLIST As String = "Shell IDList Array"
    ''' Shell data format.
    Public Const CFSTR_SHELLIDLISTOFFSET As String = "Shell Object Offsets"
    ''' Net Stuff
    Public Const CFSTR_NETRESOURCES As String = "Net Resource"
    ''' File Descriptor
    Public Const CFSTR_FILEDESCRIPTORA As String = "FileGroupDescriptor"
    Public Const CFSTR_FILEDESCRIPTORW As String = "FileGroupDescriptorW"
    ''' File Contents
    Public Const CFSTR_FILECONTENTS As String = "FileContents"
    ''' Filename
    Public Const CFSTR_FILENAMEA As String = "FileName"
    Public Const CFSTR_FILENAMEW As String = "FileNameW"
    ''' Printer Friendly Name
    Public Const CFSTR_PRINTERGROUP As String = "PrinterFreindlyName"
    ''' File Name Mime.
    Public Const CFSTR_FILENAMEMAPA As String = "FileNameMap"
    Public Const CFSTR_FILENAMEMAPW As String = "FileNameMapW"
    ''' Shell URL (e.g. http)
    Public Const CFSTR_SHELLURL As String = "UniformResourceLocator"
    ''' Get inet's IUnknown interface for the DDE.
    Public Const CFSTR_INETURLA As String = CFSTR_SHELLURL
    Public Const CFSTR_INETURLW As String = "UniformResourceLocatorW"
    ''' Preferred Drop Effect
    Public Const CFSTR_PREFERREDDROPEFFECT As String = "Preferred DropEffect"
    ''' Performed Drop Effect
    Public Const CFSTR_PERFORMEDDROPEFFECT As String = "Performed DropEffect"
    ''' Performed path operation success flag
    Public Const CFSTR_PASTESUCCEEDED As String = "Paste Succeeded"
    ''' Indicate whether the data object is an asynchrnous one or not.
    Public Const CFSTR_INDRAGLOOP As String = "InShellDragLoop"
    ''' DragContext (DropTarget uses this to communiate with the drop source)
    Public Const CFSTR_DRAGCONTEXT As String = "DragContext"
    ''' Target CLSID for drag data
    Public Const CFSTR_MOUNTEDVOLUME As String = "MountedVolume"
    ''' This indicates that the drag data is persisted.
    Public Const CFSTR_PERSISTEDDATAOBJECT As String = "PersistedDataObject"
    ''' This indicates that the drag data dst CLSID.
    Public Const CFSTR_TARGETCLSID As String = "TargetCLSID"
    ''' Logical performed DROPEFFECT
    Public Const CFSTR_LOGICALPERFORMEDDROPEFFECT As String = "Logical Performed DropEffect"
    ''' Autoplay Enumurated IDList - CF_SHELLIDLIST for an IEnumShellItems.
    Public Const CFSTR_AUTOPLAY_SHELLIDLISTS As String = "Autoplay Enumerated IDList Array"

    ''' <summary>
    ''' This value does not overlap Copy (1), Move (2) or Link (4), so it can be ORed with them
    ''' without clashing.
    ''' </summary>
    Public Const DropEffectInto As Integer = 16 'not part of standard DragDropEffects

    ''' <summary>
    ''' This stays Nothing until StartDB, and IsInternalData and the FinishDB check use whatever
    ''' value it holds at the time.
    ''' </summary>
    Protected MyInternalNodesFormat As String
    Protected mm As MainManager

    Public ReadOnly Property InternalNodesFormat() As String
        Get
            Return MyInternalNodesFormat
        End Get
    End Property

    Public Sub HandleEvent(ByVal ev As controls.NfEvent)
        Select Case ev.Type

            Case controls.NfEvent.EventTypeEnum.StartApp
                mm = ev.MainManager

            Case controls.NfEvent.EventTypeEnum.StartDB
                ' A random number plus the current Poi make the name differ between database
                ' sessions, so data placed by an earlier session or by another process is unlikely
                ' to match it.
                MyInternalNodesFormat = "NFInternal:" & Util.RandomInt() & ":" & mm.CurrentPoi.ToString()

            Case controls.NfEvent.EventTypeEnum.FinishDB
                'hack against MenuPopup not clearing the clipboard
                Try
                    If Clipboard.ContainsData(InternalNodesFormat) Then
                        Clipboard.Clear()
                    End If
                Catch
                End Try

        End Select
    End Sub

    Public Shared Function IsCutData(ByVal data As IDataObject) As Boolean
        Dim indicator As DragDropEffects
        ' A missing or unconvertible marker leaves indicator at None (0), so the result is False.
        ' Only a value with the Move bit (2) set reports cut data; for example, Copy (1) gives
        ' False.
        Try
            indicator = CType(data.GetData(ClipboardClass.CutIndicator, True), DragDropEffects)
        Catch
        End Try
        Dim engineSignal As Boolean = (indicator And DragDropEffects.Move) <> 0
        Return engineSignal
    End Function

    ''' <summary>
    ''' This pairs with IsCutData: Move is written under CutIndicator for a cut and Copy otherwise.
    ''' </summary>
    Public Shared Sub MarkAsCutData(ByVal data As IDataObject, ByVal enable As Boolean)
        If enable Then
            data.SetData(ClipboardClass.CutIndicator, DragDropEffects.Move)
        Else
            data.SetData(ClipboardClass.CutIndicator, DragDropEffects.Copy)
        End If
    End Sub

    Public Shared Sub SignalMoveComplete(ByVal data As IDataObject, ByVal success As Boolean)
        If success Then
            DataObjectNf.SendReceipt(data, DataObjectNf.OperationResultEnum.Success)
        Else
            DataObjectNf.SendReceipt(data, DataObjectNf.OperationResultEnum.Failure)
        End If
    End Sub

    ''' <summary>
    ''' If the format is absent or the conversion fails, the result is None (0).
    ''' </summary>
    Public Shared Function GetPerformedEffect(ByVal data As IDataObject) As DragDropEffects
        Dim intDropEffect As DragDropEffects
        Try
            intDropEffect = CType(data.GetData(ClipboardClass.CFSTR_PERFORMEDDROPEFFECT), DragDropEffects)
        Catch
        End Try
        Return intDropEffect
    End Function

    Public Shared Function GetPreferredDropEffect(ByVal dataObj As IDataObject) As DragDropEffects
        ' The effect can arrive either as a DragDropEffects value or as a raw MemoryStream of
        ' bytes, and both cases are handled below.
        Dim previousEffectObj As Object = dataObj.GetData(CFSTR_PREFERREDDROPEFFECT, False)

        If TypeOf previousEffectObj Is DragDropEffects Then
            Return CType(previousEffectObj, DragDropEffects)
        ElseIf TypeOf previousEffectObj Is MemoryStream Then
            Dim str As MemoryStream = CType(previousEffectObj, MemoryStream)
            Dim effectFlag As Integer
            ' This skips zero bytes and takes the first non-zero byte as the effect. Bytes 02 00
            ' 00 00 give 2 (Move), and an all-zero stream reaches its end (-1) and falls back to
            ' Copy. Reading also advances the stream's position.
            Do
                effectFlag = str.ReadByte
            Loop While effectFlag = 0

            If effectFlag = -1 Then Return DragDropEffects.Copy
            Return CType(effectFlag, DragDropEffects)
        End If
        ' A null value or any other type is treated as Copy.
        Return DragDropEffects.Copy
    End Function

    ''' <summary>
    ''' Paste Succeeded is only written for a non-None effect, so a failed operation leaves only
    ''' Performed DropEffect set.
    ''' </summary>
    Public Shared Function SetPerformedEffect(ByVal data As IDataObject, ByVal effect As DragDropEffects)
        data.SetData(CFSTR_PERFORMEDDROPEFFECT, effect)
        If effect <> DragDropEffects.None Then
            data.SetData(CFSTR_PASTESUCCEEDED, effect)
        End If
    End Function

    ''' <summary>
    ''' Only data that carries this instance's current session format name counts as internal.
    ''' </summary>
    Public Function IsInternalData(ByVal data As IDataObject) As Boolean
        Return data.GetDataPresent(Me.InternalNodesFormat)
    End Function
End Class
