' Stores three strings, each behind a property that reads or writes its own private field, so
' values pass through unchanged and any caller can overwrite them at any time.
Namespace CrmCore
''' <summary>
''' Plain holder for three strings. Each is Nothing until it is set.
''' </summary>
Public Class AdminTableStructure

    Private _DataWindow As String
    Private _Title As String
    Private _PbWindowName As String

    ''' <summary>
    ''' The setters do no checks, so Nothing and empty strings are stored exactly as given.
    ''' </summary>
    Public Property DataWindow As String
        Get
            Return _DataWindow
        End Get
        Set
            _DataWindow = Value
        End Set
    End Property

    Public Property Title As String
        Get
            Return _Title
        End Get
        Set
            _Title = Value
        End Set
    End Property

    Public Property PbWindowName As String
        Get
            Return _PbWindowName
        End Get
        Set
            _PbWindowName = Value
        End Set
    End Property

End Class
End Namespace
