' Creates, checks and updates customer accounts in the Opera sname table from sales ledger records
' fetched over OData. To create an account, it copies a model account's row. GetModelAccount
' selects that row, and Serialize turns each row into both a typed Sname and a raw column
' dictionary. CreateSalesLedger then overwrites chosen columns in that dictionary and builds a
' positional INSERT from every entry. Each operation opens its own OleDb connection from the
' company's sales ledger connection manager. After a successful insert or update, the OData record
' is patched with TempAccount and ModifiedOffline set to zero.
#Region "Imports"

Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports Newtonsoft.Json
Imports WeldaVan
Imports Sybase.DataWindow
Imports WeldaVan.Integration.Opera.Models

#End Region

Public Class SalesLedgerFactory
    Inherits Integration.SalesLedgerFactory


#Region "Constructors"

    Sub New(integrationExtension As IntegrationExtension)
        MyBase.New(integrationExtension)
    End Sub

#End Region

#Region "Functions"

    Public Overrides Function CreateSalesLedger(opco As String, sledgerId As String) As Integer

        ' These two keys filter the OData lookup to one sales ledger record and are reused to
        ' address the same record in the later patch.
        Dim lc_connections As New Dictionary(Of String, Object)
        lc_connections.Add("OperatingCompanyCode", opco)
        lc_connections.Add("SalesLedgerId", sledgerId)
        Dim sl As SalesLedger = AppObject.ODataHelper.GetRequest(Of SalesLedger)("SalesLedgers", lc_connections).Value.FirstOrDefault()
        Dim insertSql As String

        Using opConn As OperaDBConnection = AppObject.GetConnectionFactory().GetConnectionManager(AppObject.GetPsSystem().GetConnectionName(opco, ConnectionModule.SalesLedger))

            Using conn As New OleDb.OleDbConnection(opConn.GetConnectionString())

                conn.Open()

                ' Runs on its own connection; every column of the model row that is not
                ' overwritten below passes into the new account unchanged.
                Dim modelAccount = GetModelAccount(opco, sl.ModelAccountUsed)

                If modelAccount Is Nothing Then
                    Throw New ApplicationException(String.Format("Unable to create the ledger '{0}' because the model account '{1}' cannot be found.", sledgerId, sl.ModelAccountUsed))
                End If

                Using cmd As OleDb.OleDbCommand = conn.CreateCommand()
                    Dim names = New List(Of String)()
                    ' Split with no separator breaks the name on spaces; the loop below pads the
                    ' list to four entries so key1 to key4 can always be read. "Acme Trading Ltd"
                    ' gives "Acme", "Trading", "Ltd", "". With more than four words, only the
                    ' first four are used.
                    names.AddRange(Split(sl.Name))
                    For i = names.Count + 1 To 4
                        names.Add("")
                    Next

                    'coming from product propspect
                    modelAccount.Item2("sn_account") = sl.SalesLedgerId
                    modelAccount.Item2("sn_name") = sl.Name
                    modelAccount.Item2("sn_addr1") = sl.AddressLine1
                    modelAccount.Item2("sn_addr2") = sl.AddressLine2
                    modelAccount.Item2("sn_addr3") = sl.AddressLine3
                    modelAccount.Item2("sn_addr4") = sl.AddressLine4
                    modelAccount.Item2("sn_pstcode") = sl.Postcode
                    modelAccount.Item2("sn_teleno") = sl.Telephone
                    modelAccount.Item2("sn_faxno") = sl.Fax
                    modelAccount.Item2("sn_ctry") = sl.CountryCode
                    ' Clears the model flag copied from the source row, so the new account is not
                    ' itself marked as a model.
                    modelAccount.Item2("sn_model") = False 'is the model account of opera
                    modelAccount.Item2("sn_fcreate") = DateTime.Today
                    modelAccount.Item2("sn_wwwpage") = sl.Website
                    modelAccount.Item2("sn_dwar") = sl.DefaultWarehouseId
                    modelAccount.Item2("sn_vrn") = sl.VatRegistrationCode
                    modelAccount.Item2("sn_email") = sl.Email
                    modelAccount.Item2("sn_key1") = names(0)
                    modelAccount.Item2("sn_key2") = names(1)
                    modelAccount.Item2("sn_key3") = names(2)
                    modelAccount.Item2("sn_key4") = names(3)

                    Dim sbSql As New System.Text.StringBuilder
                    ' One list supplies both the column names and the parameter values, which
                    ' keeps each value in the same position as its column.
                    Dim colValPairs = modelAccount.Item2.ToList()

                    sbSql.Append("INSERT INTO sname(")
                    For x As Integer = 0 To colValPairs.Count - 1
                        sbSql.Append(colValPairs(x).Key)
                        If x < colValPairs.Count - 1 Then
                            sbSql.Append(",")
                        End If
                    Next
                    sbSql.Append(") VALUES (")
                    For x As Integer = 0 To colValPairs.Count - 1
                        sbSql.Append("?")
                        If x < colValPairs.Count - 1 Then
                            sbSql.Append(",")
                        End If
                        ' OleDb binds "?" placeholders by position, so the names are empty and the
                        ' order is all that matters. For columns a, b and c, the text becomes
                        ' "INSERT INTO sname(a,b,c) VALUES (?,?,?);" with three parameters in that
                        ' order.
                        cmd.Parameters.AddWithValue("", colValPairs(x).Value)
                    Next
                    sbSql.Append(");")
                    insertSql = sbSql.ToString()


                    cmd.CommandText = insertSql
                    Dim innerreturnValue = cmd.ExecuteNonQuery()
                    ' A zero row count is treated as failure. The OData record is patched only
                    ' after the insert succeeds, so a failed insert leaves its flags unchanged.
                    If innerreturnValue > 0 Then
                        sl.TempAccount = 0
                        sl.ModifiedOffline = 0

                        AppObject.ODataHelper.PatchRequest(Of SalesLedger)("SalesLedgers", lc_connections, sl)
                        Return innerreturnValue
                    Else
                        Throw New ApplicationException(String.Format("Failed To create sledger '{0}', returned {1}", sl.SalesLedgerId, innerreturnValue))
                    End If

                End Using
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Returns the matching row both as a typed Sname and as a column-to-value dictionary. Returns
    ''' Nothing when no row has that account.
    ''' </summary>
    Private Function GetModelAccount(opco As String, sledgerId As String) As Tuple(Of Sname, Dictionary(Of String, Object))
        Dim selectCommand As String = "SELECT * FROM sname WHERE sn_account = ?"

        Using opConn As OperaDBConnection = AppObject.GetConnectionFactory().GetConnectionManager(AppObject.GetPsSystem().GetConnectionName(opco, ConnectionModule.SalesLedger))

            Using conn As New OleDb.OleDbConnection(opConn.GetConnectionString())

                conn.Open()

                Using cmd As OleDb.OleDbCommand = conn.CreateCommand
                    cmd.CommandText = selectCommand
                    cmd.Parameters.AddWithValue("", sledgerId)

                    Using reader As OleDb.OleDbDataReader = cmd.ExecuteReader
                        Dim output = Serialize(Of Sname)(reader)
                        Return output.FirstOrDefault()
                    End Using

                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' For each row, builds a column dictionary, serializes it to JSON, writes the JSON to the
    ''' console, and deserializes it into T. This means Json.NET decides how columns map to T's
    ''' properties. The dictionary keeps every column, even those T has no property for.
    ''' </summary>
    Private Function Serialize(Of T)(reader As OleDb.OleDbDataReader) As List(Of Tuple(Of T, Dictionary(Of String, Object)))
        Dim expectedOutput = New List(Of Tuple(Of T, Dictionary(Of String, Object)))()
        Dim headers = New HashSet(Of String)()
        Dim cols = New List(Of String)()
        ' Column names are captured once before reading and reused for every row.
        For i As Integer = 0 To reader.FieldCount - 1
            cols.Add(reader.GetName(i))
        Next

        While reader.Read()
            Dim serialized = SerializeRow(cols, reader)
            Dim json = JsonConvert.SerializeObject(serialized, Formatting.Indented)
            System.Console.WriteLine(json)
            Dim obj = JsonConvert.DeserializeObject(Of T)(json)
            expectedOutput.Add(New Tuple(Of T, Dictionary(Of String, Object))(obj, serialized))
        End While
        Return expectedOutput
    End Function

    Private Function SerializeRow(cols As IEnumerable(Of String), reader As OleDb.OleDbDataReader) As Dictionary(Of String, Object)
        Dim row = New Dictionary(Of String, Object)()

        For Each col In cols
            ' A null column comes back from the reader as DBNull.Value and is stored as such.
            ' Dictionary.Add throws if two columns share a name.
            row.Add(col, reader(col))
        Next
        Return row
    End Function

    Public Overrides Function DoesSalesLedgerExist(opco As String, sledgerId As String) As Boolean
        Dim selectCommand As String = "select sn_account from sname WHERE sn_account = ?;"

        Using opConn As OperaDBConnection = AppObject.GetConnectionFactory().GetConnectionManager(AppObject.GetPsSystem().GetConnectionName(opco, ConnectionModule.SalesLedger))

            Using conn As New OleDb.OleDbConnection(opConn.GetConnectionString())

                conn.Open()

                Using cmd As OleDb.OleDbCommand = conn.CreateCommand
                    cmd.CommandText = selectCommand
                    cmd.Parameters.AddWithValue("", sledgerId)

                    Dim obj = cmd.ExecuteScalar()
                    ' ExecuteScalar returns Nothing when no row matches, so any returned value
                    ' means the account exists.
                    Return obj IsNot Nothing


                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Unlike creation, this changes only name, address lines, postcode, telephone and fax on the
    ''' existing row; every other column keeps its value.
    ''' </summary>
    Public Overrides Function UpdateSalesLedger(opco As String, sledgerId As String) As Integer

        Dim lc_connections As New Dictionary(Of String, Object)
        lc_connections.Add("OperatingCompanyCode", opco)
        lc_connections.Add("SalesLedgerId", sledgerId)
        Dim sl As SalesLedger = AppObject.ODataHelper.GetRequest(Of SalesLedger)("SalesLedgers", lc_connections).Value.FirstOrDefault()

        Dim udpateSQL As String = "UPDATE sname SET sn_name = ?, sn_addr1 = ?, sn_addr2 = ?, sn_addr3 = ?, sn_addr4 = ?, sn_pstcode = ?, sn_teleno = ?, sn_faxno = ? WHERE sn_account = ?;"
        'coming from product prospect. update of fields only after opera form.
        Using opConn As OperaDBConnection = AppObject.GetConnectionFactory().GetConnectionManager(AppObject.GetPsSystem().GetConnectionName(opco, ConnectionModule.SalesLedger))

            Using conn As New OleDb.OleDbConnection(opConn.GetConnectionString())

                conn.Open()

                Using cmd As OleDb.OleDbCommand = conn.CreateCommand
                    cmd.CommandText = udpateSQL

                    ' Parameters are bound by position, so they must follow the "?" order in the
                    ' SQL, with the account id last for the WHERE clause.
                    cmd.Parameters.AddWithValue("", sl.Name)
                    cmd.Parameters.AddWithValue("", sl.AddressLine1)
                    cmd.Parameters.AddWithValue("", sl.AddressLine2)
                    cmd.Parameters.AddWithValue("", sl.AddressLine3)
                    cmd.Parameters.AddWithValue("", sl.AddressLine4)
                    cmd.Parameters.AddWithValue("", sl.Postcode)
                    cmd.Parameters.AddWithValue("", sl.Telephone)
                    cmd.Parameters.AddWithValue("", sl.Fax)
                    cmd.Parameters.AddWithValue("", sl.SalesLedgerId)

                    Dim returnValue = cmd.ExecuteNonQuery()
                    ' Zero rows, such as when no account matches, throws instead of patching.
                    ' TempAccount and ModifiedOffline are cleared only after the row is updated.
                    If returnValue > 0 Then
                        sl.TempAccount = 0
                        sl.ModifiedOffline = 0

                        AppObject.ODataHelper.PatchRequest(Of SalesLedger)("SalesLedgers", lc_connections, sl)
                        Return returnValue
                    Else
                        Throw New ApplicationException("Failed to update address details for sledger " & sl.SalesLedgerId & ". Returned " & returnValue)
                    End If

                End Using
            End Using
        End Using

    End Function

#End Region

End Class
