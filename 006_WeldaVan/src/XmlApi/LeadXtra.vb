' Exposes to COM an editable record object built on the App ObjectFactory's getleadxtra result.
' Reads, writes, Save and export forward to XtraObject. Loading departs from that pattern: the id
' overload of Load calls load directly on the internal object. The array overload hands its
' arguments, together with the id overload, to UpdateObject.LoadFromArray.
Imports System.Runtime.InteropServices

Namespace XmlApi
<ComClass(LeadXtra.ClassId, LeadXtra.InterfaceId, LeadXtra.EventsId)> _
Public Class LeadXtra
    Inherits XtraObject

    ''' <summary>
    ''' These GUIDs identify the class, its interface and its events to COM through ComClass.
    ''' Changing any of them breaks clients registered against the current values.
    ''' </summary>
    Public Const ClassId As String = "8ccd8d9c-5076-4b59-a9fa-0cae44fd0f57"
    Public Const InterfaceId As String = "e62166cb-4409-4ff0-9bdd-5196327d08f1"
    Public Const EventsId As String = "eccc322f-fe5e-4001-9e25-fc06360ac0c7"

    ''' <summary>
    ''' COM creation requires a constructor without arguments. This one binds the instance to
    ''' App.SharedInstance.
    ''' </summary>
    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub


    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub


    ''' <summary>
    ''' DispIds fix how late-bound COM callers reach each member. In this class the load, write and
    ''' save members take 1 to 6, and the read, XML and export members take 8 and up.
    ''' </summary>
    <DispId(13)> _
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(11)> _
    Public Overrides Function GetItem(row As Integer, column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(15)> _
    Public Overrides Function GetItemDateTime(row As Integer, column As String) As Date
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(16)> _
    Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(14)> _
    Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(18)> _
    Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(8)> _
    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    <DispId(9)> _
    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    <DispId(10)> _
    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    <DispId(12)> _
    Public Overrides Function SetSourceXml(xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(19)> _
    Public Overrides Function SaveAs(filename As String, savetype As Integer, _
                                     includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()

    End Sub

    ''' <summary>
    ''' The autocommit flag is forwarded unchanged. Its effect is defined in XtraObject.
    ''' </summary>
    <DispId(3)> _
    Public Overrides Function Save(autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    ''' <summary>
    ''' The write members use DispIds 2, 5 and 6, and each returns the base result as an Integer.
    ''' </summary>
    <DispId(2)> _
    Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(6)> _
    Public Overrides Function SetItemDateTime(row As Integer, column As String, value As Date) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(5)> _
    Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function

    ''' <summary>
    ''' Skips XtraObject and calls load on the object from GetInternalObject, passing its result
    ''' back unchanged.
    ''' </summary>
    <DispId(1)> _
    Public Overloads Function Load(id As Integer) As Integer
        Return GetInternalObject().load(id)
    End Function

    ''' <summary>
    ''' This overload shares DispId 1 with the id overload. That works only because
    ''' ComVisible(False) keeps this overload out of the COM interface; making it visible would give
    ''' two COM members the same id.
    ''' </summary>
    <ComVisible(False)> _
    <DispId(1)> _
    Public Overrides Function Load(arguments As Object()) As Integer
        ' Passes the raw argument array and the Integer id overload of Load to LoadFromArray. The
        ' type argument Integer matches that overload's parameter and result types.
        Return UpdateObject.LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getleadxtra()
    End Function

End Class
End Namespace
