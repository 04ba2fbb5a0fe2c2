' Exposes the object from the factory's getxmlapioptionsadmin to COM clients, keyed by a String
' report ID rather than a number. The row, XML and save members only forward to DetailObject; they
' are declared again so that ComClass puts them on this class's interface under fixed DispIds.
' Load with a report ID calls the late-bound internal load directly. The array form hands its
' arguments to UpdateObject.LoadFromArray together with that String overload.
Imports System.Runtime.InteropServices

Namespace XmlApi
''' <summary>
''' These GUIDs repeat the ClassId, InterfaceId and EventsId constants; COM clients identify the
''' class and its interfaces by them, so a change breaks clients bound to the old identity.
''' </summary>
<ComClass("80c1f225-2440-4d60-93af-8204baca51d2", "605fdace-796d-47a5-98fb-d2135310174d", "86f9e772-faf9-44b6-86d6-2cdb856594af")> _
 Public Class XMLAPIOption
    Inherits DetailObject

#Region "ComClass GUIDs"
    Public Const ClassId As String = "80c1f225-2440-4d60-93af-8204baca51d2"
    Public Const InterfaceId As String = "605fdace-796d-47a5-98fb-d2135310174d"
    Public Const EventsId As String = "86f9e772-faf9-44b6-86d6-2cdb856594af"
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
    ''' Late-bound COM callers dispatch by these DispIds, so each number must stay with its member;
    ''' the numbering matches AddPhone's member for member.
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
    ''' Kept off the COM interface; it only forwards to DetailObject.Dispose.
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
    ''' <summary>
    ''' Supplies DetailObject with the object made by getxmlapioptionsadmin, which the late-bound
    ''' load below calls.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getxmlapioptionsadmin
    End Function

    ''' <summary>
    ''' No version check or conversion is done; the report ID goes straight to the internal load,
    ''' and its code is returned unchanged.
    ''' </summary>
    <DispId(1)> _
    Public Overloads Function Load(ByVal reportId As String) As Integer
        Return GetInternalObject.load(reportId)
    End Function

    ''' <summary>
    ''' Hidden from COM, so its DispId 1 does not compete with Load(String) on the interface. The Of
    ''' String type argument lets AddressOf bind the String overload.
    ''' </summary>
    <ComVisible(False)> _
    <DispId(1)> _
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        Dim instance As XMLAPIOption = Me
        Return UpdateObject.LoadFromArray(Of String)(arguments, AddressOf instance.Load)
    End Function

#End Region
End Class
End Namespace
