''' <summary>
''' The toolkit of an operating company's Exchequer data (its Exchequer connection), for the factories that write to
''' Exchequer: ConnectExchequerTransaction opens it (1 when open); Dispose closes it.
''' </summary>
Public Class ExchequerToolkit
    Implements IDisposable

    Private ReadOnly io_app As App
    Private io_toolkit As Enterprise04.Toolkit

    Public Sub New(ByVal appObject As App)
        io_app = appObject
    End Sub

    Public ReadOnly Property Toolkit() As Enterprise04.Toolkit
        Get
            Return io_toolkit
        End Get
    End Property

    Public Function ConnectExchequerTransaction(ByVal as_opco As String) As Long
        Dim ls_connName As String = io_app.GetPsSystem.GetConnectionName(as_opco, Database.ConnectionModule.Exchequer)
        If io_toolkit Is Nothing Then io_toolkit = New Enterprise04.Toolkit
        Return ExchequerImportItem.SetupToolkit(io_toolkit, io_app.GetPsSystem.GetConnectionParameters(ls_connName), io_app)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If io_toolkit IsNot Nothing Then
            io_toolkit.CloseToolkit()
            io_toolkit = Nothing
        End If
    End Sub

End Class
