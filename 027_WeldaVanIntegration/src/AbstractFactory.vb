''' <summary>
''' An abstract base for any object which manages outbound communication to an ERP.
''' </summary>
Public MustInherit Class AbstractFactory : Inherits BaseObject

    Public Event Message As EventHandler(Of MessageEventArgs)
    Public Event IntegrationError As EventHandler(Of ErrorEventArgs)

    ''' <summary>
    ''' Raises Message with the sender the caller passes, so a subclass can report on behalf of
    ''' another object rather than itself.
    ''' </summary>
    Protected Sub OnMessage(sender As Object, ByVal message As String)
        RaiseEvent Message(sender, New MessageEventArgs(message))
    End Sub

    ''' <summary>
    ''' Handlers get the exception wrapped in an ErrorObject, read through
    ''' ErrorEventArgs.ErrorObject.
    ''' </summary>
    Protected Sub OnError(sender As Object, ex As Exception)
        RaiseEvent IntegrationError(sender, New ErrorEventArgs(New WeldaVan.ErrorHandler.ErrorObject(ex)))
    End Sub

    Protected Friend Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub
End Class
