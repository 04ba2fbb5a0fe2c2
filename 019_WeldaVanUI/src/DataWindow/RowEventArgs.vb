Namespace DataWindow
    ''' <summary>Event data that names a row.</summary>
    Public Class RowEventArgs
        Inherits EventArgs

        Protected m_RowNumber As Integer

        Public Sub New(rowNumber As Integer)
            m_RowNumber = rowNumber
        End Sub

        Public ReadOnly Property RowNumber As Integer
            Get
                Return m_RowNumber
            End Get
        End Property
    End Class

    ''' <summary>Where a generated DataWindow field's value comes from.</summary>
    Public Enum FieldType
        Retrieve = 0
        Computed = 1
    End Enum
End Namespace
