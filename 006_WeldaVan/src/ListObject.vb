' Exposes a list-style data object whose query setup, retrieval and row reads all reach one
' internal object: most members either forward unchanged to DataObject or call that object by name
' through GetInternalObject and return its result as is. A caller shapes the query with the
' select, criteria, filter, sort and limit setters, then runs Retrieve or RetrieveQuickSearch and
' reads rows through RowCount and the GetItem family. This class holds no query state of its own,
' so every setting lives in the internal object. Two members first check the running version
' through AppObject.VerifyMinimumVersion.
Imports WeldaVan.Configuration
Imports WeldaVan.ErrorHandler
Imports System.Runtime.InteropServices

<LogSection>
Public MustInherit Class ListObject
    Inherits DataObject

    ''' <summary>
    ''' Tag passed with every log line this class writes, so its messages can be grouped by section.
    ''' </summary>
    Private ReadOnly LOG_SECTION As String = FileLogger.GetLogSectionClass()

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' The numbers 1 and 2 are what SetRetrieveMethod hands to the internal object, so renumbering
    ''' changes what it receives.
    ''' </summary>
    Public Enum RetrieveMethod
        AllData = 1
        QuickSearch = 2
    End Enum

    ''' <summary>
    ''' These overrides add nothing and pass arguments and results straight through to DataObject;
    ''' they give subclasses a point to override at this level.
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

    Public Overrides Function SetSourceXml(xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    ''' <summary>
    ''' Late-bound call: the method is looked up by name at run time, so a wrong name fails only
    ''' when this line runs, not at compile time.
    ''' </summary>
    Public Overridable Function AddSelectCriteria(ByVal field As String, ByVal value As String, ByVal matchtype As Integer) As Integer
        Return GetInternalObject.addselectcriteria(field, value, matchtype)
    End Function

    Public Overridable Function AddSelectCriteriaSql(ByVal sql As String) As Integer
        Return GetInternalObject.addselectcriteriasql(sql)
    End Function

    Public Overridable Function ClearSelectCriteria() As Integer
        Return GetInternalObject.clearselectcriteria()
    End Function

    Public Overridable Function GetSqlSelect() As String
        Return GetInternalObject.getsqlselect()
    End Function

    Public Overridable Function RetrieveQuickSearch(searchTerm As String) As Integer
        Return GetInternalObject.RetrieveQuickSearch(searchTerm)
    End Function

    ''' <summary>
    ''' Unlike its neighbours, Retrieve goes through Utilities.InvokeMethod with the method name as
    ''' a string instead of a direct late-bound call.
    ''' </summary>
    Public Overridable Function Retrieve() As Integer
        Return Utilities.InvokeMethod(GetInternalObject, "retrieve")
    End Function

    Public Overridable Function GetFilter() As String
        Return GetInternalObject.getfilter()
    End Function

    Public Overridable Function SetFilter(ByVal filter As String) As Integer
        Return GetInternalObject.setfilter(filter)
    End Function

    Public Overridable Function SetSqlSelect(ByVal sql As String) As Integer
        Return GetInternalObject.setsqlselect(sql)
    End Function


    <Obsolete("You should use 'RetrieveQuickSeach() for any version since 6.99.416 EBF 107")>
    Public Overridable Function BuildQuickSearchSql(ByVal searchterm As String) As String
        Try
            ' VerifyMinimumVersion throws NotSupportedInVersionException when the running version
            ' is older than the given one, which sends control to the Catch branch.
            AppObject.VerifyMinimumVersion("699416107")
            AppObject.GetLogger.WriteLine("Build Quick Search SQL is no longer supported as of 6.99.416 EBF 107", LOG_SECTION)
            ' On a new enough version callers always get an empty string, not SQL;
            ' RetrieveQuickSearch is the path that still works there.
            Return ""
        Catch e As NotSupportedInVersionException
            AppObject.GetLogger.WriteLine("Buick Quick Search SQL is still supported until 6.99.416 EBF 107", LOG_SECTION)
            ' Only on older versions is the SQL actually built, by the internal object.
            Return GetInternalObject.buildquicksearchsql(searchterm)
        End Try
    End Function

    ''' <summary>
    ''' Members marked ComVisible(False) stay callable from .NET but are hidden from COM clients.
    ''' </summary>
    <ComVisible(False)>
    Public Overrides Function Describe(syntax As String) As String
        Return MyBase.Describe(syntax)
    End Function

    <ComVisible(False)>
    Public Function SetSort(sort As String) As Integer
        Return GetInternalObject.setsort(sort)
    End Function

    <ComVisible(False)>
    Public Function SetRetrieveLimit(top As Integer, start As Integer) As Integer
        ' Arguments keep their order, limit first and start second.
        Return GetInternalObject.SetRetrieveLimit(top, start)
    End Function

    <ComVisible(False)>
    Public Function SetSqlSort(sql As String) As Integer
        Return GetInternalObject.SetSqlSort(sql)
    End Function

    <ComVisible(False)>
    Public Overridable Function SetRetrieveMethod(method As RetrieveMethod) As Integer
        ' Not caught here: on an older version the exception reaches the caller and the internal
        ' object is never told the method.
        AppObject.VerifyMinimumVersion("699414101")
        Return GetInternalObject.SetRetrieveMethod(method)
    End Function

End Class
