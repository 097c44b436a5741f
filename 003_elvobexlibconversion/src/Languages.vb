Namespace languages

    ''' <summary>
    ''' The conversion's texts stand in the manager's string table. Inside elvobex.lib.conversion the
    ''' name languages would otherwise reach the library's own table, so the calls are handed on here.
    ''' </summary>
    Friend Module Languages
        Public Function GetString(ByRef ResID As Integer, ByVal ParamArray params() As Object) As String
            Return Global.elvobex.manager.languages.Languages.GetString(ResID, params)
        End Function

        Public Function GetString(ByRef idStr As String, ByVal ParamArray params() As Object) As String
            Return Global.elvobex.manager.languages.Languages.GetString(idStr, params)
        End Function
    End Module

End Namespace
