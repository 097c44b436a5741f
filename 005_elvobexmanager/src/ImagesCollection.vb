''' <summary>
''' Icons kept by name.
''' </summary>
Friend Class ImagesCollection
    Inherits Collections.Generic.Dictionary(Of String, Image)
End Class
