' Wraps campaign records for COM and scripting clients on top of DetailObject, in the same pattern
' as the other record wrappers in this namespace. The public data methods add no logic: each one
' forwards to the base class and exists so it can be published under a fixed DispId.
' GetNewInternalObject decides which record type the base class works on by asking the App's
' object factory for a campaign object. Load passes a single integer key to that internal object,
' and the array overload unpacks scripted arguments into the same call.
Imports System.Runtime.InteropServices

Namespace XmlApi
<ComClass(Campaign.ClassId, Campaign.InterfaceId, Campaign.EventsId)> _
Public Class Campaign
    Inherits DetailObject

#Region "COM GUIDs"
    ''' <summary>
    ''' The three GUIDs are read by the ComClass attribute and define the registered COM identity;
    ''' existing COM clients depend on them staying the same.
    ''' </summary>
    Public Const ClassId As String = "a3139c1c-78f2-47a6-9205-c073006e1748"
    Public Const InterfaceId As String = "7d882dd9-9727-4d69-8d48-9c419a513ed4"
    Public Const EventsId As String = "69948e44-5816-47ac-89f2-f0fdbfb97b68"
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Default constructor that uses App.SharedInstance
    ''' </summary>
    ''' <remarks>Only valid if App.Initialize() is called prior to instantiation of this class.</remarks>
    Sub New()
        ' Delegates to the constructor that takes an App, so construction has one path into
        ' DetailObject.
        Me.New(App.SharedInstance)
    End Sub
    ''' <summary>
    ''' Constructor that uses an App instance as a parameter
    ''' </summary>
    ''' <param name="appObject">Instance to the WeldaVan.XmlApi App object</param>
    Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub
#End Region

#Region "COM Exposed Methods"
    ''' <summary>
    ''' Dispatch IDs here are what late-bound COM callers bind to, so renumbering or reusing one
    ''' breaks existing scripts even though the body is a plain forward to DetailObject.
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

    ''' <summary>
    ''' All three arguments, including the save type code and the header flag, go to the base SaveAs
    ''' unchanged, so their meaning is defined there.
    ''' </summary>
    <DispId(19)> _
    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    <DispId(7)> _
    Public Overrides Function Duplicate(ByVal row As Integer) As Integer
        Return MyBase.Duplicate(row)
    End Function

    <DispId(4)> _
    Public Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord()
    End Function

    <DispId(3)> _
    Public Overrides Function Save(ByVal autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <DispId(2)> _
    Public Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(6)> _
    Public Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As Date) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(5)> _
    Public Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Load a Campaign object from the database
    ''' </summary>
    ''' <param name="id">The typed key of the Campaign</param>
    <DispId(1)> _
    Public Overloads Function Load(ByVal id As Integer) As Integer
        ' Passes the key to the internal object from GetInternalObject and returns its result as
        ' this method's status.
        Return GetInternalObject.Load(id)
    End Function

    ''' <summary>
    ''' Load from an array
    ''' </summary>
    ''' <param name="arguments"></param>
    ''' <returns></returns>
    ''' <remarks>Used by scripting languages</remarks>
    <ComVisible(False), DispId(1)> _
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        ' The Integer type argument selects the Load(Integer) overload for AddressOf, so the
        ' unpacked argument reaches the typed Load instead of this method again.
        Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function


#End Region

#Region "Internal Methods"
    Protected Overrides Function GetNewInternalObject() As Object
        ' Gives DetailObject a campaign record object from the App's factory; this line alone
        ' decides which entity the wrapper handles.
        Return AppObject.ObjectFactory.getcampaign()
    End Function

#End Region


End Class

End Namespace
