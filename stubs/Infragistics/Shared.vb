' Stand-in for Infragistics.Shared: the serialization binder and the cloning helper that the
' toolbar code copies tools with, the base of the item collections, and the selectable-item
' interface.

Namespace Infragistics.Shared.Serialization

    ''' <summary>Resolves serialized type names to the types of this assembly.</summary>
    Public Class Binder
        Inherits SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Return Type.GetType(typeName & ", " & assemblyName)
        End Function
    End Class

End Namespace

Namespace Infragistics.Shared

    Public Class DisposableObject

        ''' <summary>Returns a deep copy of a cloneable object, such as a tool with its properties.</summary>
        Public Shared Function CloneSerializableObject(ByVal obj As Object, ByVal binder As Serialization.Binder) As Object
            Return CType(obj, ICloneable).Clone()
        End Function
    End Class

    ''' <summary>An ordered collection of items.</summary>
    Public MustInherit Class DisposableObjectCollectionBase
        Implements IEnumerable

        Protected ReadOnly List As New ArrayList

        Public ReadOnly Property Count() As Integer
            Get
                Return List.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Interface ISelectableItem
    End Interface

End Namespace
