' Exposes the DataWindow.Table attributes of one data window, reading each through Describe and
' writing through Modify. Locally it keeps only the data window reference and the multi-table
' update state. ReplaceUpdateTableName renames a table in one pass across the update table, the
' update-where setting, every column's DBName and the SELECT. Multi-table updating is a local
' switch that creates or drops a MultiTableUpdateService bound to the same data window.
Imports Sybase.DataWindow

Namespace DataWindow

    Public Class Table

        Private io_dataWindow As IDataWindow

        Private ib_performMultiTableUpdates As Boolean
        Private io_multiTableUpdate As MultiTableUpdateService

        Public Sub New(ao_dataWindow As IDataWindow)
            io_dataWindow = ao_dataWindow
        End Sub

        Public Property UpdateKeyInPlace() As Boolean
            Get
                ' Only "yes", in any casing, reads as true.
                Return (io_dataWindow.Describe("DataWindow.Table.UpdateKeyInPlace").ToLower() = "yes")
            End Get
            Set(value As Boolean)
                io_dataWindow.Modify(String.Format("DataWindow.Table.UpdateKeyInPlace='{0}'", IIf(value, "yes", "no")))
            End Set
        End Property

        Public Property UpdateTable() As String
            Get
                Return io_dataWindow.Describe("DataWindow.Table.UpdateTable")
            End Get
            Set(value As String)
                ' An empty name is stored as "?". No Modify is sent when the value already matches
                ' the current update table, which costs one Describe per assignment.
                If value = "" Then value = "?"
                If value <> UpdateTable Then
                    SetUpdateTableName(value)
                End If
            End Set
        End Property

        Public Sub ReplaceUpdateTableName(as_oldTableName As String, as_newTableName As String)
            ReplaceUpdateTableName(as_oldTableName, as_newTableName, True)
        End Sub

        ''' <summary>
        ''' Every replacement is a plain substring replace, so each occurrence of the old name
        ''' changes, including inside longer names. The two-argument overload also sets the
        ''' update-where mode to key columns only.
        ''' </summary>
        Public Sub ReplaceUpdateTableName(as_oldTableName As String, as_newTableName As String, ab_makeUpdateable As Boolean)
            SetUpdateTableName(UpdateTable.Replace(as_oldTableName, as_newTableName))
            If ab_makeUpdateable Then UpdateWhere = UpdateType.KeyColumnsOnly

            For Each columnKVP As KeyValuePair(Of String, BaseDataWindowChild) In io_dataWindow.GetControlObjects(ControlType.Column)
                ' The cast requires each column child to be a DWColumn or derived from it;
                ' anything else throws InvalidCastException.
                Dim column As DWColumn = CType(columnKVP.Value, DWColumn)
                column.DBName = column.DBName.Replace(as_oldTableName, as_newTableName)
            Next

            'Need to update the SELECT here as well otherwise things can go a bit nuts.
            Dim ls_selectSyntax As String = io_dataWindow.Describe("DataWindow.Table.Select")
            ls_selectSyntax = ls_selectSyntax.Replace(as_oldTableName, as_newTableName)
            ' Single quotes in the SELECT are escaped with ~, the DataWindow escape character, so
            ' they do not end the quoted value.
            io_dataWindow.Modify("DataWindow.Table.Select='" & ls_selectSyntax.Replace("'", "~'") & "'")
        End Sub

        Private Sub SetUpdateTableName(as_newTableName As String)
            io_dataWindow.Modify(String.Format("DataWindow.Table.UpdateTable='{0}'", as_newTableName))
        End Sub

        Public Property UpdateWhere() As UpdateType
            Get
                Return CInt(io_dataWindow.Describe("DataWindow.Table.UpdateWhere"))
            End Get
            Set(value As UpdateType)
                ' The enum is written as its integer value, which the getter reads back with CInt.
                io_dataWindow.Modify(String.Format("DataWindow.Table.UpdateWhere='{0}'", Convert.ToInt16(value)))
            End Set
        End Property

        Public Property PerformMultiTableUpdates() As Boolean
            Get
                PerformMultiTableUpdates = ib_performMultiTableUpdates
            End Get
            Set(value As Boolean)
                ib_performMultiTableUpdates = value
                ' Turning the switch on creates a new service each time, discarding any previous
                ' one. Turning it off drops the service, so MultiTableUpdateService is Nothing
                ' while the switch is off.
                If ib_performMultiTableUpdates Then
                    io_multiTableUpdate = New MultiTableUpdateService(io_dataWindow)
                Else
                    io_multiTableUpdate = Nothing
                End If
            End Set
        End Property

        Public ReadOnly Property MultiTableUpdateService() As MultiTableUpdateService
            Get
                Return io_multiTableUpdate
            End Get
        End Property

    End Class

End Namespace
