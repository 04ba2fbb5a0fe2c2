' Exposes to COM a history list built on DataObject rather than ListObject, backed by
' AppObject.ObjectFactory.GetRecentObjectsList. AddToHistory, LoadHistory,
' PrepareRecentHistoryQuery and the filter pair are new members that call the factory object
' late-bound through GetInternalObject. The row, column and XML members forward to the base.
Imports System.Runtime.InteropServices

Namespace XmlApi
<Microsoft.VisualBasic.ComClass("cd0496bb-bd03-4aae-be0f-8664359f3d51", "e6a3df6e-5c90-4acf-af63-0e83b3a6a9a8", "38d090ac-3354-488d-82e3-5c6011946e06")>
Public Class RecentObjectsList
    Inherits WeldaVan.DataObject

    ''' <summary>
    ''' Kept equal to the ComClass attribute GUIDs; COM registers the class, interface and events
    ''' under these values.
    ''' </summary>
    Public Const ClassId As String = "cd0496bb-bd03-4aae-be0f-8664359f3d51"
    Public Const InterfaceId As String = "e6a3df6e-5c90-4acf-af63-0e83b3a6a9a8"
    Public Const EventsId As String = "38d090ac-3354-488d-82e3-5c6011946e06"

    ''' <summary>
    ''' Needed for COM creation, which passes no arguments, so the shared App is used.
    ''' </summary>
    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Not an override: GetInternalObject returns Object, so the call is resolved at run time and a
    ''' missing member fails only when invoked. The result is converted implicitly to Integer.
    ''' </summary>
    <DispId(4)>
    Public Function AddToHistory(objectType As String, objectId As String) As Integer
        Return GetInternalObject().AddToHistory(objectType, objectId)
    End Function

    <DispId(1)>
    Public Function GetFilter() As String
        Return GetInternalObject().GetFilter()
    End Function

    <DispId(3)>
    Public Function LoadHistory() As Integer
        Return GetInternalObject().LoadHistory()
    End Function

    <DispId(5)>
    Public Function PrepareRecentHistoryQuery() As Integer
        Return GetInternalObject().PrepareRecentHistoryQuery()
    End Function

    <DispId(2)>
    Public Function SetFilter(filter As String) As Integer
        Return GetInternalObject().SetFilter(filter)
    End Function

    ''' <summary>
    ''' DispIds 6 to 17 here differ from the numbers the same members carry on the ListObject
    ''' wrappers, so a client must use this class's numbers.
    ''' </summary>
    <DispId(11)>
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(9)>
    Public Overrides Function GetItem(row As Integer, column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(13)>
    Public Overrides Function GetItemDateTime(row As Integer, column As String) As Date
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(14)>
    Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(12)>
    Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(16)>
    Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(6)>
    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    <DispId(7)>
    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    <DispId(8)>
    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    <DispId(10)>
    Public Overrides Function SetSourceXml(xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(17)>
    Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Kept off the COM interface; Shadows means a DataObject-typed reference calls the base
    ''' Dispose directly.
    ''' </summary>
    <ComVisible(False)>
    Public Shadows Sub Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Supplies the factory object that the history members operate on.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.GetRecentObjectsList()
    End Function
End Class
End Namespace
