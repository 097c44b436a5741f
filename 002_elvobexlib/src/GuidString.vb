' Wraps a GUID kept as text in the braced "B" format, with value equality and hashing on that
' text. FromGuid and CreateGuid produce the text from a Guid. The public constructor stores any
' string unchanged, so "{ABC…}" and "{abc…}" are unequal. GuidStringConverter lets designers and
' property grids turn a string into a GuidString and back.
Imports System.ComponentModel
<TypeConverter(GetType(GuidString.GuidStringConverter))> _
Public Class GuidString
    Protected myValue As String
    Protected myGuid As Guid

    Public Sub New(ByVal newValue As String)
        myValue = newValue
    End Sub

    ''' <summary>
    ''' Used only by FromGuid, which fills myValue itself.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Shared Function FromGuid(ByVal GUID As Guid) As GuidString
        Dim gs As New GuidString
        ' "B" gives 32 lowercase hex digits with hyphens, in braces.
        gs.myValue = GUID.ToString("B")
        Return gs
    End Function

    Public Overloads Shared Function CreateGuid() As GuidString
        Return FromGuid(Guid.NewGuid)
    End Function
    Public Overloads Function ToString(ByVal format As String) As String
        ' Only "B" is accepted. It returns the stored text exactly as given, and any other format
        ' throws.
        If format.Equals("B") Then
            Return myValue
        Else
            Throw (New Exception("Bitte korrektes Format angeben!"))
        End If
    End Function

    ''' <summary>
    ''' Values that are not GuidStrings fall back to reference equality.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If (TypeOf obj Is GuidString) Then
            Return Me.Equals(CType(obj, GuidString))
        End If
        Return MyBase.Equals(obj)
    End Function

    Public Overloads Function Equals(ByVal o As GuidString) As Boolean
        If o Is Nothing Then
            Return False
        End If
        ' The comparison is ordinal and case-sensitive. An instance built with Nothing throws here
        ' and in GetHashCode.
        Return myValue.Equals(o.myValue)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return myValue.GetHashCode
    End Function


    Public Class GuidStringConverter
        Inherits TypeConverter

        ''' <summary>
        ''' Returns True for String. For any other type the function ends without a Return, so VB
        ''' yields False.
        ''' </summary>
        Public Overrides Function CanConvertFrom( _
              ByVal context As ITypeDescriptorContext, _
              ByVal sourceType As Type) As Boolean

            If sourceType Is GetType(String) Then
                Return True
            End If
        End Function

        Public Overrides Function ConvertFrom( _
              ByVal context As ITypeDescriptorContext, _
              ByVal culture As System.Globalization.CultureInfo, _
              ByVal value As Object) As Object

            If TypeOf value Is String Then
                Return (New GuidString(value))
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function

        Public Overrides Function ConvertTo( _
              ByVal context As ITypeDescriptorContext, _
              ByVal culture As System.Globalization.CultureInfo, _
              ByVal value As Object, _
              ByVal destinationType As Type) As Object

            If destinationType Is GetType(String) Then
                ' The CType throws InvalidCastException when value is not a GuidString.
                Return CType(value, GuidString).ToString("B")
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function
    End Class
End Class
