' Exposes to COM an editable record object built on what the App's ObjectFactory returns from
' getmailmerge. Creating rows, duplicating them, editing, saving, reading and exporting all
' forward to DetailObject. Load is handled here instead: the id overload calls load directly on
' the internal object. The array overload passes its arguments and the id overload on to
' UpdateObject.LoadFromArray.
Imports System.Runtime.InteropServices

Namespace XmlApi
<ComClass(MailMerge.ClassId, MailMerge.InterfaceId, MailMerge.EventsId)> _
Public Class MailMerge
    Inherits DetailObject

    ''' <summary>
    ''' ComClass publishes the class under these class, interface and events GUIDs. Clients
    ''' registered against them break if any value changes.
    ''' </summary>
    Public Const ClassId As String = "02194ade-073e-4432-83c6-c1d968898f87"
    Public Const InterfaceId As String = "f4f80776-cec5-4345-af05-aab4307155fe"
    Public Const EventsId As String = "a30e69da-7014-42e0-bf42-29484746b697"

    ''' <summary>
    ''' COM needs a constructor without arguments. This one ties every COM-created instance to
    ''' App.SharedInstance.
    ''' </summary>
    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub


    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub


    ''' <summary>
    ''' Late-bound COM callers may rely on these DispIds, so the numbers must not be reassigned.
    ''' Here load, write, record and save members take 1 to 7, and read, XML and export members take
    ''' 8 and up.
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

    ''' <summary>
    ''' ComVisible(False) hides Dispose from COM. For .NET callers it forwards to the base.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()

    End Sub

    ''' <summary>
    ''' Both Duplicate and NewRecord return the base method's Integer result unchanged. What that
    ''' number means is defined in DetailObject.
    ''' </summary>
    <DispId(7)> _
    Public Overrides Function Duplicate(row As Integer) As Integer
        Return MyBase.Duplicate(row)
    End Function

    <DispId(4)> _
    Public Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord()
    End Function

    <DispId(3)> _
    Public Overrides Function Save(autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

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
    ''' Goes around DetailObject and calls load on the object from GetInternalObject, returning
    ''' whatever that call yields.
    ''' </summary>
    <DispId(1)> _
    Public Overloads Function Load(id As Integer) As Integer
        Return GetInternalObject().load(id)
    End Function

    ''' <summary>
    ''' This overload reuses DispId 1 from the id overload. That is acceptable only because
    ''' ComVisible(False) keeps it out of the COM interface, so COM sees a single member with that
    ''' id.
    ''' </summary>
    <ComVisible(False)> _
    <DispId(1)> _
    Public Overrides Function Load(arguments As Object()) As Integer
        ' Hands the argument array and the Integer id overload of Load to LoadFromArray. The
        ' Integer type argument matches that overload's signature.
        Return UpdateObject.LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

    ''' <summary>
    ''' Supplies the object DetailObject wraps, taken from the ObjectFactory of the App given at
    ''' construction.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getmailmerge()
    End Function


End Class
End Namespace
