' Publishes a list of companies to COM as a wrapper over ListObject, with every public member
' forwarding its arguments and result unchanged. The members fall into query building (select
' criteria, SQL select and filter), Retrieve, and row reading and export. The underlying list
' object comes from the App's factory through GetNewInternalObject, and that App is fixed at
' construction.
Imports System.Runtime.InteropServices

Namespace XmlApi
    ''' <summary>
    ''' Dispatch numbering differs from the detail wrappers: Retrieve holds 1 and the query members
    ''' hold 2 to 8, which pushes each shared reader up by one. For example, ClearData is 14 here
    ''' but 13 in Company, and GetXml is 9 rather than 8. ComClass still needs each member declared
    ''' here in order to expose it.
    ''' </summary>
    <ComClass(CompanyList.ClassId, CompanyList.InterfaceId, CompanyList.EventsId)>
    Public Class CompanyList
        Inherits ListObject

#Region "COM Registration"

        ' These GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "80fc0128-9bb2-43a6-a9e0-d3f34707b2fe"
        Public Const InterfaceId As String = "5ed0e5dc-1af6-4141-985c-fd1c778c0464"
        Public Const EventsId As String = "fc4d58ba-33e9-4ecd-b904-dd90433d7600"

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Needed for COM activation, which can only use a public parameterless constructor; such
        ''' instances use App.SharedInstance.
        ''' </summary>
        Public Sub New()
            Me.New(App.SharedInstance)
        End Sub

        Public Sub New(ByVal appObject As App)
            MyBase.New(appObject)
        End Sub

#End Region

#Region "ListObject Wrapper Functions"

        <DispId(14)>
        Public Overrides Function ClearData() As Integer
            Return MyBase.ClearData()
        End Function

        <DispId(12)>
        Public Overrides Function GetItem(row As Integer, column As String) As String
            Return MyBase.GetItem(row, column)
        End Function

        <DispId(16)>
        Public Overrides Function GetItemDateTime(row As Integer, column As String) As Date
            Return MyBase.GetItemDateTime(row, column)
        End Function

        <DispId(17)>
        Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
            Return MyBase.GetItemFormatted(row, column)
        End Function

        <DispId(15)>
        Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
            Return MyBase.GetItemNumber(row, column)
        End Function

        <DispId(19)>
        Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
            Return MyBase.GetItemUrlEnc(row, column)
        End Function

        <DispId(9)>
        Public Overrides Function GetXml() As String
            Return MyBase.GetXml()
        End Function

        <DispId(10)>
        Public Overrides Function GetXmlDtd() As String
            Return MyBase.GetXmlDtd()
        End Function

        <DispId(11)>
        Public Overrides Function RowCount() As Integer
            Return MyBase.RowCount()
        End Function

        <DispId(13)>
        Public Overrides Function SetSourceXml(xml As String) As Integer
            Return MyBase.SetSourceXml(xml)
        End Function

        <DispId(20)>
        Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
            Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
        End Function

        ''' <summary>
        ''' ComVisible(False) keeps Dispose off the COM interface, and Shadows means a call through
        ''' a ListObject-typed reference runs the base Dispose instead.
        ''' </summary>
        <ComVisible(False)>
        Public Shadows Sub Dispose()
            MyBase.Dispose()
        End Sub

        ''' <summary>
        ''' field, value and matchtype go to ListObject unchanged; how matchtype selects a
        ''' comparison is defined there, not in this wrapper.
        ''' </summary>
        <DispId(2)>
        Public Overrides Function AddSelectCriteria(field As String, value As String, matchtype As Integer) As Integer
            Return MyBase.AddSelectCriteria(field, value, matchtype)
        End Function

        <DispId(3)>
        Public Overrides Function AddSelectCriteriaSql(sql As String) As Integer
            Return MyBase.AddSelectCriteriaSql(sql)
        End Function

        <DispId(4)>
        Public Overrides Function ClearSelectCriteria() As Integer
            Return MyBase.ClearSelectCriteria()
        End Function

        <DispId(5)>
        Public Overrides Function GetSqlSelect() As String
            Return MyBase.GetSqlSelect()
        End Function

        ''' <summary>
        ''' The Integer status comes straight from ListObject. This wrapper neither caches rows nor
        ''' checks whether any criteria were set.
        ''' </summary>
        <DispId(1)>
        Public Overrides Function Retrieve() As Integer
            Return MyBase.Retrieve()
        End Function

        <DispId(7)>
        Public Overrides Function GetFilter() As String
            Return MyBase.GetFilter()
        End Function

        <DispId(8)>
        Public Overrides Function SetFilter(filter As String) As Integer
            Return MyBase.SetFilter(filter)
        End Function

        <DispId(6)>
        Public Overrides Function SetSqlSelect(sql As String) As Integer
            Return MyBase.SetSqlSelect(sql)
        End Function
#End Region

#Region "Internal Factory Creation Function"
        ''' <summary>
        ''' Factory hook for ListObject: getcompanylist is resolved late bound on the factory of the
        ''' constructor's App.
        ''' </summary>
        Protected Overrides Function GetNewInternalObject() As Object
            Return AppObject.ObjectFactory.getcompanylist
        End Function
#End Region

    End Class
End Namespace
