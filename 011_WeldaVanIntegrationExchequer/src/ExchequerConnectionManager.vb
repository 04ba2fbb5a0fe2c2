Imports WeldaVan.Database

''' <summary>
''' The connection an Exchequer connection name stands for: the toolkit on the data directory its parameters hold.
''' Connect opens the toolkit (1 when open), Disconnect and Dispose close it.
''' </summary>
Public Class ExchequerConnectionManager
    Inherits ConnectionManager

    Private io_toolkit As Enterprise04.Toolkit

    Public Sub New(ByVal connectionName As String, ByVal app As App, ByVal connectionFactory As ConnectionFactory)
        MyBase.New(connectionName, app, connectionFactory)
    End Sub

    ''' <summary>The toolkit, pointed at this connection's data directory (not yet open).</summary>
    Public ReadOnly Property Toolkit() As Enterprise04.Toolkit
        Get
            If io_toolkit Is Nothing Then
                io_toolkit = New Enterprise04.Toolkit
                io_toolkit.Configuration.DataDirectory = AppObject.GetPsSystem.GetConnectionParameters(ConnectionName)
            End If
            Return io_toolkit
        End Get
    End Property

    Public Overrides Function Connect(ByVal ao_transaction As Transaction) As Long
        Dim ll_rc As Long = ExchequerImportItem.SetupToolkit(Toolkit, Toolkit.Configuration.DataDirectory, AppObject)
        If ll_rc <> 1 Then
            Throw New ApplicationException("Unable to open the Exchequer toolkit on '" & Toolkit.Configuration.DataDirectory & "': " & ExchequerIntegrationExtension.GetToolkitOpenErrorText(CInt(ll_rc)))
        End If
        HasBeenConnected = True
        Return 1
    End Function

    Public Overrides ReadOnly Property IsConnected As Boolean
        Get
            Return io_toolkit IsNot Nothing AndAlso io_toolkit.Status = Enterprise04.TToolkitStatus.tkStatusOpen
        End Get
    End Property

    Public Overrides Function Disconnect() As Long
        If io_toolkit IsNot Nothing Then io_toolkit.CloseToolkit()
        Return 1
    End Function

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Disconnect()
        io_toolkit = Nothing
        MyBase.Dispose(disposing)
    End Sub

End Class
