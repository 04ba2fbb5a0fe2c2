' Wraps a quote object for COM clients, with most members returning the DetailObject base result
' or forwarding to the late-bound internal quote object. CalculateLinePrices is different because
' it goes straight to the database. It reads the quote number and operating company from row 1,
' writes one temp row per distinct product, runs the price procedure and reads the results into
' PriceData records keyed by product reference. It then rolls the transaction back, so nothing is
' stored. Several methods hidden from COM call AppObject.VerifyMinimumVersion first and only then
' call the internal object.
Imports System.Runtime.InteropServices
Imports WeldaVan.Database

Namespace XmlApi
    ''' <summary>
    ''' The constants below are the COM class, interface and events identifiers; altering them
    ''' breaks binding for registered COM clients.
    ''' </summary>
    <ComClass(Quote.ClassId, Quote.InterfaceId, Quote.EventsId)>
    Public Class Quote
        Inherits DetailObject

        Public Const ClassId As String = "6330e092-5fc5-4a33-82d2-5913636cabc0"
        Public Const InterfaceId As String = "39234be8-6389-43b8-bc83-ecdc407b84b5"
        Public Const EventsId As String = "711b5b5b-8c77-44d6-80d1-138e9a4f4c98"

        ''' <summary>
        ''' Parameterless constructor for COM creation, tied to the shared App instance.
        ''' </summary>
        Public Sub New()
            MyClass.New(App.SharedInstance)
        End Sub

        Public Sub New(appObject As App)
            MyBase.New(appObject)
        End Sub

        ''' <summary>
        ''' Holds one product's pricing as read back from one row of the temp table in
        ''' CalculateLinePrices.
        ''' </summary>
        Public Class PriceData
            Public ProductRef As String
            Public OperatingCompany As String
            Public Price As Decimal
            Public DiscountPercentage As Decimal
            Public Cost As Decimal
            Public Description As String
            Public PriceType As String
            Public CurrencyCode As String
            Public TaxCode As String
            Public TaxValue As Decimal
            Public TaxRate As Decimal
        End Class

        ''' <summary>
        ''' Needs a loaded quote, because the quote number and operating company come from row 1;
        ''' returns one entry per product reference the procedure leaves in the temp table.
        ''' </summary>
        Public Function CalculateLinePrices(products As List(Of String)) As Dictionary(Of String, PriceData)
            Dim quoteno As String = GetItem(1, "quotehdr_quoteno")
            Dim opco As String = GetItem(1, "quotehdr_opco_code")
            ' A missing or empty quote number counts as not loaded, and this check runs before any
            ' connection is taken, so failing here leaves no connection in use.
            If String.IsNullOrEmpty(quoteno) Then
                Throw New Exception("This function can only be called on a loaded quote object")
            End If

            'remove duplicates
            products = products.Distinct().ToList()

            'start by populating the temp table
            Dim connection As IDbConnection = AppObject.GetConnectionFactory().GetConnectionManager().GetConnectionAndSetInUse(True)
            ' The inserts, the procedure call and the select all run in this one transaction, so
            ' the procedure sees the inserted rows and the rollback in Finally discards them
            ' afterwards.
            Dim transaction As IDbTransaction = connection.BeginTransaction()
            Try
                ' Inserts one row per product with quantity fixed at 1; for example, input A, B, A
                ' has already been cut to A, B, so two rows are written.
                For Each prodRef As String In products
                    AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("insert into dba.sp_calculate_temp(opco_code, prodref, qty) values (?, ?, 1)", transaction, opco, prodRef)
                Next
                'Call SP to calculate prices
                AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("call dba.sp_calculate(?, null,'',?,1,1)", transaction, opco, quoteno)

                ' Keyed by ProductRef, so Add throws if the temp table returns the same product
                ' reference twice; removing duplicates from the input keeps the inserted rows
                ' unique.
                Dim prices As New Dictionary(Of String, PriceData)
                'Get results
                Using reader As IDataReader = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader("select opco_code, prodref, qty, price, discount, cost, listdesc, pricetype, currencycode, taxcode, taxvalue, taxrate from dba.sp_calculate_temp", transaction)
                    ' Each row read becomes one PriceData.
                    Do While reader.Read
                        Dim data As New PriceData
                        data.OperatingCompany = reader.GetItem(Of String)("opco_code")
                        data.ProductRef = reader.GetItem(Of String)("prodref")
                        data.Price = reader.GetItem(Of Decimal)("price")
                        data.DiscountPercentage = reader.GetItem(Of Decimal)("discount")
                        data.Cost = reader.GetItem(Of Decimal)("cost")
                        data.Description = reader.GetItem(Of String)("listdesc")
                        data.PriceType = reader.GetItem(Of String)("pricetype")
                        data.CurrencyCode = reader.GetItem(Of String)("currencycode")

                        data.TaxCode = reader.GetItem(Of String)("taxcode")
                        data.TaxRate = reader.GetItem(Of Decimal)("taxrate")
                        data.TaxValue = reader.GetItem(Of Decimal)("taxvalue")
                        prices.Add(data.ProductRef, data)
                    Loop
                End Using
                ' The return runs inside Try, so the rollback and the connection release in
                ' Finally still happen before the caller gets the finished dictionary.
                Return prices
            Finally
                'rollback the transaction - no infomation is changed on the database
                If Not transaction Is Nothing Then transaction.Rollback()
                'release the connection
                If Not connection Is Nothing Then AppObject.GetConnectionFactory().GetConnectionManager().ReleaseConnection(connection)
            End Try
        End Function

        ''' <summary>
        ''' Hidden from COM; forwards the row to the internal object's calculatedefaults, and its
        ''' integer result comes back unchanged.
        ''' </summary>
        <ComVisible(False)>
        Public Function CalculateDefaults(row As Integer) As Integer
            Return GetInternalObject().calculatedefaults(row)
        End Function

        ''' <summary>
        ''' Available to COM under DispId 2; totals for the given row are computed by the internal
        ''' object.
        ''' </summary>
        <DispId(2)>
        Public Function CalculateTotals(row As Integer) As Integer
            Return GetInternalObject().calculatetotals(row)
        End Function

        ''' <summary>
        ''' Returns a Decimal line number chosen by the internal object for the given insert
        ''' position.
        ''' </summary>
        <DispId(3)> _
        Public Function GetLineNo(insertposition As Integer) As Decimal
            Return GetInternalObject().getlineno(insertposition)
        End Function

        <ComVisible(False)>
        Public Function SetCurrency(row As Integer, currencycode As String) As Integer
            Return GetInternalObject().setcurrency(row, currencycode)
        End Function

        ''' <summary>
        ''' The currency, format style, rounding style and symbol flag are passed straight through
        ''' to the late-bound getitemcurrency.
        ''' </summary>
        <ComVisible(False)>
        Public Function GetItemCurrency(row As Integer, column As String, currencycode As String, formatstyle As WeldaVan.Enumerations.CurrencyFormatStyle, roundingstyle As WeldaVan.Enumerations.RoundingStyle, includesymbol As Boolean) As String
            Return GetInternalObject().getitemcurrency(row, column, currencycode, formatstyle, roundingstyle, includesymbol)
        End Function

        ''' <summary>
        ''' The parameterless form always targets row 1, so it behaves exactly like
        ''' CalculatePromotions(1).
        ''' </summary>
        <ComVisible(False)>
        Public Function CalculatePromotions() As Integer
            Return CalculatePromotions(1)
        End Function

        <ComVisible(False)>
        Public Function CalculatePromotions(row As Integer) As Integer
            ' The version check runs before the internal object is touched, on every call.
            AppObject.VerifyMinimumVersion("651401000")
            Return GetInternalObject().calculatepromotions(row)
        End Function

        <ComVisible(False)>
        Public Function Validate(ByRef errorList As String()) As Integer
            AppObject.VerifyMinimumVersion("699401000")
            Return GetInternalObject().validate(errorList)
        End Function

        <ComVisible(False)>
        Public Function Validate(ByRef errorList As String(), allowChange As Boolean) As Integer
            AppObject.VerifyMinimumVersion("699401000")
            Return GetInternalObject().validate(errorList, allowChange)
        End Function

        <ComVisible(False)>
        Public Function CalculateTax(resetTaxCode As Boolean) As Integer
            AppObject.VerifyMinimumVersion("652000216")
            Return GetInternalObject().calculatetax(resetTaxCode)
        End Function

        ''' <summary>
        ''' Dispatch numbers differ from the product-item class, for example ClearData is 15 here
        ''' and 13 there, because each COM class has its own interface.
        ''' </summary>
        <DispId(15)>
        Public Overrides Function ClearData() As Integer
            Return MyBase.ClearData()
        End Function

        <DispId(13)>
        Public Overrides Function GetItem(row As Integer, column As String) As String
            Return MyBase.GetItem(row, column)
        End Function

        <DispId(17)>
        Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime
            Return MyBase.GetItemDateTime(row, column)
        End Function

        <DispId(18)>
        Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
            Return MyBase.GetItemFormatted(row, column)
        End Function

        <DispId(16)>
        Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
            Return MyBase.GetItemNumber(row, column)
        End Function

        <DispId(20)>
        Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
            Return MyBase.GetItemUrlEnc(row, column)
        End Function

        <DispId(10)>
        Public Overrides Function GetXml() As String
            Return MyBase.GetXml()
        End Function

        <DispId(11)>
        Public Overrides Function GetXmlDtd() As String
            Return MyBase.GetXmlDtd()
        End Function

        <DispId(12)>
        Public Overrides Function RowCount() As Integer
            Return MyBase.RowCount()
        End Function

        <DispId(14)>
        Public Overrides Function SetSourceXml(xml As String) As Integer
            Return MyBase.SetSourceXml(xml)
        End Function

        <DispId(21)>
        Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
            Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
        End Function

        <ComVisible(False)>
        Public Overloads Sub Dispose()
            MyBase.Dispose()
        End Sub

        ''' <summary>
        ''' Duplicate and NewRecord come from DetailObject; these overrides only give them DispIds.
        ''' </summary>
        <DispId(9)>
        Public Overrides Function Duplicate(row As Integer) As Integer
            Return MyBase.Duplicate(row)
        End Function

        <DispId(6)>
        Public Overrides Function NewRecord() As Integer
            Return MyBase.NewRecord()
        End Function

        <DispId(5)>
        Public Overrides Function Save(autocommit As Boolean) As Integer
            Return MyBase.Save(autocommit)
        End Function

        <DispId(4)>
        Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer
            Return MyBase.SetItem(row, column, value)
        End Function

        <DispId(8)>
        Public Overrides Function SetItemDateTime(row As Integer, column As String, value As Date) As Integer
            Return MyBase.SetItemDateTime(row, column, value)
        End Function

        <DispId(7)>
        Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
            Return MyBase.SetItemNumber(row, column, value)
        End Function

        ''' <summary>
        ''' Loads a quote by integer id and shares DispId 1 with the array overload, which is hidden
        ''' from COM.
        ''' </summary>
        <DispId(1)> _
        Public Overloads Function Load(id As Integer) As Integer
            Return GetInternalObject().load(id)
        End Function

        <ComVisible(False)>
        <DispId(1)>
        Public Overrides Function Load(arguments As Object()) As Integer
            Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
        End Function

        ''' <summary>
        ''' Supplies the late-bound quote object that GetInternalObject hands to the forwarding
        ''' methods above.
        ''' </summary>
        Protected Overrides Function GetNewInternalObject() As Object
            Return AppObject.ObjectFactory.getquote()
        End Function
    End Class
End Namespace
