' Gives COM clients a user list through the same wrapper pattern as the other list classes. An
' internal object from the application factory holds the state. Row reads, XML and saving run
' through the ListObject base. Criteria, filter, SQL and retrieval calls are passed directly to
' the internal object. A password helper is available only to .NET callers. Return values from the
' base or the internal object pass through without change.
Imports System.Runtime.InteropServices

Namespace XmlApi

''' <summary>
''' These identifiers register the class, interface and events with COM. Existing clients depend on
''' them staying fixed.
''' </summary>
<ComClass(UserList.ClassId, UserList.InterfaceId, UserList.EventsId)> _
Public Class UserList
    Inherits ListObject

    Public Const ClassId As String = "12a2d089-29d5-43c1-aa78-a94fca350577"
    Public Const InterfaceId As String = "1c904787-d686-4ee7-b61a-e315ddf1f037"
    Public Const EventsId As String = "6c626c2a-72d5-40c7-bf7f-864badccdf65"

    ''' <summary>
    ''' This parameterless constructor lets COM create the list, and it uses the shared App
    ''' instance.
    ''' </summary>
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    ''' <summary>
    ''' An explicit App lets .NET callers use an application object other than the shared one.
    ''' </summary>
    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Each override down to SaveAs calls the same base member, so nothing here changes
    ''' ListObject's behaviour.
    ''' </summary>
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
        Return MyBase.GetItemDateTime(row, column)
    End Function

    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Hidden from COM, so only .NET code can call Dispose through this class.
    ''' </summary>
    <ComVisible(False)> _
    Public Sub Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' These members bypass the base class and call the internal object directly, returning its
    ''' status code unaltered.
    ''' </summary>
    Public Overrides Function AddSelectCriteria(ByVal field As String, ByVal value As String, ByVal matchtype As Integer) As Integer
        Return Me.GetInternalObject().addselectcriteria(field, value, matchtype)
    End Function

    Public Overrides Function AddSelectCriteriaSql(ByVal sql As String) As Integer
        Return Me.GetInternalObject().addselectcriteriasql(sql)
    End Function

    Public Overrides Function ClearSelectCriteria() As Integer
        Return Me.GetInternalObject().clearselectcriteria()
    End Function

    Public Overrides Function GetSqlSelect() As String
        Return Me.GetInternalObject().getsqlselect()
    End Function

    Public Overrides Function Retrieve() As Integer
        Return Me.GetInternalObject().retrieve()
    End Function

    Public Overrides Function GetFilter() As String
        Return Me.GetInternalObject().getfilter()
    End Function

    Public Overrides Function SetFilter(ByVal filter As String) As Integer
        Return Me.GetInternalObject().setfilter(filter)
    End Function

    Public Overrides Function SetSqlSelect(ByVal sql As String) As Integer
        Return Me.GetInternalObject().setsqlselect(sql)
    End Function

    ''' <summary>
    ''' The factory's user list becomes the internal object that every forwarded call in this class
    ''' acts on.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return Me.AppObject.ObjectFactory.getuserlist()
    End Function

    ''' <summary>
    ''' Not visible to COM, so only .NET callers can request a generated password. The user code is
    ''' passed through, and the internal object's string is returned as it is.
    ''' </summary>
    <ComVisible(False)> _
    Public Function GenerateUserPassword(ByVal usercode As String) As String
        Return Me.GetInternalObject().GenerateUserPassword(usercode)
    End Function

End Class

End Namespace
