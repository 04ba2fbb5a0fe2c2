' Flat, serialisable record of one queued message for one recipient set, filled by
' Message.SetMessageData and its overrides. Merge data arrives as a serialised string, and
' DocumentId stays Nothing unless a pending document was created.
Namespace Messaging

    Public Class MessageData
        'Public class needed to accomodate serialisation capability in Message Queue
        Public Id As Integer
        Public Type As MessageType
        Public FromAddress As String
        Public FromName As String
        Public ToAddresses As String
        Public CcAddresses As String
        Public BccAddresses As String
        Public Subject As String
        Public StdDocument As String
        Public BodyContent As String
        Public MergeFieldsObjType As String
        Public MergeFieldObjId As String
        Public MergeData As String
        Public DocumentId As Integer?
    End Class

End Namespace
