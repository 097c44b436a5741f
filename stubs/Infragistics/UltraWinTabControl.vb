' Stand-in for Infragistics.Win.UltraWinTabControl: the tab control on a standard TabControl. A
' tab page control is a TabPage; a tab gives its page its key and text, and the selected tab
' shows its page. The shared controls page is kept out of the tabs. With CloseButtonLocation Tab
' the tabs are drawn here, a close button after the text of each tab whose CloseButtonVisibility
' is not Never; a click on it raises TabClosed, and the program takes the tab away.
Namespace Infragistics.Win.UltraWinTabs

    Public Enum TabCloseButtonLocation
        None
        Tab
    End Enum

    Public Enum TabCloseButtonVisibility
        [Default]
        Always
        Never
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinTabControl

    Public Enum UltraTabControlStyle
        [Default]
        VisualStudio
    End Enum

    Public Class UltraTabPageControl
        Inherits TabPage
    End Class

    Public Class UltraTabSharedControlsPage
        Inherits TabPage
    End Class

    Public Class UltraTab
        Private mText As String
        Private mTabPage As UltraTabPageControl

        Public Property Key() As String
        Public Property CloseButtonVisibility() As UltraWinTabs.TabCloseButtonVisibility

        Public Property TabPage() As UltraTabPageControl
            Get
                Return mTabPage
            End Get
            Set(ByVal value As UltraTabPageControl)
                mTabPage = value
                If value IsNot Nothing AndAlso mText IsNot Nothing Then value.Text = mText
            End Set
        End Property

        Public Property Text() As String
            Get
                Return mText
            End Get
            Set(ByVal value As String)
                mText = value
                If mTabPage IsNot Nothing Then mTabPage.Text = value
            End Set
        End Property
    End Class

    Public Class TabClosedEventArgs
        Inherits EventArgs

        Public ReadOnly Property Tab() As UltraTab

        Public Sub New(ByVal closedTab As UltraTab)
            Tab = closedTab
        End Sub
    End Class

    Public Class UltraTabsCollection
        Implements IEnumerable

        Private ReadOnly tabs As New List(Of UltraTab)

        Default Public ReadOnly Property Item(ByVal key As String) As UltraTab
            Get
                Dim found As UltraTab = tabs.Find(Function(t) t.Key = key)
                If found Is Nothing Then Throw New KeyNotFoundException("No tab with key " & key)
                Return found
            End Get
        End Property

        Public Sub AddRange(ByVal newTabs() As UltraTab)
            tabs.AddRange(newTabs)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return tabs.GetEnumerator()
        End Function
    End Class

    Public Class UltraTabControl
        Inherits TabControl
        Implements ISupportInitialize

        ''' <summary>The width that a close button adds at each side of a tab's text.</summary>
        Private Const CloseButtonWidth As Integer = 14
        Private mSharedControlsPage As UltraTabSharedControlsPage
        Private mCloseButtonLocation As UltraWinTabs.TabCloseButtonLocation

        Public Event TabClosed As EventHandler(Of TabClosedEventArgs)

        Public ReadOnly Property Tabs() As New UltraTabsCollection
        Public Property ShowTabListButton() As DefaultableBoolean
        Public Property Style() As UltraTabControlStyle

        Public Property SharedControlsPage() As UltraTabSharedControlsPage
            Get
                Return mSharedControlsPage
            End Get
            Set(ByVal value As UltraTabSharedControlsPage)
                mSharedControlsPage = value
                If value IsNot Nothing Then TabPages.Remove(value)
            End Set
        End Property

        Public Property CloseButtonLocation() As UltraWinTabs.TabCloseButtonLocation
            Get
                Return mCloseButtonLocation
            End Get
            Set(ByVal value As UltraWinTabs.TabCloseButtonLocation)
                mCloseButtonLocation = value
                DrawMode = If(value = UltraWinTabs.TabCloseButtonLocation.Tab, TabDrawMode.OwnerDrawFixed, TabDrawMode.Normal)
                Padding = New Point(If(value = UltraWinTabs.TabCloseButtonLocation.Tab, CloseButtonWidth, 6), 3)
            End Set
        End Property

        ''' <summary>The tab whose page is shown; setting it shows that tab's page.</summary>
        Public Shadows Property SelectedTab() As UltraTab
            Get
                Return TabOf(MyBase.SelectedTab)
            End Get
            Set(ByVal value As UltraTab)
                MyBase.SelectedTab = value.TabPage
            End Set
        End Property

        ''' <summary>The active tab is the selected one.</summary>
        Public ReadOnly Property ActiveTab() As UltraTab
            Get
                Return SelectedTab
            End Get
        End Property

        Private Function TabOf(ByVal page As TabPage) As UltraTab
            For Each tab As UltraTab In Tabs
                If tab.TabPage Is page Then Return tab
            Next
            Return Nothing
        End Function

        ''' <summary>Where the close button of the tab at index lies (empty for none).</summary>
        Private Function CloseButtonBounds(ByVal index As Integer) As Rectangle
            Dim tab As UltraTab = TabOf(TabPages(index))
            If mCloseButtonLocation <> UltraWinTabs.TabCloseButtonLocation.Tab OrElse tab Is Nothing OrElse tab.CloseButtonVisibility = UltraWinTabs.TabCloseButtonVisibility.Never Then Return Rectangle.Empty
            Dim bounds As Rectangle = GetTabRect(index)
            Return New Rectangle(bounds.Right - CloseButtonWidth, bounds.Y, CloseButtonWidth, bounds.Height)
        End Function

        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            Dim button As Rectangle = CloseButtonBounds(e.Index)
            TextRenderer.DrawText(e.Graphics, TabPages(e.Index).Text, Font, New Rectangle(e.Bounds.X, e.Bounds.Y, e.Bounds.Width - button.Width, e.Bounds.Height), ForeColor)
            If Not button.IsEmpty Then
                Dim x As Integer = button.X + 3
                Dim y As Integer = button.Y + button.Height \ 2 - 3
                e.Graphics.DrawLine(SystemPens.ControlText, x, y, x + 6, y + 6)
                e.Graphics.DrawLine(SystemPens.ControlText, x, y + 6, x + 6, y)
            End If
            MyBase.OnDrawItem(e)
        End Sub

        ''' <summary>A press on a close button raises TabClosed (the tab is not chosen).</summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            For index As Integer = 0 To TabCount - 1
                If CloseButtonBounds(index).Contains(e.Location) Then
                    RaiseEvent TabClosed(Me, New TabClosedEventArgs(TabOf(TabPages(index))))
                    Return
                End If
            Next
            MyBase.OnMouseDown(e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A tab strip; the program adds no tabs to it.</summary>
    Public Class UltraTabStripControl
        Inherits TabControl
        Implements ISupportInitialize

        Public Property SharedControlsPage() As UltraTabSharedControlsPage

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
