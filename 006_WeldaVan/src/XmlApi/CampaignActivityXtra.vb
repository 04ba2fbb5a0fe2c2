' Exposes campaign activity extra data to COM clients as a thin wrapper over XtraObject. Every
' row, column, XML, save and clear member forwards unchanged to the base class. Only
' GetNewInternalObject and the Integer Load are specific to this class: the first asks the app's
' object factory for the backing object, and the second passes an id straight to it. The whole
' class is compiled only when TARGET_DB is not POSTGRES.
#If TARGET_DB <> "POSTGRES" Then
Imports System.Runtime.InteropServices
Namespace XmlApi
<ComClass(CampaignActivityXtra.ClassId, CampaignActivityXtra.InterfaceId, CampaignActivityXtra.EventsId)> _
Public Class CampaignActivityXtra
    Inherits XtraObject

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs fix the COM class, interface and event identities, so changing any of them
    ''' breaks clients registered against the old values.
    ''' </summary>
    Public Const ClassId As String = "cbf67c81-7e67-440e-8c6e-cfc65b94bb3f"
    Public Const InterfaceId As String = "0f631f83-898c-4510-9868-e9dd5e7b6b2e"
    Public Const EventsId As String = "c13bf143-9651-4eef-b635-51cc1fe1b2e3"
#End Region

    ''' <summary>
    ''' COM creation needs a public parameterless constructor, so this one binds the wrapper to the
    ''' shared App instance through the other constructor.
    ''' </summary>
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub
    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' DispIds are the numbers late-bound COM callers dispatch on, so each override keeps its
    ''' number even though the numbers do not follow declaration order.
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
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As DateTime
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
    ''' Kept out of COM, so only .NET callers can call this Dispose.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    <DispId(3)> _
    Public Overrides Function Save(ByVal autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <DispId(2)> _
    Public Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(6)> _
    Public Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As DateTime) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(5)> _
    Public Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function

    Protected Overrides Function GetNewInternalObject() As Object
        'PP-1348 Revamping Contact Layout: Need GetCampaignActivityxtra()
        Return Me.AppObject.ObjectFactory.getcampaignactivityxtra()

    End Function

    ''' <summary>
    ''' Returns whatever the backing object's load returns for the id; this method checks nothing
    ''' itself.
    ''' </summary>
    <DispId(1)> _
    Public Overloads Function Load(ByVal id As Integer) As Integer

        Return Me.GetInternalObject().load(id)

    End Function

    ''' <summary>
    ''' Shares DispId 1 with the Integer overload but is hidden from COM, so COM clients see only
    ''' Load(id). The delegate built from AddressOf Load binds to the Integer overload, which
    ''' LoadFromArray calls with the argument taken from the array.
    ''' </summary>
    <ComVisible(False), DispId(1)> _
    Public Overrides Function Load(ByVal arguments As Object()) As Integer
        Return UpdateObject.LoadFromArray(Of Integer)(arguments, New Func(Of Integer, Integer)(AddressOf Load))
    End Function

End Class
End Namespace
#End If
