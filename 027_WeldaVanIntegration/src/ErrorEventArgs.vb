Imports WeldaVan.ErrorHandler

''' <summary>
''' Provides data to raise the Error event.
''' </summary>
Public Class ErrorEventArgs : Inherits EventArgs

    ''' <summary>
    ''' Initalises an instance of the <c>ErrorEventArgs</c> class with the specified
    ''' error object.
    ''' </summary>
    ''' <param name="ao_errorObject">
    ''' An instance of <c>ErrorObject</c> as returned from the <c>ErrorHandler</c> implementation.
    ''' </param>
    Public Sub New(ao_errorObject As ErrorObject)
        io_errorObject = ao_errorObject
    End Sub

    ''' <summary>
    ''' Set only by the constructor and exposed read-only, so every handler of one event sees
    ''' the same ErrorObject.
    ''' </summary>
    Private io_errorObject As ErrorObject
    Public ReadOnly Property ErrorObject As ErrorObject
        Get
            Return Me.io_errorObject
        End Get
    End Property

End Class
