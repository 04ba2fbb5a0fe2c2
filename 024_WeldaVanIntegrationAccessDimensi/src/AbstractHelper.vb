' Turns one item into a call to the stored procedure named by ProcedureName. Process opens a
' connection manager for the operating company and lets the subclass Map the item into Fields and
' NamedFields. It then calls SetUpsert and sends the batch through a one-off connection. Errors
' raised by the procedure come back as rows and are appended to ErrorList rather than thrown. That
' list is created only once, in the constructor, so it keeps entries from earlier Process calls on
' the same instance.
Imports System.Data.Odbc
Imports WeldaVan.Configuration
Imports WeldaVan.Database

Public MustInherit Class AbstractHelper(Of T)
    Private Property OperatingCompany As String
    Private Property ErrorList As List(Of String)
    ''' <summary>
    ''' Keys are kept in the order AddField received them, but ProcessInAccess binds Fields by
    ''' enumerating the dictionary, not this list.
    ''' </summary>
    Protected ReadOnly Property FieldOrder
    Protected ReadOnly Property Fields As Dictionary(Of String, Object)
    Protected ReadOnly Property NamedFields As Dictionary(Of String, Object)
    Protected Property App As App

    Public Sub New(app As App, opco As String)
        Me.App = app
        Me.OperatingCompany = opco
        ErrorList = New List(Of String)
        _FieldOrder = New List(Of String)
        _Fields = New Dictionary(Of String, Object)
        _NamedFields = New Dictionary(Of String, Object)
        ' This runs from the base constructor, before a subclass's own field initializers, so an
        ' override here still sees those fields unset.
        GenerateBlank()
    End Sub

    Public Function Process(item As T, creating As Boolean) As List(Of String)
        Using connection As ConnectionManager = App.GetConnectionFactory.GetConnectionManager(OperatingCompany, ConnectionModule.Muncher)
            Map(item, connection)
            SetUpsert(creating)
            ProcessInAccess(GetOperatingCompany(item), connection)
        End Using
        Return ErrorList
    End Function

    'Generates a blank slate ready to map data into.
    Protected MustOverride Sub GenerateBlank()
    Protected Sub AddField(key As String, value As Object)
        ' Dictionary.Add throws on a duplicate key, so each field can be added only once per
        ' instance.
        Fields.Add(key, value)
        FieldOrder.Add(key)
    End Sub

    Protected Sub AddNamedField(key As String, value As Object)
        NamedFields.Add(key, value)
    End Sub

    'Takes the data and maps it into a blank entity.
    Protected MustOverride Sub Map(item As T, connection As ConnectionManager)

    'Executes the upsert, using the defined mapped fields.
    Protected MustOverride Function SetUpsert(creating As Boolean) As Boolean

    Protected MustOverride Function GetOperatingCompany(item As T) As String

    Protected Function UserId(connection As ConnectionManager) As String
        ' Takes the value after "UID=" in the connection string, e.g. "DSN=a;UID=bob" gives "bob";
        ' First throws if there is no UID entry.
        Dim split = connection.GetConnectionString.Split(";")
        Return split.Where(Function(x) x.StartsWith("UID=", StringComparison.OrdinalIgnoreCase)).First().Split("=")(1)
    End Function

    Private Sub ProcessInAccess(opco As String, connection As ConnectionManager)
        Dim ll_ret_val As Object = Nothing

        Try
            Using oneOffConnection As IDbConnection = connection.GetOneOffConnection()
                Using command As IDbCommand = oneOffConnection.CreateCommand()
                    Dim list = New List(Of String)

                    For Each pair As KeyValuePair(Of String, Object) In Fields
                        list.Add("?")
                        ' ODBC binds parameters by position, so values are added in the same order
                        ' as their ? marks; Nothing is sent as database NULL.
                        command.Parameters.Add(New OdbcParameter("", If(pair.Value, DBNull.Value)))
                    Next

                    For Each pair As KeyValuePair(Of String, Object) In NamedFields
                        ' Named arguments are written after the positional ones, as "@name = ?",
                        ' because T-SQL EXEC requires positional arguments to come first.
                        list.Add(pair.Key & " = ?")
                        command.Parameters.Add(New OdbcParameter("", If(pair.Value, DBNull.Value)))
                    Next

                    Dim llRet = New OdbcParameter("@LS_Return_Status", OdbcType.Int)
                    llRet.Direction = ParameterDirection.Output
                    command.Parameters.Add(llRet)

                    ' A successful call returns no result set; a caught error returns one row with
                    ' its number and message, which the loop below collects.
                    Dim sql = $"
BEGIN TRY
    DECLARE @LS_Return_Status tinyint;
    EXEC @LS_Return_Status = {ProcedureName} {String.Join(", ", list)}; 
    SET ? = @LS_Return_Status;
END TRY 
BEGIN CATCH 
    SELECT ERROR_NUMBER() as ""error_number"", ERROR_MESSAGE() as ""error_message"" 
END CATCH"
                    command.CommandText = sql

                    Using reader As IDataReader = command.ExecuteReader()
                        While reader.Read
                            Dim errorNumber As Integer = reader.GetInt32(reader.GetOrdinal("error_number"))
                            Dim errorMessage As String = reader.GetString(reader.GetOrdinal("error_message"))
                            Dim errorString As String = $"Error number: {errorNumber}{Environment.NewLine}Error message: {errorMessage}"
                            ErrorList.Add(errorString)
                            App.GetLogger.WriteLine(errorString, FileLogger.GetLogSectionClass)
                        End While
                    End Using


                    ' This is read only after the reader is disposed, since ODBC fills output
                    ' parameters once the results have been consumed.
                    ll_ret_val = llRet.Value
                End Using
            End Using
        Catch ex As Exception
            App.GetLogger.WriteLine(ex.ToString, FileLogger.GetLogSectionClass)
            ' The exception is logged and rethrown; the Finally block still logs the return status
            ' if it was captured before the failure.
            Throw
        Finally
            If ll_ret_val IsNot Nothing Then App.GetLogger.WriteLine(ll_ret_val.ToString, FileLogger.GetLogSectionClass)
        End Try
    End Sub

    Protected MustOverride ReadOnly Property ProcedureName As String
End Class
