' Wraps the object returned by the factory's getaddphone so COM clients can load, edit, save and
' export its rows through a fixed dispatch interface. Every row, XML and save member only forwards
' to DetailObject; they are declared again here so that ComClass, which exposes the public members
' declared on the class itself, lists them on this class's interface under the given DispIds. Load
' by ID calls AppObject.VerifyMinimumVersion first and then the late-bound internal load. The
' array form of Load hands its arguments to UpdateObject.LoadFromArray together with that Integer
' overload.
Imports System.Runtime.InteropServices

Namespace XmlApi
''' <summary>
''' The three GUIDs repeat the ClassId, InterfaceId and EventsId constants below; COM clients
''' identify the class, its interface and its events by them, so changing one breaks clients bound
''' to the old identity.
''' </summary>
<ComClass("6216e964-60b4-4d77-b27e-d7cf0c6d3513", "9dfe43d4-6bcc-4824-9b7c-c2dbff1c8c19", "3befef27-ceaf-4e5d-a6ee-de8dd2a3179a")> _
 Public Class AddPhone
    Inherits DetailObject

#Region "ComClass GUIDs"
    Public Const ClassId As String = "6216e964-60b4-4d77-b27e-d7cf0c6d3513"
    Public Const InterfaceId As String = "9dfe43d4-6bcc-4824-9b7c-c2dbff1c8c19"
    Public Const EventsId As String = "3befef27-ceaf-4e5d-a6ee-de8dd2a3179a"
#End Region

#Region "Constructors"
    ''' <summary>
    ''' COM creates objects through this parameterless constructor, which binds the instance to
    ''' App.SharedInstance.
    ''' </summary>
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub
#End Region

#Region "ComClass Methods"
    ''' <summary>
    ''' Late-bound COM callers dispatch by these DispIds, so each number must stay with its member
    ''' even if members are renamed or reordered.
    ''' </summary>
    <DispId(13)> _
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(11)> _
    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(15)> _
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(16)> _
    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(14)> _
    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(18)> _
    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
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
    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(19)> _
    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Hidden from COM. Overloads with the base signature hides DetailObject.Dispose rather than
    ''' overriding it, but since it only forwards, a call through either type reaches the base
    ''' method.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    <DispId(7)> _
    Public Overloads Overrides Function Duplicate(ByVal row As Integer) As Integer
        Return MyBase.Duplicate(row)
    End Function

    <DispId(4)> _
    Public Overloads Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord()
    End Function

    <DispId(3)> _
    Public Overloads Overrides Function Save(ByVal autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <DispId(2)> _
    Public Overloads Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function


    <DispId(6)> _
    Public Overloads Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As Date) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(5)> _
    Public Overloads Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' The fixed version string is checked first, and only then is the ID passed to the late-bound
    ''' load, whose Integer code is returned unchanged.
    ''' </summary>
    <DispId(1)> _
    Public Overloads Function Load(ByVal addPhoneID As Integer) As Integer
        AppObject.VerifyMinimumVersion("699403000")
        Return GetInternalObject.load(addPhoneID)
    End Function

    ''' <summary>
    ''' Overrides This method allows the object to be loaded from a collection of arguments.
    ''' </summary>
    ''' <param name="arguments">An array of arguments to be used to load the object.</param>
    ''' <returns>A return code indicating success or failure.</returns>
    <ComVisible(False)> _
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        ' AddressOf through the typed local binds the Load(Integer) overload that matches
        ' LoadFromArray(Of Integer), so loads made from an argument array also pass through the
        ' version check.
        Dim instance As AddPhone = Me
        Return UpdateObject.LoadFromArray(Of Integer)(arguments, AddressOf instance.Load)
    End Function

    ''' <summary>
    ''' Supplies DetailObject with the object made by getaddphone; calls through GetInternalObject,
    ''' such as load, are late-bound to it.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getaddphone
    End Function

#End Region
End Class
End Namespace
