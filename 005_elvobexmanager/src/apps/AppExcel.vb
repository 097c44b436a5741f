' Opens Excel workbooks for the manager and moves the selection to a stored target, which can be a
' cell range, a worksheet, a workbook-level name or a sheet-level name. The manager first delivers
' an event whose MainManager is kept in mm, and Open later reads mm.Form when it must fall back to
' the generic opener. Open wraps OpenInternal in the IDispatch language switch. OpenInternal binds
' to the workbook through COM with GetObject, makes it visible and jumps to the target parsed from
' di.Target. The remaining members report which process names, file suffixes and target kinds this
' handler accepts.
Option Compare Text
Imports elvobex.lib
Imports elvobex.lib.FileUtil
Imports elvobex.manager.controls

Namespace apps
Friend Class AppExcel
    Implements IApplication, IEventHandler
    Protected mm As MainManager

#Region "IEventHandler"
    Public Sub HandleEvent(ByVal ev As NfEvent) Implements IEventHandler.HandleEvent
        mm = ev.MainManager
    End Sub
#End Region

#Region "IApplication"
    Public Function CreateTarget(ByVal targetType As Integer) As String

    End Function

    ''' <summary>
    ''' Types not listed in the Select fall through and return Nothing.
    ''' </summary>
    Public Function GetTargetTypeName(ByVal targetType As GlobalDeclarations.TargetTypeEnum) As String Implements IApplication.GetTargetTypeName
        Select Case targetType
            Case GlobalDeclarations.TargetTypeEnum.cellrange
                Return GlobalDeclarations.TargetTypeNameCellRange
            Case GlobalDeclarations.TargetTypeEnum.worksheet
                Return GlobalDeclarations.TargetTypeNameWorksheet
            Case GlobalDeclarations.TargetTypeEnum.rangename
                Return GlobalDeclarations.TargetTypeNameRangeName
            Case GlobalDeclarations.TargetTypeEnum.rangenamelocal
                Return GlobalDeclarations.TargetTypeNameRangeNameLocal
        End Select
    End Function

    Public Function GetTargetTypes() As Integer() Implements IApplication.GetTargetTypes
        Return New Integer() {GlobalDeclarations.TargetTypeEnum.cellrange, _
                              GlobalDeclarations.TargetTypeEnum.worksheet, _
                              GlobalDeclarations.TargetTypeEnum.rangename, _
                              GlobalDeclarations.TargetTypeEnum.rangenamelocal}
    End Function

    ''' <summary>
    ''' Compares only the bare file name, so "EXCEL.EXE" matches but a full path does not.
    ''' </summary>
    Public Function IsAppSupported(ByVal processName As String) As Boolean Implements IApplication.IsAppSupported
        Dim tmp As String = processName.ToLower
        Return tmp.Equals("excel.exe")
    End Function

    <NonGuiThread()> Public Function IsDocSupported(ByVal URL As String) As Boolean Implements IApplication.IsDocSupported
        Return FilterSupport.HasSuffix(URL, New String() {"xls", "xlsx", "xlsm"})
    End Function

    Protected Function OpenInternal(ByVal di As DocInfoManagerBase) As Boolean
        ' On the Win32 call of this name, -1 lets any process take the foreground, which allows
        ' the Excel window to come to the front.
        elvobex.lib.WinAPI.AllowSetForegroundWindow(-1)

        ' From here on, a failing COM call is skipped and execution carries on. The method then
        ' returns True once GetObject has produced a workbook.
        On Error Resume Next
        Dim app, wb
        wb = GetObject(di.DocPath)
        ' If binding fails, the path is passed to the generic opener instead.
        If wb Is Nothing Then
            Return FilterSupport.AutomaticOpen(mm.Form, di.DocPath)
        End If
        app = wb.Application
        app.Visible = True
        wb.Windows(1).Visible = True
        wb.Activate()

        Dim ziel As String = Trim(di.Target)

        If ziel <> "" Then
            Dim r
            If di.TargetType = GlobalDeclarations.TargetTypeEnum.rangename Then
                r = wb.Names.Item(ziel).RefersToRange
                app.Goto(r)
            ElseIf di.TargetType = GlobalDeclarations.TargetTypeEnum.worksheet Then
                wb.Sheets(ziel).Activate()
            Else
                'szButtonName & "!" & szFieldName
                Dim Platzhalter As Integer
                ' Splits on the last "!", so "Sheet1!A1:B2" gives the sheet "Sheet1" and the field
                ' "A1:B2".
                Platzhalter = ziel.LastIndexOf("!"c)
                Dim szButtonName, szFieldName As String
                If (Platzhalter = -1) Then
                    app.Goto(app.Range(ziel))
                Else
                    szButtonName = ziel.Substring(0, Platzhalter)
                    szFieldName = ziel.Substring(Platzhalter + 1)
                End If

                If di.TargetType = GlobalDeclarations.TargetTypeEnum.rangenamelocal Then
                    r = wb.Worksheets(szButtonName).Names.Item(szFieldName).RefersToRange

                    app.Goto(r)
                ElseIf di.TargetType = GlobalDeclarations.TargetTypeEnum.cellrange Then
                    ' Each comma in the address is replaced by whatever Excel returns for
                    ' International(5).
                    Dim decsep As String = app.International(5)
                    szFieldName = szFieldName.Replace(",", decsep)

                    app.Goto(wb.Worksheets(szButtonName).Range(szFieldName))
                End If
            End If
        End If

        Return True
    End Function

    Public Function Open(ByVal di As DocInfoManagerBase) As Boolean Implements IApplication.Open
        elvobex.lib.AppServices.InitIDispatchLanguage(True)
        Try
            Return OpenInternal(di)
        Finally
            elvobex.lib.AppServices.InitIDispatchLanguage(False)
        End Try
    End Function
#End Region
End Class
End Namespace
