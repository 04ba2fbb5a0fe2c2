' Loads a report's select SQL and its retrieval arguments, either from a definition (XML or plain
' SQL, passed as text or read from a resource) or from a PowerBuilder DataStore. It retrieves rows
' into an ADO.NET DataTable and writes edits back as generated UPDATE, DELETE and INSERT
' statements. Initialise sets the definition, whose setter parses it; named ":arg" placeholders
' are then rewritten to "?" and their order is recorded, and Retrieve uses that order to arrange
' the caller's arguments. SetItem, InsertRow and DeleteRow record edits in three tracking
' collections, which Save turns into parameterized statements run in one transaction that stays
' open until Commit or Rollback. SetFilter works on a copy of the table and moves tracking to the
' copy and back; rows are numbered from 1 throughout.
Imports System.Resources
Imports System.Text.RegularExpressions
Imports Sybase.PowerBuilder.DataWindow


Namespace DataWindow

    ''' <summary>
    ''' A light-weight implementation of PowerBuilder-style DataStores.
    ''' </summary>
    <Serializable()>
    Public Class DataStoreLite
        Implements IDisposable

        ''' <summary>
        ''' Uses the shared App instance, whose connection factory supplies the connections for
        ''' Retrieve and Save.
        ''' </summary>
        Public Sub New()
            Me.New(WeldaVan.App.SharedInstance)
        End Sub

        ''' <summary>
        ''' Initialise later replaces the app object passed here.
        ''' </summary>
        Public Sub New(appObject As WeldaVan.App)
            _appObject = appObject
        End Sub

        Public Sub InitialiseUsingDataStore(reportName As String)
            Me.InitialiseUsingDataStore(reportName, "")
        End Sub

        Public Sub InitialiseUsingDataStore(reportName As String, libraryList As String)
            Me.InitialiseUsingDataStore(reportName, libraryList, WeldaVan.App.SharedInstance)
        End Sub

        ''' <summary>
        ''' The overload chain defaults the library list to "", the app to the shared instance and
        ''' the connection name to "SYSTEM".
        ''' </summary>
        Public Sub InitialiseUsingDataStore(reportName As String, libraryList As String, appObject As WeldaVan.App)
            Me.InitialiseUsingDataStore(reportName, libraryList, appObject, "SYSTEM")
        End Sub

        Public Sub InitialiseUsingDataStore(reportName As String, libraryList As String, appObject As WeldaVan.App, connectionName As String)
            ' The DataStore is disposed at End Using. Only its select text and argument list are
            ' kept.
            Using ds As New DataStore(reportName, libraryList, appObject, connectionName)

                Dim sqlSel As String = ds.GetSqlSelect
                ' Only a select whose upper-cased text contains PBSELECT goes through the
                ' ResetUpdateStatus and UpdateData step. Any exception from UpdateData is
                ' swallowed, and the select is read again afterwards, so whatever GetSqlSelect
                ' returns at that point is used.
                If Strings.UCase(sqlSel).Contains("PBSELECT") Then
                    ds.ResetUpdateStatus()
                    Try
                        ds.UpdateData(False)
                    Catch ex As Exception
                        'This is probably an update datawindow. We will do our best to detect this before we try to update the data using pbselect.
                    End Try
                    sqlSel = ds.GetSqlSelect
                End If

                ' The select is not XML, so Initialise takes the plain-SQL path. TablesToUpdate
                ' ends up Nothing, and Save on an object set up this way throws
                ' InvalidOperationException.
                Me.Initialise(reportName, sqlSel, appObject, connectionName)
                ' Reassigning the raw select undoes the placeholder rewriting done inside
                ' Initialise. The rewrite is then repeated using the argument list read from the
                ' DataStore.
                Me.RetrieveSql = sqlSel
                _PBArgTypes = GetRetrievalArgumentsTypes(ds)
                UpdateSqlSelectAndGetArgOrder()
                ' Makes Retrieve reorder the caller's arguments through ConvertPbArgsToDotNet
                ' before running the query.
                _PbConversionRequired = True
            End Using
        End Sub

        Public Sub Initialise(name As String)
            Me.Initialise(name, My.Resources.ResourceManager)
        End Sub

        Public Sub Initialise(name As String, resourceManager As ResourceManager)
            Me.Initialise(name, resourceManager, WeldaVan.App.SharedInstance)
        End Sub

        Public Sub Initialise(name As String, resourceManager As ResourceManager, appObject As WeldaVan.App)
            Me.Initialise(name, resourceManager, appObject, "SYSTEM")
        End Sub

        ''' <summary>
        ''' A name missing from the resource manager throws InvalidOperationException. Otherwise the
        ''' resource's ToString is used as the definition text.
        ''' </summary>
        Public Sub Initialise(name As String, resourceManager As ResourceManager, appObject As WeldaVan.App, connection As String)
            Dim resource = resourceManager.GetObject(name)
            If resource Is Nothing Then
                Throw New InvalidOperationException("Unable to initialise because the report " & name & " cannot be found in the resource manager.")
            End If
            Dim xml As String = resource.ToString
            Me.Initialise(name, xml, appObject, connection)
        End Sub

        Public Sub Initialise(name As String, definition As String)
            Me.Initialise(name, definition, WeldaVan.App.SharedInstance)
        End Sub

        Public Sub Initialise(name As String, definition As String, appObject As WeldaVan.App)
            Me.Initialise(name, definition, appObject, "SYSTEM")
        End Sub

        Public Sub Initialise(name As String, definition As String, appObject As WeldaVan.App, connectionName As String)
            ' Setting InternalDefinition parses the definition through its setter. That has to
            ' happen before UpdateSqlSelectAndGetArgOrder, which reads the RetrieveSql and
            ' argument types the parse produces.
            Me.Name = name
            Me.InternalDefinition = definition
            Me.UpdateSqlSelectAndGetArgOrder()
            _appObject = appObject
            Me.ConnectionName = connectionName
        End Sub

        ''' <summary>
        ''' Text that starts with "&lt;?xml", after trimming and ignoring case, is treated as an XML
        ''' report definition. Anything else is taken as raw SQL and wrapped in an escaped
        ''' report/select element, so Definition is set on both paths.
        ''' </summary>
        Private Sub ExpandDefinition(defintion As String)

            If Strings.LCase(Strings.Trim(defintion)).StartsWith("<?xml") Then
                Dim xml As New Xml.XmlDocument
                xml.LoadXml(defintion)
                ' A definition without a report/retrieve/select node makes this line throw.
                Me.RetrieveSql = xml.SelectSingleNode("report/retrieve/select").InnerText
                _PBArgTypes = Me.GetRetrievalArgumentsTypes(xml)
                _definition = xml
                _TablesToUpdate = GetTablesToUpdateFromDefinition(xml)
            Else
                ' On the plain-SQL path the argument types are left as they were, and no update
                ' tables are defined.
                Me.RetrieveSql = defintion
                _definition = New Xml.XmlDocument
                _definition.LoadXml("<report><select>" & System.Security.SecurityElement.Escape(defintion) & "</select></report>")
                _TablesToUpdate = Nothing
            End If

            'Reset Properties
            ResetFilteredRowsDataTable()
            ResetModifiedState()
            ResetSaveConnection()
        End Sub
        ''' <summary>
        ''' Builds one entry per distinct tablename attribute among update/field nodes, so fields
        ''' listed under separate update elements for the same table are merged. A field counts as a
        ''' key or as updateable only when the attribute value is exactly "true". For example,
        ''' fields id with pk="true" and name with updateable="true" under tablename "orders" give
        ''' one entry with PKFields {id} and UpdateableFields {name}.
        ''' </summary>
        Private Function GetTablesToUpdateFromDefinition(xmlDoc As Xml.XmlDocument) As List(Of TableToUpdate)
            Dim updateFieldNodes As Xml.XmlNodeList =
                xmlDoc.SelectNodes("/report/updates/update/field")

            Dim result As New List(Of TableToUpdate)
            For Each field As Xml.XmlElement In updateFieldNodes
                Dim tableName As String =
                    field.ParentNode.Attributes.GetNamedItem("tablename").InnerText
                Dim tableEntry As TableToUpdate =
                    result.Find(Function(x) x.TableName = tableName)

                If tableEntry Is Nothing Then
                    tableEntry = New TableToUpdate With {.TableName = tableName}
                    result.Add(tableEntry)
                End If

                Dim columnName As String =
                    field.Attributes.GetNamedItem("columnname").InnerText

                Dim pk = field.Attributes.GetNamedItem("pk")?.Value
                If pk IsNot Nothing AndAlso pk = "true" Then tableEntry.PKFields.Add(columnName)

                Dim updateable = field.Attributes.GetNamedItem("updateable")?.Value
                If updateable IsNot Nothing AndAlso updateable = "true" Then tableEntry.UpdateableFields.Add(columnName)
            Next

            Return result
        End Function

#Region "Tracking Modified State"

        ''' <summary>
        ''' Keeps one row's values as they were before its first edit, per column, since the last
        ''' reset. GetOriginalValue falls back to the current cell for columns that were never
        ''' edited.
        ''' </summary>
        Public Class RowState
            Public Property Row As DataRow
            Public Property OriginalValues As New Dictionary(Of String, Object)

            Public Sub New(row As DataRow)
                Me.Row = row
            End Sub

            Public Function GetOriginalValue(columnName As String) As Object
                If Me.OriginalValues.ContainsKey(columnName) Then
                    Return Me.OriginalValues.Item(columnName)
                Else
                    Return Me.Row.Item(columnName)
                End If
            End Function

            ''' <summary>
            ''' Later writes for a column are ignored, so the first original is kept. For example,
            ''' editing A to B and then to C records A.
            ''' </summary>
            Friend Sub SetPreviousValue(columnName As String, value As Object)
                If Not OriginalValues.ContainsKey(columnName) Then
                    OriginalValues.Add(columnName, value)
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Describes one table that Save writes to: its key columns, used in WHERE clauses, and its
        ''' updateable columns, used in SET and INSERT lists.
        ''' </summary>
        <Serializable()>
        Public Class TableToUpdate
            Public Property TableName As String
            Public Property PKFields As New HashSet(Of String)
            Public Property UpdateableFields As New HashSet(Of String)

            ''' <summary>
            ''' Replaces a "*" entry with every column name of the given table. The wildcard is
            ''' removed afterwards, so repeat calls from each phase of Save change nothing.
            ''' </summary>
            Public Sub ExpandFieldVariables(dt As DataTable)
                If Me.UpdateableFields.Contains("*") Then
                    For Each column As DataColumn In dt.Columns
                        If Not Me.UpdateableFields.Contains(column.ColumnName) Then
                            Me.UpdateableFields.Add(column.ColumnName)
                        End If
                    Next
                    Me.UpdateableFields.Remove("*")
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Replaces all three tracking collections with new empty ones. This runs on retrieve, on
        ''' definition changes and after a save that resets update status.
        ''' </summary>
        Private Sub ResetModifiedState()
            Me.InsertedRows = New HashSet(Of DataRow)
            Me.UpdatedRows = New Dictionary(Of DataRow, RowState)
            Me.DeletedRows = New HashSet(Of Object())
        End Sub

        ''' <summary>
        ''' The tracking fields carry NonSerialized, so they are rebuilt empty after deserialization
        ''' to keep SetItem, InsertRow and Save from meeting Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OnDeserialized()>
        Private Sub ResetModifiedState(context As System.Runtime.Serialization.StreamingContext)
            ResetModifiedState() 'The tracked rows are not serialized.
        End Sub

        ''' <summary>
        ''' Rekeys a row's tracking from one DataRow object to another. Deleted rows are kept as
        ''' value arrays rather than DataRows, so they need no moving.
        ''' </summary>
        Private Sub MoveTracking(fromRow As DataRow, toRow As DataRow)
            ' The tracked edits and insert of a row follow it between DataTable and the filtered copy.
            Dim state As RowState = Nothing
            If Me.UpdatedRows.TryGetValue(fromRow, state) Then
                Me.UpdatedRows.Remove(fromRow)
                state.Row = toRow
                Me.UpdatedRows.Add(toRow, state)
            End If
            If Me.InsertedRows.Remove(fromRow) Then
                Me.InsertedRows.Add(toRow)
            End If
        End Sub
#End Region

#Region "Properties"
        Public Property Name As String
        ''' <summary>
        ''' Holds the retrieved rows. Every row access goes through GetActiveDataTable, which
        ''' prefers the filtered copy while one exists.
        ''' </summary>
        Public Property DataTable As New DataTable
        ''' <summary>
        ''' Not Nothing only while a filter is active. It holds copies of the matching rows, linked
        ''' back to DataTable through _filteredRowSources.
        ''' </summary>
        Public Property FilteredRowsDataTable As DataTable

        ''' <summary>
        ''' Assigning a definition re-parses it and resets the filter, the tracking and the save
        ''' connection.
        ''' </summary>
        Private Property InternalDefinition As String
            Get
                Return _internalDefinition
            End Get
            Set(value As String)
                _internalDefinition = value
                Me.ExpandDefinition(_internalDefinition)
            End Set
        End Property
        Private _internalDefinition As String

        ''' <summary>
        ''' Not serialized, so it is Nothing after deserialization until a definition is set again.
        ''' </summary>
        Public ReadOnly Property Definition As Xml.XmlDocument
            Get
                Return _definition
            End Get
        End Property
        <NonSerialized()>
        Private _definition As Xml.XmlDocument


        Public Property ConnectionName As String


        ''' <summary>
        ''' Argument name and type pairs in declared order. ConvertPbArgsToDotNet matches each
        ''' caller argument to a name by its position in this list.
        ''' </summary>
        Public Property PBArgTypes As New List(Of KeyValuePair(Of String, String))

        ''' <summary>
        ''' Lower-cased argument names in the order they occur in the select. A name used twice
        ''' appears twice, once for each "?".
        ''' </summary>
        Public Property ArgOrder As New List(Of String)

        Public Property PbConversionRequired As Boolean

        ''' <summary>
        ''' After UpdateSqlSelectAndGetArgOrder this holds "?" in place of each ":name" placeholder.
        ''' </summary>
        Public Property RetrieveSql As String


        ''' <summary>
        ''' The arrays are in the active table's column order, so Save finds each key value by its
        ''' column position.
        ''' </summary>
        Private Property DeletedRows As New HashSet(Of Object()) 'The array contains each field value. The Fields are retrieved from the PK field specified in the data declaration.
        Private Property UpdatedRows As Dictionary(Of DataRow, RowState) 'The RowState object holds the pre-update value of each updated field
            Get
                Return _updatedRows
            End Get
            Set(value As Dictionary(Of DataRow, RowState))
                _updatedRows = value
            End Set
        End Property
        <NonSerialized()>
        Private _updatedRows As New Dictionary(Of DataRow, RowState)
        Private Property InsertedRows As HashSet(Of DataRow)
            Get
                Return _insertedRows
            End Get
            Set(value As HashSet(Of DataRow))
                _insertedRows = value
            End Set
        End Property
        <NonSerialized()>
        Private _insertedRows As New HashSet(Of DataRow)

        ''' <summary>
        ''' Nothing when the definition was plain SQL. Save refuses to run in that case.
        ''' </summary>
        Private Property TablesToUpdate As List(Of TableToUpdate)

#End Region

        ''' <summary>
        ''' Not serialized, so a deserialized instance has no app object until Initialise runs
        ''' again.
        ''' </summary>
        <NonSerialized()>
        Private _appObject As App

        ''' <summary>
        ''' Counts only rows with at least one recorded original value. Rows inserted and then
        ''' edited through SetItem are counted here as well.
        ''' </summary>
        Public ReadOnly Property ModifiedCount() As Integer
            Get
                Return Me.UpdatedRows.Where(Function(x) x.Value.OriginalValues.Count > 0).Count
            End Get
        End Property

        Public ReadOnly Property DeletedCount() As Integer
            Get
                Return DeletedRows.Count
            End Get
        End Property

        ''' <summary>
        ''' Validates the parameters to use when deriving column information from the DataTable for Set and Get methods.
        ''' </summary>
        ''' <param name="row">Row number</param>
        ''' <param name="columnName">Column name</param>
        ''' <returns>True if valid</returns>
        Private Function ValidateRowAndColumnName(row As Integer, columnName As String, Optional throwException As Boolean = True) As Boolean
            ' Row numbers are 1-based. With 3 rows, row 3 passes while rows 0 and 4 fail, either
            ' throwing or returning False depending on throwException.
            If Me.GetActiveDataTable.Rows.Count < row OrElse row < 1 Then
                If throwException Then
                    Throw New ArgumentOutOfRangeException("The row number " & row & " is not valid")
                Else
                    Return False
                End If
            ElseIf Not Me.GetActiveDataTable.Columns.Contains(columnName) Then
                If throwException Then
                    Throw New ArgumentException("The column name " & columnName & " is not valid")
                Else
                    Return False
                End If
            End If
            Return True 'we can get the value of this cell
        End Function

#Region "Row Deletion and Insert"

        ''' <summary>
        ''' A row inserted since the last reset is simply forgotten and never reaches the database.
        ''' Any other row has its values queued for a DELETE; in both cases its edit tracking is
        ''' dropped.
        ''' </summary>
        Public Sub DeleteRow(row As Integer)
            If row < 1 OrElse row > Me.GetActiveDataTable.Rows.Count Then
                Throw New ArgumentOutOfRangeException("The row " & row & " is not a valid row number.")
            End If

            Dim dr As DataRow = Me.GetActiveDataTable.Rows(row - 1)

            Me.UpdatedRows.Remove(dr)
            If Not Me.InsertedRows.Remove(dr) Then
                ' ItemArray holds the current values, including unsaved edits, and those are the
                ' key values Save later uses in the DELETE.
                DeletedRows.Add(dr.ItemArray)
            End If
            GetActiveDataTable.Rows.Remove(dr)
        End Sub

        ''' <summary>
        ''' Appends a new row with columns at their defaults. Its 1-based number, which equals the
        ''' new row count, is returned for use with SetItem.
        ''' </summary>
        Public Function InsertRow() As Integer
            Dim dr As DataRow = Me.GetActiveDataTable.NewRow
            Me.GetActiveDataTable.Rows.Add(dr)
            Me.InsertedRows.Add(dr)
            Return Me.GetActiveDataTable.Rows.IndexOf(dr) + 1
        End Function
#End Region

#Region "Filtering and Searching"

        ''' <summary>
        ''' Tries to find a row with a matching primary key. Returns -1 if it cannot find the specified primary key.
        ''' </summary>
        Public Function FindRowByPk(startRow As Integer, endRow As Integer, ParamArray pk() As Object) As Integer
            ' Searches the whole active table through its DataTable primary key. A table with no
            ' primary key raises MissingPrimaryKeyException, which is mapped to -1.
            Try
                Dim dr As DataRow = Me.GetActiveDataTable.Rows.Find(pk)
                Return Me.GetActiveDataTable.Rows.IndexOf(dr) + 1
            Catch ex As System.Data.MissingPrimaryKeyException
                Return -1
            Catch ex As System.IndexOutOfRangeException
                Return -1
            End Try
        End Function

        Public Function FindRow(findString As String, startRow As Integer, endRow As Integer) As Integer

            ' Select runs over the whole active table, and the lowest matching row between startRow
            ' and endRow is returned. On an empty table every startRow throws.
            If startRow < 1 OrElse startRow > Me.GetActiveDataTable.Rows.Count Then
                Throw New ArgumentOutOfRangeException("The startRow " & startRow & " is not a valid row number.")
            ElseIf endRow < 1 OrElse endRow > Me.GetActiveDataTable.Rows.Count Then
                Throw New ArgumentOutOfRangeException("The endRow " & endRow & " is not a valid row number.")
            End If

            ' findString uses DataTable filter expression syntax, not SQL.
            Dim results As DataRow() = Me.GetActiveDataTable.Select(findString)
            If results Is Nothing OrElse results.Count = 0 Then
                Return -1
            End If

            Dim found As Integer = -1
            For Each result As DataRow In results
                Dim idx As Integer = Me.GetActiveDataTable.Rows.IndexOf(result) + 1
                ' Keeps the lowest match inside the range. For example, matches at rows 2, 5 and 9
                ' with startRow 3 and endRow 8 give 5.
                If idx >= startRow AndAlso idx <= endRow AndAlso (found = -1 OrElse idx < found) Then
                    found = idx
                End If
            Next
            ' Still -1 when every match lies outside startRow..endRow.
            Return found

        End Function

#End Region

#Region "Save and Update"


        ''' <summary>
        ''' The connection and transaction outlive a single Save(False). Further saves reuse them
        ''' and join the same transaction until Commit or Rollback.
        ''' </summary>
        Private _saveConnection As Data.IDbConnection

        Private _saveTransaction As Data.IDbTransaction

        Public Sub Save()
            Me.Save(True)
        End Sub

        Public Sub Save(autoCommit As Boolean)
            Me.Save(autoCommit, True)
        End Sub

        ''' <summary>
        ''' Statements are collected first, in three phases: all UPDATEs, then all DELETEs, then all
        ''' INSERTs, each phase repeated for every table to update. They are then run in that order
        ''' on one transaction.
        ''' </summary>
        Public Sub Save(autoCommit As Boolean, resetUpdateStatus As Boolean)
            'All updates are written as array so they can be passed in a function call and executed via the ExecuteScalar method

            Dim updates As New List(Of KeyValuePair(Of String, List(Of Object)))

            If Me.TablesToUpdate Is Nothing Then
                Throw New InvalidOperationException("Unable to save because the report " & Me.Name & " does not define any tables to update.")
            End If

            ' A new one-off connection and transaction are opened only when none is pending.
            ' Otherwise the earlier Save(False) transaction is reused.
            If _saveTransaction Is Nothing Then
                ResetSaveConnection()
                _saveConnection = _appObject.GetConnectionFactory.GetConnectionManager(ConnectionName).GetOneOffConnection

                _saveTransaction = _saveConnection.BeginTransaction
            End If

            For Each tblToUpdate As TableToUpdate In Me.TablesToUpdate
                tblToUpdate.ExpandFieldVariables(Me.GetActiveDataTable)

                'Update statements
                For Each kvp As KeyValuePair(Of DataRow, RowState) In From x In Me.UpdatedRows Where x.Value.OriginalValues.Count > 0 And Not Me.InsertedRows.Contains(x.Key)
                    ' Only rows with at least one recorded original value get an UPDATE, and rows
                    ' inserted since the last reset are left to the INSERT phase.
                    Dim sql As New Text.StringBuilder
                    Dim updateStmt As New Text.StringBuilder
                    Dim whereStmt As New Text.StringBuilder
                    Dim argList As New List(Of Object)

                    sql.Append("UPDATE ")
                    sql.Append(tblToUpdate.TableName)
                    sql.Append(" SET ")

                    Dim appendComma As Boolean = False

                    'Get all the upadetable fields in the table that were updated
                    For Each fld As String In From x As String In tblToUpdate.UpdateableFields Where kvp.Value.OriginalValues.ContainsKey(x)
                        If appendComma Then
                            updateStmt.Append(", ")
                        End If
                        updateStmt.Append(fld)
                        updateStmt.Append(" = ? ")
                        argList.Add(kvp.Key.Item(fld))
                        appendComma = True
                    Next

                    ' A row whose edited columns include none of this table's updateable fields
                    ' produces no statement for this table.
                    If updateStmt.Length = 0 Then
                        Continue For
                    End If

                    sql.Append(updateStmt.ToString) 'This statement contains the argument variables.
                    sql.Append(" WHERE ")

                    'Append the where clause, using the table PK fields
                    appendComma = False
                    ' ODBC and OLE DB bind "?" by position, so argList must hold the SET values
                    ' first and then the key values, in clause order. Example: "UPDATE t SET name
                    ' = ?  WHERE id = ? ;" takes [newName, id]. Key values come from the row's
                    ' original values.
                    For Each pkFldName As String In tblToUpdate.PKFields
                        If appendComma Then
                            sql.Append(" AND ")
                        End If
                        sql.Append(pkFldName)
                        sql.Append(" = ? ")
                        argList.Add(kvp.Value.GetOriginalValue(pkFldName))
                        appendComma = True
                    Next

                    sql.AppendLine(";")
                    updates.Add(New KeyValuePair(Of String, List(Of Object))(sql.ToString, argList))
                Next
            Next

            For Each tblToUpdate As TableToUpdate In Me.TablesToUpdate
                tblToUpdate.ExpandFieldVariables(Me.GetActiveDataTable)

                'Delete Statements
                For Each rowValues As Object() In DeletedRows
                    ' Each deleted row gets one DELETE per table to update, matched on that
                    ' table's key fields.
                    Dim sql As New Text.StringBuilder
                    Dim whereStmt As New Text.StringBuilder
                    Dim argList As New List(Of Object)

                    sql.Append("DELETE FROM ")
                    sql.Append(tblToUpdate.TableName)
                    sql.Append(" WHERE ")

                    'Append the where clause, using the table PK fields
                    Dim appendComma As Boolean = False
                    For Each pkFldName As String In tblToUpdate.PKFields
                        If appendComma Then
                            sql.Append(" AND ")
                        End If
                        sql.Append(pkFldName)
                        sql.Append(" = ? ")
                        argList.Add(rowValues(Me.GetActiveDataTable.Columns.IndexOf(pkFldName)))
                        appendComma = True
                    Next

                    sql.AppendLine(";")
                    updates.Add(New KeyValuePair(Of String, List(Of Object))(sql.ToString, argList))
                Next
            Next

            For Each tblToUpdate As TableToUpdate In Me.TablesToUpdate
                tblToUpdate.ExpandFieldVariables(Me.GetActiveDataTable)

                'Insert Statement
                For Each dr As DataRow In InsertedRows
                    ' The INSERT lists every updateable field with the row's current values. Key
                    ' fields not marked updateable are left out of the column list.
                    Dim sqlFlds As New Text.StringBuilder
                    Dim sqlValues As New Text.StringBuilder
                    Dim sql As New Text.StringBuilder
                    Dim argList As New List(Of Object)

                    sql.Append("INSERT INTO ")
                    sql.Append(tblToUpdate.TableName)
                    sql.Append(" ( ")
                    sqlValues.Append(") VALUES (")

                    'Add each field / column
                    Dim appendComma As Boolean = False
                    For Each fld As String In tblToUpdate.UpdateableFields
                        If appendComma Then
                            sql.Append(", ")
                            sqlValues.Append(", ")
                        End If
                        sql.Append(fld)
                        sqlValues.Append("?")
                        argList.Add(dr.Item(fld))
                        appendComma = True
                    Next

                    sql.Append(sqlValues.ToString)
                    sql.Append(" ) ")

                    sql.AppendLine(";")
                    updates.Add(New KeyValuePair(Of String, List(Of Object))(sql.ToString, argList))
                Next
            Next

            ' One command is reused for every statement, and its parameters are cleared each time.
            ' Any provider other than ODBC or OLE DB throws on the first argument. The names
            ' "@arg0", "@arg1" and so on are only labels, since the "?" markers bind by position.
            Using cmd As Data.IDbCommand = _saveConnection.CreateCommand
                cmd.Transaction = _saveTransaction
                For Each kvp As KeyValuePair(Of String, List(Of Object)) In updates
                    cmd.CommandText = kvp.Key
                    Dim args As List(Of Object) = kvp.Value
                    If args IsNot Nothing Then
                        cmd.Parameters.Clear()
                        For i = 0 To args.Count - 1
                            If TypeOf cmd Is System.Data.Odbc.OdbcCommand Then
                                DirectCast(cmd, System.Data.Odbc.OdbcCommand).Parameters.AddWithValue("@arg" & i, args(i))
                            ElseIf TypeOf cmd Is System.Data.OleDb.OleDbCommand Then
                                DirectCast(cmd, System.Data.OleDb.OleDbCommand).Parameters.AddWithValue("@arg" & i, args(i))
                            Else
                                Throw New InvalidOperationException("Unsupported connection type. Only ODBC and OLEDB are currently supported.")
                            End If
                        Next
                    End If

                    ' The scalar result is discarded. If a statement throws, the exception leaves
                    ' the transaction pending and the tracking intact, so the caller can still
                    ' call Rollback.
                    cmd.ExecuteScalar()
                Next
            End Using

            ' Commit disposes the connection. With autoCommit False the transaction stays open for
            ' later Save calls or an explicit Commit or Rollback.
            If autoCommit Then
                Me.Commit()
            End If

            ' With resetUpdateStatus False the tracking is kept, so a later Save builds the same
            ' statements again.
            If resetUpdateStatus Then
                ResetModifiedState()
            End If
        End Sub

        ''' <summary>
        ''' Does nothing when no save is pending. Otherwise it commits and releases the connection.
        ''' </summary>
        Public Sub Commit()
            If Me._saveTransaction Is Nothing Then
                Exit Sub
            End If
            Me._saveTransaction.Commit()
            ResetSaveConnection()
        End Sub

        Public Sub Rollback()
            If Me._saveTransaction Is Nothing Then
                Exit Sub
            End If
            Me._saveTransaction.Rollback()
            ResetSaveConnection()
        End Sub

        ''' <summary>
        ''' The transaction is disposed before its connection. Retrieve and definition changes also
        ''' call this, so an uncommitted save is dropped there without Commit.
        ''' </summary>
        Private Sub ResetSaveConnection()
            If Me._saveTransaction IsNot Nothing Then
                Me._saveTransaction.Dispose()
                Me._saveTransaction = Nothing
            End If
            If Me._saveConnection IsNot Nothing Then
                Me._saveConnection.Dispose()
                Me._saveConnection = Nothing
            End If
        End Sub
#End Region

#Region "Set and Get Methods"
        ''' <summary>
        ''' Sets the value of an item in the DataStore
        ''' </summary>
        ''' <param name="row">Row number</param>
        ''' <param name="columnName">Column name</param>
        ''' <param name="value">Value</param>
        ''' <returns>1 if successful or 0 if an error occured.</returns>
        Public Function SetItem(row As Integer, columnName As String, value As String) As Integer
            'Checks
            If row < 1 OrElse row > Me.GetActiveDataTable.Rows.Count Then
                ' Rows are checked against the active table but columns against DataTable. The
                ' filtered copy has the same columns, so the checks agree.
                Return 0 'Invalid row
            ElseIf Not Me.DataTable.Columns.Contains(columnName) Then
                Return 0 'Invalid column
            End If

            'Extract values
            Dim dr As DataRow = Me.GetActiveDataTable.Rows(row - 1)
            ' Read through GetItem, so a null cell reads as "".
            Dim currentValue As String = GetItem(row, columnName)

            'Don't update row if we are setting to the existing value
            If value = currentValue AndAlso ((value Is Nothing AndAlso Me.IsItemNull(row, columnName)) OrElse (value IsNot Nothing AndAlso Not Me.IsItemNull(row, columnName))) Then
                ' Nothing and "" compare equal with =, so the null checks decide. Nothing on a
                ' null cell, or an equal string on a non-null cell, is a no-op returning 0. A ""
                ' written to a null cell goes ahead and is stored.
                Return 0
            End If

            ' The first edit of a row creates its RowState.
            If Not Me.UpdatedRows.ContainsKey(dr) Then
                Me.UpdatedRows.Add(dr, New RowState(dr))
            End If

            ' The original is stored as the string GetItem returned, so an original null is
            ' recorded as "".
            Me.UpdatedRows.Item(dr).SetPreviousValue(columnName, currentValue)

            ' The string is converted to the column's type by the DataRow, and a value that cannot
            ' be converted throws.
            dr.Item(columnName) = value

            Return 1
        End Function

        Public Overridable Function GetItem(row As Integer, columnName As String) As String
            Return Me.GetItem(row, columnName, False)
        End Function

        Public Overridable Function GetItem(row As Integer, columnName As String, originalValue As Boolean) As String
            ' An invalid row or column returns "" instead of throwing.
            If Not Me.ValidateRowAndColumnName(row, columnName, False) Then
                Return "" 'Return empty string. This is to ensure that changes to the error handling of the ValidateRowAndColumnName do not change handling here.
            End If

            Dim dr As DataRow = Me.GetActiveDataTable.Rows(row - 1)
            ' A null current cell returns "" unless a recorded original value is requested.
            If dr.IsNull(columnName) AndAlso Not (originalValue AndAlso Me.UpdatedRows.ContainsKey(dr) AndAlso Me.UpdatedRows.Item(dr).OriginalValues.ContainsKey(columnName)) Then Return ""

            Dim result As Object
            ' Columns that were never edited fall back to the current cell through
            ' GetOriginalValue.
            If originalValue AndAlso Me.UpdatedRows.ContainsKey(dr) Then 'get original value
                result = Me.UpdatedRows.Item(dr).GetOriginalValue(columnName)
            Else
                result = Me.GetActiveDataTable.Rows(row - 1).Item(columnName)
            End If

            Return CStr(result)
        End Function

        ''' <summary>
        ''' These typed getters throw on an invalid row or column. A null cell makes the conversion
        ''' throw as well.
        ''' </summary>
        Public Overridable Function GetItemDateTime(row As Integer, columnName As String) As DateTime
            Me.ValidateRowAndColumnName(row, columnName, True)
            Return CDate(Me.GetActiveDataTable.Rows(row - 1).Item(columnName))
        End Function

        ''' <summary>
        ''' Only a string conversion is done here; no display format is applied.
        ''' </summary>
        Public Overridable Function GetItemFormatted(row As Integer, columnName As String) As String
            Me.ValidateRowAndColumnName(row, columnName, True)
            Return CStr(Me.GetActiveDataTable.Rows(row - 1).Item(columnName))
        End Function

        Public Overridable Function GetItemNumber(row As Integer, columnName As String) As Double
            Me.ValidateRowAndColumnName(row, columnName, True)
            Return CDbl(Me.GetActiveDataTable.Rows(row - 1).Item(columnName))
        End Function

        Public Overridable Function GetItemDecimal(row As Integer, columnName As String) As Decimal
            Me.ValidateRowAndColumnName(row, columnName, True)
            Return CDec(Me.GetActiveDataTable.Rows(row - 1).Item(columnName))
        End Function

        Public Overridable Function IsItemNull(row As Integer, columnName As String) As Boolean
            Me.ValidateRowAndColumnName(row, columnName, True)
            Return Me.GetActiveDataTable.Rows(row - 1).IsNull(columnName)
        End Function

        Public Overridable Function RowCount() As Integer
            Return Me.GetActiveDataTable.Rows.Count
        End Function

        ''' <summary>
        ''' The single point that decides whether reads, edits, inserts, deletes and finds work on
        ''' the filtered copy or on DataTable.
        ''' </summary>
        Private Function GetActiveDataTable() As DataTable
            If Me.FilteredRowsDataTable IsNot Nothing Then
                Return Me.FilteredRowsDataTable
            Else
                Return Me.DataTable
            End If
        End Function

#End Region

#Region "Retrieve and Filter"

        Public Function Retrieve(ParamArray args() As Object) As Integer

            ' Unsaved edits, any filter and any uncommitted save are all discarded before the new
            ' rows are read.
            ResetModifiedState()
            ResetFilteredRowsDataTable()
            ResetSaveConnection()

            ' Only DataStore-initialised objects reorder their arguments. XML and SQL definitions
            ' pass the caller's arguments straight through.
            If Me._PbConversionRequired Then
                args = ConvertPbArgsToDotNet(args)
            End If

            Using rdr As IDataReader =
                Me._appObject.GetConnectionFactory.GetConnectionManager(Me._ConnectionName).ExecuteReader(Me.RetrieveSql, args)

                ' Reset drops columns and constraints, so the schema, including any primary key
                ' FindRowByPk would use, comes from the reader each time.
                Me.DataTable.Reset()
                Me.DataTable.Load(rdr)
            End Using

            ' Columns are made nullable so that InsertRow and SetItem can leave cells empty
            ' without constraint errors.
            For Each dc In Me.DataTable.Columns
                dc.AllowDBNull = True
            Next

            ResetFilteredRowsDataTable()

            ' The count covers the whole retrieved table, since no filter is active at this point.
            Return Me.DataTable.Rows.Count
        End Function

        ''' <summary>
        ''' The filter should be supplied as a WHSERE clause
        ''' </summary>
        ''' <param name="filter"></param>
        Public Sub SetFilter(filter As String)
            ' An existing filter is folded back first, so each filter applies to the full
            ' DataTable rather than to the previous result.
            ResetFilteredRowsDataTable()
            Me.FilteredRowsDataTable = Me.DataTable.Copy()
            Me._filteredRowSources = New Dictionary(Of DataRow, DataRow)
            ' The Select result is used only as a membership test against rows of the copy.
            Dim filteredRows As DataRow() = Me.FilteredRowsDataTable.Select(filter)

            Dim rowsToRemove As New List(Of DataRow)

            'Begin at the bottom
            For i = Me.FilteredRowsDataTable.Rows.Count - 1 To 0 Step -1
                Dim dr As DataRow = Me.FilteredRowsDataTable.Rows(i)
                If Not filteredRows.Contains(dr) Then
                    Me.FilteredRowsDataTable.Rows.Remove(dr)
                Else
                    ' Records where each kept row came from and moves its edit and insert tracking
                    ' onto the copy.
                    Me._filteredRowSources.Add(dr, Me.DataTable.Rows(i))
                    Me.MoveTracking(Me.DataTable.Rows(i), dr)
                End If
            Next

        End Sub

        Public Sub ClearFilter()
            ResetFilteredRowsDataTable()
        End Sub

        ''' <summary>The row of DataTable that each row of the filtered copy was copied from.</summary>
        <NonSerialized()>
        Private _filteredRowSources As Dictionary(Of DataRow, DataRow)

        ''' <summary>
        ''' Rows with a source copy back only the cells that differ. Rows without a source were
        ''' inserted through the filter and are appended to DataTable. The tracking follows each row
        ''' back.
        ''' </summary>
        Private Sub ResetFilteredRowsDataTable()
            If Me.FilteredRowsDataTable IsNot Nothing Then
                ' Edits, inserts and deletes made through the filter, and their tracking, go back
                ' to DataTable; rows inserted through the filter follow the others.
                For Each dr As DataRow In Me.FilteredRowsDataTable.Rows
                    Dim source As DataRow = Nothing
                    If Me._filteredRowSources.TryGetValue(dr, source) Then
                        For i = 0 To Me.DataTable.Columns.Count - 1
                            ' Columns are compared by index, which works because the copy has
                            ' DataTable's schema.
                            If Not Object.Equals(source(i), dr(i)) Then source(i) = dr(i)
                        Next
                        Me._filteredRowSources.Remove(dr)
                    Else
                        source = Me.DataTable.Rows.Add(dr.ItemArray)
                    End If
                    Me.MoveTracking(dr, source)
                Next
                ' Sources still in the map after the loop belong to rows deleted through the
                ' filter, so they are removed from DataTable as well.
                For Each source As DataRow In Me._filteredRowSources.Values
                    Me.DataTable.Rows.Remove(source)
                Next
                Me.FilteredRowsDataTable.Dispose()
                Me.FilteredRowsDataTable = Nothing
            End If
        End Sub

#End Region

#Region "Help Methods"

        ''' <summary>
        ''' Matches the supplied params array to the order of the PB Args and returns a new object array
        ''' </summary>
        ''' <param name="args"></param>
        Private Function ConvertPbArgsToDotNet(args() As Object) As Object()
            ' For each placeholder in select order, takes the caller argument at the declared
            ' position of that name. For example, declared (a, b), select ":b ... :a ... :b" and
            ' arguments [1, 2] give [2, 1, 2], one value per "?".
            Dim result As New List(Of Object)

            For Each arg As String In Me._ArgOrder
                'Iterate through args and append them to the result list
                For i = 0 To Me._PBArgTypes.Count - 1
                    ' ArgOrder names are lower-cased, so the declared name is lower-cased before
                    ' comparing.
                    If Strings.LCase(Me._PBArgTypes(i).Key) = arg Then
                        'Add the arg and exit out of the loop
                        result.Add(args(i))
                        Exit For
                    End If
                Next
            Next
            Return result.ToArray
        End Function

        ''' <summary>
        ''' Finds every ":name" of a declared argument in a lower-cased copy of the select and sorts
        ''' the matches by position. For example, "where x = :b and y = :a" gives ArgOrder [b, a].
        ''' </summary>
        Private Sub UpdateSqlSelectAndGetArgOrder()

            'Find all the occurances of each argument and add the index of those we find to a single list.
            Dim argLocations As New List(Of KeyValuePair(Of Integer, String))
            Dim sql As String = Strings.LCase(Me.RetrieveSql)

            For Each arg As KeyValuePair(Of String, String) In Me._PBArgTypes
                Dim argName As String = Strings.LCase(arg.Key)
                Dim fullArgName As String = ":" & argName
                ' The lookahead keeps ":id" from matching inside ":idx", so names that share a
                ' prefix are told apart.
                For Each m As Match In Regex.Matches(sql, Regex.Escape(fullArgName) & "(?!\w)")
                    argLocations.Add(New KeyValuePair(Of Integer, String)(m.Index, argName))
                Next
            Next

            'Sort the list by the index. This will set the order of the arguments
            Dim resultArgList As New List(Of String)
            For Each argLoc As KeyValuePair(Of Integer, String) In argLocations.OrderBy(Function(x) x.Key)
                resultArgList.Add(Strings.LCase(argLoc.Value))
            Next
            Me._ArgOrder = resultArgList

            'Replace the existing named arguments with a '?'
            For Each argName As String In resultArgList
                ' IgnoreCase is needed because positions were found on the lower-cased copy while
                ' the replacement works on the original text. Each pass replaces every occurrence
                ' of a name, so repeat passes for the same name find nothing.
                Me.RetrieveSql = Regex.Replace(Me.RetrieveSql, Regex.Escape(":" & argName) & "(?!\w)", "?", RegexOptions.IgnoreCase)
            Next
        End Sub

        ''' <summary>
        ''' Returns all the argumnets from the named select detail from within the retrieve element of the data definition.
        ''' </summary>
        ''' <param name="xmlDoc"></param>
        Private Function GetRetrievalArgumentsTypes(xmlDoc As Xml.XmlDocument) As List(Of KeyValuePair(Of String, String))
            ' Reads name and type attributes in document order. An argument element missing either
            ' attribute throws.
            Dim argNodes As Xml.XmlNodeList =
                xmlDoc.SelectNodes("/report/retrieve/arguments/argument")

            Dim result As New List(Of KeyValuePair(Of String, String))

            For Each arg As Xml.XmlElement In argNodes
                Dim argName As String = arg.Attributes.GetNamedItem("name").InnerText
                Dim argType As String = arg.Attributes.GetNamedItem("type").InnerText

                result.Add(New KeyValuePair(Of String, String)(argName, argType))
            Next

            Return result
        End Function

        Private Function GetRetrievalArgumentsTypes(ds As DataStore) As List(Of KeyValuePair(Of String, String))
            ' Describe returns one line per argument, with name and type split by a tab. A first
            ' entry of "?" is taken to mean no arguments.
            Dim argList As String = ds.Describe("DataWindow.Table.Arguments")
            Dim result As New List(Of KeyValuePair(Of String, String))

            Dim args As String() = Split(argList, vbLf)

            If args.Count > 0 AndAlso args(0) <> "?" Then
                For i = 0 To args.Length - 1
                    Dim argNameType As String() = Split(args(i), vbTab)
                    result.Add(New KeyValuePair(Of String, String)(argNameType(0), argNameType(1)))
                Next
            End If
            Return result
        End Function

#End Region

#Region " IDisposable Support "
        ' To detect redundant calls
        Private disposedValue As Boolean
        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Releases any pending save connection, folds back a filter and disposes DataTable.
            ' Later calls that touch DataTable meet Nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    ResetSaveConnection()
                    ResetFilteredRowsDataTable()
                    If Me._DataTable IsNot Nothing Then
                        Me._DataTable.Dispose()
                        Me._DataTable = Nothing
                    End If
                End If
            End If
            Me.disposedValue = true
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(true)
        End Sub
#End Region

    End Class

End Namespace
