' Presents campaign activity records to COM and scripting clients through DetailObject. Nearly
' every member is a one-line forward to the base class, re-declared so that it appears on this
' class's COM interface under a stable DispId. The class-specific behaviour is limited to
' GetNewInternalObject, which obtains a campaign activity object from the App's object factory,
' and Load, which hands an integer key to that object. The array form of Load, hidden from COM,
' converts a scripted argument list into a call to the typed Load.
Imports System.Runtime.InteropServices

Namespace XmlApi
<ComClass(CampaignActivity.ClassId, CampaignActivity.InterfaceId, CampaignActivity.EventsId)> _
Public Class CampaignActivity
    Inherits DetailObject

#Region "COM GUIDs"
    ''' <summary>
    ''' Identity values for the ComClass attribute: the class, its dispatch interface and its event
    ''' interface are registered under these GUIDs, so they must not change once clients exist.
    ''' </summary>
    Public Const ClassId As String = "2711a550-bc19-4090-a789-f27be570b43f"
    Public Const InterfaceId As String = "45669ed5-fc8f-4b30-8a56-2cb08a61016f"
    Public Const EventsId As String = "2dc1e571-1826-4a5b-8333-c8f4aae8eedb"
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Default constructor that uses App.SharedInstance
    ''' </summary>
    ''' <remarks>Only valid if App.Initialize() is called prior to instantiation of this class.</remarks>
    Sub New()
        ' Routes the parameterless form through the App-taking constructor, so DetailObject
        ' receives the shared App as its only set-up input.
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
    ''' The DispId values in this region form the published COM contract and must stay unique and
    ''' fixed; none of these bodies adds behaviour beyond calling DetailObject.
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
    ''' Hidden from COM; declared Overloads so the base Dispose stays reachable through this type
    ''' from .NET code.
    ''' </summary>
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

    ''' <summary>
    ''' Row, column name and value go to the base SetItem unchanged, so validation and the returned
    ''' status come from DetailObject.
    ''' </summary>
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
    ''' Load a CampaignActivity object from the database
    ''' </summary>
    ''' <param name="id">The typed key of the CampaignActivity</param>
    <DispId(1)> _
    Public Overloads Function Load(ByVal id As Integer) As Integer
        ' Sends the key to the internal object returned by GetInternalObject and hands back its
        ' result unchanged.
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
        ' With Integer as the type argument, AddressOf Load resolves to Load(Integer), which keeps
        ' this array overload from calling itself.
        Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function


#End Region

#Region "Internal Methods"
    Protected Overrides Function GetNewInternalObject() As Object
        ' Supplies the campaign activity record object that DetailObject works on, taken from the
        ' App's factory.
        Return AppObject.ObjectFactory.getcampaignactivity()
    End Function

#End Region


End Class
End Namespace
