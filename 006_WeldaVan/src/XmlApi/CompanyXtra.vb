' Exposes the object returned by the factory's getcompanyxtra member to COM on top of XtraObject,
' with the same member set and dispatch numbering as CampaignXtra. Constructors pick the App, and
' GetNewInternalObject draws the underlying object from that App's factory. The remaining members
' forward unchanged to XtraObject, apart from Load by id, which calls the underlying object
' directly.
Imports System.Runtime.InteropServices.ComTypes
Imports System.Runtime.InteropServices

Namespace XmlApi
    ''' <summary>
    ''' Only members declared in this class enter the ComClass-generated interface, which is why the
    ''' XtraObject members are repeated here. There is no NewRecord or Duplicate, so dispatch IDs 4
    ''' and 7 stay free.
    ''' </summary>
    <ComClass(CompanyXtra.ClassId, CompanyXtra.InterfaceId, CompanyXtra.EventsId)>
    Public Class CompanyXtra
        Inherits XtraObject


#Region "COM Registration"

        ' These GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "f7ab7e76-4629-407d-8682-52b4e93d9414"
        Public Const InterfaceId As String = "07bf5274-4929-420a-8ac8-2a519853f2e4"
        Public Const EventsId As String = "45d36ada-a349-4b5d-8044-8e60e57d0be4"

#End Region

#Region "Constructors"

        ''' <summary>
        ''' COM clients create instances through this constructor, so every such instance is bound
        ''' to App.SharedInstance.
        ''' </summary>
        Public Sub New()
            Me.New(App.SharedInstance)
        End Sub

        ''' <summary>
        ''' Managed callers can pass a different App here, which decides whose factory
        ''' GetNewInternalObject draws on.
        ''' </summary>
        Public Sub New(ByVal appObject As App)
            MyBase.New(appObject)
        End Sub

#End Region

#Region "UpdateObject Wrapper Functions"

        <DispId(13)>
        Public Overrides Function ClearData() As Integer
            Return MyBase.ClearData()
        End Function

        <DispId(11)>
        Public Overrides Function GetItem(row As Integer, column As String) As String
            Return MyBase.GetItem(row, column)
        End Function

        <DispId(15)>
        Public Overrides Function GetItemDateTime(row As Integer, column As String) As Date
            Return MyBase.GetItemDateTime(row, column)
        End Function

        <DispId(16)>
        Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
            Return MyBase.GetItemFormatted(row, column)
        End Function

        <DispId(14)>
        Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
            Return MyBase.GetItemNumber(row, column)
        End Function

        <DispId(18)>
        Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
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
        Public Overrides Function SetSourceXml(xml As String) As Integer
            Return MyBase.SetSourceXml(xml)
        End Function

        <DispId(19)>
        Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
            Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
        End Function

        ''' <summary>
        ''' Hidden from COM. Because it shadows rather than overrides, calls through an
        ''' XtraObject-typed variable bypass it and run the base Dispose.
        ''' </summary>
        <ComVisible(False)>
        Public Shadows Sub Dispose()
            MyBase.Dispose()
        End Sub

#End Region

#Region "DetailObject Wrapper Functions"

        <DispId(3)>
        Public Overrides Function Save(autocommit As Boolean) As Integer
            Return MyBase.Save(autocommit)
        End Function

        <DispId(2)>
        Public Overrides Function SetItem(row As Integer, Column As String, Value As String) As Integer
            Return MyBase.SetItem(row, Column, Value)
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

#Region "Managed Code Load Function"

        ''' <summary>
        ''' load is found by name on the Object from GetInternalObject at run time, so a misspelt or
        ''' absent member, or a non-numeric return, surfaces only as a run-time error.
        ''' </summary>
        <DispId(1)>
        Public Overloads Function Load(id As Integer) As Integer
            Return GetInternalObject().load(id)
        End Function

        ''' <summary>
        ''' COM sees a single Load at DispId 1 because this array overload is ComVisible(False);
        ''' managed code reaches loading through it via LoadFromArray(Of Integer).
        ''' </summary>
        <ComVisible(False), DispId(1)>
        Public Overrides Function Load(arguments() As Object) As Integer
            Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
        End Function

#End Region

#Region "Internal Factory Creation Function"

        ''' <summary>
        ''' Factory hook: getcompanyxtra is bound late on the factory of the App chosen at
        ''' construction.
        ''' </summary>
        Protected Overrides Function GetNewInternalObject() As Object
            Return AppObject.ObjectFactory.getcompanyxtra
        End Function

#End Region
    End Class
End Namespace
