' Exposes quote-line operations to COM clients and to .NET callers by forwarding each call to an
' internal object that the app's object factory creates. Calls such as the price, discount,
' currency, quantity and line-position calls pass their arguments unchanged to GetInternalObject.
' Several calls first check the app's version with VerifyMinimumVersion. The overrides of the
' base-class data and update members only call the base member, and exist to give them fixed
' DispIds on this class's COM interface. Load picks its argument shape from the app's version.
Imports System.Runtime.InteropServices

Namespace XmlApi

''' <summary>
''' ComClass builds the COM class and its interfaces from the three GUID constants, so COM clients
''' that are already registered depend on these values staying unchanged.
''' </summary>
<ComClass(QuoteLine.ClassId, QuoteLine.InterfaceId, QuoteLine.EventsId)>
Public Class QuoteLine
    Inherits DetailObject


#Region "COM GUIDs"
    Public Const ClassId As String = "b5e550f8-2dcc-43c4-8b48-b0b2edbb6976"
    Public Const InterfaceId As String = "4c33d4c6-4804-4530-9dd6-9d58d063cd0c"
    Public Const EventsId As String = "4adb5b7e-3457-4540-933b-326005b21611"
#End Region

    ''' <summary>
    ''' Create a new QuoteLine using the shared application object.
    ''' </summary>
    Public Sub New()
        ' COM creation needs a public parameterless constructor, so this one binds the instance to
        ' App.SharedInstance rather than to a caller-supplied App.
        MyClass.New(App.SharedInstance)
    End Sub

    ''' <summary>
    ''' Create a new QuoteLine instance corresponding to a given App.
    ''' </summary>
    ''' <param name="appObject">App this QuoteLine is based on</param>
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    <DispId(2)>
    Public Function CalculateDefaults(row As Integer) As Integer
        ' Calls the method by its name string through Utilities.InvokeMethod and gets an Integer
        ' back, rather than using the direct late-bound call the other methods use.
        Return Utilities.InvokeMethod(Of Integer)(GetInternalObject(), "calculatedefaults", row)
    End Function

    <DispId(4)>
    Public Function CalculateDiscount(row As Integer) As Integer
        ' The member name is resolved at run time against the object GetInternalObject returns, so
        ' a misspelled name fails only when the call is made.
        Return GetInternalObject.calculatediscount(row)
    End Function

    ''' <summary>
    ''' ComVisible(False) keeps this method off the COM interface, so only .NET callers can use it.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Function CalculatePriceAndDiscount(row As Integer) As Integer
        Return GetInternalObject.CalculatePriceAndDiscount(row)
    End Function

    <DispId(3)>
    Public Function CalculatePrice(row As Integer) As Integer
        Return GetInternalObject.calculateprice(row)
    End Function

    <DispId(9)>
    Public Function GetItemCurrency(row As Integer, column As String, currencycode As String, formatstyle As Enumerations.CurrencyFormatStyle, roundingstyle As Enumerations.RoundingStyle, includesymbol As Boolean) As String
        Return GetInternalObject.getitemcurrency(row, column, currencycode, formatstyle, roundingstyle, includesymbol)
    End Function

    <DispId(8)>
    Public Function GetItemCurrencyMask(row As Integer, column As String, currencycode As String, formatstyle As Enumerations.CurrencyFormatStyle, includesymbol As Boolean) As String
        Return GetInternalObject.getitemcurrencymask(row, column, currencycode, formatstyle, includesymbol)
    End Function

    <DispId(7)>
    Public Function GetItemQuantity(row As Integer, column As String, formatstyle As Enumerations.QuantityFormatStyle, roundingstyle As Enumerations.RoundingStyle) As String
        Return GetInternalObject.getitemquantity(row, column, formatstyle, roundingstyle)
    End Function

    <DispId(6)>
    Public Function GetLinePosition(row As Integer) As Integer
        Return GetInternalObject.getlineposition(row)
    End Function

    <DispId(10)>
    Public Function SetItemCurrency(row As Integer, column As String, currencyvalue As String, currencycode As String, formatstyle As Enumerations.CurrencyFormatStyle, roundingstyle As Enumerations.RoundingStyle) As Integer
        Return GetInternalObject.setitemcurrency(row, column, currencyvalue, currencycode, formatstyle, roundingstyle)
    End Function

    ''' <summary>
    ''' Sets an amount given in the base currency, unformatted, rounded to the nearest unit.
    ''' </summary>
    <ComVisible(False)>
    Public Function SetItemCurrency(row As Integer, column As String, currencyvalue As String) As Integer
        ' Fills in defaults for .NET callers: an empty currency code, Native format style and
        ' RoundNearest. For example, SetItemCurrency(0, col, "12.5") becomes the six-argument call
        ' with those three values.
        Return SetItemCurrency(row, column, currencyvalue, "", Enumerations.CurrencyFormatStyle.Native, Enumerations.RoundingStyle.RoundNearest)
    End Function

    <DispId(11)>
    Public Function SetItemQuantity(row As Integer, column As String, formattedquantity As String, formatstyle As Enumerations.QuantityFormatStyle, roundingstyle As Enumerations.RoundingStyle) As Integer
        Return GetInternalObject.setitemquantity(row, column, formattedquantity, formatstyle, roundingstyle)
    End Function

    <DispId(5)>
    Public Function SetLinePosition(row As Integer, insertposition As Integer) As Integer
        Return GetInternalObject.setlineposition(row, insertposition)
    End Function

    <System.Runtime.InteropServices.ComVisible(False)>
    Overloads Function Validate(ByRef errorList As String()) As Integer
        ' The version check runs before validate is forwarded, so an older app is rejected before
        ' the internal object is touched.
        AppObject.VerifyMinimumVersion("699401000")
        Return GetInternalObject.validate(errorList)
    End Function

    ''' <summary>
    ''' This is the only Validate overload exposed to COM. It also passes allowChange, and it uses
    ''' the same minimum version as the hidden overload.
    ''' </summary>
    <DispId(30)>
    Overloads Function Validate(ByRef errorList As String(), allowChange As Boolean) As Integer
        AppObject.VerifyMinimumVersion("699401000")
        Return GetInternalObject.validate(errorList, allowChange)
    End Function

    Public Function DelayHeaderUpdate(delay As Object) As Integer
        ' This call requires a higher minimum version than Validate. The delay argument is passed
        ' on as an untyped Object.
        AppObject.VerifyMinimumVersion("699422003")
        Return GetInternalObject.DelayHeaderUpdate(delay)
    End Function

    <System.Runtime.InteropServices.ComVisible(False)>
    Function CalculateVatPercentage(resetTaxCode As Boolean) As Integer
        ' CalculateVatPercentage and CalculateTax share the lower threshold 652000216, and both
        ' are hidden from COM.
        AppObject.VerifyMinimumVersion("652000216")
        Return GetInternalObject.calculatevatpercentage(resetTaxCode)
    End Function

    <System.Runtime.InteropServices.ComVisible(False)>
    Function CalculateTax(row As Integer) As Integer
        AppObject.VerifyMinimumVersion("652000216")
        Return GetInternalObject.calculatetax(row)
    End Function

#Region "DetailObject COM Interface"
    ''' <summary>
    ''' Each override in this region only returns the base result. Its job is to pin the DispId
    ''' shown on QuoteLine's own COM interface.
    ''' </summary>
    <DispId(23)> Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData
    End Function

    <DispId(21)> Public Overrides Function GetItem(row As Integer, column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(25)> Public Overrides Function GetItemDateTime(row As Integer, column As String) As Date
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(26)> Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(24)> Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(28)> Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(18)> Public Overrides Function GetXml() As String
        Return MyBase.GetXml
    End Function

    <DispId(19)> Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd
    End Function

    <DispId(20)> Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount
    End Function

    <DispId(22)> Public Overrides Function SetSourceXml(xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(29)> Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    <System.Runtime.InteropServices.ComVisible(False)>
    Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

#End Region

#Region "UpdateObject COM Interface"
    ''' <summary>
    ''' Like the region above, these overrides only forward to the base members so that they carry
    ''' fixed DispIds.
    ''' </summary>
    <DispId(17)> Public Overrides Function Duplicate(row As Integer) As Integer
        Return MyBase.Duplicate(row)
    End Function

    <DispId(14)> Public Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord
    End Function

    <DispId(13)> Public Overrides Function Save(autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <DispId(12)> Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(16)> Public Overrides Function SetItemDateTime(row As Integer, column As String, value As Date) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(15)> Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function

    <System.Runtime.InteropServices.ComVisible(False)>
    Overloads Function Load(lineid As Integer) As Integer
        ' The line-id-only load needs an app version of at least 699403000, the same boundary the
        ' two-argument Load below tests.
        AppObject.VerifyMinimumVersion("699403000")
        Return GetInternalObject.load(lineid)
    End Function

    <DispId(1)>
    Overloads Function Load(quoteno As Integer, lineid As Integer) As Integer
        ' The version string is converted with CLng and compared with 699403000. For example, an
        ' app reporting 699402000 gets load(quoteno, lineid), while 699403000 or later gets
        ' load(lineid) and quoteno is ignored.
        If CLng(AppObject.GetVersionFromApp) < 699403000L Then
            Return GetInternalObject.load(quoteno, lineid)
        Else
            Return GetInternalObject.load(lineid)
        End If
    End Function

    <System.Runtime.InteropServices.ComVisible(False)>
    Public Overrides Function Load(arguments() As Object) As Integer
        ' Hands the argument array and a delegate to Load to UpdateObject.LoadFromArray, which
        ' turns the array into a typed Load call returning Integer.
        Return UpdateObject.LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

#End Region

    Protected Overrides Function GetNewInternalObject() As Object
        ' Supplies a new quote-line object from the app's ObjectFactory. This is the object that
        ' all the forwarding calls in this class act on.
        Return AppObject.ObjectFactory.getquoteline()
    End Function

End Class

End Namespace
