Imports Enterprise04

''' <summary>
''' Converts stock values from being delivered in a way Exchequer understands to the 
''' correct values expected by Weldavan contexts.
''' </summary>
''' <remarks>Exchequer stores it's cost und quantity values as longs and then displays
''' them as the converted double according to the decimal settings in System Setup.
''' Also it stores prices in longs. The sales units value in stock is used to get from
''' the units for one selling price to the number of units that selling price gets you.</remarks>
Public Class StockConverter
	Inherits WeldaVan.BaseObject

	Private LOG_SECTION As String

	Private io_toolkit As Enterprise04.Toolkit

	Private ib_autoRefreshSystemSetup As Boolean = True

	''' <summary>
	''' Read only in the constructor taking a toolkit, where AutoRefreshSystemSetup still holds
	''' its initial True. Changing the property or System Setup later does not alter these. The
	''' constructor without a toolkit leaves all three at 0.
	''' </summary>
	Private ii_qtyDecimals As Integer
	Private ii_sellDecimals As Integer
	Private ii_costDecimals As Integer

	''' <summary>
	''' Keyed by the code as passed, which callers trim. Entries are never refreshed, while the
	''' WeldaVanToExch methods read the live Stock record, so the two directions can see
	''' different stock data after a change.
	''' </summary>
	Private io_products As New Generic.Dictionary(Of String, ExchProduct)

	Public Sub New(appObject As App)
		MyBase.New(appObject)
	End Sub

	Public ReadOnly Property SellDecimals()
		Get
			Return ii_sellDecimals
		End Get
	End Property

	Public ReadOnly Property CostDecimals()
		Get
			Return ii_costDecimals
		End Get
	End Property

	Public ReadOnly Property QtyDecimals()
		Get
			Return ii_qtyDecimals
		End Get
	End Property

	Public Property ExchequerToolkit() As Enterprise04.Toolkit
		Get
			Return io_toolkit
		End Get
		Set(Value As Enterprise04.Toolkit)
			io_toolkit = Value
		End Set
	End Property

	''' <summary>
	''' Allows the toolkit system setup object to refresh itself each time
	''' important reference data is collected e.g. currency info; decimals.
	''' </summary>
	Public Property AutoRefreshSystemSetup() As Boolean
		Get
			Return ib_autoRefreshSystemSetup
		End Get
		Set(Value As Boolean)
			ib_autoRefreshSystemSetup = Value
		End Set
	End Property


	''' <summary>
	''' Class to store product information to do conversions
	''' </summary>
	Public Class ExchProduct

		Public ProductCode As String
		Public SellUnits As Double
		Public PurchUnits As Double
		Public PricingMethod As Integer
		Public ShowQuantityAsPacks As Boolean
		Public UnitOfSale As String
		Public UnitOfPurch As String
		Public Type As Integer
		Public Description As String

		Public Sub New(ByVal prodref As String, ByVal sell As Double, ByVal purch As Double, ByVal pricing As Integer, ByVal showQtyAsPacks As Boolean, ByVal unitsale As String, ByVal unitpurch As String, ByVal stocktype As Integer, ByVal desc As String)
			ProductCode = prodref
			SellUnits = sell
			PurchUnits = purch
			PricingMethod = pricing
			ShowQuantityAsPacks = showQtyAsPacks
			UnitOfSale = unitsale
			UnitOfPurch = unitpurch
			Type = stocktype
			Description = desc

		End Sub

	End Class


	''' <summary>
	''' Constructor
	''' </summary>		
	Public Sub New(ao_exchToolKit As Enterprise04.Toolkit, as_logSection As String, appObject As App)
		MyBase.New(appObject)
		Me.ExchequerToolkit = ao_exchToolKit

		'get decimals
		If ib_autoRefreshSystemSetup Then ExchequerToolkit.SystemSetup.Refresh()

		ii_qtyDecimals = ExchequerToolkit.SystemSetup.ssQtyDecimals
		ii_costDecimals = ExchequerToolkit.SystemSetup.ssCostDecimals
		ii_sellDecimals = ExchequerToolkit.SystemSetup.ssSalesDecimals

		appObject.GetLogger.WriteLine("New Stock Converter Created", LOG_SECTION)
		appObject.GetLogger.WriteLine("Qty Decimals: " & ii_qtyDecimals, LOG_SECTION)
		appObject.GetLogger.WriteLine("Cost Decimals: " & ii_costDecimals, LOG_SECTION)
		appObject.GetLogger.WriteLine("Sell Decimals: " & ii_sellDecimals, LOG_SECTION)
	End Sub

	''' <summary>
	''' Converts the cost value from Exchequer to WeldaVan context equivlants. Results are returned in pass by ref parameters.
	''' </summary>
	''' <param name="as_prodRef">Only pass in the unique text part so don't include any product variant information etc.</param>
	''' <param name="ad_costIn">Cost</param>
	''' <param name="al_cost">Return value</param>
	''' <param name="ai_costDecimals">Decimals value to be saved in app.costDecimals</param>
	''' <param name="as_unitDesc">Name of App.unit.zci_abbreviation</param>
	''' <returns></returns>
	''' <remarks>Delphi, Prospect: e2ps_cost, itemutil.pas</remarks>
	Public Function Cost_ExchToWeldaVan(ByVal as_prodref As String, ByVal ad_costIn As Decimal, ByRef al_cost As Long, ByRef ai_costDecimals As Integer, ByRef as_unitDesc As String) As Integer
		ai_costDecimals = Me.ii_costDecimals

		Dim ldblUnitCost As Decimal
		Dim ldblConv As Decimal

		Dim aStock As ExchProduct

		aStock = GetProduct(Trim(as_prodref))

		' An unknown product gives cost 0 and leaves as_unitDesc unchanged.
		If aStock Is Nothing Then
			al_cost = 0
			Return 1
		End If

		ldblUnitCost = aStock.PurchUnits
		' Zero pack sizes count as 1, so the ratio below never divides by zero.
		If ldblUnitCost = 0 Then ldblUnitCost = 1

		as_unitDesc = aStock.UnitOfPurch

		ldblConv = aStock.SellUnits
		If ldblConv = 0 Then ldblConv = 1

		Select Case aStock.PricingMethod
			Case 0  'exchFncConsts.spCostPlus -- for int based values
				' CLng rounds halves to even before the sell units multiply. E.g. 12.345 at 2
				' decimals is 1234.5, then 1234, then × 6 sell units gives 7404.
				al_cost = CLng(ad_costIn * (10 ^ ai_costDecimals))
				al_cost = al_cost * CDec(ldblConv)

			Case 1  'exchFncConsts.spCostMarkupPercentage 
				'Cost price is marked up By n percent to arrive at selling price.
				al_cost = CLng(ad_costIn * (10 ^ ai_costDecimals))
				' Scaled by the sell to purchase units ratio and rounded back to Long; e.g.
				' 1234 with 6 sell and 12 purchase units gives 617.
				al_cost = al_cost * (ldblConv / ldblUnitCost)

			Case 2
				'Standard Prices with no mark up
				'exchFncConsts.spStandardPrices
				'int 2 formats
				al_cost = CLng(ad_costIn * (10 ^ ai_costDecimals))
				al_cost = al_cost * (ldblConv / ldblUnitCost)

		End Select

		' A pricing method other than 0 to 2 leaves al_cost as the caller passed it. Status is
		' 1 on every path, including an unknown product.
		Return 1

	End Function

	''' <summary>
	''' This reversed the financial calculations done by the function e2ps_cost - see notes in that function.
	''' </summary>
	''' <param name="as_prodRef"></param>
	''' <param name="al_cost"></param>
	''' <param name="ai_costDecimals"></param>
	''' <param name="ad_returnCost"></param>
	''' <returns></returns>
	''' <remarks>Delphi, Prospect: ps2e_cost, itemutil.pas</remarks>
	Public Function Cost_WeldaVanToExch(ByVal as_prodRef As String, ByVal al_cost As Long, ByRef ai_costDecimals As Integer, ByRef ad_returnCost As Decimal) As Integer
		'ai_costDecimals passed from the price or cost decimals specified in the envir record

		Dim mbase As Enterprise04.IStock5 = ExchequerToolkit.Stock

		' Moves the shared toolkit Stock object only when it is not already on this code; this
		' changes the current record for every other user of ExchequerToolkit.Stock.
		If Trim(mbase.stCode) <> Trim(as_prodRef) Then
			mbase.GetEqual(mbase.BuildCodeIndex(Trim(as_prodRef)))
		End If

		' Zero sales units are not replaced by 1 here, so the Decimal divisions below throw
		' DivideByZeroException.
		Dim ldblSalesUnits As Decimal = mbase.stSalesUnits
		Dim ldblPurchUnits As Decimal = mbase.stPurchUnits

		Select Case mbase.stPricingMethod
			Case 0  'exchFncConsts.spCostPlus -- for int based values
				'NB al_cost is entered into the underlying SQL table exactly as it appears on the stock screen

				ad_returnCost = (al_cost / (10 ^ ai_costDecimals)) 'this is the same as val(formatfloat etc) as it converts back to the same - 123456 becomes 1234.56 etc.
				' Method 0 divides by sales units once, whether or not shown as packs. E.g.
				' 7404 at 2 decimals is 74.04, and / 6 gives 12.34.
				ad_returnCost = ad_returnCost / ldblSalesUnits

			Case 1
				' Methods 1 and 2 undo only the pack size; the purchase units ratio applied in
				' Cost_ExchToWeldaVan is not divided back out.
				ad_returnCost = (al_cost / (10 ^ ai_costDecimals)) 'this is the same as val(formatfloat etc) as it converts back to the same - 123456 becomes 1234.56 etc.

				If mbase.stShowQtyAsPacks = True Then
					ad_returnCost = ad_returnCost / ldblSalesUnits
				End If

			Case 2
				'Standard Prices with no mark up
				'exchFncConsts.spStandardPrices

				'int 2 formats

				ad_returnCost = (al_cost / (10 ^ ai_costDecimals)) 'this is the same as val(formatfloat etc) as it converts back to the same - 123456 becomes 1234.56 etc.

				If mbase.stShowQtyAsPacks = True Then
					ad_returnCost = ad_returnCost / ldblSalesUnits
				End If

		End Select

		Return 1

	End Function


	''' <summary>
	''' Converts the line selling price to Weldavan context price.
	''' App.Line.linePrice
	''' </summary>
	''' <param name="as_stock">Stock code</param>
	''' <param name="ad_priceIn">Selling price</param>
	''' <param name="al_price">Return value</param>
	''' <param name="as_unitDesc">Unit name</param>
	''' <returns></returns>
	''' <remarks>Delphi, Prospect: e2ps_price, itemutil.pas</remarks>
	Public Function Price_ExchToWeldaVan(ByVal as_stock As String, ByVal ad_priceIn As Decimal, ByRef al_price As Long, ByRef as_unitDesc As String) As Integer
		Dim aStock As ExchProduct

		aStock = GetProduct(Trim(as_stock))

		If aStock Is Nothing Then
			'product code either not passed in or not found - missing stock cd on invline record
			al_price = 0
			Return 1

		End If

		' Unlike the cost path, zero sell units are not replaced by 1, so method 0 then gives
		' a price of 0.
		Dim ldblConv As Decimal = aStock.SellUnits
		as_unitDesc = aStock.UnitOfSale

		Select Case aStock.PricingMethod

			' Method 0 multiplies by sell units whether or not shown as packs. E.g. 2.50 at 2
			' decimals is 250, and × 6 gives 1500.
			Case 0  'exchFncConsts.spCostPlus -- for int based values
				'get unit description 
				'get it from Exchequer as the conversion must match that dimension
				al_price = CLng(ad_priceIn * (10 ^ ii_sellDecimals))

				If aStock.ShowQuantityAsPacks = True Then
					'remove it unless line qty should be in packs
					al_price = CDec(al_price) * ldblConv
				Else
					'need to force qty into packs for prospecsoft storage
					al_price = CDec(al_price) * ldblConv

				End If

			' Method 1 without packs and method 2 round halves away from zero, the other paths
			' through CLng to even: 0.125 at 2 decimals gives 13 there and 12 through CLng.
			Case 1  'exchFncConsts.spCostMarkupPercentage 
				'Cost price is marked up by n percent to arrive at selling price.

				'en masse 1 format
				If aStock.ShowQuantityAsPacks = True Then
					'The conversion goes both ways Delphi version stocks it as an int but displays as a float
					al_price = CLng(ad_priceIn * (10 ^ ii_sellDecimals))
					al_price = CDec(al_price) * ldblConv
				Else
					'Stock it as the same cost value
					al_price = CLng(Math.Round(ad_priceIn * (10 ^ ii_sellDecimals), MidpointRounding.AwayFromZero))

				End If

			Case 2
				'Standard Prices with no mark up
				'exchFncConsts.spStandardPrices
				al_price = CLng(Math.Round(ad_priceIn * (10 ^ ii_sellDecimals), MidpointRounding.AwayFromZero))
		End Select

		' Unknown products and pricing methods other than 0 to 2 leave al_price as passed; the
		' status is always 1.
		Return 1

	End Function

	''' <summary>
	''' Converts the line selling price from Weldavan to Exchequer context.
	''' </summary>
	''' <param name="as_stock">Stock code</param>
	''' <param name="al_price">Selling price</param>
	''' <param name="ld_returnValue">Return value</param>
	''' <returns></returns>
	''' <remarks>Delphi, Prospect: ps2e_price, itemutil.pas</remarks>
	Public Function Price_WeldaVanToExch(ByVal as_stock As String, ByVal al_price As Long, ByVal ai_sellDecimals As Integer, ByRef ld_returnValue As Decimal) As Integer
		'in this scenario al_sellprice = the currency amount we have to report to exch

		Dim mbase As Enterprise04.IStock5 = CType(ExchequerToolkit.Stock, Enterprise04.IStock5)

		'ensure correct product is in mbase
		If Trim(mbase.stCode) <> Trim(as_stock) Then
			mbase.GetEqual(mbase.BuildCodeIndex(Trim(as_stock)))
		End If

		' Uses the ai_sellDecimals passed in, not the System Setup value, so callers must pass
		' the decimals the price was stored with. Method 0 divides by sales units in both
		' branches: 1500 at 2 decimals is 15.00, and / 6 gives 2.50. Zero sales units throw
		' there.
		Dim ldblSalesUnits As Decimal = mbase.stSalesUnits

		Select Case mbase.stPricingMethod
			Case 0  'exchFncConsts.spCostPlus 
				'these figures come as long ints so must convert to a float
				ld_returnValue = (CDbl(al_price) / 10 ^ ai_sellDecimals)

				If mbase.stShowQtyAsPacks = True Then
					ld_returnValue = ld_returnValue / ldblSalesUnits
				Else
					ld_returnValue = ld_returnValue / ldblSalesUnits
				End If

			Case 1 'exchFncConsts.spCostMarkupPercentage
				'Cost price is marked up by n percent to arrive at selling price.

				If mbase.stShowQtyAsPacks = True Then
					'these figures come as long ints so must convert to a float
					ld_returnValue = (CDbl(al_price) / 10 ^ ai_sellDecimals)
					ld_returnValue = ld_returnValue / mbase.stSalesUnits
				Else
					ld_returnValue = (CDbl(al_price) / 10 ^ ai_sellDecimals)

				End If

			Case 2
				'Standard Prices with no mark up
				'exchFncConsts.spStandardPrices 
				ld_returnValue = (CDbl(al_price) / 10 ^ ai_sellDecimals)
		End Select

		Return 1

	End Function

	''' <summary>
	''' Converts the line quantity value from Exchequer context to Weldavan contexts.
	''' </summary>
	''' <param name="as_stockCode">Stock code</param>
	''' <param name="ad_qtyIn">Quantity</param>
	''' <param name="al_qty">Return value</param>
	''' <param name="as_qtyType">The quantity type to save to app.line.lineQty_Type</param>
	''' <param name="ai_decimal">App.line.lineQty_Decimals</param>
	''' <param name="ai_factor">App.line.lineQty_SalesUnits</param>
	''' <returns></returns>
	''' <remarks>Delphi, Prospect: e2ps_qty, itemutil.pas</remarks>
	Public Function Qty_ExchToWeldaVan(ByVal as_stockCode As String, ByVal ad_qtyIn As Decimal, ByRef al_qty As Long, ByRef as_qtyType As String, ByRef ai_decimal As Integer, ByRef ai_factor As Integer) As Integer
		'these figures come as long ints so must convert to a float
		'strange behaviour for stMinStock - must convert to a float first THEN THE BLOODY THING
		'has all its significance.

		Dim mStock As Enterprise04.IStock5 = ExchequerToolkit.Stock

		'' ''only if they're different
		If Trim(mStock.stCode) <> Trim(as_stockCode) Then
			mStock.GetEqual(mStock.BuildCodeIndex(Trim(as_stockCode)))
		End If
		Dim ldblSalesUnits As Decimal = mStock.stSalesUnits
		' ai_factor stays 0 unless shown as packs, so only "F" results carry a factor.
		ai_factor = 0

		Dim ldblRemainder As Decimal

		'Qty decimals, factor and type enable
		'saving data from ss to the db don't have to be modified but are useful to know when saving to app or calculating the line value
		If mStock.stShowQtyAsPacks = True Then
			as_qtyType = "F" 'Force it into Packs
			ai_decimal = 0 'force it to have no decimals

			'Salesunits MUST be used as a factor
			ai_factor = CInt(ldblSalesUnits)

			'app.lineQty must be F
			If mStock.stPricingMethod = 0 Then
				' Method 0 keeps the quantity as a whole count; CLng rounds halves to even, so
				' 2.5 gives 2.
				al_qty = CLng(ad_qtyIn)
			Else
				' Whole units are counted in sales units and the fraction in quantity
				' decimals, added into one long. E.g. 5.4 with 12 sales units and 2 decimals:
				' 5 × 12 = 60, 0.4 × 100 = 40, giving 100.
				al_qty = CLng(Math.Truncate(ad_qtyIn) * ldblSalesUnits)
				ldblRemainder = ad_qtyIn - Math.Truncate(ad_qtyIn)
				ldblRemainder = CDec(CDbl(ldblRemainder) * 10 ^ ii_qtyDecimals)
				al_qty = CLng(al_qty + ldblRemainder)
			End If

		Else
			as_qtyType = "D"

			' Zero leaves ai_decimal as the caller passed it.
			If ad_qtyIn = 0.0 Then
				al_qty = 0
			Else
				'get the qty decimals (its a float amount
				'qty is stored as an integer
				'go for it

				Dim tmplng As Long
				' Starts from the caller's ai_decimal, so that must hold the most decimals to
				' try; a negative value skips the loop and gives 0. Each pass lowers the
				' decimals while the scaled value rounds to 0 or overflows Long. E.g. 1.25
				' with 2 gives 125; 0.001 with 2 ends at 0 with ai_decimal -1.
				While ai_decimal >= 0 And tmplng = 0
					Try
						tmplng = CLng(ad_qtyIn * 10 ^ ai_decimal)
					Catch e As Exception
						tmplng = 0
					End Try
					If tmplng = 0 Then
						ai_decimal = ai_decimal - 1
					End If
				End While

				al_qty = tmplng
			End If
		End If

		Return 1
	End Function

	''' <summary>
	''' Converts the line quantity from Weldavan contexts to Exchequer context.
	''' ISSUES.
	''' </summary>
	''' <param name="as_stockCode">Stock code</param>
	''' <param name="al_qty">Quantity</param>
	''' <param name="as_qtyType">The quantity type to save to app.line.lineQty_Type</param>
	''' <param name="ai_decimal">App.line.lineQty_Decimals</param>
	''' <param name="ai_factor">App.line.lineQty_SalesUnits</param>
	''' <param name="ad_qtyReturn">Return value</param>
	''' <returns></returns>
	''' <remarks>Delphi, Prospect: ps2e_qty, itemutil.pas</remarks>
	Public Function Qty_WeldaVanToExch(ByVal as_stockCode As String, ByVal al_qty As Long, ByVal as_qtyType As String, ByVal ai_decimal As Integer, ByVal ai_factor As Integer, ByRef ad_qtyReturn As Decimal) As Integer

		Dim mStock As Enterprise04.IStock5 = ExchequerToolkit.Stock

		'' ''only if they're different
		If Trim(mStock.stCode) <> Trim(as_stockCode) Then
			mStock.GetEqual(mStock.BuildCodeIndex(Trim(as_stockCode)))
		End If

		' For any type other than "D", al_qty is divided by ai_factor, so a factor of 0 makes
		' the conversion back to Long throw. Zero sales units also throw in the branch for
		' pricing methods other than 0.
		Dim ldblSalesUnits As Decimal = mStock.stSalesUnits

		'Copying a Quote from App to Exchequer from within browser

		If as_qtyType = "D" Then
			'its been saved in decimal format so multiply by decimals factor to get it back to a long number 
			ad_qtyReturn = CDec(al_qty)
			' E.g. 125 with ai_decimal 2 returns 1.25.
			ad_qtyReturn = ad_qtyReturn / (10 ^ ai_decimal)

		Else
			'if it qty needs to be stored in pack then al_qty is already multiplied by the factor
			'we should do the reverse multiply by sales units to get original value
			'This is the safest way of ensuring that the original value is saved on the database.
			'Line values are all processed and stored in this way by Exchequer (Unit of Ssale and SalesUnits values are multiplied together in 
			'Stock and in line to calculate the value

			al_qty = Math.Round((al_qty / ai_factor) * ldblSalesUnits, 0)

			'For the purposes of this integration there are times when the graph would require this to be saveable as a double even though
			'it's a pack.
			If mStock.stPricingMethod = 0 Then
				ad_qtyReturn = CDec(al_qty)

			Else
				'The qty stored in the db is always a whole number whereas the line may consist of a number like 5.4 if it uses a pack scheme  but
				'with pricing by cost +
				'If it uses pricing by standard price then the qty is calculated differently and not this way at al
				ad_qtyReturn = Math.Truncate(CDec(al_qty) / ldblSalesUnits)

				'Strictly speaking ad_qtyReturn has to return the value that would normally be keyed in if it was being done on the line front-end
				'We now turn to the remainder and add this to the return value if there is one
				Dim ldblRedisual As Decimal = ((CDec(al_qty) / ldblSalesUnits) - Math.Truncate(CDec(al_qty) / ldblSalesUnits)) * ldblSalesUnits
				' The residual is in quantity-decimal units and is turned back into a fraction
				' here.
				ldblRedisual = (CDbl(ldblRedisual) / (10 ^ ii_qtyDecimals))

				ad_qtyReturn = ad_qtyReturn + ldblRedisual
			End If

		End If

		Return 1

	End Function

	''' <summary>
	''' Retrieves a product from the Exchequer toolkit into ExchProduct structure. 
	''' ExchProduct contains values needed by the conversion functions.
	''' </summary>		
	''' <param name="prodref"></param>
	''' <returns></returns>
	Public Function GetProduct(ByVal prodref As String) As ExchProduct
		' Nothing is looked up as the empty code.
		If prodref Is Nothing Then prodref = ""

		If io_products.ContainsKey(prodref) Then
			Return io_products.Item(prodref)
		Else
			Dim aStock As Enterprise04.IStock
			aStock = ExchequerToolkit.Stock

			If prodref = "" Then
				'Note the use of this line is so code that would get hit if a product which specified no stock code was chosen 
				'did still exist in this table.
				'i.e. it avoids one extra Toolkit.Stock hit. Should normally be zero
				'even though it should replicate the case above
				io_products.Add(prodref, New ExchProduct(prodref, 1.0, 1.0, 1, False, 1, 1, 4, "")) '4 was default case above
				' The empty code gets a cached placeholder with units 1 and pricing method 1,
				' so it never reaches the toolkit.
				Return io_products.Item(prodref)
			End If

			' Only found codes are cached; a miss returns Nothing and is looked up again on
			' the next call. The lookup also moves the shared Stock object.
			If aStock.GetEqual(aStock.BuildCodeIndex(Trim(prodref))) = 0 Then
				' Only the first description line is kept.
				io_products.Add(prodref, New ExchProduct(prodref, aStock.stSalesUnits, aStock.stPurchUnits, aStock.stPricingMethod, aStock.stShowQtyAsPacks, aStock.stUnitOfSale, aStock.stUnitOfPurch, aStock.stType, aStock.stDesc(1)))
				Return io_products.Item(prodref)
			End If
		End If

		Return Nothing
	End Function

	Protected Overrides Sub Dispose(disposing As Boolean)
		MyBase.Dispose(disposing)

		If disposing Then
			' Drops the cache; the toolkit reference is left as it is.
			io_products = Nothing
		End If
	End Sub

	Protected Overrides Function GetNewInternalObject() As Object
		Return Nothing
	End Function
End Class
