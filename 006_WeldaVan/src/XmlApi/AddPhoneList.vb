' Exposes a list object to COM callers by forwarding every public call unchanged to the ListObject
' base class. Each forwarding override exists so the member can carry a fixed DispId, and
' late-bound clients dispatch by that number. The only behaviour of its own is
' GetNewInternalObject, which obtains the underlying list from the App's object factory.
Imports System.Runtime.InteropServices

Namespace XmlApi
''' <summary>
''' The three GUIDs here must stay equal to ClassId, InterfaceId and EventsId below; changing any of
''' them gives the class a new COM identity, and clients registered against the old one stop
''' binding.
''' </summary>
<ComClass("830f2a25-f4a0-4cb7-9054-23739d001580", "c14bd116-a4dd-4fca-9fad-a2c89dcb2c2b", "fc0a08b1-4902-4755-b88e-f5dbdb4f54af")> _
Public Class AddPhoneList
    Inherits ListObject

#Region " ComClass Constants "

    ' These constants are required by the ComClass attribute. They define the Interface ID, Class ID, and the Events ID.
    Public Const ClassId As String = "830f2a25-f4a0-4cb7-9054-23739d001580"
    Public Const InterfaceId As String = "c14bd116-a4dd-4fca-9fad-a2c89dcb2c2b"
    Public Const EventsId As String = "fc0a08b1-4902-4755-b88e-f5dbdb4f54af"

#End Region

#Region " Constructors "

    ''' <summary>
    ''' COM activation needs a parameterless constructor, so this one falls back to the shared App
    ''' instance; .NET callers can pass their own App through the other overload.
    ''' </summary>
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' DispIds form the COM dispatch contract and are not in declaration order (Retrieve is 1,
    ''' SaveAs is 20); renumbering or reusing one breaks compiled late-bound clients.
    ''' </summary>
    <DispId(14)> Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(12)> Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(16)> Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(17)> Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(15)> Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(19)> Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(9)> Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    <DispId(10)> Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    <DispId(11)> Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    <DispId(13)> Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(20)> Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Hidden from COM and declared Overloads, so it shadows the base Dispose by signature and
    ''' simply forwards to it.
    ''' </summary>
    <ComVisible(False)> Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    <DispId(2)> Public Overrides Function AddSelectCriteria(ByVal field As String, ByVal value As String, ByVal matchtype As Integer) As Integer
        Return MyBase.AddSelectCriteria(field, value, matchtype)
    End Function

    <DispId(3)> Public Overrides Function AddSelectCriteriaSql(ByVal sql As String) As Integer
        Return MyBase.AddSelectCriteriaSql(sql)
    End Function

    <DispId(4)> Public Overrides Function ClearSelectCriteria() As Integer
        Return MyBase.ClearSelectCriteria()
    End Function

    <DispId(5)> Public Overrides Function GetSqlSelect() As String
        Return MyBase.GetSqlSelect()
    End Function

    <DispId(1)> Public Overrides Function Retrieve() As Integer
        Return MyBase.Retrieve()
    End Function

    <DispId(7)> Public Overrides Function GetFilter() As String
        Return MyBase.GetFilter()
    End Function

    <DispId(8)> Public Overrides Function SetFilter(ByVal filter As String) As Integer
        Return MyBase.SetFilter(filter)
    End Function

    <DispId(6)> Public Overrides Function SetSqlSelect(ByVal sql As String) As Integer
        Return MyBase.SetSqlSelect(sql)
    End Function

    ''' <summary>
    ''' Also hidden from COM, so it is callable only from .NET code.
    ''' </summary>
    <ComVisible(False)> Public Overrides Function BuildQuickSearchSql(ByVal searchterm As String) As String
        Return MyBase.BuildQuickSearchSql(searchterm)
    End Function
    ''' <summary>
    ''' Supplies this wrapper's underlying list object from the App's object factory; it is the only
    ''' member here that does not forward to the base.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getaddphonelist()
    End Function

#End Region

End Class
End Namespace
