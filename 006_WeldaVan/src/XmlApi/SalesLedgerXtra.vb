' Exposes a sales-ledger Xtra record to COM clients as a creatable class built on XtraObject. Its
' members forward to the base class only to carry this class's DispIds. The exception is Load,
' which calls load with opco and sledgercode on the object from GetInternalObject(). Its DispIds
' differ from SalesLedger's for members of the same name (GetXml is 8 here and 9 there), so
' numbers must not be copied between the classes. It has no NewRecord, Duplicate or model-creation
' members.
Imports System.Runtime.InteropServices

Namespace XmlApi
''' <summary>
''' These GUIDs must stay identical to ClassId, InterfaceId and EventsId below, in the same order.
''' </summary>
<ComClass("44214dfd-6a06-4578-9a7c-13e78dc2a6ee", "9d5ec733-1020-409a-a430-310c09cb3d45", "a4ac5381-acb4-4766-a29b-034942556080")>
Public Class SalesLedgerXtra
    Inherits XtraObject
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "44214dfd-6a06-4578-9a7c-13e78dc2a6ee"
    Public Const InterfaceId As String = "9d5ec733-1020-409a-a430-310c09cb3d45"
    Public Const EventsId As String = "a4ac5381-acb4-4766-a29b-034942556080"
#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        ' Instances created through COM all share App.SharedInstance.
        Me.New(App.SharedInstance)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SalesLedgerXtra" /> class with 
    ''' the specified app object.
    ''' </summary>
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' ClearData is DispId 13 here, against 14 on SalesLedger and SalesLedgerList. Each number must
    ''' stay unique within this interface.
    ''' </summary>
    <DispId(13)>
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(11)>
    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(15)>
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As DateTime
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(16)>
    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(14)>
    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(18)>
    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(8)>
    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    <DispId(9)>
    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    <DispId(10)>
    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    <DispId(12)>
    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(19)>
    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

#Region " IDisposable Support "

    ''' <summary>
    ''' Hidden from COM. It is declared Overloads rather than Overrides and only calls the base
    ''' Dispose.
    ''' </summary>
    <ComVisible(False)>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

#End Region

#Region " Xtra Object "

    ''' <summary>
    ''' Save and the setters below pass their arguments unchanged to XtraObject. DispId 4 is not
    ''' assigned in this interface.
    ''' </summary>
    <DispId(3)>
    Public Overrides Function Save(autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <DispId(2)>
    Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(6)>
    Public Overrides Function SetItemDateTime(row As Integer, column As String, value As Date) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(5)>
    Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function

#End Region

    ''' <summary>
    ''' Load takes DispId 1 here rather than 2 as on SalesLedger. The array overload below shares
    ''' the number but is hidden from COM.
    ''' </summary>
    <DispId(1)>
    Public Overloads Function Load(ByVal opco As String, ByVal sledgercode As String) As Integer

        Return GetInternalObject().load(opco, sledgercode)

    End Function

    <ComVisible(False)>
    <DispId(1)>
    Public Overrides Function Load(arguments() As Object) As Integer

        ' The type arguments (String, String) make AddressOf Load bind to the two-string overload
        ' above.
        Return LoadFromArray(Of String, String)(arguments, AddressOf Load)

    End Function

    Protected Overrides Function GetNewInternalObject() As Object

        ' Typed as Object, so the object from getsledgerxtra() is used through calls resolved by
        ' name at run time, such as load.
        Return AppObject.ObjectFactory.getsledgerxtra()

    End Function

End Class
End Namespace
