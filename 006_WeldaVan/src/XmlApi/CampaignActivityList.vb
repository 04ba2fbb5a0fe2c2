' Exposes to COM clients a list backed by the object from
' AppObject.ObjectFactory.GetCampaignActivityList. Unlike the contact list, every COM member here,
' the query ones (criteria, SQL, filter, Retrieve) included, forwards to the ListObject base
' rather than calling GetInternalObject itself. So how those queries reach the factory object is
' settled entirely in ListObject.
Imports System.Runtime.InteropServices

Namespace XmlApi
<Microsoft.VisualBasic.ComClass("7c75bdcb-0d84-4f61-a3ed-48da753aa0ff", "1ece6daa-7e06-452c-b62f-d41171451d3e", "a3cf7d26-1d38-496e-a12d-31be81fa859d")>
Public Class CampaignActivityList
    Inherits WeldaVan.ListObject

    ''' <summary>
    ''' Must stay identical to the GUIDs in the ComClass attribute above; COM registers the class,
    ''' its interface and its events under them.
    ''' </summary>
    Public Const ClassId As String = "7c75bdcb-0d84-4f61-a3ed-48da753aa0ff"
    Public Const InterfaceId As String = "1ece6daa-7e06-452c-b62f-d41171451d3e"
    Public Const EventsId As String = "a3cf7d26-1d38-496e-a12d-31be81fa859d"

    ''' <summary>
    ''' The parameterless constructor is the one COM uses, so it falls back to App.SharedInstance.
    ''' Callers inside .NET can choose an App through the overload.
    ''' </summary>
    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Each pass-through override exists only to publish the member on this class's COM interface
    ''' under the given DispId; changing a number breaks clients bound to it.
    ''' </summary>
    <DispId(14)>
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(12)>
    Public Overrides Function GetItem(row As Integer, column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(16)>
    Public Overrides Function GetItemDateTime(row As Integer, column As String) As Date
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(17)>
    Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(15)>
    Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(19)>
    Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(9)>
    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    <DispId(10)>
    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    <DispId(11)>
    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    <DispId(13)>
    Public Overrides Function SetSourceXml(xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(20)>
    Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Hidden from COM, and, being Shadows, not reached through a ListObject-typed reference.
    ''' </summary>
    <ComVisible(False)>
    Public Shadows Sub Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Goes through MyBase, not GetInternalObject, so any base-class handling applies before the
    ''' internal object is touched.
    ''' </summary>
    <DispId(2)>
    Public Overrides Function AddSelectCriteria(field As String, value As String, matchtype As Integer) As Integer
        Return MyBase.AddSelectCriteria(field, value, matchtype)
    End Function

    <DispId(3)>
    Public Overrides Function AddSelectCriteriaSql(sql As String) As Integer
        Return MyBase.AddSelectCriteriaSql(sql)
    End Function

    <DispId(4)>
    Public Overrides Function ClearSelectCriteria() As Integer
        Return MyBase.ClearSelectCriteria()
    End Function

    <DispId(5)>
    Public Overrides Function GetSqlSelect() As String
        Return MyBase.GetSqlSelect()
    End Function

    <DispId(1)>
    Public Overrides Function Retrieve() As Integer
        Return MyBase.Retrieve()
    End Function

    <DispId(7)>
    Public Overrides Function GetFilter() As String
        Return MyBase.GetFilter()
    End Function

    <DispId(8)>
    Public Overrides Function SetFilter(filter As String) As Integer
        Return MyBase.SetFilter(filter)
    End Function

    <DispId(6)>
    Public Overrides Function SetSqlSelect(sql As String) As Integer
        Return MyBase.SetSqlSelect(sql)
    End Function

    ''' <summary>
    ''' Names the factory list this class wraps; the base works on the untyped Object it returns.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.GetCampaignActivityList()
    End Function
End Class
End Namespace
