Imports Sybase.DataWindow

''' <summary>
''' Product hooks for client integrations. The exist, create and update hooks throw until
''' overridden. UpsertProduct combines them with the per-company system options.
''' </summary>
Public Class ProductFactory : Inherits AbstractFactory
    Private _catalogueCodeReport As DataWindow.DataStore

    ''' <summary>
    ''' Created and retrieved once on first access, then reused. Each filter set later stays on
    ''' it until the next one replaces it.
    ''' </summary>
    Private Property CatalogueCodeReport As DataWindow.DataStore
        Get
            If _catalogueCodeReport Is Nothing Then
                _catalogueCodeReport = New DataWindow.DataStore("d_list_prodcatalogue")
                _catalogueCodeReport.Retrieve()
            End If
            Return _catalogueCodeReport
        End Get
        Set
            _catalogueCodeReport = Value
        End Set
    End Property

    Public Sub New(integrationExtension As BaseIntegrationExtension)
        MyBase.New(integrationExtension.AppObject)
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing ' This class contains only functions.
    End Function

    ''' <summary>
    ''' Determines whether the product exists in the ELNORIO Evolve integration database.
    ''' </summary>
    ''' <param name="opco">The operating company code.</param>
    ''' <param name="prodref">The product reference.</param>
    ''' <returns>
    ''' If the product exists, it returns <c>true</c>, otherwise <c>false</c>.
    ''' </returns>
    Public Overridable Function DoesProductExist(opco As String, prodref As String) As Boolean
        Throw New NotImplementedException("The function 'DoesProductExist' has not been implemented.")
    End Function

    ''' <summary>
    ''' Updates the specified product in ELNORIO Evolve.
    ''' </summary>
    ''' <param name="opco">The operating company code.</param>
    ''' <param name="prodref">The product reference.</param>
    ''' <returns>
    ''' If the function is successful, it will return <c>1</c>, otherwise <c>0</c>.
    ''' </returns>
    Public Overridable Function UpdateProduct(opco As String, prodref As String) As Integer
        Throw New NotImplementedException("The function 'UpdateProduct' has not been implemented.")
    End Function

    ''' <summary>
    ''' Creates the specified product in ELNORIO Evolve.
    ''' </summary>
    ''' <param name="opco">The operating company code.</param>
    ''' <param name="prodref">The product reference.</param>
    ''' <returns>
    ''' If the function is successful, it will return <c>1</c>, otherwise <c>0</c>.
    ''' </returns>
    Public Overridable Function CreateProduct(opco As String, prodref As String) As Integer
        Throw New NotImplementedException("The function 'CreateProduct' has not been implemented.")
    End Function

    ''' <summary>
    ''' Updates or inserts the specified product as appropriate.
    ''' </summary>
    ''' <param name="opco">The operating company code.</param>
    ''' <param name="prodref">The product reference.</param>
    ''' <returns>
    ''' The result is returned only if the request to ELNORIO Evolve to update/create the item
    ''' succeeds, and hence this function will either return <c>1</c> if the item is upserted,
    ''' or <c>0</c> if not.
    ''' </returns>
    Public Overridable Function UpsertProduct(opco As String, prodref As String) As Integer
        ' The stored product record is found by company and product id. Its catalogue code
        ' drives the update decision below.
        Dim queryArgs = New Dictionary(Of String, Object)
        queryArgs.Add("OperatingCompanyCode", opco)
        queryArgs.Add("ProductItemId", prodref)
        Dim ao_product = AppObject.ODataHelper.GetRequest(Of Models.ProductItem)("ProductItems", queryArgs).Value.FirstOrDefault()

        ' An empty reference returns 0 without calling any hook.
        If String.IsNullOrEmpty(prodref) Then
            Return 0

        ElseIf Me.DoesProductExist(opco, prodref) Then
            ' With creation disabled, an existing product returns 0. A missing one raises an
            ' exception further down instead.
            If AppObject.GetPsSystem().GetSystemOption("enable product creation", opco) = "1" Then
                ' Updated only when the CRM has the product, the updateable set includes "system"
                ' and the product's own catalogue is not "system". Otherwise it returns 1 without
                ' calling UpdateProduct.
                If ao_product IsNot Nothing AndAlso (Me.GetListOfUpdateableCatalogueCodes(ao_product.CatalogueCode).Contains("system") And (LCase(ao_product.CatalogueCode) <> "system")) Then
                    Return Me.UpdateProduct(opco, prodref)
                Else
                    Return 1
                End If
            Else
                Return 0
            End If

        Else
            If AppObject.GetPsSystem().GetSystemOption("enable product creation", opco) = "1" Then
                Return Me.CreateProduct(opco, prodref)
            Else
                Throw New InvalidOperationException(String.Format("The product {0} is not in the Accounts/ERP system and product creation is not enabled.", prodref))
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the lower-cased codes of every catalogue whose sequence is at or above that of
    ''' the given code, the given code included. With sequences A=1, B=2 and C=3, asking for B
    ''' gives {b, c}. An unknown code gives an empty set.
    ''' </summary>
    Protected Function GetListOfUpdateableCatalogueCodes(as_catalogueCode As String) As HashSet(Of String)
        Dim ls_sequence As String
        Dim li_first, li_row As Integer
        Dim la_updateableCatalogues As New HashSet(Of String)

        ' DataWindow filter literal: tildes are doubled and quotes become ~' so the code
        ' cannot end the literal early. Both sides are lower-cased, so the match ignores case.
        Me.CatalogueCodeReport.SetFilter("lower(cataloguecode) = '" & Replace(Replace(LCase(as_catalogueCode), "~", "~~"), "'", "~'") & "'")
        Me.CatalogueCodeReport.Filter()
        If Me.CatalogueCodeReport.RowCount > 0 Then
            ls_sequence = _catalogueCodeReport.GetItem(1, "sequence")
            If IsNumeric(ls_sequence) Then
                li_first = ls_sequence
                ' This filter replaces the one before, widening the rows from a single code to
                ' the whole range of sequences.
                Me.CatalogueCodeReport.SetFilter("sequence >= " & li_first)
                Me.CatalogueCodeReport.Filter()
                For li_row = 1 To Me.CatalogueCodeReport.RowCount
                    la_updateableCatalogues.Add(Me.CatalogueCodeReport.GetItem(li_row, "cataloguecode").ToLower)
                Next
            Else
                Throw New InvalidOperationException("The specified catalolgue has an invalid sequence number")
            End If
        End If

        Return la_updateableCatalogues

    End Function

    ''' <summary>
    ''' The report is disposed only if it was created. Clearing the field means the property
    ''' builds a fresh one if accessed again.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        If disposing Then
            If _catalogueCodeReport IsNot Nothing Then
                _catalogueCodeReport.Dispose()
                _catalogueCodeReport = Nothing
            End If
        End If
    End Sub

End Class
