' Stand-in for Infragistics.Win.UltraWinEditors: text, check, combo, date, option-set and picture
' editors on the standard TextBox, CheckBox, ComboBox, DateTimePicker, radio buttons and
' PictureBox. Value is the edited value; ValueChanged follows it. An appearance gives the editor
' its colours; the look settings (borders, buttons, flat mode) leave the standard look.
Namespace Infragistics.Win.UltraWinEditors

    Public Class BeforeEditorButtonDropDownEventArgs
        Inherits CancelEventArgs
    End Class

    Public Class UltraTextEditor
        Inherits TextBox
        Implements ISupportInitialize

        Private ReadOnly link As New AppearanceLink(Me)
        Public Event ValueChanged As EventHandler

        Public Property Appearance() As Appearance
            Get
                Return link.Appearance
            End Get
            Set(ByVal value As Appearance)
                link.Appearance = value
            End Set
        End Property

        Public Property AlwaysInEditMode() As Boolean
        Public Property DisplayStyle() As EmbeddableElementDisplayStyle

        ''' <summary>None shows no border, Solid a single line, anything else the standard border.</summary>
        Public Shadows Property BorderStyle() As UIElementBorderStyle
            Get
                Return If(MyBase.BorderStyle = Windows.Forms.BorderStyle.None, UIElementBorderStyle.None, If(MyBase.BorderStyle = Windows.Forms.BorderStyle.FixedSingle, UIElementBorderStyle.Solid, UIElementBorderStyle.Default))
            End Get
            Set(ByVal value As UIElementBorderStyle)
                MyBase.BorderStyle = If(value = UIElementBorderStyle.None, Windows.Forms.BorderStyle.None, If(value = UIElementBorderStyle.Solid, Windows.Forms.BorderStyle.FixedSingle, Windows.Forms.BorderStyle.Fixed3D))
            End Set
        End Property

        ''' <summary>The text; Nothing clears it.</summary>
        Public Property Value() As Object
            Get
                Return Text
            End Get
            Set(ByVal value As Object)
                Text = If(value Is Nothing OrElse IsDBNull(value), "", value.ToString())
            End Set
        End Property

        ''' <summary>
        ''' Text set by the program starts a new undo history, as in the edit control (Mono's TextBox
        ''' keeps the loads as steps to undo).
        ''' </summary>
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
                ClearUndo()
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            RaiseEvent ValueChanged(Me, e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UltraCheckEditor
        Inherits CheckBox

        Public Event AfterCheckStateChanged As EventHandler

        Protected Overrides Sub OnCheckStateChanged(ByVal e As EventArgs)
            MyBase.OnCheckStateChanged(e)
            RaiseEvent AfterCheckStateChanged(Me, e)
        End Sub
    End Class

    ''' <summary>A combo box over a list of value-list items; Value is the selected item's data value, else the text.</summary>
    Public Class UltraComboEditor
        Inherits ComboBox
        Implements ISupportInitialize

        Private ReadOnly link As New AppearanceLink(Me)
        Private ReadOnly mItems As ValueListItemsCollection
        Private lastValue, undoValue As Object
        Public Event ValueChanged As EventHandler
        Public Event AfterCloseUp As EventHandler
        Public Event AfterExitEditMode As EventHandler
        Public Event BeforeEditorButtonDropDown(ByVal sender As Object, ByVal e As BeforeEditorButtonDropDownEventArgs)

        Public Sub New()
            mItems = New ValueList().ValueListItems
            AddHandler mItems.Changed, AddressOf Items_Changed
        End Sub

        Public Property Appearance() As Appearance
            Get
                Return link.Appearance
            End Get
            Set(ByVal value As Appearance)
                link.Appearance = value
            End Set
        End Property

        Public ReadOnly Property ButtonAppearance() As New Appearance
        Public Property BorderStyle() As UIElementBorderStyle
        Public Property ButtonStyle() As UIElementButtonStyle
        ''' <summary>
        ''' LimitToList is only stored, so text that matches no item is kept when the editor loses
        ''' the focus; in Infragistics, True refuses such text.
        ''' </summary>
        Public Property LimitToList() As Boolean
        Public Property ShowInkButton() As ShowInkButton
        Public Property SyncWithCurrencyManager() As Boolean
        Public Property UseFlatMode() As DefaultableBoolean

        Public Shadows ReadOnly Property Items() As ValueListItemsCollection
            Get
                Return mItems
            End Get
        End Property

        Public Shadows Property DropDownStyle() As DropDownStyle
            Get
                Return If(MyBase.DropDownStyle = ComboBoxStyle.DropDownList, Infragistics.Win.DropDownStyle.DropDownList, Infragistics.Win.DropDownStyle.DropDown)
            End Get
            Set(ByVal value As DropDownStyle)
                MyBase.DropDownStyle = If(value = Infragistics.Win.DropDownStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property

        ''' <summary>A read-only editor takes no input.</summary>
        Public Property [ReadOnly]() As Boolean
            Get
                Return Not Enabled
            End Get
            Set(ByVal value As Boolean)
                ' Read-only is done by disabling the control, so it also cannot take the focus and
                ' is drawn greyed; in Infragistics a read-only editor stays enabled and only
                ' refuses changes.
                Enabled = Not value
            End Set
        End Property

        Public Shadows Property SelectedItem() As ValueListItem
            Get
                ' While the items change, the list box still shows the old ones.
                If SelectedIndex < 0 OrElse SelectedIndex >= mItems.Count Then Return Nothing
                Return mItems(SelectedIndex)
            End Get
            Set(ByVal value As ValueListItem)
                SelectedIndex = mItems.IndexOf(value)
            End Set
        End Property

        ''' <summary>The selected item's data value, else the text. Setting it selects the item with that data value, text or identity, else sets the text.</summary>
        Public Property Value() As Object
            Get
                If SelectedIndex >= 0 Then Return mItems(SelectedIndex).DataValue
                If MyBase.DropDownStyle = ComboBoxStyle.DropDownList Then Return Nothing
                Return Text
            End Get
            Set(ByVal value As Object)
                Dim index As Integer = mItems.Find(value)
                If index >= 0 Then
                    SelectedIndex = index
                Else
                    SelectedIndex = -1
                    If MyBase.DropDownStyle <> ComboBoxStyle.DropDownList Then Text = If(value Is Nothing, "", value.ToString())
                End If
                CheckValue()
            End Set
        End Property

        ''' <summary>Puts back the value the editor had when it got the focus.</summary>
        Public Sub Undo()
            Value = undoValue
        End Sub

        Private Sub Items_Changed(ByVal sender As Object, ByVal e As EventArgs)
            Dim selected As Object = SelectedItem
            MyBase.Items.Clear()
            MyBase.Items.AddRange(mItems.All)
            If selected IsNot Nothing Then SelectedIndex = mItems.IndexOf(selected)
        End Sub

        Private Sub CheckValue()
            Dim v As Object = Value
            If Object.Equals(v, lastValue) Then Return
            lastValue = v
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            CheckValue()
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            CheckValue()
        End Sub

        Protected Overrides Sub OnEnter(ByVal e As EventArgs)
            undoValue = Value
            MyBase.OnEnter(e)
        End Sub

        Protected Overrides Sub OnLeave(ByVal e As EventArgs)
            MyBase.OnLeave(e)
            RaiseEvent AfterExitEditMode(Me, e)
        End Sub

        Protected Overrides Sub OnDropDown(ByVal e As EventArgs)
            ' Cancel on these arguments is never read, so the list drops down even when a handler
            ' sets it; in Infragistics, setting Cancel keeps the list closed.
            RaiseEvent BeforeEditorButtonDropDown(Me, New BeforeEditorButtonDropDownEventArgs)
            MyBase.OnDropDown(e)
        End Sub

        Protected Overrides Sub OnDropDownClosed(ByVal e As EventArgs)
            MyBase.OnDropDownClosed(e)
            RaiseEvent AfterCloseUp(Me, e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A date picker whose Value may be Nothing, shown as an empty box.</summary>
    Public Class UltraDateTimeEditor
        Inherits DateTimePicker
        Implements ISupportInitialize

        Private isEmpty As Boolean

        Public Sub New()
            Format = DateTimePickerFormat.Short
        End Sub

        Public Property BorderStyle() As UIElementBorderStyle

        Public Shadows Property Value() As Object
            Get
                If isEmpty Then Return Nothing
                Return MyBase.Value
            End Get
            Set(ByVal value As Object)
                isEmpty = value Is Nothing OrElse IsDBNull(value)
                If Not isEmpty Then MyBase.Value = CDate(value)
                Format = If(isEmpty, DateTimePickerFormat.Custom, DateTimePickerFormat.Short)
                CustomFormat = " "
            End Set
        End Property

        Protected Overrides Sub OnValueChanged(ByVal eventargs As EventArgs)
            isEmpty = False
            Format = DateTimePickerFormat.Short
            MyBase.OnValueChanged(eventargs)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A column of radio buttons, one per item; CheckedIndex and Value name the checked one.</summary>
    Public Class UltraOptionSet
        Inherits Panel
        Implements ISupportInitialize

        Private ReadOnly link As New AppearanceLink(Me)
        Private ReadOnly mItems As ValueListItemsCollection
        Private ReadOnly buttons As New List(Of RadioButton)
        Private mSpacing As Integer
        Public Event ValueChanged As EventHandler

        Public Sub New()
            mItems = New ValueList().ValueListItems
            AddHandler mItems.Changed, AddressOf Items_Changed
        End Sub

        Public Property Appearance() As Appearance
            Get
                Return link.Appearance
            End Get
            Set(ByVal value As Appearance)
                link.Appearance = value
            End Set
        End Property

        Public Shadows Property BorderStyle() As UIElementBorderStyle

        Public WriteOnly Property BackColorInternal() As Color
            Set(ByVal value As Color)
                BackColor = value
            End Set
        End Property

        Public ReadOnly Property Items() As ValueListItemsCollection
            Get
                Return mItems
            End Get
        End Property

        Public Property ItemSpacingVertical() As Integer
            Get
                Return mSpacing
            End Get
            Set(ByVal value As Integer)
                mSpacing = value
                Items_Changed(Nothing, Nothing)
            End Set
        End Property

        ''' <summary>The index of the checked item, or -1 when none is checked.</summary>
        Public Property CheckedIndex() As Integer
            Get
                Return buttons.FindIndex(Function(b) b.Checked)
            End Get
            Set(ByVal value As Integer)
                If value = CheckedIndex Then Return
                For i As Integer = 0 To buttons.Count - 1
                    buttons(i).Checked = (i = value)
                Next
                If value < 0 Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>The data value of the checked item; setting it checks the item with that value.</summary>
        Public Property Value() As Object
            Get
                If CheckedIndex < 0 Then Return Nothing
                Return mItems(CheckedIndex).DataValue
            End Get
            Set(ByVal value As Object)
                CheckedIndex = mItems.Find(value)
            End Set
        End Property

        ''' <summary>Shows one radio button per item, one below the other, keeping the check.</summary>
        Private Sub Items_Changed(ByVal sender As Object, ByVal e As EventArgs)
            If buttons.Count <> mItems.Count Then
                Dim checkedAt As Integer = CheckedIndex
                For Each b As RadioButton In buttons
                    b.Dispose()
                Next
                buttons.Clear()
                For i As Integer = 0 To mItems.Count - 1
                    Dim b As New RadioButton With {.AutoSize = True, .Checked = (i = checkedAt)}
                    AddHandler b.CheckedChanged, AddressOf Button_CheckedChanged
                    buttons.Add(b)
                    Controls.Add(b)
                Next
            End If
            Dim y As Integer = 0
            For i As Integer = 0 To buttons.Count - 1
                buttons(i).Text = mItems(i).DisplayText
                buttons(i).Location = New Point(0, y)
                y += buttons(i).PreferredSize.Height + mSpacing
            Next
        End Sub

        Private Sub Button_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
            If CType(sender, RadioButton).Checked Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UltraPictureBox
        Inherits PictureBox

        Private ReadOnly link As New AppearanceLink(Me)
        Private mScaleImage As ScaleImage

        Public Sub New()
            SizeMode = PictureBoxSizeMode.Zoom
        End Sub

        Public Property Appearance() As Appearance
            Get
                Return link.Appearance
            End Get
            Set(ByVal value As Appearance)
                link.Appearance = value
            End Set
        End Property

        Public Property BorderShadowColor() As Color
        ''' <summary>
        ''' ImageTransparentColor is only stored, so that colour is still drawn in the image; in
        ''' Infragistics it is drawn transparent.
        ''' </summary>
        Public Property ImageTransparentColor() As Color
        Public Shadows Property BorderStyle() As UIElementBorderStyle

        ''' <summary>A Bitmap, an Icon or Nothing.</summary>
        Public Shadows Property Image() As Object
            Get
                Return MyBase.Image
            End Get
            Set(ByVal value As Object)
                MyBase.Image = Infragistics.Win.Appearance.ToImage(value)
            End Set
        End Property

        ''' <summary>Never shows the image at its own size, centred; otherwise it is fitted into the box.</summary>
        Public Property ScaleImage() As ScaleImage
            Get
                Return mScaleImage
            End Get
            Set(ByVal value As ScaleImage)
                mScaleImage = value
                ' Every setting but Never uses Zoom, which also enlarges an image smaller than the
                ' box; in Infragistics, OnlyWhenNeeded shrinks only an image that is too large for
                ' the box.
                SizeMode = If(value = Infragistics.Win.ScaleImage.Never, PictureBoxSizeMode.CenterImage, PictureBoxSizeMode.Zoom)
            End Set
        End Property
    End Class

End Namespace
