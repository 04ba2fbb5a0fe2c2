' Creates and updates Sage stock records for products fetched by operating company and product id
' from the ProductItems OData service. Each public method opens a Sage connection when it needs
' one, unless a connection was passed to the constructor. CleanupConnection, called in every
' Finally, releases only a connection the class opened itself. CreateProduct makes sure the
' template product exists and copies accounting fields from it, then adds the product, writes its
' own fields and marks it with the SYSTEM catalogue code. UpdateProduct pushes changed fields onto
' an existing record, and DoesProductExist asks Sage directly.
Imports System.Linq
Imports WeldaVan.Integration.Models
Imports WeldaVan.Integration


Namespace Factory
Public Class ProductFactory
    Inherits Integration.ProductFactory

    ''' <summary>
    ''' True only when the caller supplied the connection; it then stays open across calls and is
    ''' never released here.
    ''' </summary>
    Private sharedConnection As Boolean = False
    ''' <summary>
    ''' Holds the late-bound Sage connection; the methods call GetProduct, GetProductField,
    ''' PutProductField and AddProduct on it.
    ''' </summary>
    Private _connection 'Can't define type
    Public Sub New(integrationExtension As IntegrationExtension, Optional connection As Object = Nothing
                       )
        MyBase.New(integrationExtension)
        ' With no connection given, the field stays Nothing, and each method opens its own
        ' connection and drops it when done.
        If connection IsNot Nothing Then
            _connection = connection
            sharedConnection = True
        End If
    End Sub

    Public Overrides Function CreateProduct(opco As String, prodref As String) As Integer
        Dim parm As New Dictionary(Of String, Object)
        parm.Add("OperatingCompanyCode", opco)
        parm.Add("ProductItemId", prodref)
        Dim product As ProductItem = AppObject.ODataHelper _
                                              .GetRequest(Of ProductItem)("ProductItems", parm) _
                                              .Value _
                                              .FirstOrDefault()
        ' Fails before any Sage connection is opened, so a missing OData record costs no
        ' connection.
        If product Is Nothing Then
            Throw New Exception("The product " & prodref & " could not be found for operating company " & opco & ".")
        End If
        Try
            If _connection Is Nothing Then
                _connection = InitConnection.InitialiseSageConnection(opco, 1, AppObject)
            End If
            Dim ls_tax_code As String = ""
            Dim ls_stk_lvl As String = ""
            Dim ls_disc_mat As String = ""
            Dim ls_dept_number As String = ""
            Dim ls_nominal_code As String = ""
            Dim ls_purc_nominal_code As String = ""
            Dim ls_datasource_bal As String = ""
            Dim ls_datasource_act As String = ""
            Dim ls_datasource_cat As String = ""
            Dim ls_sales_rate_one As String = ""
            Dim ls_sales_rate_two As String = ""
            Try
                ' If a template is named but not found in Sage, UpsertProduct is run on the
                ' template id so that its fields can be copied below.
                If Not String.IsNullOrWhiteSpace(product.TemplateProductItemId) AndAlso Not _connection.GetProduct(product.TemplateProductItemId) Then
                    UpsertProduct(opco, product.TemplateProductItemId)
                End If
                ' The template is looked up again, so a failed upsert ends in the error below; a
                ' blank template id also lands there. The six values are read before AddProduct
                ' because the field calls carry no product id and act on whichever product was
                ' last selected.
                If Not String.IsNullOrWhiteSpace(product.TemplateProductItemId) AndAlso _connection.GetProduct(product.TemplateProductItemId) Then
                    ls_tax_code = _connection.GetProductField("TAX_CODE")
                    ls_stk_lvl = _connection.GetProductField("IGNORE_STK_LVL_FLAG")
                    ls_disc_mat = _connection.GetProductField("DISC_MAT")
                    ls_dept_number = _connection.GetProductField("DEPT_NUMBER")
                    ls_nominal_code = _connection.GetProductField("NOMINAL_CODE")
                    ls_purc_nominal_code = _connection.GetProductField("PURCHASE_NOMINAL_CODE")
                Else
                    Throw New Exception("The product " & product.ProductItemId & " could not be created in Sage, please make sure it has a valid template product set.")
                End If
            Catch ex As Exception
                Throw New Exception("The product " & product.ProductItemId & " could not be created in Sage. " & ex.Message)
            End Try
            ' A False from AddProduct stops creation with an error; on success the new product is
            ' the one the field calls below act on.
            If _connection.AddProduct(product.ProductItemId, product.Description) Then
                ' Each field is written only when Sage's value differs from the OData one.
                If _connection.GetProductField("STOCK_CAT") <> product.CategoryId Then
                    _connection.PutProductField("STOCK_CAT", product.CategoryId)
                End If
                If _connection.GetProductField("LOCATION") <> product.DefaultWarehouse Then
                    _connection.PutProductField("LOCATION", product.DefaultWarehouse)
                End If
                If _connection.GetProductField("SALES_PRICE") <> product.DecimalSellingPrice Then
                    _connection.PutProductField("SALES_PRICE", product.DecimalSellingPrice)
                End If
                If _connection.GetProductField("LAST_PURCHASE_PRICE") <> product.DecimalCostPrice Then
                    _connection.PutProductField("LAST_PURCHASE_PRICE", product.DecimalCostPrice)
                End If
                ' Template values are copied only when non-blank, so a blank template field leaves
                ' the new product's own value in place.
                If Not String.IsNullOrWhiteSpace(ls_tax_code) Then
                    _connection.PutProductField("TAX_CODE", ls_tax_code)
                End If
                If Not String.IsNullOrWhiteSpace(ls_stk_lvl) Then
                    _connection.PutProductField("IGNORE_STK_LVL_FLAG", ls_stk_lvl)
                End If
                If Not String.IsNullOrWhiteSpace(ls_disc_mat) Then
                    _connection.PutProductField("DISC_MAT", ls_disc_mat)
                End If
                If Not String.IsNullOrWhiteSpace(ls_dept_number) Then
                    _connection.PutProductField("DEPT_NUMBER", ls_dept_number)
                End If
                If Not String.IsNullOrWhiteSpace(ls_nominal_code) Then
                    _connection.PutProductField("NOMINAL_CODE", ls_nominal_code)
                End If
                If Not String.IsNullOrWhiteSpace(ls_purc_nominal_code) Then
                    _connection.PutProductField("PURCHASE_NOMINAL_CODE", ls_purc_nominal_code)
                End If

            Else
                Throw New Exception("The product " & product.ProductItemId & " could not be processed.")
            End If
            ' A case-insensitive match counts, e.g. "system"; with no match, a patch carrying
            ' CatalogueCode SYSTEM is sent under the same operating company and product id key.
            Dim lsListOfCatalogueCodes As HashSet(Of String) = GetListOfUpdateableCatalogueCodes(product.CatalogueCode)
            Dim hasSystemCatalogueCode As String = lsListOfCatalogueCodes.FirstOrDefault(Function(x) UCase(x) = "SYSTEM")
            If hasSystemCatalogueCode Is Nothing Then
                Dim productPatch As New ProductItem()
                productPatch.CatalogueCode = "SYSTEM"
                AppObject.ODataHelper.PatchRequest(Of ProductItem)("ProductItems", parm, productPatch)
            End If
        Finally
            ' Runs on success and on every throw after the OData lookup.
            CleanupConnection()
        End Try
    End Function

    Public Overrides Function DoesProductExist(opco As String, prodref As String) As Boolean
        Try
            ' These three references are reported as existing without asking Sage or opening a
            ' connection.
            If prodref.Equals("S1") Or prodref.Equals("S2") Or prodref.Equals("S3") Then
                Return True
            End If
            If _connection Is Nothing Then
                _connection = InitConnection.InitialiseSageConnection(opco, 1, AppObject)
            End If
            ' Returns whatever GetProduct gives for the reference, converted to Boolean.
            Return _connection.GetProduct(prodref)
        Finally
            CleanupConnection()
        End Try
    End Function

    Public Overrides Function UpdateProduct(opco As String, prodref As String) As Integer
        Dim parm As New Dictionary(Of String, Object)
        parm.Add("OperatingCompanyCode", opco)
        parm.Add("ProductItemId", prodref)
        Dim product As ProductItem = AppObject.ODataHelper _
                                              .GetRequest(Of ProductItem)("ProductItems", parm) _
                                              .Value _
                                              .FirstOrDefault()
        Try
            If _connection Is Nothing Then
                ' This method names the Nominal module for the connection, where CreateProduct and
                ' DoesProductExist pass 1.
                _connection = InitConnection.InitialiseSageConnection(opco, Database.ConnectionModule.Nominal, AppObject)
            End If
            ' GetProduct selects the record for prodref, so the field reads and writes below apply
            ' to it.
            Dim productFound As Object = _connection.GetProduct(prodref)
            ' Uses the same compare-then-write pattern as CreateProduct, adds DESCRIPTION and
            ' BARCODE, and copies no template fields.
            If _connection.GetProductField("DESCRIPTION") <> product.Description Then
                _connection.PutProductField("DESCRIPTION", product.Description)
            End If
            If _connection.GetProductField("STOCK_CAT") <> product.CategoryId Then
                _connection.PutProductField("STOCK_CAT", product.CategoryId)
            End If
            If _connection.GetProductField("LOCATION") <> product.DefaultWarehouse Then
                _connection.PutProductField("LOCATION", product.DefaultWarehouse)
            End If
            If _connection.GetProductField("SALES_PRICE") <> product.DecimalSellingPrice Then
                _connection.PutProductField("SALES_PRICE", product.DecimalSellingPrice)
            End If
            If _connection.GetProductField("LAST_PURCHASE_PRICE") <> product.DecimalCostPrice Then
                _connection.PutProductField("LAST_PURCHASE_PRICE", product.DecimalCostPrice)
            End If
            If _connection.GetProductField("BARCODE") <> product.Barcode Then
                _connection.PutProductField("BARCODE", product.Barcode)
            End If
        Finally
            CleanupConnection()
        End Try
    End Function

    ''' <summary>
    ''' Leaves a constructor-supplied connection alone. For a COM object, FinalReleaseComObject
    ''' drops the wrapper's references at once instead of waiting for garbage collection, and
    ''' clearing the field makes the next call open a new connection.
    ''' </summary>
    Private Sub CleanupConnection()
        If _connection IsNot Nothing AndAlso Not sharedConnection Then
            If Runtime.InteropServices.Marshal.IsComObject(_connection) Then Runtime.InteropServices.Marshal.FinalReleaseComObject(_connection)
            _connection = Nothing
        End If
    End Sub
End Class
End Namespace
