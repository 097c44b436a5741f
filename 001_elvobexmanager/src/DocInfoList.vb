' A list of document entries with shared helpers that flatten a tree of entries, reduce it to one
' entry per resolved document, test membership and check folders. CopyToFlatList walks each
' entry's Children recursively and adds a flat clone of each entry just before its children.
' ToUniqueDocList resolves every entry, drops those without a provider, and uses IsDocInList to
' keep only the first entry for each provider and path. GetFileNames builds on ToUniqueDocList, so
' a document reached through several entries gives one name.
Imports System.IO
Imports System.Collections.Specialized

Public Class DocInfoList
	Inherits List(Of DocInfoManagerBase)
#Region " public functions / static "
	''' <summary>
	''' A null, empty or one-entry list counts as one folder. Entries of other providers are
	''' skipped, so a list with no file-system entry also returns True.
	''' </summary>
	Public Shared Function TestForSameFolder(ByVal dil As DocInfoList) As Boolean
		If dil Is Nothing Then Return True
		If dil.Count < 2 Then Return True
		' The reference folder comes from the first file-system entry; only
		' file-system entries are compared with it, ignoring case.
		Dim dir0 As String = Nothing
		Dim di As DocInfoManagerBase
		For Each di In dil
			If di.ProviderID <> GlobalDeclarations.ProviderEnum.FileSystemProvider Then Continue For
			If dir0 Is Nothing Then dir0 = IO.Path.GetDirectoryName(di.DocPath).ToLower : Continue For
			If IO.Path.GetDirectoryName(di.DocPath).ToLower <> dir0 Then Return False
		Next
		Return True
	End Function
	Public Shared Function ToUniqueDocList(ByVal flatList As DocInfoList) As DocInfoList
		Dim newDil As New DocInfoList
		Dim resolvedDi, newDi As DocInfoManagerBase
		Dim di As DocInfoManagerBase
		For Each di In flatList
			resolvedDi = di.GetResolvedDi
			' Entries that resolve to no provider are left out of the result.
			If resolvedDi.ProviderID = GlobalDeclarations.ProviderEnum.NoProvider Then Continue For
			' Duplicates are found by provider and global path, ignoring case. For example,
			' C:\Docs\x.doc and c:\docs\X.DOC from the same provider yield only the first.
			If IsDocInList(newDil, resolvedDi) Is Nothing Then
				newDi = resolvedDi.CreateClone(True)
				' The kept copy is a flat clone without a target, and it is shown under the
				' resolved entry's CopyToName.
				newDi.Target = "" : newDi.SpecialDisplayName = resolvedDi.CopyToName : newDi.TargetType = GlobalDeclarations.TargetTypeEnum.NoTarget
				newDil.Add(newDi)
			End If
		Next
		Return newDil
	End Function
	''' <summary>
	''' Returns the first matching entry, or Nothing when none matches, because the loop just falls
	''' through. Entries of the list that have no provider never match.
	''' </summary>
	Public Shared Function IsDocInList(ByVal flatList As DocInfoList, ByVal di As DocInfoManagerBase) As DocInfoManagerBase
		For Each testDi As DocInfoManagerBase In flatList
			If testDi.ProviderID = GlobalDeclarations.ProviderEnum.NoProvider Then Continue For
			If testDi.ProviderID <> di.ProviderID Then Continue For
			If String.Compare(di.GlobalDocPath, testDi.GlobalDocPath, True) <> 0 Then Continue For
			Return testDi
		Next
	End Function
	Public Shared Function CopyToFlatList(ByVal hierarchicalList As DocInfoList) As DocInfoList
		Dim flatList As New DocInfoList
		CopyToFlatListInternal(hierarchicalList, flatList)
		Return flatList
	End Function
	Protected Shared Sub CopyToFlatListInternal(ByVal hierarchichalList As DocInfoList, ByVal flatList As DocInfoList)
		Dim di As DocInfoManagerBase
		For Each di In hierarchichalList
			' Each entry is added before its children are visited, so the flat list is in
			' depth-first pre-order.
			flatList.Add(di.CreateClone(True))
			If Not di.Children Is Nothing Then CopyToFlatListInternal(di.Children, flatList)
		Next
	End Sub
	''' <summary>
	''' True as soon as one entry has a provider; Nothing or an all-providerless list gives False.
	''' </summary>
	Public Shared Function ContainsDocument(ByVal dil As DocInfoList) As Boolean
		If dil Is Nothing Then Return False
		Dim di As DocInfoManagerBase
		For Each di In dil
			If di.ProviderID = GlobalDeclarations.ProviderEnum.NoProvider Then Continue For
			Return True
		Next
		Return False
	End Function
#End Region
	Public Function GetFileNames() As StringCollection
		Dim ret As New StringCollection
		Dim de As DocInfoList = DocInfoList.ToUniqueDocList(Me)
		Dim docInfo As DocInfoManagerBase
		For Each docInfo In de
			ret.Add(docInfo.DocPath)
		Next
		Return ret
	End Function
End Class
