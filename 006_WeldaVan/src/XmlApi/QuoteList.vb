' Makes a quote list usable from COM through a ComClass-generated interface, with every member
' pinned to a DispId. Reading, XML, counting, saving and clearing forward to ListObject. The
' selection and filter members forward to the internal object. That object comes from
' GetNewInternalObject, which asks the App's ObjectFactory for a quote list.
Imports System.Runtime.InteropServices
Imports WeldaVan.Enumerations

Namespace XmlApi

''' <summary>
''' COM wrapper over the list of quotes, with filtering and SQL selection criteria.
''' </summary>
<ComClass(QuoteList.ClassId, QuoteList.InterfaceId, QuoteList.EventsId)> _
Public Class QuoteList
    Inherits ListObject

#Region "COM GUIDs"
    ''' <summary>
    ''' These three GUIDs are the identities ComClass gives the class, its interface and its event
    ''' interface. Changing one means COM clients registered against the old value no longer find
    ''' it.
    ''' </summary>
    Public Const ClassId As String = "e0ae4188-3b98-49e2-9316-ed3149718c2b"
    Public Const InterfaceId As String = "eacf3e50-1cd1-4d3e-bbcf-5de2ca9d1dc6"
    Public Const EventsId As String = "a76f5b3e-fa93-4995-a676-36715f6f2cea"
#End Region

    ''' <summary>
    ''' COM can only create the class through a public parameterless constructor, so this one binds
    ''' it to App.SharedInstance.
    ''' </summary>
    Public Sub New()

        Me.New(App.SharedInstance)

    End Sub

    ''' <summary>
    ''' Passes the App to ListObject; GetNewInternalObject later reaches the factory through
    ''' AppObject.
    ''' </summary>
    Public Sub New(appObject As App)

        MyBase.New(appObject)

    End Sub

    ''' <summary>
    ''' Overrides the base's creation hook so that the wrapped object is a quote list from the App's
    ''' ObjectFactory.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object

        Return AppObject.ObjectFactory.GetQuoteList()

    End Function

    ''' <summary>
    ''' Late-bound COM callers can address members by these DispId numbers, so each must stay fixed.
    ''' In this class they run from 1 to 20, with 18 unused.
    ''' </summary>
    <DispId(14)> _
    Public Overrides Function ClearData() As Integer

        Return MyBase.ClearData()

    End Function

    ''' <summary>
    ''' Each GetItem variant passes the row and the column name unchanged to ListObject, which does
    ''' the lookup and the typed conversion.
    ''' </summary>
    <DispId(12)> _
    Public Overrides Function GetItem(row As Integer, column As String) As String

        Return MyBase.GetItem(row, column)

    End Function

    <DispId(16)> _
    Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime

        Return MyBase.GetItemDateTime(row, column)

    End Function

    <DispId(17)> _
    Public Overrides Function GetItemFormatted(row As Integer, column As String) As String

        Return MyBase.GetItemFormatted(row, column)

    End Function

    <DispId(15)> _
    Public Overrides Function GetItemNumber(row As Integer, column As String) As Double

        Return MyBase.GetItemNumber(row, column)

    End Function

    <DispId(19)> _
    Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String

        Return MyBase.GetItemUrlEnc(row, column)

    End Function

    <DispId(9)> _
    Public Overrides Function GetXml() As String

        Return MyBase.GetXml()

    End Function

    <DispId(10)> _
    Public Overrides Function GetXmlDtd() As String

        Return MyBase.GetXmlDtd()

    End Function

    <DispId(11)> _
    Public Overrides Function RowCount() As Integer

        Return MyBase.RowCount()

    End Function

    <DispId(13)> _
    Public Overrides Function SetSourceXml(xml As String) As Integer

        Return MyBase.SetSourceXml(xml)

    End Function

    ''' <summary>
    ''' savetype is a plain Integer so that COM callers can pass a number. All three arguments reach
    ''' the base unchanged.
    ''' </summary>
    <DispId(20)> _
    Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer

        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)

    End Function

    ''' <summary>
    ''' Kept off the COM interface, so only .NET callers can dispose the wrapper directly.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()

        MyBase.Dispose()

    End Sub

    ''' <summary>
    ''' Unlike QuoteLineList, the criteria, filter and retrieve members here call the internal
    ''' object directly instead of MyBase. Any work the base implementation of these members would
    ''' do is therefore not run for QuoteList.
    ''' </summary>
    <DispId(2)> _
    Public Overloads Overrides Function AddSelectCriteria(field As String, value As String, matchtype As Integer) As Integer

        Return GetInternalObject().AddSelectCriteria(field, value, matchtype)

    End Function

    <DispId(3)> _
    Public Overloads Overrides Function AddSelectCriteriaSql(sql As String) As Integer

        Return GetInternalObject().AddSelectCriteriaSql(sql)

    End Function

    <DispId(4)> _
    Public Overloads Overrides Function ClearSelectCriteria() As Integer

        Return GetInternalObject().ClearSelectCriteria()

    End Function

    <DispId(5)> _
    Public Overloads Overrides Function GetSqlSelect() As String

        Return GetInternalObject().GetSqlSelect()

    End Function

    ''' <summary>
    ''' The Integer returned is the internal object's own Retrieve result, passed back untouched.
    ''' </summary>
    <DispId(1)> _
    Public Overloads Overrides Function Retrieve() As Integer

        Return GetInternalObject().Retrieve()

    End Function

    <DispId(7)> _
    Public Overloads Overrides Function GetFilter() As String

        Return GetInternalObject().GetFilter()

    End Function

    <DispId(8)> _
    Public Overloads Overrides Function SetFilter(filter As String) As Integer

        Return GetInternalObject().SetFilter(filter)

    End Function

    <DispId(6)> _
    Public Overloads Overrides Function SetSqlSelect(sql As String) As Integer

        Return GetInternalObject().SetSqlSelect(sql)

    End Function

End Class

End Namespace
