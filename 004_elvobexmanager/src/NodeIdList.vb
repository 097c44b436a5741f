' Stores node IDs as a list of integers that serializes to and from one semicolon-separated string
' under the key "data".
Imports System.Runtime.Serialization

<Serializable()>
Public Class NodeIdList
   Inherits List(Of Integer)
   Implements ISerializable

   Public Sub New()
   End Sub

   Public Sub New(ByVal nodes As IEnumerable)
      ' The argument must be castable to IEnumerable(Of Integer), which another NodeIdList is.
      AddRange(CType(nodes, IEnumerable(Of Integer)))
   End Sub

   Public Function Clone() As NodeIdList
      Return New NodeIdList(Me)
   End Function

   Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      AddRangeFromString(info.GetString("data"))
   End Sub

   Public Shared Function FromString(ByVal s As String) As NodeIdList
      Dim list As New NodeIdList()
      list.AddRangeFromString(s)
      Return list
   End Function

   Public Sub AddRangeFromString(ByVal s As String)
      If s = "" Then Return

      Dim items() As String = Split(s, ";")
      Dim item As String
      Try
         ' Parsing stops at the first item that is not an integer; items already added stay, so
         ' "1;2;x;4" gives 1 and 2.
         For Each item In items
            Add(Integer.Parse(item))
         Next
      Catch ex As Exception

      End Try
   End Sub

   Public Overrides Function ToString() As String
      ' For an empty list the array has no elements and the result is an empty string, which
      ' AddRangeFromString reads back as an empty list.
      Dim parts(Count - 1) As String
      Dim i As Integer
      For Each id As Integer In Me
         parts(i) = CStr(id)
         i += 1
      Next
      Return Strings.Join(parts, ";")
   End Function

   Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
      info.AddValue("data", ToString())
   End Sub

End Class
