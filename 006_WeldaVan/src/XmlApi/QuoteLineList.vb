' Exposes a quote line list to COM clients. The inherited list members are redeclared only to
' carry this class's DispIds and pass straight through to ListObject. Three formatting members
' instead call the internal object directly. GetNewInternalObject supplies that object as a quote
' line list from the AppObject's ObjectFactory. Dispatch numbers 1 to 3 go to the quote-specific
' formatting members, and the redeclared list members use numbers from 4 to 23.
Imports System.Runtime.InteropServices
Imports WeldaVan.Enumerations

Namespace XmlApi

''' <summary>
''' These class, interface and events GUIDs are this class's COM identity, separate from the other
''' list classes. Changing one breaks clients registered against the old value.
''' </summary>
<ComClass(QuoteLineList.ClassId, QuoteLineList.InterfaceId, QuoteLineList.EventsId)> _
Public Class QuoteLineList
    Inherits ListObject

#Region "COM GUIDs"
    Public Const ClassId As String = "babb013f-8f92-4ac1-8b3d-f9ac93270ab9"
    Public Const InterfaceId As String = "4d3f3080-19f7-447f-a616-c3750eb550ff"
    Public Const EventsId As String = "3aeccb4c-1d46-4829-8df4-50ab326dd6a6"
#End Region

    ''' <summary>
    ''' COM activation needs this parameterless form. It ties the list to App.SharedInstance via the
    ''' App overload.
    ''' </summary>
    Public Sub New()

        Me.New(App.SharedInstance)

    End Sub

    Public Sub New(appObject As App)

        MyBase.New(appObject)

    End Sub

    ''' <summary>
    ''' Decides the object that the formatting members below reach through GetInternalObject: a
    ''' quote line list built by the AppObject's ObjectFactory.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object

        Return AppObject.ObjectFactory.GetQuoteLineList()

    End Function

    ''' <summary>
    ''' All six arguments go unchanged to the internal object's GetItemCurrency, and its text is
    ''' returned as is. formatstyle and roundingstyle are WeldaVan.Enumerations values. Nothing is
    ''' checked here, so valid rows, columns and currency codes are whatever that object accepts.
    ''' </summary>
    <DispId(2)> _
    Public Function GetItemCurrency(row As Integer, column As String, _
                                    currencycode As String, _
                                    formatstyle As CurrencyFormatStyle, _
                                    roundingstyle As RoundingStyle, _
                                    includesymbol As Boolean) As String

        Return GetInternalObject().GetItemCurrency(row, column, currencycode, formatstyle, roundingstyle, includesymbol)

    End Function

    ''' <summary>
    ''' Same as GetItemCurrency except there is no roundingstyle. The five arguments reach
    ''' GetItemCurrencyMask on the internal object without change.
    ''' </summary>
    <DispId(3)> _
    Public Function GetItemCurrencyMask(row As Integer, column As String, _
                                        currencycode As String, _
                                        formatstyle As CurrencyFormatStyle, _
                                        includesymbol As Boolean) As String

        Return GetInternalObject().GetItemCurrencyMask(row, column, currencycode, formatstyle, includesymbol)

    End Function

    ''' <summary>
    ''' Quantity counterpart without a currency. Row, column, formatstyle and roundingstyle pass
    ''' unchanged to the internal object's GetItemQuantity. DispId 1 makes it this class's first
    ''' dispatch member.
    ''' </summary>
    <DispId(1)> _
    Public Function GetItemQuantity(row As Integer, column As String, _
                                    formatstyle As QuantityFormatStyle, _
                                    roundingstyle As RoundingStyle) As String

        Return GetInternalObject().GetItemQuantity(row, column, formatstyle, roundingstyle)

    End Function

    ''' <summary>
    ''' From here on, inherited members are redeclared only to fix their DispIds on this class's
    ''' interface. Their numbers differ from ProductItemList's for the same names, so each class
    ''' keeps its own numbering.
    ''' </summary>
    <DispId(17)> _
    Public Overrides Function ClearData() As Integer

        Return MyBase.ClearData()

    End Function

    <DispId(15)> _
    Public Overrides Function GetItem(row As Integer, column As String) As String

        Return MyBase.GetItem(row, column)

    End Function

    <DispId(19)> _
    Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime

        Return MyBase.GetItemDateTime(row, column)

    End Function

    <DispId(20)> _
    Public Overrides Function GetItemFormatted(row As Integer, column As String) As String

        Return MyBase.GetItemFormatted(row, column)

    End Function

    <DispId(18)> _
    Public Overrides Function GetItemNumber(row As Integer, column As String) As Double

        Return MyBase.GetItemNumber(row, column)

    End Function

    <DispId(22)> _
    Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String

        Return MyBase.GetItemUrlEnc(row, column)

    End Function

    <DispId(12)> _
    Public Overrides Function GetXml() As String

        Return MyBase.GetXml()

    End Function

    <DispId(13)> _
    Public Overrides Function GetXmlDtd() As String

        Return MyBase.GetXmlDtd()

    End Function

    <DispId(14)> _
    Public Overrides Function RowCount() As Integer

        Return MyBase.RowCount()

    End Function

    <DispId(16)> _
    Public Overrides Function SetSourceXml(xml As String) As Integer

        Return MyBase.SetSourceXml(xml)

    End Function

    <DispId(23)> _
    Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer

        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)

    End Function

    ''' <summary>
    ''' ComVisible(False) hides Dispose from COM clients, while .NET callers still reach the base
    ''' Dispose through it.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()

        MyBase.Dispose()

    End Sub

    <DispId(5)> _
    Public Overrides Function AddSelectCriteria(field As String, value As String, matchtype As Integer) As Integer

        Return MyBase.AddSelectCriteria(field, value, matchtype)

    End Function

    <DispId(6)> _
    Public Overrides Function AddSelectCriteriaSql(sql As String) As Integer

        Return MyBase.AddSelectCriteriaSql(sql)

    End Function

    <DispId(7)> _
    Public Overrides Function ClearSelectCriteria() As Integer

        Return MyBase.ClearSelectCriteria()

    End Function

    <DispId(8)> _
    Public Overrides Function GetSqlSelect() As String

        Return MyBase.GetSqlSelect()

    End Function

    <DispId(4)> _
    Public Overrides Function Retrieve() As Integer

        Return MyBase.Retrieve()

    End Function

    <DispId(10)> _
    Public Overrides Function GetFilter() As String

        Return MyBase.GetFilter()

    End Function

    <DispId(11)> _
    Public Overrides Function SetFilter(filter As String) As Integer

        Return MyBase.SetFilter(filter)

    End Function

    <DispId(9)> _
    Public Overrides Function SetSqlSelect(sql As String) As Integer

        Return MyBase.SetSqlSelect(sql)

    End Function

End Class

End Namespace
