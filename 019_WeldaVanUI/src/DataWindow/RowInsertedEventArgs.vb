' Event data for an inserted row, which carries the row number given to the base class and a
' cancel flag that handlers can set.
Imports Sybase.DataWindow

Namespace DataWindow
Public Class RowInsertedEventArgs
    Inherits RowEventArgs

#Region " Private storage "
    Private cb_cancel As Boolean = False
#End Region

#Region " Constructors "
    Sub New(ByVal sender As Object, _
            ByVal ai_rowNumber As Integer)
        MyBase.New(ai_rowNumber)
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' Shadows the inherited member and returns the base's m_RowNumber field.
    ''' </summary>
    Shadows ReadOnly Property RowNumber() As Integer
        Get
            Return Me.m_RowNumber
        End Get
    End Property

    ''' <summary>
    ''' Starts False until a handler sets it.
    ''' </summary>
    Property Cancel() As Boolean
        Get
            Return Me.cb_cancel
        End Get
        Set(ByVal value As Boolean)
            Me.cb_cancel = value
        End Set
    End Property
#End Region

End Class
End Namespace
