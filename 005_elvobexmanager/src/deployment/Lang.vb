Namespace deployment
''' <summary>
''' String ids of the plug-in deployment dialog; each constant holds its own name, the id in the
''' string table.
''' </summary>
Friend Class Lang
    Public Const CmdCancel As String = "CmdCancel"
    Public Const CmdNext As String = "CmdNext"
    Public Const Ändern As String = "Ändern"
    Public Const Abbrechen As String = "Abbrechen"
End Class
End Namespace
