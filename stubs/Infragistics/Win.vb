' Stand-in for Infragistics.Win: appearances, value lists, the editor of a grid cell, the enums
' that the other namespaces share, and the draw-filter, selection-strategy, UI-element and
' resource-customizer types. An appearance gives its colours and image to the standard control
' that shows it. Drawing and selecting are left to the standard controls, so a draw filter or a
' selection strategy is accepted and never called.
Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum

    <Flags()> Public Enum DrawPhase
        None = 0
        BeforeDrawFocus = &H1000
        AfterDrawFocus = &H2000
    End Enum

    Public Enum Alpha
        [Default]
        Opaque
        Transparent
        UseAlphaLevel
    End Enum

    Public Enum DropDownStyle
        [Default]
        DropDown
        DropDownList
    End Enum

    Public Enum EmbeddableElementDisplayStyle
        [Default]
        Standard
        OfficeXP
    End Enum

    Public Enum GradientStyle
        [Default]
        None
        BackwardDiagonal
    End Enum

    Public Enum HAlign
        [Default]
        Left
        Center
        Right
    End Enum

    Public Enum VAlign
        [Default]
        Top
        Middle
        Bottom
    End Enum

    Public Enum ScaleImage
        [Default]
        Never
        OnlyWhenNeeded
        Always
    End Enum

    Public Enum ShowInkButton
        [Default]
        Never
        Always
    End Enum

    Public Enum TextTrimming
        [Default]
        None
    End Enum

    Public Enum ToolTipDisplayStyle
        [Default]
        Standard
    End Enum

    Public Enum ToolTipImage
        [Default]
        None
        Info
    End Enum

    Public Enum UIElementBorderStyle
        [Default]
        None
        Solid
    End Enum

    Public Enum UIElementButtonStyle
        [Default]
        Flat
        FlatBorderless
        ButtonFlat
        ButtonSoft
        WindowsVistaButton
    End Enum

    Public Structure UIElementDrawParams
    End Structure

    Public Interface IUIElementDrawFilter
        Function DrawElement(ByVal drawPhase As DrawPhase, ByRef drawParams As UIElementDrawParams) As Boolean
        Function GetPhasesToFilter(ByRef drawParams As UIElementDrawParams) As DrawPhase
    End Interface

    ''' <summary>Font settings of an appearance; Default leaves the control's own font style.</summary>
    Public Class FontData
        Public Property Bold() As DefaultableBoolean
        Public Property Italic() As DefaultableBoolean
        Public Property SizeInPoints() As Single

        Public WriteOnly Property BoldAsString() As String
            Set(ByVal value As String)
                Bold = [Enum].Parse(GetType(DefaultableBoolean), value, True)
            End Set
        End Property

        Friend Function Copy() As FontData
            Return MemberwiseClone()
        End Function

        ''' <summary>The font with this bold, italic and size applied; the font itself if none is set.</summary>
        Friend Function Apply(ByVal font As Font) As Font
            Dim style As FontStyle = font.Style
            If Bold <> DefaultableBoolean.Default Then style = If(Bold = DefaultableBoolean.True, style Or FontStyle.Bold, style And Not FontStyle.Bold)
            If Italic <> DefaultableBoolean.Default Then style = If(Italic = DefaultableBoolean.True, style Or FontStyle.Italic, style And Not FontStyle.Italic)
            Dim size As Single = If(SizeInPoints > 0, SizeInPoints, font.SizeInPoints)
            If style = font.Style AndAlso size = font.SizeInPoints Then Return font
            Return New Font(font.FontFamily, size, style)
        End Function
    End Class

    ''' <summary>
    ''' Colours, font and image of an element. The colours and the image that have been set are
    ''' given to the control that shows the appearance, also when they change later.
    ''' </summary>
    Public Class Appearance
        Implements ICloneable

        Private mBackColor, mForeColor As Color
        Private backColorSet, foreColorSet As Boolean
        Private mImage As Object
        Private mFontData As New FontData
        Friend Event Changed As EventHandler

        Public Property AlphaLevel() As Integer
        Public Property BackColor2() As Color
        Public Property BackColorAlpha() As Alpha
        Public Property BackColorDisabled() As Color
        Public Property BackColorDisabled2() As Color
        Public Property BackGradientStyle() As GradientStyle
        Public Property BorderColor() As Color
        Public Property ImageBackgroundAlpha() As Alpha
        Public Property ImageHAlign() As HAlign
        Public Property ImageVAlign() As VAlign
        Public Property StyleResourceName() As String
        Public Property TextHAlign() As HAlign
        Public Property TextHAlignAsString() As String
        Public Property TextTrimming() As TextTrimming
        Public Property TextVAlignAsString() As String

        Public Property BackColor() As Color
            Get
                Return mBackColor
            End Get
            Set(ByVal value As Color)
                mBackColor = value
                backColorSet = True
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property ForeColor() As Color
            Get
                Return mForeColor
            End Get
            Set(ByVal value As Color)
                mForeColor = value
                foreColorSet = True
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>A Bitmap, an Icon or Nothing.</summary>
        Public Property Image() As Object
            Get
                Return mImage
            End Get
            Set(ByVal value As Object)
                mImage = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property FontData() As FontData
            Get
                Return mFontData
            End Get
        End Property

        ''' <summary>The image as an Image (an Icon is turned into a bitmap), or Nothing.</summary>
        Friend ReadOnly Property ImageResolved() As Image
            Get
                Return ToImage(mImage)
            End Get
        End Property

        Friend Shared Function ToImage(ByVal value As Object) As Image
            If TypeOf value Is Icon Then Return CType(value, Icon).ToBitmap()
            Return TryCast(value, Image)
        End Function

        ''' <summary>Gives the control the colours and the image that have been set here (an empty colour gives back the control's own).</summary>
        Friend Sub ApplyTo(ByVal c As Control)
            Try
                If backColorSet Then c.BackColor = mBackColor
            Catch ex As ArgumentException
                ' The control takes no transparent background.
            End Try
            If foreColorSet Then c.ForeColor = mForeColor
            If mImage Is Nothing Then Return
            If TypeOf c Is ButtonBase Then CType(c, ButtonBase).Image = ImageResolved
            If TypeOf c Is Label Then CType(c, Label).Image = ImageResolved
            If TypeOf c Is PictureBox Then CType(c, PictureBox).Image = ImageResolved
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As Appearance = MemberwiseClone()
            copy.ChangedEvent = Nothing
            copy.mFontData = mFontData.Copy()
            Return copy
        End Function
    End Class

    ''' <summary>Holds the appearance of a control and gives it to the control whenever it is set or changed.</summary>
    Friend NotInheritable Class AppearanceLink
        Private ReadOnly target As Control
        Private mAppearance As Appearance

        Friend Sub New(ByVal target As Control)
            Me.target = target
            Appearance = New Appearance
        End Sub

        Friend Property Appearance() As Appearance
            Get
                Return mAppearance
            End Get
            Set(ByVal value As Appearance)
                If mAppearance IsNot Nothing Then RemoveHandler mAppearance.Changed, AddressOf Apply
                mAppearance = If(value, New Appearance)
                AddHandler mAppearance.Changed, AddressOf Apply
                Apply(Nothing, Nothing)
            End Set
        End Property

        Private Sub Apply(ByVal sender As Object, ByVal e As EventArgs)
            mAppearance.ApplyTo(target)
        End Sub
    End Class

    Public Class ValueListItem
        Private mDisplayText As String
        Friend Owner As ValueListItemsCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal dataValue As Object, ByVal displayText As String)
            Me.DataValue = dataValue
            mDisplayText = displayText
        End Sub

        Public Property DataValue() As Object
        Public ReadOnly Property Appearance() As New Appearance

        ''' <summary>The text shown for the item; the data value's text unless set.</summary>
        Public Property DisplayText() As String
            Get
                If mDisplayText IsNot Nothing Then Return mDisplayText
                Return If(DataValue Is Nothing, "", DataValue.ToString())
            End Get
            Set(ByVal value As String)
                mDisplayText = value
                If Owner IsNot Nothing Then Owner.OnChanged()
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return DisplayText
        End Function
    End Class

    ''' <summary>The items of a value list, in order; a control that shows them follows each change.</summary>
    Public Class ValueListItemsCollection
        Inherits Infragistics.Shared.DisposableObjectCollectionBase

        Private ReadOnly mValueList As ValueList
        Friend Event Changed As EventHandler

        Friend Sub New(ByVal valueList As ValueList)
            mValueList = valueList
        End Sub

        Public ReadOnly Property ValueList() As ValueList
            Get
                Return mValueList
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As ValueListItem
            Get
                Return List(index)
            End Get
        End Property

        Public ReadOnly Property All() As Object()
            Get
                Return List.ToArray()
            End Get
        End Property

        Public Function Add(ByVal item As ValueListItem) As ValueListItem
            item.Owner = Me
            List.Add(item)
            OnChanged()
            Return item
        End Function

        Public Function Add(ByVal dataValue As Object) As ValueListItem
            Return Add(New ValueListItem(dataValue, Nothing))
        End Function

        Public Function Add(ByVal dataValue As Object, ByVal displayText As String) As ValueListItem
            Return Add(New ValueListItem(dataValue, displayText))
        End Function

        Public Sub AddRange(ByVal items() As ValueListItem)
            For Each item As ValueListItem In items
                item.Owner = Me
                List.Add(item)
            Next
            OnChanged()
        End Sub

        Public Sub Clear()
            List.Clear()
            OnChanged()
        End Sub

        Friend Function IndexOf(ByVal item As Object) As Integer
            Return List.IndexOf(item)
        End Function

        ''' <summary>The index of the first item whose data value or text equals value, or -1.</summary>
        Friend Function Find(ByVal value As Object) As Integer
            If TypeOf value Is ValueListItem Then Return List.IndexOf(value)
            For i As Integer = 0 To List.Count - 1
                If Object.Equals(Item(i).DataValue, value) Then Return i
            Next
            For i As Integer = 0 To List.Count - 1
                If String.Equals(Item(i).DisplayText, TryCast(value, String), StringComparison.CurrentCultureIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Friend Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ValueList
        Private ReadOnly mItems As ValueListItemsCollection

        Public Sub New()
            mItems = New ValueListItemsCollection(Me)
        End Sub

        Public Sub New(ByVal key As Integer)
            Me.New()
        End Sub

        Public Property Key() As String

        Public ReadOnly Property ValueListItems() As ValueListItemsCollection
            Get
                Return mItems
            End Get
        End Property

        ''' <summary>The text shown for a data value: the text of the item with that value (or, for a value of another type, with the same text), else the value's own text.</summary>
        Friend Function GetText(ByVal dataValue As Object) As String
            For Each item As ValueListItem In mItems
                If Object.Equals(item.DataValue, dataValue) Then Return item.DisplayText
            Next
            For Each item As ValueListItem In mItems
                If item.DataValue IsNot Nothing AndAlso dataValue IsNot Nothing AndAlso item.DataValue.ToString() = dataValue.ToString() Then Return item.DisplayText
            Next
            Return If(dataValue Is Nothing OrElse IsDBNull(dataValue), "", dataValue.ToString())
        End Function
    End Class

    Public Class ValueListsCollection
        Private ReadOnly items As New List(Of ValueList)

        Public Function Add(ByVal key As String) As ValueList
            Dim list As New ValueList With {.Key = key}
            items.Add(list)
            Return list
        End Function

        Default Public ReadOnly Property Item(ByVal key As String) As ValueList
            Get
                Return items.Find(Function(v) v.Key = key)
            End Get
        End Property
    End Class

    Public Class BeforeExitEditModeEventArgs
        Inherits CancelEventArgs

        Public Sub New(ByVal cancellingEditOperation As Boolean)
            Me.CancellingEditOperation = cancellingEditOperation
        End Sub

        Public ReadOnly Property CancellingEditOperation() As Boolean
    End Class

    ''' <summary>
    ''' The editor of a grid column while one of its cells is edited: a view on the text box that
    ''' the grid opens on the cell.
    ''' </summary>
    Public Class EmbeddableEditorBase
        Private ReadOnly grid As DataGridView
        Private ReadOnly columnIndex As Func(Of Integer)
        Private ReadOnly dataType As Type
        Public Event ValueChanged As EventHandler
        Public Event BeforeExitEditMode As EventHandler(Of BeforeExitEditModeEventArgs)
        Public Event AfterExitEditMode As EventHandler

        Friend Sub New(ByVal grid As DataGridView, ByVal columnIndex As Func(Of Integer), ByVal dataType As Type)
            Me.grid = grid
            Me.columnIndex = columnIndex
            Me.dataType = dataType
        End Sub

        Protected ReadOnly Property TextBox() As TextBox
            Get
                If Not IsInEditMode Then Return Nothing
                Return TryCast(grid.EditingControl, TextBox)
            End Get
        End Property

        Public ReadOnly Property IsInEditMode() As Boolean
            Get
                Return grid.IsCurrentCellInEditMode AndAlso grid.CurrentCell.ColumnIndex = columnIndex()
            End Get
        End Property

        ''' <summary>The edited text as a value of the column's type; DBNull for an empty text.</summary>
        Public Property Value() As Object
            Get
                If Not IsInEditMode Then Return grid.CurrentCell.Value
                Dim text As String = grid.EditingControl.Text
                If text = "" Then Return DBNull.Value
                If dataType Is Nothing OrElse dataType Is GetType(Object) Then Return text
                Return Convert.ChangeType(text, dataType)
            End Get
            Set(ByVal value As Object)
                If IsInEditMode Then grid.EditingControl.Text = If(value Is Nothing OrElse IsDBNull(value), "", CStr(value))
            End Set
        End Property

        ''' <summary>Whether the edited text converts to the column's type.</summary>
        Public ReadOnly Property IsValid() As Boolean
            Get
                Try
                    Dim v As Object = Value
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Leaves edit mode, keeping the text unless cancelled; force leaves it even when the text is
        ''' not valid. Mono's grid raises CellEndEdit only for an edit that ends normally, so the exit
        ''' of a cancelled edit is raised here.
        ''' </summary>
        Public Sub ExitEditMode(ByVal cancelEdit As Boolean, ByVal force As Boolean)
            If Not IsInEditMode Then Return
            If Not cancelEdit AndAlso (grid.EndEdit() OrElse Not force) Then Return
            grid.CancelEdit()
            OnAfterExitEditMode()
        End Sub

        Friend Function OnBeforeExitEditMode(ByVal cancelling As Boolean) As Boolean
            Dim e As New BeforeExitEditModeEventArgs(cancelling)
            RaiseEvent BeforeExitEditMode(Me, e)
            Return e.Cancel
        End Function

        Friend Sub OnAfterExitEditMode()
            RaiseEvent AfterExitEditMode(Me, EventArgs.Empty)
        End Sub

        Friend Sub OnValueChanged()
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>The editor of a date column; the caret settings apply to the text box.</summary>
    Public Class DateTimeEditor
        Inherits EmbeddableEditorBase

        Friend Sub New(ByVal grid As DataGridView, ByVal columnIndex As Func(Of Integer))
            MyBase.New(grid, columnIndex, GetType(Date))
        End Sub

        Public Property AutoFillDate() As UltraWinMaskedEdit.AutoFillDate
        Public Property InsertMode() As Boolean

        Public WriteOnly Property SelectionStart() As Integer
            Set(ByVal value As Integer)
                If TextBox IsNot Nothing Then TextBox.SelectionStart = value
            End Set
        End Property

        Public WriteOnly Property SelectionLength() As Integer
            Set(ByVal value As Integer)
                If TextBox IsNot Nothing Then TextBox.SelectionLength = value
            End Set
        End Property
    End Class

    Public Interface ISelectionManager
    End Interface

    Public Class MouseMessageInfo
    End Class

    ''' <summary>A selection strategy; the grid keeps the standard selection, so it is never called.</summary>
    Public Class SelectionStrategyExtended
        Public Sub New(ByVal manager As ISelectionManager)
        End Sub

        Public Overridable Sub OnMouseMove(ByVal item As Infragistics.Shared.ISelectableItem, ByRef msginfo As MouseMessageInfo)
        End Sub
    End Class

    ''' <summary>A point of a grid: the row, cell and column under it.</summary>
    Public Class UIElement
        Private ReadOnly context As Object()

        Friend Sub New(ByVal ParamArray context As Object())
            Me.context = context
        End Sub

        Friend Property Resolver() As Func(Of Point, UIElement)

        ''' <summary>The element at a point in client coordinates.</summary>
        Public Function ElementFromPoint(ByVal point As Point) As UIElement
            Return Resolver(point)
        End Function

        ''' <summary>The object of the given type that this element belongs to, or Nothing.</summary>
        Public Function GetContext(ByVal type As Type) As Object
            For Each o As Object In context
                If o IsNot Nothing AndAlso type.IsInstanceOfType(o) Then Return o
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>Replacement texts for the controls' own strings; the standard controls bring their own, so none is read.</summary>
    Public Class ResourceCustomizer
        Private ReadOnly strings As New Dictionary(Of String, String)

        Public Sub SetCustomizedString(ByVal resourceName As String, ByVal value As String)
            strings(resourceName) = value
        End Sub
    End Class

    Public Module Resources
        Public ReadOnly Property Customizer() As New ResourceCustomizer
    End Module

End Namespace
