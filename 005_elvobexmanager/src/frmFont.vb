' Shows a modal font picker that is seeded with a font, a size step and a colour, and returns the
' user's choice through three read-only properties. The constructor stores the inputs and then
' fills the lists; each list fill selects the entry that matches the stored value. The OK handler
' is the only code that overwrites the three fields, so after any other way of closing, the
' properties still return the constructor's values. Each list selection is copied into its text
' box. Typing in the font and style text boxes scrolls the matching list, and digit keys in the
' size box pick a size.
Option Compare Text
Friend Class frmFont
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The returned font always has size 12 after OK; the real size travels separately in
    ''' mFontSize.
    ''' </summary>
    Private mFont As Font
    Private mColor As Color
    ''' <summary>
    ''' Holds 1 to 7, one more than the lstFontSize index.
    ''' </summary>
    Private mFontSize As FontSizeEnum

#Region " Windows Form Designer generated code "
    Public Sub New(ByVal font As Font, ByVal size As FontSizeEnum, ByVal color As Color)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        mFont = font
        mColor = color
        mFontSize = size

        InitFontListBox()
        IntitFontsizeListBox()
        InitFontStyleListBox()
        InitColorComboBox()
        ' Underline and strikeout are kept apart from the bold/italic choice, so they are read
        ' from the style bits here and recombined in btnOK_Click.
        chkUnderline.Checked = (mFont.Style And FontStyle.Underline).Equals(FontStyle.Underline)
        chkStrikethrough.Checked = (mFont.Style And FontStyle.Strikeout).Equals(FontStyle.Strikeout)

    End Sub

#End Region

    Private Sub InitColorComboBox()
        ' Owner drawing lets cmbColor_DrawItem paint a colour swatch next to each name.
        cmbColor.DrawMode = DrawMode.OwnerDrawFixed
        cmbColor.DropDownStyle = ComboBoxStyle.DropDownList

        Dim knownColors As String() = System.Enum.GetNames(GetType(KnownColor))
        For Each colorName As String In knownColors
            ' Only named colours are offered, and theme colours such as Control or WindowText are
            ' filtered out.
            If Not (System.Drawing.Color.FromName(colorName).IsSystemColor) Then
                cmbColor.Items.Add(colorName)
            End If
        Next

        ' An empty colour has no usable name, so black is preselected instead.
        If (Not mColor.IsEmpty) Then
            cmbColor.SelectedItem = mColor.Name
        Else
            cmbColor.SelectedItem = System.Drawing.Color.Black.Name
        End If
    End Sub

    Private Sub cmbColor_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cmbColor.DrawItem
        If (e.Index < 0) Then Exit Sub

        Dim itemColor As System.Drawing.Color
        Dim colorBrush As System.Drawing.SolidBrush
        Dim rect As Rectangle

        ' The swatch is a sixth of the item width and inset by one pixel; for a 120-pixel-wide
        ' item it is 20 wide, and the name starts at x = 25.
        rect = New Rectangle(e.Bounds.X + 1, e.Bounds.Y + 1, e.Bounds.Width \ 6, e.Bounds.Height - 4)

        ' Items are colour names, so the colour is rebuilt from the name on every paint.
        itemColor = System.Drawing.Color.FromName(CType(sender, ComboBox).Items.Item(e.Index).ToString())
        colorBrush = New SolidBrush(itemColor)

        e.DrawBackground()

        With e.Graphics
            .FillRectangle(colorBrush, rect)
            .DrawRectangle(Pens.Black, rect)
            Using textBrush As New SolidBrush(e.ForeColor)
                .DrawString(itemColor.Name, e.Font, textBrush, rect.Width + 5, rect.Y + 1)
            End Using
        End With
        colorBrush.Dispose()
        colorBrush = Nothing

    End Sub
    Private Sub InitFontListBox()
        Dim objFontFamily As FontFamily

        For Each objFontFamily In FontFamily.Families
            ' Families without a regular style are skipped, because lstFont_DrawItem and
            ' btnOK_Click construct fonts from the name alone, which asks for the regular style.
            If objFontFamily.IsStyleAvailable(FontStyle.Regular) Then _
                lstFont.Items.Add(objFontFamily.Name)
        Next
        lstFont.SelectedItem = mFont.FontFamily.Name

    End Sub

    Private Sub lstFont_DrawItem(ByVal sender As Object, _
                                 ByVal e As System.Windows.Forms.DrawItemEventArgs) _
                                 Handles lstFont.DrawItem
        If (e.Index < 0) Or (e.Index > lstFont.Items.Count) Then Exit Sub

        Dim fontBrush As SolidBrush

        e.DrawBackground()

        fontBrush = New SolidBrush(e.ForeColor)

        ' Each family name is drawn in its own typeface at 10pt as a preview; the font is created
        ' and disposed on every paint.
        Using itemFont As New Font(lstFont.Items.Item(e.Index).ToString(), 10)
            e.Graphics.DrawString(lstFont.Items.Item(e.Index).ToString(), _
                                  itemFont, _
                                  fontBrush, e.Bounds)
        End Using
        fontBrush.Dispose()
    End Sub

    Private Sub IntitFontsizeListBox()
        ' The caption's leading digit is the FontSizeEnum value; txtFontSize_KeyPress maps the
        ' same digits to the same rows.
        lstFontSize.Items.Add("1 (8pt)")
        lstFontSize.Items.Add("2 (10pt)")
        lstFontSize.Items.Add("3 (12pt)")
        lstFontSize.Items.Add("4 (14pt)")
        lstFontSize.Items.Add("5 (18pt)")
        lstFontSize.Items.Add("6 (24pt)")
        lstFontSize.Items.Add("7 (36pt)")

        ' A size of 3 selects index 2, "3 (12pt)".
        lstFontSize.SelectedIndex = mFontSize - 1

    End Sub

    Private Sub InitFontStyleListBox()
        lstFontStyle.Items.Add(languages.Languages.GetString("frmStyleLstFontStyleNormal"))
        lstFontStyle.Items.Add(languages.Languages.GetString("frmStyleLstFontStyleBold"))
        lstFontStyle.Items.Add(languages.Languages.GetString("frmStyleLstFontStyleItalic"))
        lstFontStyle.Items.Add(languages.Languages.GetString("frmStyleLstFontStyleBoldItalic"))

        ' Masking out Underline (4) and Strikeout (8) leaves only Bold (1) and Italic (2), so the
        ' result is 0 to 3 and lines up with the four captions. For example, Bold plus Underline
        ' is 5, which masks to 1 and selects Bold.
        Select Case (mFont.Style And Not (FontStyle.Underline Or FontStyle.Strikeout))
            Case 0
                lstFontStyle.SelectedIndex = 0
            Case 1
                lstFontStyle.SelectedIndex = 1
            Case 2
                lstFontStyle.SelectedIndex = 2
            Case 3
                lstFontStyle.SelectedIndex = 3
        End Select

    End Sub

    Public ReadOnly Property FontObj() As Font
        Get
            Return mFont
        End Get
    End Property

    Public ReadOnly Property Color() As System.Drawing.Color
        Get
            Return mColor
        End Get
    End Property

    Public ReadOnly Property FontSize() As FontSizeEnum
        Get
            Return mFontSize
        End Get
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim fontName As String
        Dim newStyle As FontStyle
        Dim style As String

        ' Both lists are filled and preselected in the constructor, so a selection is expected
        ' here; with no selected item, ToString fails.
        fontName = lstFont.SelectedItem.ToString
        style = lstFontStyle.SelectedItem.ToString.ToLower

        ' The list index follows the order the captions were added in, whatever their language.
        ' No selection leaves newStyle at its default, Regular.
        If lstFontStyle.SelectedIndex = 1 Then
            newStyle = FontStyle.Bold
        ElseIf lstFontStyle.SelectedIndex = 2 Then
            newStyle = FontStyle.Italic
        ElseIf lstFontStyle.SelectedIndex = 3 Then
            newStyle = FontStyle.Bold Or FontStyle.Italic
        ElseIf lstFontStyle.SelectedIndex = 0 Then
            newStyle = FontStyle.Regular
        End If


        If chkUnderline.Checked Then newStyle = newStyle Or FontStyle.Underline
        If chkStrikethrough.Checked Then newStyle = newStyle Or FontStyle.Strikeout

        ' The size is fixed at 12 points; callers get the chosen size from FontSize.
        mFont = New Font(fontName, 12, newStyle)
        mColor = System.Drawing.Color.FromName(cmbColor.SelectedItem.ToString)
        ' Index 0 gives 1, mirroring the constructor's mFontSize - 1.
        mFontSize = lstFontSize.SelectedIndex + 1

    End Sub

    Private Sub lstFont_SelectedIndexChanged(ByVal sender As System.Object, _
                                             ByVal e As System.EventArgs) Handles lstFont.SelectedIndexChanged
        ' Because the text box changes, txtFont_TextChanged also fires and scrolls the list to the
        ' same entry.
        txtFont.Text = lstFont.SelectedItem.ToString
    End Sub

    Private Sub lstFontSize_SelectedIndexChanged(ByVal sender As System.Object, _
                                                 ByVal e As System.EventArgs) Handles lstFontSize.SelectedIndexChanged
        txtFontSize.Text = lstFontSize.SelectedItem.ToString
    End Sub

    Private Sub lstFontStyle_SelectedIndexChanged(ByVal sender As System.Object, _
                                                  ByVal e As System.EventArgs) Handles lstFontStyle.SelectedIndexChanged
        txtFontStyle.Text = lstFontStyle.SelectedItem.ToString
    End Sub

    Private Sub txtFont_TextChanged(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) Handles txtFont.TextChanged
        ' FindString matches by prefix and ignores case, so typing "ar" scrolls to the first
        ' family starting with "Ar". With no match, it returns -1.
        lstFont.TopIndex = lstFont.FindString(txtFont.Text)
    End Sub

    Private Sub txtFontStyle_TextChanged(ByVal sender As System.Object, _
                                         ByVal e As System.EventArgs) Handles txtFontStyle.TextChanged
        lstFontStyle.TopIndex = lstFontStyle.FindString(txtFontStyle.Text)
    End Sub

    Private Sub txtFontSize_KeyPress(ByVal sender As Object, _
                                     ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFontSize.KeyPress
        ' Letters and punctuation are swallowed, while control keys such as Backspace still reach
        ' the box.
        If (Char.IsControl(e.KeyChar) Or Char.IsNumber(e.KeyChar)) = False Then _
            e.Handled = True

        ' Digits 1 to 7 select the matching size, and the key itself is swallowed; the box then
        ' shows the full caption through lstFontSize_SelectedIndexChanged. The digits 0, 8 and 9
        ' fall through and are typed as is.
        Select Case e.KeyChar
            Case "1"c
                lstFontSize.SelectedIndex = 0
                e.Handled = True
            Case "2"c
                lstFontSize.SelectedIndex = 1
                e.Handled = True
            Case "3"c
                lstFontSize.SelectedIndex = 2
                e.Handled = True
            Case "4"c
                lstFontSize.SelectedIndex = 3
                e.Handled = True
            Case "5"c
                lstFontSize.SelectedIndex = 4
                e.Handled = True
            Case "6"c
                lstFontSize.SelectedIndex = 5
                e.Handled = True
            Case "7"c
                lstFontSize.SelectedIndex = 6
                e.Handled = True
        End Select

    End Sub


    Private Sub frmFont_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Every caption comes from the language table, so the form shows the current language on
        ' each load.
        Me.Text = languages.Languages.GetString("frmFontText")
        Me.Icon = Images.IconElvobex


        lblFont.Text = languages.Languages.GetString("frmStyleLblFont")

        lblFontStyle.Text = languages.Languages.GetString("frmStyleLblFontStyle")
        lblSize.Text = languages.Languages.GetString("frmStyleLblSize")
        lblColor.Text = languages.Languages.GetString("frmStyleLblColor")

        chkUnderline.Text = languages.Languages.GetString("frmStyleChkUnderline")
        chkStrikethrough.Text = languages.Languages.GetString("frmStyleChkStrikethrough")

        ' Button captions are looked up by numeric id rather than by key name.
        btnOK.Text = languages.Languages.GetString(119)
        btnCancel.Text = languages.Languages.GetString(120)

    End Sub


End Class
