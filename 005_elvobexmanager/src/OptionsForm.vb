Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports elvobex.lib


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class OptionsForm
    Inherits System.Windows.Forms.Form
#Region "Component Designer generated code. Do NOT edit by hand."
    Private components As System.ComponentModel.IContainer
    Friend WithEvents DBPassword As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents DBPasswordLabel As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents DBLogin As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents DBLoginLabel As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents DBServer As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents DBServerLabel As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents DBAuthLabel As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents DBAuth As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents CreateNewProjectMode As Infragistics.Win.UltraWinEditors.UltraOptionSet
    Friend WithEvents gbNewProjectProperties As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents chkNewProjectHideList As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents OptionsForm_Fill_Panel As System.Windows.Forms.Panel
	Friend WithEvents _OptionsForm_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
	Friend WithEvents _OptionsForm_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Friend WithEvents _OptionsForm_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Friend WithEvents _OptionsForm_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents SearchEngineEdit As Infragistics.Win.UltraWinEditors.UltraOptionSet
    Friend WithEvents SearchEngineLabel As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents IconFolderSelectButton As Infragistics.Win.Misc.UltraButton
    Friend WithEvents IconFolderPath As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents IconFolderPathLabel As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lbIconSets As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents cbIconSet1 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
#End Region 
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub


    Private mm As MainManager
    Private StrDefSet_Autosave As Boolean
    Private StrDefSet_UseFileInboxFolder As Boolean
    Private StrDefPropSet_HideList As Boolean
    Private CurStrSet_Autosave As Boolean
    Private CurStrSet_UseFileInboxFolder As Boolean

    Private MailInboxFolderPath_Old As String
    Private MailInboxFolderActivate_Old As Boolean
    Private FileInboxFolderPath_Old As String
    Private IconFolderPath_Old As String
    Private LanguageAsSystem_Old As Boolean
    Private LanguagesSetIndex_Old As Integer
    Private CurStruc_DocsFolderOptionsIndex_Old As Integer
    Private CurStruc_DocsFolderPath_Old As String
    Private CurStruc_UseFileInboxFolder_Old As Boolean
    Private ShowMenusTooltips_Old As Boolean
    Private ShowDialogTooltips_Old As Boolean
    Private JurisEnabled_Old As Boolean
    Private ElvobexDesktopButtonVisible_Old As Boolean
    Private SearchEngine_Old As Integer
    Private IconSet1_Old As Boolean

    Private Const myStringtablePrefix As String = "opt_"

End Class
