''' <summary>
''' Marker attribute with no members; it carries no data of its own.
''' </summary>
Public Class AppEventsAttribute : Inherits Attribute

End Class
