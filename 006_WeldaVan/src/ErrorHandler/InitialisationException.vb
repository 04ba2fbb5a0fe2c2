Namespace ErrorHandler
''' <summary>
''' This exception is thrown when the API catches an error while initialising a major part of the API.
''' </summary>
Public Class InitialisationException
    Inherits ApplicationException

#Region "Private members"
    Private _code As Integer
    Private _dbCode As String
#End Region

#Region "Public members"

    Public ReadOnly Property Code() As Integer
        Get
            Return _code
        End Get
    End Property
    Public ReadOnly Property DBCode() As String
        Get
            Return _dbCode
        End Get
    End Property
#End Region

#Region "Constructors, Destructors"
    ''' <summary>
    ''' dbCode arrives as an Integer and is kept as text in DBCode. Because the class inherits
    ''' ApplicationException, ErrorObject shows its message as Friendly.
    ''' </summary>
    Public Sub New(ByVal code As Integer, ByVal dbCode As Integer, ByVal message As String)
        MyBase.New(message)
        _code = code
        _dbCode = dbCode
    End Sub

#End Region
End Class
End Namespace
