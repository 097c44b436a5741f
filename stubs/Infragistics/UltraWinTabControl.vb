' Stand-in for Infragistics.Win.UltraWinTabControl: the tab control on a standard TabControl. A
' tab page control is a TabPage; a tab gives its page its key and text, and the selected tab
' shows its page. The shared controls page is kept out of the tabs.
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

        Private mSharedControlsPage As UltraTabSharedControlsPage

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

        ''' <summary>The tab whose page is shown; setting it shows that tab's page.</summary>
        Public Shadows Property SelectedTab() As UltraTab
            Get
                For Each tab As UltraTab In Tabs
                    If tab.TabPage Is MyBase.SelectedTab Then Return tab
                Next
                Return Nothing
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
