' Option Compare Text makes string comparisons in this file case-insensitive. This part of the
' main form frees its designer component container when disposed, and keeps two stacks of UI
' states, the current state, a progress form with its thread, file dialogs, and window-message
' constants.
Option Compare Text

Imports System.ComponentModel
Imports elvobex.[lib]
Imports elvobex.manager.db
Imports elvobex.manager.forms
Imports elvobex.manager.controls
Imports System.Threading
Imports System.Threading.Thread
Imports Infragistics.Win.UltraWinToolbars

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Abschnitt für 'Von Windows Form Designer generierter Code"
    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only a managed dispose (disposing True) releases components. The finalizer path skips
        ' managed objects.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base form is disposed in both cases.
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Stacks are last-in first-out, so Pop returns the most recently pushed UIStateInfo.
    ''' </summary>
    Public NavigationHistory1 As Generic.Stack(Of UIStateInfo)
    Public NavigationHistory2 As Generic.Stack(Of UIStateInfo)
    Public CurrentUiState As UIStateInfo

    Protected restoringUiState As Boolean
    Protected MyListTabPaneHeight As Integer

    Protected myDisableNavigationHistoryCount As Integer
    Public ActiveTabAppearance As New Infragistics.Win.Appearance
    Public FocusedTabAppearance As New Infragistics.Win.Appearance

    Public ProgressForm As ProgressIndicatorForm
    Public ProgressUIThread As Thread
    Public AllContainingPanel As System.Windows.Forms.Panel
    ''' <summary>
    ''' ofd is created with the form, but sfd stays Nothing until it is assigned.
    ''' </summary>
    Public ofd As New OpenFileDialog
    Public sfd As SaveFileDialog

    Public Const GridLineHeight As Integer = 20
    Public Const Splitter2Modulus As Integer = 6

    Private mySuppressPainting As Boolean
    Private myDoubleBuffer As Boolean
    ''' <summary>
    ''' These are standard Win32 message and system-command identifiers.
    ''' </summary>
    Protected Const WM_SIZING As Integer = &H214
    Protected Const WM_ENTERSIZEMOVE As Integer = &H231
    Protected Const WM_EXITSIZEMOVE As Integer = &H232
    Protected Const WM_SYSCOMMAND As Integer = &H112
    Protected Const SC_SIZE As Integer = &HF000
    Protected Const WM_DDE_INITIATE As Integer = &H3E0
#End Region

End Class
