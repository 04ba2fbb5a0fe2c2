' Holds the metadata of one SQL Anywhere table column as read from the system catalogue: its id,
' name, type, width, scale, key flag and null flag, plus a reference to its owning Table. The
' constructors are Friend, so instances are built inside the assembly, as Table.LoadColumns does
' when it fills each property from a sys.syscolumn row.
Namespace Database.SqlAnywhere
Public Class Column
    ''' <summary>
    ''' This form leaves Table as Nothing until it is assigned.
    ''' </summary>
    Friend Sub New()
    End Sub

    ''' <summary>
    ''' Keeps a reference to the owning table, so a column taken out of Table.Columns can still
    ''' reach it.
    ''' </summary>
    Friend Sub New(ByVal ao_table As Table)
        Me.Table = ao_table
    End Sub

#Region "Properties"
    Public Property [Table]() As Table
        Get
            Return _table
        End Get
        Set(ByVal Value As Table)
            _table = Value
        End Set
    End Property
    Private _table As Table

    Public Property ColumnName() As String
        Get
            Return _columnName
        End Get
        Set(ByVal Value As String)
            _columnName = Value
        End Set
    End Property
    Private _columnName As String

    Public Property Width() As Integer
        Get
            Return _width
        End Get
        Set(ByVal Value As Integer)
            _width = Value
        End Set
    End Property
    Private _width As Integer

    Public Property Scale() As Integer
        Get
            Return _scale
        End Get
        Set(ByVal Value As Integer)
            _scale = Value
        End Set
    End Property
    Private _scale As Integer

    Public Property ColumnType() As String
        Get
            Return _columnType
        End Get
        Set(ByVal Value As String)
            _columnType = Value
        End Set
    End Property
    Private _columnType As String

    ''' <summary>
    ''' True only when the catalogue's pkey flag reads Y.
    ''' </summary>
    Public Property PrimaryKey() As Boolean
        Get
            Return _primaryKey
        End Get
        Set(ByVal Value As Boolean)
            _primaryKey = Value
        End Set
    End Property
    Private _primaryKey As Boolean

    ''' <summary>
    ''' True only when the catalogue's nulls flag reads Y.
    ''' </summary>
    Public Property AllowNulls() As Boolean
        Get
            Return _allowNulls
        End Get
        Set(ByVal Value As Boolean)
            _allowNulls = Value
        End Set
    End Property
    Private _allowNulls As Boolean

    Public Property ColumnId() As Integer
        Get
            Return _columnId
        End Get
        Set(ByVal Value As Integer)
            _columnId = Value
        End Set
    End Property
    Private _columnId As Integer
#End Region


End Class
End Namespace
