' Copies CRM products into Exchequer stock records, either creating a new item modelled on a
' template product or updating an existing one. Each entry point that takes only a company and
' product code reads the CRM product into a dictionary of field values. It then passes that
' dictionary to an overridable overload, which connects to Exchequer for the company, refreshes
' its system setup and writes the stock record. Creation needs the template to exist in both the
' CRM and Exchequer, and afterwards may patch the product's catalogue code through OData. Prices
' are scaled by a decimal count, and memo text is cut into 35-character description lines.
Imports WeldaVan.Core.ApplicationObject
Imports WeldaVan.Integration.Factory
Imports WeldaVan.Integration.SyncAction
Imports WeldaVan.Configuration
Imports WeldaVan.XmlApi
Imports Enterprise04
Imports WeldaVan.Core
Imports WeldaVan.ConsoleUI
Imports WeldaVan.Core.Parameters
Imports WeldaVan.Import
Imports WeldaVan.Integration



Public Class ProductFactory
    Inherits WeldaVan.Integration.ProductFactory
    ''' <summary>
    ''' Names the log section for every message here; the per-field dictionary dumps are written
    ''' only when this section is enabled.
    ''' </summary>
    Const LOG_SECTION As String = "productfactory"

    Public Sub New(ByVal integrationExtension As IntegrationExtension)
        MyBase.New(integrationExtension)
    End Sub

    ''' <summary>
    ''' Reads the CRM product and picks a template: first its own proditem_templateprodref, then the
    ''' company's gpc_default_template_product option if that does not load, throwing if neither
    ''' loads. The eleven collected fields, including the catalogue code that only creation uses, go
    ''' to the three-argument overload. Returns 1 once it returns; failures surface as exceptions.
    ''' </summary>
    Public Overrides Function CreateProduct(ByVal opco As String, ByVal prodref As String) As Integer
        GetLogger.WriteLine("Create Product for opco: " & opco & " and prodref: " & prodref, LOG_SECTION)

        Using crmProduct As New ProductItem
            Dim retrieve As Long = crmProduct.Load(opco, prodref)
            ' Any Load result below 1 is treated as failure, here and in every other load in this
            ' class.
            If retrieve < 1 Then
                Throw New ApplicationException("Unable to load the quote line record. Operating Company:" & opco & ", Product Code:" & prodref)
            End If

            Using crmProductTemplate As New ProductItem
                Dim templateProduct As String
                templateProduct = crmProduct.GetItem(1, "proditem_templateprodref")

                Dim updateFields As New Dictionary(Of String, Object)

                retrieve = crmProductTemplate.Load(opco, templateProduct)
                GetLogger.WriteLine("Loading template: opco=" & opco & ", prodref=" & templateProduct & ", Retrieve=" & retrieve, LOG_SECTION)
                If retrieve < 1 Then
                    'Load default template product reference
                    templateProduct = Trim(AppObject.GetPsSystem.GetSystemOption("gpc_default_template_product", opco))
                    retrieve = crmProductTemplate.Load(opco, templateProduct)
                    If retrieve < 1 Then
                        Throw New ApplicationException("Template product reference has not been configured for Operating Company " & opco & ", Product Code:" & prodref)
                    End If
                End If

                updateFields.Add("proditem_prodref", crmProduct.GetItem(1, "proditem_prodref"))
                updateFields.Add("proditem_proddesc", crmProduct.GetItem(1, "proditem_proddesc"))
                updateFields.Add("proditem_prodsell", crmProduct.GetItem(1, "proditem_prodsell"))
                updateFields.Add("proditem_prodcost", crmProduct.GetItem(1, "proditem_prodcost"))
                updateFields.Add("proditem_selldecimals", crmProduct.GetItem(1, "proditem_selldecimals"))
                updateFields.Add("proditem_costdecimals", crmProduct.GetItem(1, "proditem_costdecimals"))
                updateFields.Add("proditem_memo", crmProduct.GetItem(1, "proditem_memo"))
                updateFields.Add("proditem_altref1", crmProduct.GetItem(1, "proditem_altref1"))
                updateFields.Add("proditem_defaultwarehouse", crmProduct.GetItem(1, "proditem_defaultwarehouse"))
                updateFields.Add("proditem_vatcode", crmProduct.GetItem(1, "proditem_vatcode"))
                updateFields.Add("proditem_cataloguecode", crmProduct.GetItem(1, "proditem_cataloguecode"))

                If WeldaVan.Configuration.FileLogger.SystemEnabledLogSections.Contains(LOG_SECTION) Then
                    GetLogger.WriteLine("Items in product dictionary:", LOG_SECTION)
                    For Each d As KeyValuePair(Of String, Object) In updateFields
                        GetLogger.WriteLine("Key: " & d.Key & ", Value: " & d.Value.ToString, LOG_SECTION)
                    Next
                End If

                ' The overload returns silently for a blank product code, so this method still
                ' returns 1 then.
                CreateProduct(opco, templateProduct, updateFields)
            End Using
        End Using
        Return 1
    End Function

    ''' <summary>
    ''' Builds a new stock record. Code, description, prices, memo, alternate code and VAT come from
    ''' the dictionary, and the parent code comes from the CRM template's category. Most other
    ''' settings are copied from the Exchequer template record. The dictionary needs the keys filled
    ''' by the two-argument CreateProduct, or its indexer throws KeyNotFoundException.
    ''' </summary>
    Public Overridable Overloads Sub CreateProduct(ByVal opco As String, ByVal templateProdref As String, ByVal updateFields As Dictionary(Of String, Object))
        If Trim(updateFields("proditem_prodref")) = "" Then Exit Sub
        Dim ExchequerToolkit As New ExchequerToolkit(AppObject)
        Using (ExchequerToolkit)
            Dim et As Long = ExchequerToolkit.ConnectExchequerTransaction(opco)
            ' Connection succeeds on 1, whereas the toolkit's GetEqual and Save below succeed on
            ' 0.
            If et <> 1 Then Throw New ApplicationException("Failed To connect To Exchequer, result " & et)
            Dim toolkit As Enterprise04.IToolkit3 = ExchequerToolkit.Toolkit
            toolkit.SystemSetup.Refresh()

            Using crmProductTemplate As New ProductItem(AppObject)
                Dim retrieve As Long = crmProductTemplate.Load(opco, templateProdref)
                ' The CRM template is reloaded because its proditem_prodcateg becomes the new
                ' item's parent code.
                If retrieve < 1 Then Throw New InvalidOperationException("Unable to load template product from CRM: " & retrieve & ", Prodref: " & templateProdref & ", opco: " & opco)
                Dim template As Enterprise04.IStock2 = toolkit.Stock
                Dim templateBtn As Enterprise04.IStock2 = toolkit.Stock

                ' GetEqual returns 0 when the template exists and 4 in the branch reported as not
                ' found; anything else is treated as a lookup error.
                template.Index = 0
                Dim et2 As Long = template.GetEqual(template.BuildCodeIndex(templateProdref))

                If et2 = 0 Then
                    Dim stk As Enterprise04.IStock2 = toolkit.Stock.Add
                    stk.stCode = updateFields("proditem_prodref")
                    stk.stDesc(1) = updateFields("proditem_proddesc")
                    ' Prices are divided by ten to the power of their decimal count: cost 1250
                    ' with 2 decimals becomes 1250 / 10^2 = 12.5. The cost is also the reorder
                    ' price; the sell price, scaled by its own decimals, goes to sales band A.
                    stk.stCostPrice = (CDbl(updateFields("proditem_prodcost")) / (1 * (10 ^ CLng(updateFields("proditem_costdecimals")))))
                    stk.stReorder.stReorderPrice = (CDbl(updateFields("proditem_prodcost")) / (1 * (10 ^ CLng(updateFields("proditem_costdecimals")))))
                    stk.stSalesBands("A").stPrice = (CDbl(updateFields("proditem_prodsell")) / (1 * (10 ^ CLng(updateFields("proditem_selldecimals")))))
                    Dim memoLines() As String = SplitString(updateFields("proditem_memo"), 35)
                    Dim toIndex As Integer
                    ' More than five slots (upper minus lower bound above 4) are capped at the
                    ' first five; shorter arrays are written in full.
                    If UBound(memoLines) - LBound(memoLines) > 4 Then
                        toIndex = LBound(memoLines) + 4
                    Else
                        toIndex = UBound(memoLines)
                    End If
                    ' At most five memo slices are written, into stDesc(2) to stDesc(6),
                    ' because stDesc(1) holds the product description. The loop runs up to
                    ' toIndex. For example, a 35-character memo splits into slots 0 and
                    ' 1, which go to stDesc(2) and stDesc(3).
                    For i As Integer = LBound(memoLines) To toIndex
                        stk.stDesc(i + 2) = memoLines(i)
                    Next
                    stk.stAltCode = updateFields("proditem_altref1")
                    stk.stAnalysisCode = template.stAnalysisCode
                    stk.stBalSheetGL = template.stBalSheetGL
                    stk.stBarCode = template.stBarCode
                    stk.stBelowMinLevel = template.stBelowMinLevel
                    stk.stBinLocation = template.stBinLocation
                    stk.stCOSGL = template.stCOSGL
                    stk.stCostCentre = template.stCostCentre
                    stk.stCostPriceCur = template.stCostPriceCur
                    stk.stDefaultLineType = template.stDefaultLineType
                    stk.stDepartment = template.stDepartment
                    stk.stImageFile = template.stImageFile
                    stk.stInclusiveVATCode = template.stInclusiveVATCode
                    stk.stLocation = template.stLocation
                    ' The template's location wins; only if it is blank is the CRM default
                    ' warehouse used, and "*NOTSET*" leaves it empty.
                    If String.IsNullOrWhiteSpace(stk.stLocation) Then
                        Dim newWarehouseCode As String = updateFields("proditem_defaultwarehouse").ToString
                        stk.stLocation = If(newWarehouseCode = "*NOTSET*", Nothing, newWarehouseCode)
                    End If
                    stk.stManufacturerWarrantyLength = template.stManufacturerWarrantyLength
                    stk.stManufacturerWarrantyUnits = template.stManufacturerWarrantyUnits
                    stk.stOperator = template.stOperator
                    stk.stPandLGL = template.stPandLGL
                    stk.stParentCode = crmProductTemplate.GetItem(1, "proditem_prodcateg")
                    stk.stPricingMethod = template.stPricingMethod
                    stk.stPurchUnits = template.stPurchUnits
                    stk.stPurchaseReturnGL = template.stPurchaseReturnGL
                    stk.stQtyMax = template.stQtyMax
                    stk.stQtyMin = template.stQtyMin
                    stk.stRestockCharge = template.stRestockCharge
                    stk.stRestockFlag = template.stRestockFlag
                    stk.stSalesGL = template.stSalesGL
                    stk.stSalesReturnGL = template.stSalesReturnGL
                    stk.stSalesUnits = template.stSalesUnits
                    stk.stSalesWarrantyLength = template.stSalesWarrantyLength
                    stk.stSalesWarrantyUnits = template.stSalesWarrantyUnits
                    stk.stShowKitOnPurchase = template.stShowKitOnPurchase
                    stk.stShowKitOnSales = template.stShowKitOnSales
                    stk.stShowQtyAsPacks = template.stShowQtyAsPacks
                    stk.stSupplier = template.stSupplier
                    stk.stSuppTemp = template.stSuppTemp
                    stk.stType = template.stType
                    stk.stUnitOfPurch = template.stUnitOfPurch
                    stk.stUnitOfSale = template.stUnitOfSale
                    stk.stUnitOfStock = template.stUnitOfStock
                    stk.stUseForEbus = template.stUseForEbus
                    stk.stUseKitPrice = template.stUseKitPrice
                    stk.stUserField1 = template.stUserField1
                    stk.stUserField2 = template.stUserField2
                    stk.stUserField3 = template.stUserField3
                    stk.stUserField4 = template.stUserField4
                    stk.stUsesBins = template.stUsesBins
                    stk.stValuationMethod = template.stValuationMethod
                    Dim newvatcode As String = updateFields("proditem_vatcode").ToString
                    ' A blank or whitespace CRM VAT code falls back to the template's VAT code.
                    stk.stVATCode = If(Not String.IsNullOrWhiteSpace(newvatcode), newvatcode, template.stVATCode)
                    stk.stWebPrevCatalog = template.stWebPrevCatalog
                    stk.stWIPGL = template.stWIPGL
                    stk.stWOPAssemblyDays = template.stWOPAssemblyDays
                    stk.stWOPAssemblyHours = template.stWOPAssemblyHours
                    stk.stWOPAssemblyMins = template.stWOPAssemblyMins
                    stk.stWOPAutoCalcTime = template.stWOPAutoCalcTime
                    stk.stWOPIssuedWIPGL = template.stWOPIssuedWIPGL
                    stk.stWOPMinEconBuild = template.stWOPMinEconBuild
                    stk.stWOPRoLeadTime = template.stWOPRoLeadTime

                    Dim saveVal As Long = stk.Save
                    ' A failed save throws before the OData patch, so the CRM product is then left
                    ' unchanged.
                    If saveVal <> 0 Then Throw New ApplicationException("Error creating the product in Exchequer: " & saveVal)

                    'Add new product to updateable product items (if the current user is the default sales rep)
                    Dim productItemKey As New Dictionary(Of String, Object)

                    productItemKey.Add("OperatingCompanyCode", opco)
                    productItemKey.Add("ProductItemId", updateFields("proditem_prodref"))

                    ' The match ignores case through UCase, and FirstOrDefault gives Nothing when
                    ' nothing matches. So the product item, keyed by company and product code, is
                    ' patched to catalogue code SYSTEM only when SYSTEM is absent from this set.
                    Dim updateableCatalogueCodes As HashSet(Of String) = GetListOfUpdateableCatalogueCodes(updateFields("proditem_cataloguecode"))
                    If updateableCatalogueCodes.FirstOrDefault(Function(x) UCase(x) = "SYSTEM") Is Nothing Then
                        Dim productItem = New WeldaVan.Integration.Models.ProductItem
                        productItem.CatalogueCode = "SYSTEM"
                        AppObject.ODataHelper.PatchRequest(Of WeldaVan.Integration.Models.ProductItem)("ProductItems", productItemKey, productItem)
                    End If

                    stk = Nothing
                ElseIf et2 = 4 Then
                    Throw New ApplicationException("Product '" & templateProdref & "' not found in Exchequer.")
                Else
                    Throw New ApplicationException("Error finding Product '" & templateProdref & "'.")
                End If
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Cuts a string into length-sized pieces. The array's last index is Len / length assigned to
    ''' an Integer, which rounds rather than truncates. For length 35, 50 characters give 1.43 → 1,
    ''' so slots 0 and 1 hold 35 and 15 characters. 60 characters give 1.71 → 2, and slot 2 starts
    ''' past the end, so the guard leaves it Nothing. An empty string yields one empty slot.
    ''' </summary>
    Private Function SplitString(ByVal str As String,
        ByVal length As Integer) As String()

        Dim parts As Integer = Len(str) / length
        Dim total(parts) As String
        For i As Integer = 0 To parts
            If Len(str) >= (i * length) Then
                total(i) = Mid(str, i * length + 1, length)
            End If
        Next i

        Return total
    End Function

    ''' <summary>
    ''' Reads the ten fields the update uses, with no catalogue code or template, and disposes the
    ''' CRM record in Finally even when loading throws. A failed load throws before the overload
    ''' runs. Returns 0 after the overload, where CreateProduct returns 1.
    ''' </summary>
    Public Overrides Function UpdateProduct(ByVal opco As String, ByVal prodref As String) As Integer
        GetLogger.WriteLine("Update Product for: opco=" & opco & ", prodref=" & prodref, LOG_SECTION)

        Dim retrieve As Long = 0
        Dim updateFields As New Dictionary(Of String, Object)
        Dim crmProduct As New ProductItem

        Try
            retrieve = crmProduct.Load(opco, prodref)

            GetLogger.WriteLine("Loading product: opco=" & opco & ", prodref=" & prodref & ", Retrieve=" & retrieve, LOG_SECTION)

            If retrieve < 1 Then Throw New ApplicationException("Unable to load product in CRM. Opco:" & opco & ", prodref:" & prodref)

            updateFields.Add("proditem_prodref", crmProduct.GetItem(1, "proditem_prodref"))
            updateFields.Add("proditem_proddesc", crmProduct.GetItem(1, "proditem_proddesc"))
            updateFields.Add("proditem_prodsell", crmProduct.GetItem(1, "proditem_prodsell"))
            updateFields.Add("proditem_prodcost", crmProduct.GetItem(1, "proditem_prodcost"))
            updateFields.Add("proditem_selldecimals", crmProduct.GetItem(1, "proditem_selldecimals"))
            updateFields.Add("proditem_costdecimals", crmProduct.GetItem(1, "proditem_costdecimals"))
            updateFields.Add("proditem_memo", crmProduct.GetItem(1, "proditem_memo"))
            updateFields.Add("proditem_altref1", crmProduct.GetItem(1, "proditem_altref1"))
            updateFields.Add("proditem_defaultwarehouse", crmProduct.GetItem(1, "proditem_defaultwarehouse"))
            updateFields.Add("proditem_vatcode", crmProduct.GetItem(1, "proditem_vatcode"))
        Finally
            crmProduct?.Dispose()
        End Try

        If WeldaVan.Configuration.FileLogger.SystemEnabledLogSections.Contains(LOG_SECTION) Then
            GetLogger.WriteLine("Items in product dictionary:", LOG_SECTION)
            For Each d As KeyValuePair(Of String, Object) In updateFields
                GetLogger.WriteLine("Key: " & d.Key & ", Value: " & d.Value.ToString, LOG_SECTION)
            Next
        End If
        UpdateProduct(opco, prodref, updateFields)
        Return 0
    End Function

    ''' <summary>
    ''' Rewrites the existing stock record found by the trimmed product code. Description, cost and
    ''' reorder price, band A price, memo lines, alternate code, location and VAT change;
    ''' template-derived settings and the parent code stay. The CRM load only confirms the product
    ''' exists: values come from the dictionary, whose proditem_prodref is not read.
    ''' </summary>
    Public Overridable Overloads Sub UpdateProduct(ByVal opco As String, ByVal prodref As String, ByVal updateFields As Dictionary(Of String, Object))
        Dim ExchequerToolkit As New ExchequerToolkit(AppObject)
        Using (ExchequerToolkit)
            Dim et As Long = ExchequerToolkit.ConnectExchequerTransaction(opco)
            If et <> 1 Then Throw New ApplicationException("Failed To connect To Exchequer, result " & et)
            Dim toolkit As Enterprise04.IToolkit3 = ExchequerToolkit.Toolkit
            toolkit.SystemSetup.Refresh()

            Using crmProduct As New ProductItem
                ' The code is trimmed here and in the stock search, whereas DoesProductExist
                ' searches with it untrimmed.
                Dim retrieve As Long = crmProduct.Load(opco, Trim(prodref))
                If retrieve < 1 Then Throw New InvalidOperationException("Unable to load product from CRM.")

                Dim stock As Enterprise04.IStock = toolkit.Stock
                Dim temp As Enterprise04.IStock = toolkit.Stock

                stock.Index = 0
                Dim et2 As Long = stock.GetEqual(stock.BuildCodeIndex(Trim(prodref)))

                If et2 = 0 Then
                    Dim stk As Enterprise04.IStock = toolkit.Stock.Update
                    stk.stDesc(1) = updateFields("proditem_proddesc")
                    stk.stCostPrice = (CDbl(updateFields("proditem_prodcost")) / (1 * (10 ^ CLng(updateFields("proditem_costdecimals")))))
                    stk.stReorder.stReorderPrice = (CDbl(updateFields("proditem_prodcost")) / (1 * (10 ^ CLng(updateFields("proditem_costdecimals")))))
                    stk.stSalesBands("A").stPrice = (CDbl(updateFields("proditem_prodsell")) / (1 * (10 ^ CLng(updateFields("proditem_selldecimals")))))
                    Dim memoLines() As String = SplitString(updateFields("proditem_memo"), 35)
                    Dim NoOfMemoLines As Integer = Len(updateFields("proditem_memo"))
                    Dim toIndex As Integer
                    If UBound(memoLines) - LBound(memoLines) > 4 Then
                        toIndex = LBound(memoLines) + 4
                    Else
                        toIndex = UBound(memoLines)
                    End If
                    ' Unlike creation, all five memo lines are written, with blanks past the
                    ' memo's end, so lines from a longer earlier memo are cleared. The If operator
                    ' reads memoLines(i) only when i is within toIndex, so short arrays are never
                    ' over-indexed. A 40-character memo fills stDesc(2) and stDesc(3) and blanks
                    ' stDesc(4) to stDesc(6).
                    For i As Integer = LBound(memoLines) To LBound(memoLines) + 4
                        stk.stDesc(i + 2) = If(i <= toIndex, memoLines(i), "")
                    Next
                    stk.stAltCode = updateFields("proditem_altref1")
                    ' Location and VAT code are overwritten with the CRM values, with no
                    ' template fallback, unlike creation. A "*NOTSET*" location is left empty.
                    stk.stLocation = If("*NOTSET*".Equals(updateFields("proditem_defaultwarehouse")), Nothing, updateFields("proditem_defaultwarehouse"))
                    stk.stVATCode = updateFields("proditem_vatcode")
                    Dim saveVal As Long = stk.Save
                    If saveVal <> 0 Then Throw New ApplicationException("Error updating the product in Exchequer! - " & saveVal)
                    stk = Nothing
                ElseIf et2 = 4 Then
                    Throw New ApplicationException("Product '" & prodref & "' not found in Exchequer.")
                Else
                    Throw New ApplicationException("Error finding Product '" & prodref & "'.")
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A blank or whitespace code returns True without connecting, matching CreateProduct's silent
    ''' skip of blank codes. Only a GetEqual result of 0 counts as existing. Every other result,
    ''' including lookup errors, returns False, while a failed connection throws.
    ''' </summary>
    Public Overrides Function DoesProductExist(ByVal opco As String, ByVal prodref As String) As Boolean
        If Trim(prodref) = "" Then Return True

        Dim ExchequerToolkit As New ExchequerToolkit(AppObject)
        Using (ExchequerToolkit)
            Dim et As Long = ExchequerToolkit.ConnectExchequerTransaction(opco)
            If et <> 1 Then Throw New ApplicationException("Failed To connect To Exchequer, result " & et)
            Dim myToolkit As Enterprise04.Toolkit = ExchequerToolkit.Toolkit
            myToolkit.SystemSetup.Refresh()

            Dim myStock As Enterprise04.IStock = myToolkit.Stock
            myStock.Index = 0
            Dim et2 = myStock.GetEqual(myStock.BuildCodeIndex(prodref))

            If et2 = 0 Then Return True
            Return False
        End Using
    End Function

End Class
