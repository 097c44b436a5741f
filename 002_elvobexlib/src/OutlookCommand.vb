' Carries a command kind and its string argument. ChangeStore is the only kind defined.
Imports MSM.INTERFACES
Imports Microsoft.Win32

Public Class OutlookCommand
    Public Enum CommandTypeEnum As Integer
        ChangeStore = 1
    End Enum

    Public CommandType As CommandTypeEnum
    Public Parameter As String
End Class
