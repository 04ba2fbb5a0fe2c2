' Puts an internal list object behind a COM-registered class so that COM clients can load, query
' and export rows of tabular data. The internal object comes from the application object's
' factory. Row access, XML input and output, and saving go through the ListObject base
' implementation. Select criteria, filters, SQL text, retrieval and generation from syntax are
' passed straight to the internal object. Every call returns the result of whatever it delegates
' to without change, so status codes and values come from there.
Imports System.Runtime.InteropServices

Namespace XmlApi

''' <summary>
''' The three constants give COM the class, interface and events identifiers. Changing any of them
''' breaks clients that are already registered against these values.
''' </summary>
<ComClass(SqlSyntaxList.ClassId, SqlSyntaxList.InterfaceId, SqlSyntaxList.EventsId)> _
Public Class SqlSyntaxList
    Inherits ListObject

    Public Const ClassId As String = "8059d107-354c-4ba9-af98-14c7a3fea9b7"
    Public Const InterfaceId As String = "ae2c2b01-62d2-4df5-b423-98dc504d5a2a"
    Public Const EventsId As String = "c4743c37-a868-4d8c-9c46-151a163eb421"

    ''' <summary>
    ''' COM can only create the class through a public parameterless constructor, so this one binds
    ''' the list to the shared App instance.
    ''' </summary>
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    ''' <summary>
    ''' Lets .NET callers attach the list to a specific App instead of the shared one.
    ''' </summary>
    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' The overrides from here to SaveAs only call the matching base member, so row data, XML and
    ''' saving behave exactly as in ListObject.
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
    ''' Kept off the COM surface, so only .NET code can call Dispose through this class.
    ''' </summary>
    <ComVisible(False)> _
    Public Sub Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' From here on, calls skip the base class and go directly to the internal object, and its
    ''' integer status is passed back as it is.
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
    ''' Supplies the internal object from the factory's SQL syntax list. The forwarding members
    ''' above all act on the object this returns.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return Me.AppObject.ObjectFactory.getsqlsyntaxlist()
    End Function

    ''' <summary>
    ''' Declared only on this class rather than overridden. The syntax string goes to the internal
    ''' object untouched, and its integer result comes back unchanged.
    ''' </summary>
    Public Function GenerateFromSyntax(ByVal sqlsyntax As String) As Integer
        Return Me.GetInternalObject().generatefromsyntax(sqlsyntax)
    End Function

End Class

End Namespace
