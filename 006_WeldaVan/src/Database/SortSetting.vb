Namespace Database
#Region "SortSetting"
Public Class SortSetting
#Region "Constructors / Destructors"

    ''' <summary>
    ''' Sorts ascending by default. Neither constructor sets SortKey, so it stays NoSortKey until
    ''' assigned.
    ''' </summary>
    Public Sub New(ByVal as_columnName As String)
        Me.New(as_columnName, SortDirection.Accending)
    End Sub 'New

    ''' <summary>
    ''' No validation is done, so a null or empty column name is stored as given.
    ''' </summary>
    Public Sub New(ByVal as_columnName As String, ByVal ao_direction As SortDirection)
        is_columnName = as_columnName
        io_direction = ao_direction
    End Sub 'New

#End Region

#Region "Private and Public Implementation"

#Region "Data Members"
    '  Name of column to sort upon
    Private is_columnName As String

    '  Sort sequence
    Private io_direction As SortDirection

    '  predefined sort key, NoSortKey by default
    Private io_sortkey As SortKey = SortKey.NoSortKey
#End Region

#Region "Properties"
    ' name of column to sort
    Public Property ColumnName() As String
        Get
            Return is_columnName
        End Get
        Set(ByVal Value As String)
            is_columnName = Value
        End Set
    End Property

    ' sort sequence : Accending or Descending
    Public Property Direction() As SortDirection
        Get
            Return io_direction
        End Get
        Set(ByVal Value As SortDirection)
            io_direction = Value
        End Set
    End Property

    ' predefined sort key
    Public Property SortKey() As SortKey
        Get
            ' Held separately from ColumnName and Direction, and setting one never changes the
            ' others.
            Return io_sortkey
        End Get
        Set(ByVal Value As SortKey)
            io_sortkey = Value
        End Set
    End Property
#End Region

#End Region

End Class 'SortSetting
#End Region
End Namespace
