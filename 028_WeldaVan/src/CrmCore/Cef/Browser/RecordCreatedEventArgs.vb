' Immutable event data pairing a record ID with a detail window ID, both fixed at construction.
Namespace CrmCore.Cef.Browser
Public Class RecordCreatedEventArgs 
    Inherits EventArgs
    
    Public ReadOnly Property RecordId As String
        Get
            Return _RecordId
        End Get
    End Property
    Private _RecordId as String

    Public ReadOnly Property DetailWindowId As String
        Get
            Return _DetailWindowId
        End Get
    End Property
    Private _DetailWindowId As String

    ''' <summary>
    ''' Values are stored as given and unchecked, so Nothing passes through.
    ''' </summary>
    Public Sub New (newRecord As String, detailWindow As String)
        _RecordId = newRecord
        _DetailWindowId = detailWindow
    End Sub
End Class
End Namespace
