' Exposes to COM clients a list backed by the object from
' AppObject.ObjectFactory.GetCampaignActivityContactList. Row, column and XML access, SaveAs and
' ClearData go to the ListObject base. The query members (criteria, SQL, filter, Retrieve) call
' the object returned by GetInternalObject directly.
Imports System.Runtime.InteropServices

Namespace XmlApi
<Microsoft.VisualBasic.ComClass("58fd91af-26e0-4799-b5c3-17f25e72e46d", "e9e2a811-8b1b-485b-99d1-96f186087671", "68a08b2e-e5d0-4e4f-b930-c1c13bbfbdfd")>
Public Class CampaignActivityContactList
    Inherits WeldaVan.ListObject

    ''' <summary>
    ''' These must match the three GUIDs in the ComClass attribute exactly, since they are the
    ''' class, interface and events identities COM registers; editing one side alone breaks
    ''' registration.
    ''' </summary>
    Public Const ClassId As String = "58fd91af-26e0-4799-b5c3-17f25e72e46d"
    Public Const InterfaceId As String = "e9e2a811-8b1b-485b-99d1-96f186087671"
    Public Const EventsId As String = "68a08b2e-e5d0-4e4f-b930-c1c13bbfbdfd"

    ''' <summary>
    ''' COM creates the class only through a public parameterless constructor, so this one binds to
    ''' App.SharedInstance.
    ''' </summary>
    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Overrides that only call MyBase put the member on this class's COM interface with a fixed
    ''' DispId; clients bound to these numbers break if they are renumbered.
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
    ''' ComVisible(False) keeps Dispose off the COM interface, and Shadows means a call through a
    ''' ListObject reference goes straight to the base Dispose.
    ''' </summary>
    <ComVisible(False)>
    Public Shadows Sub Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' GetInternalObject returns Object, so these query calls bind at run time: a member missing on
    ''' the factory object fails only when called, and results are converted implicitly to the
    ''' declared type.
    ''' </summary>
    <DispId(2)>
    Public Overrides Function AddSelectCriteria(field As String, value As String, matchtype As Integer) As Integer
        Return GetInternalObject().AddSelectCriteria(field, value, matchtype)
    End Function

    <DispId(3)>
    Public Overrides Function AddSelectCriteriaSql(sql As String) As Integer
        Return GetInternalObject().AddSelectCriteriaSql(sql)
    End Function

    <DispId(4)>
    Public Overrides Function ClearSelectCriteria() As Integer
        Return GetInternalObject().ClearSelectCriteria()
    End Function

    <DispId(5)>
    Public Overrides Function GetSqlSelect() As String
        Return GetInternalObject().GetSqlSelect()
    End Function

    <DispId(1)>
    Public Overrides Function Retrieve() As Integer
        Return GetInternalObject().Retrieve()
    End Function

    <DispId(7)>
    Public Overrides Function GetFilter() As String
        Return GetInternalObject().GetFilter()
    End Function

    <DispId(8)>
    Public Overrides Function SetFilter(filter As String) As Integer
        Return GetInternalObject().SetFilter(filter)
    End Function

    <DispId(6)>
    Public Overrides Function SetSqlSelect(sql As String) As Integer
        Return GetInternalObject().SetSqlSelect(sql)
    End Function

    ''' <summary>
    ''' Chooses which factory object backs this wrapper, returned untyped.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.GetCampaignActivityContactList()
    End Function
End Class
End Namespace
