' Reads a SQL Anywhere table's metadata from the system catalogue. LoadTable looks the name up in
' sys.systable and fills ID and Name; Columns then fetches that table's rows from sys.syscolumn by
' ID on first use. Both catalogue queries are DataStores created lazily and reused, with their
' filter reset and rebuilt before each retrieve, and they are released in Dispose. LoadTable must
' succeed before Columns is read, because the column filter uses ID.
Imports WeldaVan.DataWindow

Namespace Database.SqlAnywhere
Public Class Table
    Inherits WeldaVan.BaseObject

#Region "Constructors / Destructors"
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub 'New

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub 'New

    Public Sub New(ByVal appObject As App, ByVal as_tableName As String)
        MyBase.New(appObject)
        ' LoadTable throws ArgumentException when the name is not found, so construction fails.
        LoadTable(as_tableName)
    End Sub 'New
#End Region

    ''' <summary>
    ''' Answers by building a Table for the name and disposing it; only the not-found
    ''' ArgumentException maps to False, and other errors propagate.
    ''' </summary>
    Public Function DoesTableExist(ByVal as_tableName As String) As Boolean
        Try
            ' try to load table object from database
            Using lo_table As New WeldaVan.Database.SqlAnywhere.Table(AppObject, as_tableName)
                Return True
            End Using
        Catch ae_exception As ArgumentException
            ' exception arise which indicate table does not exist in db
            Return False
        End Try
    End Function 'DoesTableExist

#Region "Properties"
    Private ReadOnly Property SysTableReport() As DataWindow.DataStore
        Get
            ' Created once per Table on first access and kept until Dispose.
            If _sysTable Is Nothing Then
                Dim ls_sql As String

                ' construct sql statement for datastore
                ls_sql = "Select * from sys.systable"

                ' generate a new datastore
                Using lo_factory = New DataWindow.DataStoreFactory(AppObject)
                    _sysTable = lo_factory.GenerateDataStoreBySql(ls_sql)
                End Using
            End If
            Return _sysTable
        End Get
    End Property
    Private _sysTable As DataWindow.DataStore
    Private ReadOnly Property SysColumnReport() As DataWindow.DataStore
        Get
            If _sysColumn Is Nothing Then
                Dim ls_sql As String

                ' construct sql statement for datastore
                ls_sql = "Select * from sys.syscolumn"

                ' generate a new datastore
                Using lo_factory = New DataWindow.DataStoreFactory(AppObject)
                    _sysColumn = lo_factory.GenerateDataStoreBySql(ls_sql)
                End Using
            End If
            Return _sysColumn
        End Get
    End Property
    Private _sysColumn As DataWindow.DataStore

    Public Property ID() As Integer
        Get
            Return _id
        End Get
        Set(ByVal Value As Integer)
            _id = Value
        End Set
    End Property
    Private _id As Integer

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property
    Private _name As String

    Public Property Columns() As Dictionary(Of String, WeldaVan.Database.SqlAnywhere.Column)
        Get
            ' lazy initialization
            If _columns Is Nothing Then
                LoadColumns()
            End If

            Return _columns
        End Get
        Set(ByVal Value As Dictionary(Of String, WeldaVan.Database.SqlAnywhere.Column))
            _columns = Value
        End Set
    End Property
    Private _columns As Dictionary(Of String, WeldaVan.Database.SqlAnywhere.Column)

#End Region

    ' retrieve table metadata from database
    Public Sub LoadTable(ByVal as_tableName As String)
        ' Resetting the criteria, filtering, retrieving and reading happen as one unit under the
        ' lock, so another caller's filter cannot slip between them.
        SyncLock SysTableReport
            SysTableReport.ResetOriginalSqlSelectCriteria()
            ' Doubling single quotes keeps the name inside the SQL literal, so a'b becomes 'a''b'.
            SysTableReport.AddSelectCriteria("table_name = '" + Replace(as_tableName, "'", "''") + "'")
            ' Rows are numbered from 1; if several rows match, the first row's ID and name are
            ' used.
            If SysTableReport.Retrieve() < 1 Then
                Throw New ArgumentException("The table '" & as_tableName & "' cannot be found in the database.'")
            End If
            Me.ID = SysTableReport.GetItem(1, "table_id")
            Me.Name = SysTableReport.GetItem(1, "table_name")
        End SyncLock
    End Sub

    ' retrieve column meta data from database if not yet
    Private Sub LoadColumns()
        Dim li_i As Integer
        Dim li_rowCount As Integer
        Dim lo_column As Column
        Dim lo_report As DataWindow.DataStore

        ' cache syscolumn reference when ready
        lo_report = SysColumnReport

        ' give the column object a blank dictionary
        _columns = New Dictionary(Of String, Column)
        ' _columns is already set, so a table with no columns leaves an empty dictionary and
        ' Columns does not query again; the empty dictionary also stays if Retrieve throws.
        lo_report.ResetOriginalSqlSelectCriteria()
        lo_report.AddSelectCriteria("table_id = " & Me.ID)
        li_rowCount = lo_report.Retrieve()
        For li_i = 1 To li_rowCount
            ' Each row becomes a Column tied to this table, keyed by its name; Dictionary.Add
            ' throws if two rows share a name.
            lo_column = New Column(Me)

            ' column properties
            lo_column.ColumnId = lo_report.GetItem(li_i, "column_id")
            lo_column.ColumnName = lo_report.GetItem(li_i, "column_name")
            ' The catalogue stores these flags as text, and anything other than Y counts as False.
            lo_column.AllowNulls = (lo_report.GetItem(li_i, "nulls") = "Y")
            lo_column.PrimaryKey = (lo_report.GetItem(li_i, "pkey") = "Y")
            lo_column.Width = lo_report.GetItem(li_i, "width")
            lo_column.Scale = lo_report.GetItem(li_i, "scale")
            lo_column.ColumnType = lo_report.GetItem(li_i, "column_type")

            ' register reference in dictionary by column name
            _columns.Add(lo_column.ColumnName(), lo_column)
        Next
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' A repeated call finds disposedValue set and releases nothing twice.
        If Not Me.disposedValue Then
            If disposing Then
                If _sysTable IsNot Nothing Then
                    _sysTable.Dispose()
                    _sysTable = Nothing
                End If
                If _sysColumn IsNot Nothing Then
                    _sysColumn.Dispose()
                    _sysColumn = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' No internal object is created for a Table.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

End Class
End Namespace
