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
		Public Overrides Function CreateClone(Optional ByVal bFlat As Boolean = False) As DocInfoManagerBase
		End Function
		Public Overrides Function CreateEmptyClone() As DocInfoManagerBase
		End Function
		Public Overrides Function BasePath() As String
		End Function
		Public Overrides Function BasePathUNC() As String
		End Function
		Public Overrides Property ProviderBrowser() As IBrowser
			Get
			End Get
			Set(ByVal value As IBrowser)
			End Set
		End Property
		Public Overrides Property SourceProviderBrowser() As IBrowser
			Get
			End Get
			Set(ByVal value As IBrowser)
			End Set
		End Property
		Public Overrides Property DocApplication() As apps.IApplication
			Get
			End Get
			Set(ByVal value As apps.IApplication)
			End Set
		End Property
		Public Overrides Function GetProgressUI() As IProgressUI
		End Function
#End Region
	End Class
End Namespace
