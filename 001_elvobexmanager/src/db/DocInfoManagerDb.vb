Imports Microsoft.Win32
Imports System.Data.SqlTypes

Imports elvobex.manager.db
Imports elvobex.manager.lib
Imports elvobex.manager.apps
Imports elvobex.manager.ex
Imports elvobex.lib

Imports elvobex.manager.abstractprovider
Imports elvobex.manager.prefs

Namespace db
	''' <summary>
	''' Document record kept in the database; the DbMain passed in is handed to the base.
	''' </summary>
	Public Class DocInfoManagerDb
		Inherits DocInfoManagerBase
#Region " Construction "
		Public Sub New(ByVal db As DbMain)
			MyBase.New(db)
		End Sub
#End Region
#Region " Overrides Functions "
		''' <summary>
		''' A flat clone leaves the children out; otherwise they are shared with this entry.
		''' </summary>
		Public Overrides Function CreateClone(Optional ByVal bFlat As Boolean = False) As DocInfoManagerBase
			Dim di As DocInfoManagerDb = CType(MemberwiseClone(), DocInfoManagerDb)
			If bFlat Then di.Children = Nothing
			Return di
		End Function
		Public Overrides Function CreateEmptyClone() As DocInfoManagerBase
			Return New DocInfoManagerDb(DB)
		End Function
		''' <summary>
		''' Relative paths of the structure's documents are relative to its document folder.
		''' </summary>
		Public Overrides Function BasePath() As String
			Return DB.DocFolder
		End Function
		Public Overrides Function BasePathUNC() As String
			Return Util.GetUNCPath(DB.DocFolder)
		End Function
		''' <summary>
		''' The data layer has no applications or browsers of its own; the do-nothing one stands
		''' in for them until one is set.
		''' </summary>
		Public Overrides Property ProviderBrowser() As IBrowser
			Get
				If myBrowser Is Nothing Then myBrowser = New NullInterface
				Return myBrowser
			End Get
			Set(ByVal value As IBrowser)
				myBrowser = value
			End Set
		End Property
		Public Overrides Property SourceProviderBrowser() As IBrowser
			Get
				If mySourceBrowser Is Nothing Then mySourceBrowser = New NullInterface
				Return mySourceBrowser
			End Get
			Set(ByVal value As IBrowser)
				mySourceBrowser = value
			End Set
		End Property
		Public Overrides Property DocApplication() As apps.IApplication
			Get
				If myApplication Is Nothing Then myApplication = New NullInterface
				Return myApplication
			End Get
			Set(ByVal value As apps.IApplication)
				myApplication = value
			End Set
		End Property
		Public Overrides Function GetProgressUI() As IProgressUI
			Return DB.GetProgressUI()
		End Function
#End Region
	End Class
End Namespace
