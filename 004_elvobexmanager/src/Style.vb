''' <summary>
''' Holds a text style (font, a size step from One to Seven, text and background colors, alignment,
''' first-line indent and four margins) and converts it to and from CSS-like text. The string
''' constructor reads "key: value" pairs through ParseStyleString and maps the known keys onto the
''' properties, while ToString writes most of them back as declarations. GetStyleSheetString wraps
''' that text into a small stylesheet and puts the top and bottom margins in a separate paragraph
''' rule. GetStyleFromStyleSheetString joins the first two rule bodies again, so those margins
''' survive the round trip. The FontSize and FontFamily setters each rebuild mFont and keep the
''' other part.
''' </summary>
Public Enum TextAlignEnum
	JustifyLeft
	Center
	JustifyRight
	JustifyFull
End Enum

''' <summary>
''' Normal is 0, One to Six are 1 to 6 and Unknown is 7, and NoValue is given that same value 7, so
''' a test against either name matches the same member.
''' </summary>
Public Enum HeaderEnum
	Normal
	One
	Two
	Three
	Four
	Five
	Six
	Unknown
	' Names the callers use for the members above.
	NoValue = Unknown
End Enum

Public Enum FontSizeEnum
	Unknown = 0
	One
	Two
	Three
	Four
	Five
	Six
	Seven
End Enum


Public Class Style

#Region "Class Members"

	''' <summary>
	''' Only the FontSize setter keeps this in step with mFontSize. Assigning Font directly leaves
	''' mFontSize as it was, and ToString writes the size from mFontSize, not from the font's point
	''' size.
	''' </summary>
	Private mFont As Font
	Private mFontSize As FontSizeEnum
	Private mColor As Color
	Private mBackgroundColor As Color

	Private mAlignment As TextAlignEnum

	Private mFirstLineIndent As Int32
	Private mMarginLeft As Int32
	Private mMarginRight As Int32
	Private mMarginTop As Int32
	Private mMarginBottom As Int32


#End Region

	''' <summary>
	''' Splits on ";" and then on ":", trims both sides and keeps only the pieces that give exactly
	''' two parts. For example, "color: red; font-size:small;" gives color=red and font-size=small,
	''' while the empty piece after the last ";" and any value that itself contains ":" are dropped.
	''' Keys are case-sensitive, a repeated key keeps its last value, and an empty string gives an
	''' empty dictionary.
	''' </summary>
	Public Shared Function ParseStyleString(ByVal stl As String) As Dictionary(Of String, String)
		Dim stlItems() As String
		Dim stlItem() As String
		Dim t As String

		Dim sd As New Dictionary(Of String, String)

		If stl.Length > 0 Then
			stlItems = stl.Split(";"c)
			For Each t In stlItems
				If stlItems.Length > 0 Then
					stlItem = t.Split(":"c)
					If stlItem.Length = 2 Then
						sd(stlItem(0).Trim) = stlItem(1).Trim
					End If
				End If
			Next
		End If
		Return sd
	End Function

	''' <summary>
	''' Lower-casing is only for the search. The cut is made at the first letter or "%", so "50%"
	''' gives "50", "-3px" gives "-3", and a value that starts with a letter, such as "auto", gives
	''' an empty string.
	''' </summary>
	Private Shared Function CutAtUnit(ByVal v As String) As String
		Dim i As Int32 = v.ToLower().IndexOfAny("abcdefghijklmnopqrstuvwxyz%".ToCharArray())
		If i >= 0 Then
			Return v.Remove(i)
		End If
		Return v
	End Function

	''' <summary>
	''' Cases are tried from top to bottom and the first match wins, so a shared boundary goes to
	''' the smaller step: 11 gives Two, 13 gives Three and 30 gives Six. A value between 8.7 and
	''' 8.8, such as 8.75, matches no case and reaches the final Return, which gives Two.
	''' </summary>
	Public Shared Function PointToHtmlFontSize(ByVal p As Single) As FontSizeEnum
		Select Case p
			Case Is <= 8.7F
				Return FontSizeEnum.One
			Case 8.8F To 11
				Return FontSizeEnum.Two
			Case 11 To 13
				Return FontSizeEnum.Three
			Case 13 To 17
				Return FontSizeEnum.Four
			Case 17 To 22
				Return FontSizeEnum.Five
			Case 22 To 30
				Return FontSizeEnum.Six
			Case Is > 30
				Return FontSizeEnum.Seven
		End Select
		Return FontSizeEnum.Two
	End Function

	Public Sub New(styleString As String)
		Dim sd As Dictionary(Of String, String)

		mFont = New Font("Verdana", 10, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
		mFontSize = FontSizeEnum.Two
		mMarginTop = 5
		mMarginBottom = 5
		mColor = Color.FromName("Black")
		mBackgroundColor = Color.FromName("white")

		' These replace the 5 set just above, so a style built from a string starts with top 0 and
		' bottom 3, and left and right stay 0. The parameterless constructor gives 5, 5, 2 and 2
		' instead.
		mMarginTop = 0
		mMarginBottom = 3

		mAlignment = TextAlignEnum.JustifyLeft

		sd = ParseStyleString(styleString)

		'BackGroundColor
		If sd.ContainsKey("background-color") Then
			Dim val As String = sd("background-color")
			' Color.FromName accepts any text. A name it does not know still gives a non-empty
			' Color whose Name is that text, and ToString writes that text back unchanged.
			Me.BackGroundColor = Color.FromName(val)
		End If

		'Color
		If sd.ContainsKey("color") Then
			Dim val As String = sd("color")
			Me.Color = Color.FromName(val)
		End If

		'Font family
		If sd.ContainsKey("font-family") Then
			Dim fam As String = sd("font-family")
			Me.FontFamily = fam
		End If

		'Fontsize
		If sd.ContainsKey("font-size") Then
			Dim fsize As String = sd("font-size")
			' Only these seven keywords change the size, and they are matched case-sensitively. A
			' value such as "12pt" leaves the default step Two.
			Select Case fsize
				Case "xx-small"
					Me.FontSize = FontSizeEnum.One
				Case "x-small"
					Me.FontSize = FontSizeEnum.Two
				Case "small"
					Me.FontSize = FontSizeEnum.Three
				Case "medium"
					Me.FontSize = FontSizeEnum.Four
				Case "large"
					Me.FontSize = FontSizeEnum.Five
				Case "x-large"
					Me.FontSize = FontSizeEnum.Six
				Case "xx-large"
					Me.FontSize = FontSizeEnum.Seven
			End Select
		End If

		'Firstline indent
		If sd.ContainsKey("text-indent") Then
			' Everything from the unit on is cut, so "12pt" gives 12 and "2em" gives 2. A value with
			' no unit is used whole, and a non-integer number makes CType throw.
			Dim v As Int32 = CType(CutAtUnit(sd("text-indent")), Int32)
			Me.FirstLineIndent = v
		End If
		'Alignment
		If sd.ContainsKey("text-align") Then
			Dim al As String = sd("text-align")
			If al.Equals("left") Then
				Me.Alignment = TextAlignEnum.JustifyLeft
			End If
			If al.Equals("right") Then
				Me.Alignment = TextAlignEnum.JustifyRight
			End If
			If al.Equals("center") Then
				Me.Alignment = TextAlignEnum.Center
			End If
			If al.Equals("justify") Then
				Me.Alignment = TextAlignEnum.JustifyFull
			End If
		End If
		'Margin right/left/top/bottom
		If sd.ContainsKey("margin-bottom") Then
			Dim v As Int32 = CType(CutAtUnit(sd("margin-bottom")), Int32)
			Me.MarginBottom = v
		End If
		If sd.ContainsKey("margin-top") Then
			Dim v As Int32 = CType(CutAtUnit(sd("margin-top")), Int32)
			Me.MarginTop = v
		End If
		If sd.ContainsKey("margin-left") Then
			Dim v As Int32 = CType(CutAtUnit(sd("margin-left")), Int32)
			Me.MarginLeft = v
		End If
		If sd.ContainsKey("margin-right") Then
			Dim v As Int32 = CType(CutAtUnit(sd("margin-right")), Int32)
			Me.MarginRight = v
		End If

	End Sub

	Public Sub New()
		mFont = New Font("Verdana", 10, System.Drawing.FontStyle.Regular)
		mFontSize = FontSizeEnum.Two
		mColor = Color.FromName("Black")
		mBackgroundColor = Color.FromName("White")

		mMarginLeft = 2
		mMarginRight = 2
		mMarginTop = 5
		mMarginBottom = 5

		mAlignment = TextAlignEnum.JustifyLeft
	End Sub

#Region "Properties"

	Property BackGroundColor() As System.Drawing.Color
		Get
			Return mBackgroundColor
		End Get
		Set(Value As System.Drawing.Color)
			mBackgroundColor = value
		End Set
	End Property

	Property Color() As System.Drawing.Color
		Get
			Return mColor
		End Get
		Set(Value As System.Drawing.Color)
			mColor = value
		End Set
	End Property

	Property Font() As System.Drawing.Font
		Get
			Return mFont
		End Get
		Set(Value As System.Drawing.Font)
			mFont = value
		End Set
	End Property

	Property FontFamily() As String
		Get
			Return mFont.FontFamily.Name
		End Get
		Set(Value As String)
			Dim s As Single = mFont.Size
			mFont = New System.Drawing.Font(value, s)
		End Set
	End Property

	Property FontSize() As FontSizeEnum
		Get
			Return mFontSize
		End Get
		Set(Value As FontSizeEnum)
			' The steps map to points as One 8, Two 10, Three 12, Four 14, Five 18, Six 24 and
			' Seven 36. Unknown, or any other value, matches no case and leaves both mFont and
			' mFontSize unchanged.
			Dim fam As System.Drawing.FontFamily = mFont.FontFamily
			Select Case value
				Case FontSizeEnum.One
					mFont = New Font(fam, 8)
					mFontSize = FontSizeEnum.One
				Case FontSizeEnum.Two
					mFont = New Font(fam, 10)
					mFontSize = FontSizeEnum.Two
				Case FontSizeEnum.Three
					mFont = New Font(fam, 12)
					mFontSize = FontSizeEnum.Three
				Case FontSizeEnum.Four
					mFont = New Font(fam, 14)
					mFontSize = FontSizeEnum.Four
				Case FontSizeEnum.Five
					mFont = New Font(fam, 18)
					mFontSize = FontSizeEnum.Five
				Case FontSizeEnum.Six
					mFont = New Font(fam, 24)
					mFontSize = FontSizeEnum.Six
				Case FontSizeEnum.Seven
					mFont = New Font(fam, 36)
					mFontSize = FontSizeEnum.Seven
			End Select
		End Set
	End Property

	Property FirstLineIndent() As Int32
		Get
			Return mFirstLineIndent
		End Get
		Set(Value As Integer)
			mFirstLineIndent = value
		End Set
	End Property

	Property MarginBottom() As Int32
		Get
			Return mMarginBottom
		End Get
		Set(Value As Integer)
			mMarginBottom = value
		End Set
	End Property

	Property MarginLeft() As Int32
		Get
			Return mMarginLeft
		End Get
		Set(Value As Integer)
			mMarginLeft = value
		End Set
	End Property

	Property MarginRight() As Int32
		Get
			Return mMarginRight
		End Get
		Set(Value As Integer)
			mMarginRight = value
		End Set
	End Property

	Property MarginTop() As Int32
		Get
			Return mMarginTop
		End Get
		Set(Value As Integer)
			mMarginTop = value
		End Set
	End Property

	Property Alignment() As TextAlignEnum
		Get
			Return mAlignment
		End Get
		Set(Value As TextAlignEnum)
			mAlignment = value
		End Set
	End Property

#End Region

	Private Function GetAlignStyleString() As String
		Select Case mAlignment
			Case TextAlignEnum.JustifyLeft
				Return "text-align: left; "
			Case TextAlignEnum.JustifyRight
				Return "text-align: right; "
			Case TextAlignEnum.Center
				Return "text-align: center; "
			Case TextAlignEnum.JustifyFull
				Return "text-align: justify; "
			Case Else
				Return "text-align: left; "
		End Select
	End Function

	Private Function GetFontSize() As String
		Select Case mFontSize
			Case FontSizeEnum.One
				Return "xx-small"
			Case FontSizeEnum.Two
				Return "x-small"
			Case FontSizeEnum.Three
				Return "small"
			Case FontSizeEnum.Four
				Return "medium"
			Case FontSizeEnum.Five
				Return "large"
			Case FontSizeEnum.Six
				Return "x-large"
			Case FontSizeEnum.Seven
				Return "xx-large"
			Case Else
				Return "small"
		End Select
	End Function

	''' <summary>
	''' Writes font-size and font-family whenever a font is set, and the colors unless they are
	''' empty. The indent and the left and right margins are written only when non-zero, each in pt
	''' with a trailing "; ", and alignment only when it is not JustifyLeft. Top and bottom margins
	''' never appear here; GetStyleSheetString writes them in its paragraph rule.
	''' </summary>
	Public Overloads Overrides Function ToString() As String

		Dim ret As String = ""
		If Not mFont Is Nothing Then
			ret = ret & "font-size: " & GetFontSize() & "; font-family: " & mFont.FontFamily.Name & "; "
		End If

		If Not mColor.IsEmpty Then
			ret = ret & "color: " & mColor.Name & "; "
		End If

		If Not mBackgroundColor.IsEmpty Then
			ret = ret & "background-color: " & mBackgroundColor.Name & "; "
		End If

		If mFirstLineIndent <> 0 Then
			ret = ret & "text-indent: " & mFirstLineIndent.ToString & "pt; "
		End If

		If mMarginLeft <> 0 Then
			ret = ret & "margin-left: " & mMarginLeft.ToString & "pt; "
		End If

		If mMarginRight <> 0 Then
			ret = ret & "margin-right: " & mMarginRight.ToString & "pt; "
		End If

		If mAlignment <> TextAlignEnum.JustifyLeft Then
			ret = ret & GetAlignStyleString()
		End If

		Return ret
	End Function

	Public Shared Function GetStyleSheetString(st As Style) As String
		Dim ret As String

		If st Is Nothing Then
			st = New Style
		End If

		ret = "body  { " & st.ToString() & " }" & vbCrLf
		ret = ret & "p, ul, ol, blockquote { margin-top: " & st.MarginTop & "pt; margin-bottom: " & st.MarginBottom & "pt;  }" & vbCrLf
		ret = ret & "table, tbody, tr, td { position: relative; border:1px solid silver; }" & vbCrLf
		ret = ret & "body { margin-top: 3pt; }"

		Return ret
	End Function

	Public Shared Function GetStyleFromStyleSheetString(StyleSheetStr As String) As Style
		Dim s As String

		Try
			' Everything through the first "{" is dropped. The next "{" opens the paragraph rule,
			' whose body up to its "}" goes into s, and the body rule is cut at its own "}". The
			' two bodies are then concatenated, so the margin-top and margin-bottom keys reach the
			' constructor too. With only one rule, no second "{" is found, and the same body is
			' appended twice, which the dictionary absorbs.
			StyleSheetStr = StyleSheetStr.Substring(StyleSheetStr.IndexOf("{"c) + 1)
			Dim s2 As String = StyleSheetStr
			s = StyleSheetStr.Substring(StyleSheetStr.IndexOf("{"c) + 1)
			s = s.Remove(s.IndexOf("}"c))
			StyleSheetStr = StyleSheetStr.Remove(StyleSheetStr.IndexOf("}"c))
			StyleSheetStr = StyleSheetStr & s

			s = s2.Substring(s2.LastIndexOf(":"c) + 1)
			s = CutAtUnit(s)
		Catch e As Exception
			StyleSheetStr = ""
		End Try

		If Not String.IsNullOrEmpty(StyleSheetStr) Then
			Return New Style(StyleSheetStr)
		End If
		Return New Style
	End Function

End Class
