' Holds one base image and builds variants ("flavours") from it on demand: a shared overlay, a
' shortcut overlay and a faded "cut" look, alone or combined. Each variant is built once by
' GetFreshImageForFlavour and cached in ilIndex, which is indexed by the flavour's flag value. The
' overlay images are Shared across all instances and must be set before the first GetImage that
' needs them. Cached variants are not rebuilt when Icon or the overlays change later.
Imports System.Drawing
Imports System.Drawing.Imaging

Public Class IconStruct
    Protected myIcon As Image
    Protected Shared myOverlayImageShared As Image
    Protected Shared myOverlayImageShortcut As Image
    ''' <summary>
    ''' Sixteen slots, 0 to 15, one for each combination of the four flag bits.
    ''' </summary>
    Protected ilIndex(15) As Bitmap

    Public WriteOnly Property Icon() As Image
        Set(ByVal Value As Image)
            myIcon = Value
        End Set
    End Property

    Public ReadOnly Property HasIcon() As Boolean
        Get
            Return Not myIcon Is Nothing
        End Get
    End Property

    Public Shared Sub SetOverlayImageShared(ByVal newImage As Image)
        myOverlayImageShared = newImage
    End Sub

    Public Shared Sub SetOverlayImageShortcut(ByVal newImage As Image)
        myOverlayImageShortcut = newImage
    End Sub

    Public Enum IconFlavourEnum
        ''' <summary>
        ''' Bit flags that can be combined. Cut with Shortcut is 5.
        ''' </summary>
        FlavourPlain = 0
        FlavourCut = 1
        FlavourShared = 2
        FlavourShortcut = 4
        FlavourSoftlinkChild = 8
        ' Names the callers use for the members above.
        Normal = FlavourPlain
        ''' <summary>
        ''' Normal and Small are both 0, so they share one cache slot and one image.
        ''' </summary>
        Small = FlavourPlain
        Faded = FlavourCut
        [Shared] = FlavourShared
        Shortcut = FlavourShortcut
        SoftlinkChild = FlavourSoftlinkChild
    End Enum

    Public Shared Function CreateOverlayImage(ByVal bmp As Image, ByVal overlay As Image) As Bitmap
        ' Drawing goes onto a new Bitmap of bmp's size, so the source image is left unchanged. The
        ' overlay is drawn at the top-left at its own size.
        Dim tobmp As New Bitmap(bmp)
        Dim g As Graphics = Graphics.FromImage(tobmp)
        g.DrawImage(overlay, 0, 0)
        g.Dispose()
        Return tobmp
    End Function

    Public Shared Function CreateCutImage(ByVal bmp As Image) As Bitmap
        Dim tobmp As New Bitmap(bmp)
        Dim ia As New ImageAttributes()
        Dim width As Int32
        Dim height As Int32
        width = tobmp.Width
        height = tobmp.Height
        Dim cm As ColorMatrix
        Dim newColorMatrix As Single()()
        Dim g As Graphics = Graphics.FromImage(tobmp)
        ' The copy is cleared to white, so the half-transparent draw below blends over white. For
        ' example, an opaque black pixel becomes a grey of about 127.
        g.Clear(Color.White)

        newColorMatrix = New Single()() { _
            New Single() {1, 0, 0, 0, 0}, _
            New Single() {0, 1, 0, 0, 0}, _
            New Single() {0, 0, 1, 0, 0}, _
            New Single() {0, 0, 0, 1 / 2, 0}, _
            New Single() {0, 0, 0, 0, 1}}

        cm = New ColorMatrix(newColorMatrix)
        ia.SetColorMatrix(cm, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)

        g.DrawImage(bmp,
               New Rectangle(0, 0, bmp.Width, bmp.Height),
               0, 0, width, height, GraphicsUnit.Pixel, ia)

        g.Dispose()
        Return tobmp
    End Function

    Public Function GetImage(ByVal flavour As IconFlavourEnum) As Bitmap
        ' The flavour is used directly as an array index, so values above 15 throw
        ' IndexOutOfRangeException.
        If ilIndex(flavour) Is Nothing Then
            ilIndex(flavour) = GetFreshImageForFlavour(flavour)
        End If
        Return ilIndex(flavour)
    End Function

    Protected Function GetFreshImageForFlavour(ByVal flavour As IconFlavourEnum) As Bitmap
        ' Assigning to Bitmap needs myIcon to be a Bitmap. For flavour 0 the icon object itself is
        ' returned and cached, not a copy.
        Dim ret As Bitmap = myIcon

        If flavour And IconFlavourEnum.FlavourShared Then
            ret = CreateOverlayImage(ret, myOverlayImageShared)
        End If

        If flavour And IconFlavourEnum.FlavourShortcut Then
            ret = CreateOverlayImage(ret, myOverlayImageShortcut)
        End If

        ' The fade comes after the overlays, so in Cut plus Shortcut (5) the shortcut overlay is
        ' faded along with the icon.
        If flavour And IconFlavourEnum.FlavourCut Then
            ret = CreateCutImage(ret)
        End If
        If flavour And IconFlavourEnum.FlavourSoftlinkChild Then

        End If
        Return ret
    End Function

    ''' <summary>
    ''' Me.New() is the empty constructor, and the icon is then set through the property.
    ''' </summary>
    Public Sub New(ByVal icon As Image)
        Me.new()
        Me.Icon = icon
    End Sub

    Public Sub New()

    End Sub
End Class
