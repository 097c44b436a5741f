''' <summary>
''' Declares an exception type that adds no members to System.Exception.
''' </summary>
Public Class ConversionFailedException
    Inherits System.Exception
End Class
