' Checks whether the Windows Indexing Service has a catalog covering a project directory, and runs
' full-text queries against that catalog. A path on a mapped network drive is first rewritten to
' its UNC form by the nested PathMappingHelper, which reads the mapped drives once when it is
' constructed. The native LocateCatalogs call then fills 1000-character buffers with a machine
' name and a catalog name, and a return value of 0 means a catalog was found. AccessAllowed,
' IsRunning and DoQuery all consult the shared ISAccessAllowed flag before doing this lookup, and
' DoQuery hands its result back through a ByRef late-bound recordset.
Imports System                            ' Stringfunktionen
Imports System.IO
Imports System.Runtime.InteropServices    ' Betriebssystemaufrufe

Imports NfInterop.MSMAPI

Public Class ISManager

    '********************************************************************
    ' ISManager (Indexing Service Manager) is a class that provides
    '            the tools & tests to determine whether a directory
    '            exists and can be read by the Indexing Service
    '********************************************************************

    Private Const TempCatName As String = "Elvobex4"
    Private Const NFCatName As String = "Elvobex4"

    Private ISQuery As Object
    Private ISWasRunning As Boolean

    Public ReadOnly Installed As Boolean

    Private AddedCatalogs() As String

    'Was The Short-Name Project Directory added to the IS Catalog?
    Private NFCatalog As CIODMLib.CatAdm

    ''' <summary>
    ''' Native catalog lookup. The string buffers are marshalled by reference so the native side can
    ''' write into them, and the two counts go in as buffer capacities and are read back after the
    ''' call.
    ''' </summary>
    <DllImport("Query", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function LocateCatalogs( _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Scope As String, _
        ByVal Bmk As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Machine As String, _
        ByRef ccMachine As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Catalog As String, _
        ByRef ccCatalog As Integer) As Integer
    End Function

    ''' <summary>
    ''' Starts True. AccessAllowed is the only place that assigns it.
    ''' </summary>
    Private ISAccessAllowed As Boolean = True

    ''' <summary>
    ''' The check is re-run only while the flag is False, and a successful check sets it back to
    ''' True. While the flag is True, this returns True without any lookup.
    ''' </summary>
    Public Function AccessAllowed(ByVal myProjectFolder As String) As Boolean

        If Not ISAccessAllowed Then
            If CheckForAccessWithoutAdminRights(myProjectFolder) Then
                ISAccessAllowed = True
                Return True
            Else
                ISAccessAllowed = False
                Return False
            End If
        End If

        Return ISAccessAllowed
    End Function

    ''' <summary>
    ''' Returns True only when LocateCatalogs returns 0 for the (possibly UNC-translated) folder.
    ''' The bookmark argument is 0, and the machine and catalog names are only traced.
    ''' </summary>
    Public Function CheckForAccessWithoutAdminRights(ByVal ProjectFolder As String) As Boolean

        '_______________________________________________________________
        ' Test if the Indexing Service can access the project directory
        '_______________________________________________________________

        Dim Result As Long
        Dim sMachine As String
        Dim sCatalog As String
        Dim sUserDVDPath As String
        Dim ccMachine As Long
        Dim ccCatalog As Long

        Trace.WriteLine("IS: Checking for Indexing Service Access")

        sUserDVDPath = ""

        '_______________________________________________________________
        ' If the project directory is a remote one, translate the path
        ' to a unc.
        '_______________________________________________________________

        Dim lMapInfo As New PathMappingHelper

        ' IsRemote compares drive paths case-sensitively and TranslateToUNC ignores case, so a
        ' folder reported as remote always finds a matching share prefix here.
        If lMapInfo.IsRemote(ProjectFolder) Then
            Trace.WriteLine("IS: Remote Location")
            sUserDVDPath = lMapInfo.TranslateToUNC(ProjectFolder)
        Else
            sUserDVDPath = ProjectFolder
        End If

        Trace.WriteLine("IS: Location: " & sUserDVDPath)

        '_______________________________________________________________
        ' Init sMachine and sCatalog as buffers of 1000 null characters
        '_______________________________________________________________

        sMachine = New String(vbNullChar, 1000)
        ' Each capacity must equal the length of its buffer, or the native call could write past
        ' the string.
        ccMachine = 1000

        sCatalog = New String(vbNullChar, 1000)
        ccCatalog = 1000

        ' Initialise Result to an error condition in case
        ' IndexServ is not running

        Result = -1

        Dim resInt As Integer

        Dim ccCatalogLocal As Integer
        ' The declaration takes Integer counts by reference, so the Long values are copied into
        ' Integer locals and copied back after the call.
        ccCatalogLocal = CInt(ccCatalog)
        Dim ccmachineLocal As Integer
        ccmachineLocal = CInt(ccMachine)

        resInt = LocateCatalogs(sUserDVDPath, 0, sMachine, _
          ccmachineLocal, _
          sCatalog, ccCatalogLocal)

        ccCatalog = ccCatalogLocal
        ccMachine = ccmachineLocal

        Result = resInt

        If Result = 0 Then
            Trace.WriteLine("IS Catalog found: Machine - " & Util.TrimNull(sMachine) & ", Catalog - " & Util.TrimNull(sCatalog))
            Return True
        Else
            Trace.WriteLine("No catalog found for directory.")
            Return False
        End If

    End Function

    ''' <summary>
    ''' Runs the catalog check only while access is allowed. When the flag is False, no Return runs
    ''' and the function yields the default False.
    ''' </summary>
    Public Function IsRunning(ByVal myProjectFolder As String) As Boolean
        If ISAccessAllowed Then
            If CheckForAccessWithoutAdminRights(myProjectFolder) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns True or False boxed as Object. The recordset is delivered through the ByRef
    ''' parameter.
    ''' </summary>
    Public Function DoQuery(ByVal QueryText As String, ByVal SearchLoc As String, ByRef RecordSet As Object) As Object

        Trace.WriteLine("ISManager.DoQuery (" & QueryText & ", " & SearchLoc & ", " & TypeName(RecordSet) & ")")

        If Not ISAccessAllowed Then
            Trace.WriteLine("ISManager.DoQuery: Access not allowed")
        End If

        If ISAccessAllowed Then
            ' This early return happens before RecordSet is cleared, so in this case the caller's
            ' variable keeps whatever it held.
            If Not IsRunning(SearchLoc) Then
                Trace.WriteLine("ISManager.DoQuery: """ & SearchLoc & """ not running")
                Return False
            End If
        End If

        Try
            'set recordset to nothing first
            RecordSet = Nothing

            'state invalid input
            If QueryText Is Nothing OrElse QueryText.Trim = "" Then Return False
            If SearchLoc Is Nothing OrElse SearchLoc.Trim = "" Then Return False

            '---PURPOSE : various var init.
            '---INPUT   : nothing
            '---RETURN  : nothing

            ' ccCatalog : Gibt die Länge des Catalogs zurück
            ' ccMachine : Gibt die Länge des Machine-Strings zurück

            'If path is a UNC then we must look it up on the local machine.
            Dim mySearchLoc As String
            mySearchLoc = ""

            Dim lMapInfo As New PathMappingHelper
            If lMapInfo.IsRemote(SearchLoc) Then
                mySearchLoc = lMapInfo.TranslateToUNC(SearchLoc)
            Else
                mySearchLoc = SearchLoc
            End If

            Dim ccMachine, ccCatalog As Long
            Dim Catalog As String
            Dim Machine As String
            Dim lLocateCatalogsResult As Long
            Machine = New String(vbNullChar, 1000)
            ccMachine = 1000
            Catalog = New String(vbNullChar, 1000)
            ccCatalog = 1000
            lLocateCatalogsResult = -1

            Dim ccCatalogLocal As Integer
            ccCatalogLocal = CInt(ccCatalog)
            Dim ccmachineLocal As Integer
            ccmachineLocal = CInt(ccMachine)

            Dim resInt As Integer
            resInt = LocateCatalogs(mySearchLoc, 0, Machine, ccmachineLocal, Catalog, ccCatalogLocal)

            ccCatalog = ccCatalogLocal
            ccMachine = ccmachineLocal
            lLocateCatalogsResult = resInt

            ' Drops the last counted character from each name. If a count came back as 0, Left
            ' gets -1 and throws, and the Catch turns that into a False result.
            Machine = Left(Machine, ccMachine - 1)
            Catalog = Left(Catalog, ccCatalog - 1)

            ' Used when no catalog is located, so the query still runs against the default
            ' catalog.
            Dim NFCatalog As String = "<default>"

            Dim bIsAddedCatalogsInitialized As Boolean

            bIsAddedCatalogsInitialized = False
            If lLocateCatalogsResult = 0 Then
                If ccMachine > 3 Then
                    NFCatalog = "query://" & Machine.ToString & "/" & Catalog.ToString
                Else
                    NFCatalog = Catalog.ToString
                End If
            End If

            '-------------------------------------------------------------------------------------
            'Do The Query

            Dim Query As Object
            ' Both objects are late-bound COM objects, so misspelled member names only fail at run
            ' time, inside the Try.
            Query = CreateObject("ixsso.Query")

            Dim Utility2 As Object
            Utility2 = CreateObject("ixsso.Util")

            Query.Query = QueryText
            ' Returns only file name and path, sorted by rank in descending order.
            Query.Columns = "Filename, Path"
            Query.SortBy = "Rank[d]"
            ' The scope is the translated location. DEEP includes its subdirectories.
            Utility2.AddScopeToQuery(Query, mySearchLoc, "DEEP")
            Query.Catalog = NFCatalog
            Query.Dialect = 2

            RecordSet = Query.CreateRecordSet("sequential")
            ' Sets the return value and falls through to End Function.
            DoQuery = True

        Catch ex As Exception
            Trace.WriteLine("ISManager.DoQuery: " & TypeName(ex) & vbCrLf & ex.Message)
            Return False
        End Try

    End Function

#Region "PathMappingHelper"

    ''' <summary>
    ''' Holds a snapshot of drive-to-share mappings taken at construction. Drives mapped or removed
    ''' later are not seen by this instance.
    ''' </summary>
    Public Class PathMappingHelper
        Private pPathMappingInfoList As New List(Of PathMappingInfo)

        Private Class PathMappingInfo
            Private pPath As String
            Private pShareName As String

            Public Sub New(ByVal tPath As String, ByVal tShareName As String)
                pPath = tPath
                pShareName = tShareName
            End Sub

            Public ReadOnly Property Path() As String
                Get
                    Return pPath
                End Get
            End Property

            Public ReadOnly Property ShareName() As String
                Get
                    Return pShareName
                End Get
            End Property
        End Class

        Public Sub New()
            Init()
        End Sub

        ''' <summary>
        ''' Drives whose ShareName property throws are skipped. Only drives of type Remote are
        ''' recorded, as a pair of drive path and share name.
        ''' </summary>
        Private Sub Init()
            Dim fso As New Scripting.FileSystemObject
            For Each oDrive As Scripting.Drive In fso.Drives
                Dim s As String = oDrive.Path

                Dim shareName As String
                Try
                    shareName = oDrive.ShareName
                Catch ex As Exception
                    Continue For
                End Try

                If oDrive.DriveType = Scripting.DriveTypeConst.Remote Then
                    Dim pmi As New PathMappingInfo(oDrive.Path, oDrive.ShareName)
                    Me.pPathMappingInfoList.Add(pmi)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Turns a UNC path into a drive path by replacing the first matching share prefix,
        ''' ignoring case. For example, with share \\srv\data mapped to Z:, \\srv\data\x becomes
        ''' Z:\x. Returns Nothing for a UNC path with no matching share; non-UNC input is returned
        ''' unchanged.
        ''' </summary>
        Public Function TranslateToPath(ByVal tPathOrUNC As String) As String
            Dim ret As String = Nothing
            If tPathOrUNC.StartsWith("\\") Then
                For Each pmi As PathMappingInfo In Me.pPathMappingInfoList
                    If tPathOrUNC.StartsWith(pmi.ShareName, StringComparison.CurrentCultureIgnoreCase) = True Then
                        ret = tPathOrUNC.Remove(0, pmi.ShareName.Length)
                        ret = pmi.Path + ret
                        Exit For
                    End If
                Next
            Else
                ret = tPathOrUNC
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Reverse of TranslateToPath. A drive path such as Z:\x becomes \\srv\data\x, an unmapped
        ''' local path gives Nothing, and a UNC path is returned as is.
        ''' </summary>
        Public Function TranslateToUNC(ByVal tPathOrUNC As String) As String
            Dim ret As String = Nothing
            If tPathOrUNC.StartsWith("\\") = False Then
                For Each pmi As PathMappingInfo In Me.pPathMappingInfoList
                    If tPathOrUNC.StartsWith(pmi.Path, StringComparison.CurrentCultureIgnoreCase) = True Then
                        ret = tPathOrUNC.Remove(0, pmi.Path.Length)
                        ret = pmi.ShareName + ret
                        Exit For
                    End If
                Next
            Else
                ret = tPathOrUNC
            End If
            Return ret
        End Function

        ''' <summary>
        ''' The prefix test is case-sensitive. If the drive path is Z:, then z:\x is not reported as
        ''' remote.
        ''' </summary>
        Public Function IsRemote(ByVal tPath As String) As Boolean
            For Each pmi As PathMappingInfo In Me.pPathMappingInfoList
                If tPath.StartsWith(pmi.Path) = True Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

#End Region

End Class
