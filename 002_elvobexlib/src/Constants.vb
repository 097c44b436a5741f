''' <summary>
''' Result codes that the program's COM objects return to their callers.
''' </summary>
Public Class Constants
    Public Const S_OK As Integer = 0
End Class
