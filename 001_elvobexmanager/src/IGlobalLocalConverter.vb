''' <summary>
''' Declares two functions, each deriving a string from a document-info object.
''' </summary>
Public Interface IGlobalLocalConverter

  Function GetGlobalFromLocal(di as DocInfoManagerBase) As String
  Function GetLocalFromGlobal(di as DocInfoManagerBase) As String

End Interface
