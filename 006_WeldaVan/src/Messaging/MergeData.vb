Namespace Messaging

    ''' <summary>
    ''' The whole list of field and value pairs is serialised into each recipient's
    ''' MessageData.MergeData.
    ''' </summary>
    Public Class MergeData
        'Public class needed to accomodate serialisation capability in Message Queue
        Public Field, Value As String
    End Class

End Namespace
