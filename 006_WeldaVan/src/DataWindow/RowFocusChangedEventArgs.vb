' Wraps the Sybase DataWindow row-focus event arguments in an EventArgs type and exposes only
' their row number.
Namespace DataWindow
  Public Class RowFocusChangedEventArgs
    Inherits EventArgs

    Private io_sybaseRowFocusChangedEventArgs As Sybase.DataWindow.RowFocusChangedEventArgs

#Region " Constructors "
    Public Sub New(ai_rowNumber As Integer)
      io_sybaseRowFocusChangedEventArgs = New Sybase.DataWindow.RowFocusChangedEventArgs(ai_rowNumber)
    End Sub

    Public Sub New(ao_sybaseRowFocusChangedEventArgs As Sybase.DataWindow.RowFocusChangedEventArgs)
      io_sybaseRowFocusChangedEventArgs = ao_sybaseRowFocusChangedEventArgs
    End Sub
#End Region

#Region " Properties "
    Public ReadOnly Property RowNumber As Integer
      Get
        ' Reads through to the wrapped object, so it reports that object's row number.
        Return io_sybaseRowFocusChangedEventArgs.RowNumber
      End Get
    End Property
#End Region

  End Class
End Namespace
