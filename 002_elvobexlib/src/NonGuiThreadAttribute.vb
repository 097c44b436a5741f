''' <summary>
''' Marker attribute without members, used here on the ShowingGlobalModalWindow property.
''' </summary>
Public Class NonGuiThreadAttribute : Inherits Attribute

End Class
