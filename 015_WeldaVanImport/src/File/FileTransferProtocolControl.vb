Namespace File
    ''' <summary>
    ''' The panel where a file location (FileTransferProtocol) is edited; each protocol returns its own.
    ''' </summary>
    Public Class FileTransferProtocolControl
        Inherits UserControl
    End Class
End Namespace

''' <summary>The parameterless form the ODBC import items (020) are written against: the shared App.</summary>
Partial Public MustInherit Class ImportItem
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub
End Class

''' <summary>The parameterless form the ODBC import items (020) are written against: the shared App.</summary>
Partial Public Class FromToImportItemSettings
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub
End Class
