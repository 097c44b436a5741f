Namespace forms
''' <summary>
''' String ids of the progress window; each constant holds its own name, the id in the string
''' table.
''' </summary>
Friend Class Lngs
    Public Const Cancel As String = "Cancel"
    Public Const CloseBtn As String = "CloseBtn"
End Class
End Namespace
