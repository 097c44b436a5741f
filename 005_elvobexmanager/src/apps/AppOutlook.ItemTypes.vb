Option Compare Text

Imports elvobex.manager.GlobalDeclarations
Imports elvobex.lib

Namespace apps
    Partial Friend Class AppOutlook

        ''' <summary>
        ''' The item open in Outlook's active inspector, described like a selected item.
        ''' </summary>
        Private Shared Function GetOpenedItem() As OutlookInfo
            Dim mapi As New Outlook2000.Application
            Dim item As Object = mapi.ActiveInspector().CurrentItem
            ' Only a contact item is described as "olContactItem". Every other item in the
            ' inspector, including appointments and tasks, is passed on as "olMailItem".
            Dim type As String = "olMailItem"
            If GetItemType(item) = DocTypeEnum.DocMapiContact Then type = "olContactItem"
            Return ItemToInfo(item, type, item.Parent.StoreID)
        End Function

        ''' <summary>
        ''' The document type of an Outlook item, from its message class (IPM.Appointment,
        ''' IPM.Contact, ...); a plain message for any other class.
        ''' </summary>
        Public Shared Function GetItemType(ByVal item As Object) As DocTypeEnum
            Dim messageClass As String
            Try
                ' This is a late-bound read. An object without MessageClass, or one whose read
                ' fails, falls through to the plain message type.
                messageClass = CStr(item.MessageClass)
            Catch ex As Exception
                Return DocTypeEnum.DocMAPI
            End Try
            ' Option Compare Text makes these Like tests case-insensitive, so "ipm.contact.custom"
            ' still matches "IPM.Contact*". Each pattern matches a prefix, so derived classes such
            ' as "IPM.Appointment.X" get their base type.
            If messageClass Like "IPM.Appointment*" Then Return DocTypeEnum.DocMapiAppointment
            If messageClass Like "IPM.Schedule.Meeting*" Then Return DocTypeEnum.DocMapiMeetingRequest
            If messageClass Like "IPM.Contact*" Then Return DocTypeEnum.DocMapiContact
            If messageClass Like "IPM.DistList*" Then Return DocTypeEnum.DocMapiDistList
            If messageClass Like "IPM.StickyNote*" Then Return DocTypeEnum.DocMapiStickyNote
            ' TaskRequest must be tested before Task, because "IPM.TaskRequest.Accept" also
            ' matches "IPM.Task*" and would otherwise be typed as a task.
            If messageClass Like "IPM.TaskRequest*" Then Return DocTypeEnum.DocMapiTaskRequest
            If messageClass Like "IPM.Task*" Then Return DocTypeEnum.DocMapiTask
            If messageClass Like "IPM.Activity*" Then Return DocTypeEnum.DocMapiActivity
            If messageClass Like "IPM.Post*" Then Return DocTypeEnum.DocMapiPost
            ' Report classes begin with "REPORT" rather than "IPM", for example
            ' "REPORT.IPM.Note.NDR".
            If messageClass Like "REPORT*" Then Return DocTypeEnum.DocMapiReport
            Return DocTypeEnum.DocMAPI
        End Function

    End Class
End Namespace
