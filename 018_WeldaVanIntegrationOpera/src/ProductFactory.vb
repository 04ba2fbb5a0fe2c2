' Writes products from the host's OData product records into Opera's cname table over OleDb, and
' checks whether a cname row exists. UpdateProduct and CreateProduct both fetch the ProductItem by
' operating company and product id, then each opens its own connection from the connection name
' for that company. Creation copies every column of a template cname row, overwrites the
' product-specific fields and inserts the result. After a successful insert, the OData record may
' be patched to the SYSTEM catalogue. All SQL uses positional ? markers, so parameters bind purely
' in the order they are added.
Imports System.Text
Imports WeldaVan.Database
Imports WeldaVan.Integration.Opera.Models
Imports WeldaVan.Integration.Validation
Imports Newtonsoft.Json.Linq
Imports System.Data.OleDb
Imports WeldaVan.CoreUI

Public Class ProductFactory
    Inherits Integration.ProductFactory

    Private Const LOG_SECTION = "productfactory"

    Public Sub New(ByVal integrationExtension As IntegrationExtension)
        MyBase.New(integrationExtension)
    End Sub

    Public Shared Function GetLibraryLocation() As System.String
        ' Returns the same path as OperaIntegrationExtension.GetLibraryLocation: the common
        ' program files folder plus a fixed subfolder and file name.
        Return Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles) + "\WeldaVan Shared\Automation\Accounts Import\opera.pbd"
    End Function

    Public Overrides Function UpdateProduct(ByVal opco As System.String, ByVal prodref As System.String) As System.Int32
        GetLogger().WriteLine($"Update Product for: opco={opco}, prodref={prodref}", LOG_SECTION)
        Dim rowsUpdated As Integer
        Dim dic As New Dictionary(Of String, Object)
        dic.Add("OperatingCompanyCode", opco)
        dic.Add("ProductItemId", prodref)
        ' FirstOrDefault yields Nothing when no product matches the two keys, and the property
        ' reads below then throw.
        Dim product = Me.AppObject.ODataHelper.GetRequest(Of ProductItem)("ProductItems", dic).Value.FirstOrDefault

        Dim updateString = "UPDATE cname SET cn_desc = ?, cn_catag = ?, cn_sell = ?, cn_cost = ?, cn_exten = ?, cn_alt1 = ? WHERE cn_ref = ?;"

        ' Update and insert go through the connection named for the Customers module, while the
        ' template lookup and the existence check use the Products module.
        Using connectionManager = DirectCast(Me.AppObject.GetConnectionFactory().GetConnectionManager(Me.AppObject.GetPsSystem().GetConnectionName(opco, ConnectionModule.Customers)), OperaDBConnection)
            Using connector As New OleDbConnection(connectionManager.GetConnectionString())
                connector.Open()
                Using cmd As OleDbCommand = connector.CreateCommand
                    cmd.CommandText = updateString
                    ' OleDb ignores parameter names, so these seven values must stay in the order
                    ' of the ? markers. That order is description, category, selling price, cost,
                    ' memo and alternate reference, with the product id last for the WHERE clause.
                    cmd.Parameters.AddWithValue("", product.Description)
                    cmd.Parameters.AddWithValue("", product.CategoryId)
                    cmd.Parameters.AddWithValue("", product.SellingPrice)
                    cmd.Parameters.AddWithValue("", product.CostPrice)
                    cmd.Parameters.AddWithValue("", Me.GetLineMemo(product.ExtendedDescription))
                    cmd.Parameters.AddWithValue("", product.AlternateReference1)
                    cmd.Parameters.AddWithValue("", product.ProductItemId)
                    Dim returned = cmd.ExecuteNonQuery()
                    ' When no row has a matching cn_ref, zero rows are affected, and that is
                    ' reported as an exception rather than returned as a zero count.
                    If returned > 0 Then
                        Return returned
                    Else
                        Throw New ApplicationException($"Failed to update details for product {product.ProductItemId}. Returned {returned}")
                    End If
                End Using
            End Using
        End Using
    End Function

    Public Overrides Function CreateProduct(ByVal opco As System.String, ByVal prodref As System.String) As System.Int32
        GetLogger().WriteLine($"Create Product for opco: {opco} and prodref: {prodref}", LOG_SECTION)
        Dim rowsCreated As Integer
        Dim dic As New Dictionary(Of String, Object)
        dic.Add("OperatingCompanyCode", opco)
        dic.Add("ProductItemId", prodref)

        Dim product = Me.AppObject.ODataHelper.GetRequest(Of ProductItem)("ProductItems", dic).Value.FirstOrDefault

        ' BUILD OUR INSERT FIELDS
        Dim insertString As String
        Dim sb As New StringBuilder()

        Using connectionManager = DirectCast(Me.AppObject.GetConnectionFactory().GetConnectionManager(Me.AppObject.GetPsSystem().GetConnectionName(opco, ConnectionModule.Customers)), OperaDBConnection)
            Using connector As New OleDbConnection(connectionManager.GetConnectionString())
                ' This connection is opened before the template is read, and GetTemplateProduct
                ' opens a second, separate connection for its lookup.
                connector.Open()
                ' GET TEMPLATE
                Dim template = Me.GetTemplateProduct(opco, product.TemplateProductItemId)
                ' A product whose template id matches no cname row cannot be created at all.
                If template Is Nothing Then
                    Throw New ApplicationException($"Unable to create the product '{prodref}' because the template product '{product.TemplateProductItemId}' cannot be found.")
                End If
                Using cmd As OleDbCommand = connector.CreateCommand
                    ' Setting a value with the ! syntax goes through the dictionary indexer, which
                    ' replaces the template's value or adds the key if the template row lacked
                    ' that column. Every other template column is copied unchanged, DBNull values
                    ' included.
                    template!cn_ref = product.ProductItemId
                    template!cn_desc = product.Description
                    template!cn_catag = product.CategoryId
                    template!cn_sell = product.SellingPrice
                    template!cn_cost = product.CostPrice
                    template!cn_exten = GetLineMemo(product.ExtendedDescription)
                    template!cn_alt1 = product.AlternateReference1
                    template!cn_defwh = product.DefaultWarehouse
                    ' The pairs are listed once, so the column names and the parameter values come
                    ' out in the same order. For a template with only cn_ref and cn_desc, the text
                    ' becomes "INSERT INTO cname(cn_ref,cn_desc) VALUES (?,?);" with two
                    ' parameters bound in that order.
                    Dim kl As List(Of KeyValuePair(Of String, Object)) = template.ToList
                    sb.Append("INSERT INTO cname(")
                    For i As Integer = 0 To kl.Count - 1
                        sb.Append(kl(i).Key)
                        If i < kl.Count - 1 Then sb.Append(",")
                    Next
                    sb.Append(") VALUES (")
                    For i As Integer = 0 To kl.Count - 1
                        sb.Append("?")
                        If i < kl.Count - 1 Then sb.Append(",")
                        cmd.Parameters.AddWithValue("", kl(i).Value)
                    Next
                    sb.Append(");")
                    insertString = sb.ToString()
                    cmd.CommandText = insertString
                    rowsCreated = cmd.ExecuteNonQuery()
                    If rowsCreated > 0 Then
                        ' based on this the createtime which can take a long time when involving stored procs then we need to specify the catalogue code that they might be using in opera
                        ' if they dont specify the 'system' catalogue then we should force our one in as the system is using it in my opinion
                        Dim clientCatCodes As HashSet(Of String) = GetListOfUpdateableCatalogueCodes(product.CatalogueCode)
                        ' The match ignores case, so "system" or "System" counts as SYSTEM. The
                        ' OData record is patched only when none of the codes is SYSTEM, and the
                        ' patch uses the same key dictionary as the original lookup.
                        If clientCatCodes.FirstOrDefault(Function(x) UCase(x) = "SYSTEM") Is Nothing Then
                            Dim patchPROD As New ProductItem
                            patchPROD.CatalogueCode = "SYSTEM"
                            Me.AppObject.ODataHelper.PatchRequest(Of ProductItem)("ProductItems", dic, patchPROD)
                        End If
                        Return rowsCreated
                    Else
                        Throw New ApplicationException($"Failed To create product '{product.ProductItemId}', returned {rowsCreated}")
                    End If
                End Using
            End Using
        End Using
    End Function

    Private Function GetTemplateProduct(ByVal opco As String, ByVal productItemId As String) As Dictionary(Of String, Object)
        ' SELECT * returns every cname column, which is what lets CreateProduct copy a whole row.
        Dim selectQry As String = "SELECT * FROM cname WHERE cn_ref = ?"
        Using connectionManager = DirectCast(Me.AppObject.GetConnectionFactory().GetConnectionManager(Me.AppObject.GetPsSystem().GetConnectionName(opco, ConnectionModule.Products)), OperaDBConnection)
            Using connector As New OleDbConnection(connectionManager.GetConnectionString())
                connector.Open()
                Using cmd As OleDbCommand = connector.CreateCommand
                    cmd.CommandText = selectQry
                    cmd.Parameters.AddWithValue("", productItemId)
                    Using rdr As OleDbDataReader = cmd.ExecuteReader()
                        ' Only the first matching row is used. With no row the result is Nothing,
                        ' which CreateProduct turns into an exception.
                        Dim l = Me.Serialize(Of Sname)(rdr)
                        Return l.FirstOrDefault
                    End Using
                End Using
            End Using
        End Using
    End Function

    Private Function GetLineMemo(extendedDescription As String) As String
        ' A description that is Nothing, empty or only whitespace is stored as an empty string.
        If String.IsNullOrWhiteSpace(extendedDescription) Then
            Return ""
        End If

        ' OPERA AUTOMATICALLY SPLITS LINE MEMO'S INTO 255 CHARACTER CHUNKS
        ' HOWEVER IT SEEMS TO BE UNABLE TO TRIM THE WHITE SPACE AT THE SPLIT POINT AND HENCE WHEN USING THE PSA IT REJOINS THE CHUNKS AND AS A CONSEQUENCE GETS STUCK IN AN EDIT/SAVE LOOP
        'SO THIS IS TO TRIM THE WHITE SPACE BEFORE SAVE WHICH BREAKS IT
        Dim dlm As String = extendedDescription
        ' A CrLf inside the first 255 characters ends the chunk just after its carriage
        ' return, and the next chunk starts at the line feed. A CrLf at the very start, or
        ' none at all, forces a hard 255-character cut. For example, 600 characters without
        ' breaks become 255 + 255 + 90. Each pass keeps at most 32000 characters of the
        ' remainder.
        If Len(dlm) > 255 Then
            Dim newmemo As String = ""
            Dim memo As String = dlm

            Do While Len(memo) > 255

                Dim k As Integer = Left(memo, 255).IndexOf(ControlChars.CrLf)

                If k < 1 Then
                    newmemo = newmemo + Left(memo, 255)
                    memo = Mid(memo, 256, 32000)
                Else
                    newmemo = newmemo + Left(memo, (k + 1))
                    memo = Mid(memo, (k + 2), 32000)
                End If

            Loop

            ' The rest of the text, by now 255 characters or fewer, is appended after the chunks.
            dlm = newmemo + memo

        End If
        ' Every CrLf pair left in the text is kept as is, since the memo is bound as a
        ' parameter.
        Return dlm
    End Function

    ''' <summary>
    ''' Reads the column names once from the reader before consuming any rows, then turns each row
    ''' into a name-to-value dictionary in column order.
    ''' </summary>
    Private Function Serialize(Of T)(ByVal reader As OleDbDataReader) As List(Of Dictionary(Of String, Object))
        Dim retList As New List(Of Dictionary(Of String, Object))
        Dim cols As New HashSet(Of String)

        Dim fields As New List(Of String)
        For i As Integer = 0 To reader.FieldCount - 1
            fields.Add(reader.GetName(i))
        Next
        Do While reader.Read
            ' Go through the fields, for each fields decorate get the details
            Dim row = Me.SerializeRow(fields, reader)
            retList.Add(row)
        Loop
        Return retList
    End Function

    Private Function SerializeRow(ByVal cols As IEnumerable(Of String), ByVal reader As OleDbDataReader) As Dictionary(Of String, Object)
        Dim ret As New Dictionary(Of String, Object)
        For Each col As String In cols
            ' Values are taken as the reader returns them, so database nulls stay DBNull.Value. A
            ' column name that appeared twice would make Add throw.
            ret.Add(col, reader(col))
        Next
        Return ret
    End Function

    Public Overrides Function DoesProductExist(ByVal as_opco As String, ByVal as_prodref As String) As Boolean
        Dim selectString As String = "select cn_ref from cname WHERE cn_ref = ?;"
        Using connectionManager = DirectCast(Me.AppObject.GetConnectionFactory().GetConnectionManager(Me.AppObject.GetPsSystem().GetConnectionName(as_opco, ConnectionModule.Products)), OperaDBConnection)
            Using connector As New OleDbConnection(connectionManager.GetConnectionString())
                connector.Open()
                Using cmd As OleDbCommand = connector.CreateCommand
                    cmd.CommandText = selectString
                    cmd.Parameters.AddWithValue("", as_prodref)
                    ' ExecuteScalar returns Nothing when no row matches, which maps to False. Any
                    ' matching row gives True.
                    Dim existingId = cmd.ExecuteScalar
                    Return existingId IsNot Nothing
                End Using
            End Using
        End Using
    End Function

End Class
