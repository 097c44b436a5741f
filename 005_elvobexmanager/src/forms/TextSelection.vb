' Holds a start and end position pair, both defaulting to zero.
Namespace forms
Friend Class TextSelection
    Public Start As Long = 0
    Public [End] As Long = 0
End Class
End Namespace
