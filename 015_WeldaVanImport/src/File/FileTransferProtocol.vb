' Base for a file endpoint that a transfer reads from or writes to. Subclasses supply the stream,
' saving, the timestamp, the existence check and a visual control. This class keeps the path parts
' and caches one open stream and one control. GetFile opens the stream on its first call and
' returns the same stream afterwards, Flush closes and forgets it, and Dispose releases whatever
' is still cached.
Namespace File
Public MustInherit Class FileTransferProtocol
    Implements IDisposable

    Private io_visualControl As FileTransferProtocolControl

    Private io_stream As IO.Stream

    Public MustOverride Function GetNewFileStream() As IO.Stream

    Public MustOverride Sub SaveFile(ByVal ao_stream As IO.Stream)

    Public MustOverride Function GetFileTimestamp() As Date

    Public MustOverride Function DoesFileExist() As Boolean

    Public MustOverride Function GetNewVisualComponent() As FileTransferProtocolControl

    Private is_fileName As String
    Private is_path As String
    Private is_seperator As String

    Public Sub New(ByVal as_path As String, ByVal as_fileName As String, ByVal as_seperator As String)
        Me.is_path = as_path
        Me.is_fileName = as_fileName
        Me.is_seperator = as_seperator
    End Sub

    ''' <summary>
    ''' Closes file.
    ''' </summary>
    Public Overridable Sub Close()
        ' Needs a stream already opened through GetFile; the field is cleared only in Flush, not
        ' here.
        Me.io_stream.Close()
    End Sub

    Public Sub Flush()
        Me.Close()
        Me.io_stream = Nothing
    End Sub

    Public Function GetFile() As IO.Stream
        If Me.io_stream Is Nothing Then
            ' The stream opens lazily, so repeated calls return the same stream until Flush.
            Me.io_stream = Me.GetNewFileStream()
        End If

        Return Me.io_stream
    End Function

    Public Property FileName As String
        Get 
            Return Me.is_fileName
        End Get
        Set(value As String)
            Me.is_fileName = value
        End Set
    End Property

    Public Property Path As String
        Get 
            Return Me.is_path
        End Get
        Set(value As String)
            Me.is_path = value
        End Set
    End Property

    Public Property Seperator As String
        Get 
            Return Me.is_seperator
        End Get
        Set(value As String)
            Me.is_seperator = value
        End Set
    End Property

    ''' <summary>
    ''' The separator is added only when the path does not already end with it. Path C:\data,
    ''' separator \ and file a.txt give C:\data\a.txt, and path C:\data\ gives the same result.
    ''' </summary>
    Public Function GetFullPath() As String
        If Me.is_path.EndsWith(Me.is_seperator) Then
            Return Me.is_path + Me.is_fileName
        Else 
            Return Me.is_path + Me.is_seperator +  Me.is_fileName
        End If
    End Function

    Public Overridable Function GetVisualComponent() As FileTransferProtocolControl
        ' Built once and reused; Dispose disposes it.
        If Me.io_visualControl Is Nothing Then
            Me.io_visualControl = Me.GetNewVisualComponent()
        End If

        Return Me.io_visualControl
    End Function

#Region "IDisposable Support"

    Private disposedValue As Boolean = False ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Disposes only the cached control and stream; repeated calls do nothing.
        If Not Me.disposedValue Then
            If disposing Then
                If Me.io_visualControl IsNot Nothing Then
                    Me.io_visualControl.Dispose()
                End If

                If Me.io_stream IsNot Nothing Then
                    Me.io_stream.Dispose()
                End If
            End If
        End If

        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
End Namespace
