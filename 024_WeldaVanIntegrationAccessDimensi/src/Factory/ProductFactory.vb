' Fetches a product item from the OData service and passes it through three processing helpers,
' reporting progress and problems through OnMessage, OnError and the file logger. CreateProduct
' and UpdateProduct differ only in the creating flag they hand to Upsert, which runs the product
' item helper, then the sales analysis helper, then the purchase analysis helper, stopping at the
' first one that reports errors. On creation it also patches the item's catalogue code to SYSTEM
' when SYSTEM is not already among its updateable catalogue codes. DoesProductExist bypasses OData
' and queries the stock and price tables directly.
Imports WeldaVan.Integration.Models

Imports System.Collections.Generic

Namespace Factory
    Public Class ProductFactory
        Inherits WeldaVan.Integration.ProductFactory

        Public Sub New(ByVal integrationExtension As IntegrationExtension)
            MyBase.New(integrationExtension)
        End Sub

		''' <summary>
		''' Returns 1 on success and 0 when the item is missing or a helper reports errors; if
		''' anything throws, the catch logs it and the function falls through to the Integer default
		''' of 0.
		''' </summary>
		Public Overrides Function CreateProduct(opco As String, prodref As String) As Integer
			Try
				OnMessage(Me, String.Format("Creating Product: {0}", prodref))
                AppObject.GetLogger().WriteLine(String.Format("Creating Product: {0}", prodref), WeldaVan.Configuration.FileLogger.GetLogSectionClass())
                Return Upsert(opco, prodref, creating:=True)
			Catch ex As Exception
				OnError(Me, ex)
                AppObject.GetLogger().WriteLine(ex.ToString(), WeldaVan.Configuration.FileLogger.GetLogSectionClass())
			End Try
		End Function

		Public Overrides Function UpdateProduct(opco As String, prodref As String) As Integer
			Try
                AppObject.GetLogger().WriteLine(String.Format("Updating Product: {0}", prodref), WeldaVan.Configuration.FileLogger.GetLogSectionClass())
                OnMessage(Me, String.Format("Updating Product: {0}", prodref))
                Return Upsert(opco, prodref, creating:=False)
			Catch ex As Exception
				OnError(Me, ex)
                AppObject.GetLogger().WriteLine(ex.ToString(), WeldaVan.Configuration.FileLogger.GetLogSectionClass())
			End Try
		End Function

		''' <summary>
		''' A product counts as existing when its code is in either the stock table or the price
		''' records, because the UNION yields a value if either side matches; an exception is logged
		''' and the function falls through to False.
		''' </summary>
		Public Overrides Function DoesProductExist(opco As String, prodref As String) As Boolean
			Try
				Using cm = AppObject.GetConnectionFactory().GetConnectionManager(opco, Database.ConnectionModule.SalesLedger)
					Dim result = cm.ExecuteScalar("SELECT STKCODE FROM STK_STOCK WHERE STKCODE = ? UNION SELECT PRCODE FROM PRC_PRICE_RECS WHERE PRCODE = ?", prodref, prodref)
					If result Is Nothing Then
						Return False
					Else
						Return True
					End If
				End Using
			Catch ex As Exception
				OnError(Me, ex)
                AppObject.GetLogger().WriteLine(ex.ToString(), WeldaVan.Configuration.FileLogger.GetLogSectionClass())
			End Try
        End Function

#Region " Helper Functions "

        ''' <summary>
        ''' The shared body of create and update: GetItem returns Nothing both when no item matches
        ''' and when the fetch fails, so either case ends here with 0 before any helper runs.
        ''' </summary>
        Private Function Upsert(opco As String, prodref As String, creating As Boolean) As Integer
            Dim prodItem = GetItem(opco, prodref)

            If prodItem Is Nothing Then Return 0

            ' These keys are only used for the SYSTEM catalogue patch below.
            Dim keys As New Dictionary(Of String, Object) From {
                 {"OperatingCompanyCode", opco},
                 {"ProductItemId", prodref}
            }

            ' Each later helper runs only if the earlier ones reported no errors, so a failure in
            ' the purchase step still leaves the item already processed by the first two helpers.
            If Not ExecuteHelper(New Common.Helper.ProductItemHelper(AppObject, opco), prodItem, creating) Then Return 0

            If Not ExecuteHelper(New Common.Helper.ProductItemAnalysisHelper(AppObject, opco, AnalysisType.Sales), prodItem, creating) Then Return 0

            If Not ExecuteHelper(New Common.Helper.ProductItemAnalysisHelper(AppObject, opco, AnalysisType.Purchase), prodItem, creating) Then Return 0
            If creating Then

                Dim catalogueCodes = GetListOfUpdateableCatalogueCodes(prodItem.CatalogueCode)
                ' UCase makes the match case-insensitive, so "system" or "System" already in the
                ' list suppresses the patch.
                If Not (
                    catalogueCodes.FirstOrDefault(Function(x) UCase(x) = "SYSTEM") IsNot Nothing) Then

                    ' Only CatalogueCode is set on this item, so it is the only value the patch is
                    ' meant to carry.
                    Dim wwItem = New ProductItem()
                    wwItem.CatalogueCode = "SYSTEM"
                    AppObject.ODataHelper.PatchRequest(Of ProductItem)("ProductItems", keys, wwItem)
                End If
            End If

            ' An exception from the patch is not caught here; it reaches the caller's catch, which
            ' returns 0.
            Return 1
        End Function

        ''' <summary>
        ''' Each error string is raised as its own Exception through OnError, and the step counts as
        ''' passed only when the returned list is empty.
        ''' </summary>
        Private Function ExecuteHelper(Of T)(helper As AbstractHelper(Of T), item As T, creating As Boolean) As Boolean
            Dim errors = helper.Process(item, creating)
            For Each err As String In errors
                OnError(Me, New Exception(err))
            Next

            Return errors.Count = 0

        End Function

        ''' <summary>
        ''' Looks up the item by operating company and product id and takes the first result;
        ''' failures are logged and turned into Nothing so that Upsert can bail out with 0.
        ''' </summary>
        Private Function GetItem(opco As String, prodref As String, Optional useCache As Boolean = True) As ProductItem
            Try

                Dim keys As New Dictionary(Of String, Object)
                keys.Add("OperatingCompanyCode", opco)
                keys.Add("ProductItemId", prodref)

                Return AppObject.ODataHelper.GetRequest(Of ProductItem)("ProductItems", keys).Value.FirstOrDefault()

            Catch ex As Exception
                OnError(Me, ex)
                AppObject.GetLogger().WriteLine(ex.ToString(), WeldaVan.Configuration.FileLogger.GetLogSectionClass())
                Return Nothing
            End Try
        End Function

#End Region

    End Class
End Namespace
