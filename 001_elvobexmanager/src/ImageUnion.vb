''' <summary>
''' Holds one image reference as a type tag and a byte array: nothing, a 16-bit built-in image id, a
''' UTF-8 image name, or encoded image bytes. Each property reads only when the tag matches and
''' otherwise returns Nothing or 0, and each setter switches the tag. ToBinary and FromBinary store
''' the tag as a first byte followed by the data, and Equals compares tag and bytes.
''' </summary>
Public Class ImageUnion
  Public Enum TypeSelector As Byte
    Empty
    ImageId
    ImageName
    Image
    ' Names the callers use for the members above.
    Null = Empty
    Unknown = Empty
    Builtin = ImageId
    UserDefined = ImageName
    ManagerDefined = Image
    Icon = Image
  End Enum

  Protected myType As TypeSelector = TypeSelector.Empty
  ''' <summary>
  ''' How these bytes are read depends on myType; two bytes, low byte first, for ImageId.
  ''' </summary>
  Protected myData() As Byte

  Public Sub New()

  End Sub

  Public Function Clone() As ImageUnion
    Dim copy As New ImageUnion

    copy.myType = myType
    If myData IsNot Nothing Then
      copy.myData = CType(myData.Clone, Byte())
    End If

    Return copy
  End Function

  Public ReadOnly Property DataType As TypeSelector
    Get
      Return myType
    End Get
  End Property

  Public Property ImageName As String
    Get
      ' Returns Nothing unless the tag is ImageName; assigning Nothing switches the tag to Empty.
      If myType <> TypeSelector.ImageName Then Return Nothing
      Return System.Text.Encoding.UTF8.GetString(myData)
    End Get

    Set(value As String)
      If value Is Nothing Then
        myType = TypeSelector.Empty
      Else
        myType = TypeSelector.ImageName
        myData = System.Text.Encoding.UTF8.GetBytes(value)
      End If
    End Set
  End Property

  Public Property ImageId As Short
    Get
      If myType <> TypeSelector.ImageId Then Return 0
      If myData.Length < 2 Then Return 0
      ' Joins the low and high bytes, for example {52, 18} gives 4660 before the conversion to
      ' Short.
      Return elvobex.lib.Util.GetSigned(CType(CType(myData(0), UShort) + (CType(myData(1), UShort) << 8), UShort))
    End Get

    Set(value As Short)
      myType = TypeSelector.ImageId
      ' Resizing keeps exactly two bytes for the id.
      System.Array.Resize(myData, 2)

      Dim unsigned As UShort = elvobex.lib.Util.GetUnsigned(value)
      myData(0) = CType(unsigned And 255, Byte)
      myData(1) = CType(unsigned >> 8, Byte)
    End Set
  End Property

  Public Property Image As System.Drawing.Image
    Get
      If myType <> TypeSelector.Image Then Return Nothing
      Dim mem As New System.IO.MemoryStream(myData)
      Return System.Drawing.Image.FromStream(mem)
    End Get

    Set(value As System.Drawing.Image)
      myType = TypeSelector.Image
      Dim mem As New IO.MemoryStream
      ' Any assigned image is stored in PNG form; the getter decodes with Image.FromStream.
      value.Save(mem, System.Drawing.Imaging.ImageFormat.Png)
      myData = mem.ToArray
    End Set
  End Property

  Public Sub SetPng(ByVal file As String)
    myType = TypeSelector.Image
    ' Stores the file's bytes unchanged under the Image tag.
    myData = System.IO.File.ReadAllBytes(file)

  End Sub

  Public Shared Function FromBinary(buffer() As Byte) As ImageUnion
    Dim data As New ImageUnion
    ' An empty buffer, as ToBinary gives for an empty union, reads back as an empty union.
    If buffer.Length = 0 Then Return data

    ' The first byte is the tag and the rest is the data: {2, 65, 66} gives ImageName "AB".
    ReDim Preserve data.myData(buffer.Length - 2)
    Array.Copy(buffer, 1, data.myData, 0, buffer.Length - 1)

    data.myType = CType(buffer(0), TypeSelector)

    Return data
  End Function

  Public Function ToBinary() As Byte()
    ' A union that never got data serializes as an empty array, which FromBinary reads back as
    ' Empty.
    If myData Is Nothing Then Return {}
    Dim buffer(myData.Length) As Byte
    buffer(0) = CType(myType, Byte)
    Array.Copy(myData, 0, buffer, 1, myData.Length)

    Return buffer
  End Function

  Public Function IsEmpty() As Boolean
    Return myType = TypeSelector.Empty
  End Function

  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    Dim other As ImageUnion = TryCast(obj, ImageUnion)
    If other Is Nothing Then Return False

    If DataType <> other.DataType Then Return False
    ' Two empty unions are equal whatever bytes they hold.
    If IsEmpty() AndAlso other.IsEmpty() Then Return True

    If myData.Length <> other.myData.Length Then Return False

    For i As Integer = 0 To myData.Length - 1
      If myData(i) <> other.myData(i) Then Return False
    Next

    Return True

  End Function

  Public Shared Function FromCategory(ByVal cat As CategoriesClass.Category) As ImageUnion
    Dim data As New ImageUnion

    If cat IsNot Nothing Then
      If cat.IsBuiltin Then
        ' A built-in category with Id 0 leaves the union empty.
        If cat.Id <> 0 Then data.ImageId = cat.Id
      Else
        data.ImageName = cat.Key
      End If
    End If

    Return data
  End Function

End Class
