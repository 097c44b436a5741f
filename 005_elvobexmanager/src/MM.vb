Imports elvobex.lib
Imports elvobex.manager.GlobalDeclarations
Imports elvobex.manager.languages
Imports Infragistics.Win.UltraWinToolbars
Imports AxAcroPDFLib

#Region " Opens By Shell "
Partial Public Class MM

End Class
#End Region
