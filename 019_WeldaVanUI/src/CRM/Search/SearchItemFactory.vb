' Builds SearchItem records for custom searches and report searches from cached data stores
' supplied by the cache manager. Each lookup filters its cache on object type or report id,
' combined with a dictionary clause. That clause limits results to rows tagged 'default' plus rows
' tagged with the current user's dictionary from the cached user list. The user's dictionary is
' read once and reused until the current user ID no longer matches the cached user code.
Imports WeldaVan.Configuration
Imports WeldaVan.DataWindow
Imports System.Windows.Forms

Namespace CRM.Search
Public Class SearchItemFactory
    Inherits BaseObject

    'Accessed via procedure GetDictionary
    Private _userCode As String
    ''' <summary>
    ''' Paired with _userCode: both are set together in GetDictionary and describe the same user.
    ''' </summary>
    Private _dictionary As String

    Public Function GetDictionaryFilterString() As String

        ' Produces a lowercased filter clause. For example, the dictionary SALES gives (dictionary
        ' = 'default' OR dictionary = 'sales').
        Return "(dictionary = 'default' OR dictionary = '" & LCase(GetDictionary()) & "')"

    End Function

    Private Function GetDictionary() As String
        'Retreive the dictionary for the current user.  Use a private variable to improve performance, however
        'this private variable must be refreshed if the user code changes.
        If _userCode <> AppObject.GetUserID() Then
            ' This is reached only when the current user ID differs from the cached _userCode.
            Using userList As DataStoreLite = GetCacheManager().GetDataStoreLite(New WeldaVan.Configuration.CacheManager.LoadCachedDataStoreLiteParameters With {
                .Name = "d_cache_userlist",
                .DependantSections = {"datavalues\user"}
            })
                userList.SetFilter("usercode = '" & LCase(AppObject.GetUserID()) & "'")
                ' Row 1 of the filtered user list supplies both the cached user code and the
                ' dictionary.
                _userCode = userList.GetItem(1, "usercode")
                _dictionary = userList.GetItem(1, "dictionary")
            End Using
        End If

        Return _dictionary

    End Function

#Region "Get Custom Searches"

    Public Sub New()
        Me.New(App.SharedInstance())
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Each call returns a store that the caller disposes, as both GetCustomSearch methods do with
    ''' Using.
    ''' </summary>
    Public Function GetCustomSearchReport() As DataStoreLite

        Dim cache As CacheManager = GetCacheManager()

        Return cache.GetDataStoreLite(New WeldaVan.Configuration.CacheManager.LoadCachedDataStoreLiteParameters With {
            .Name = "d_cache_customsearch",
            .DependantSections = {"datavalues\customsearch"}
        })

    End Function

    ''' <summary>
    ''' Returns the custom searches for an object type that are visible through the user's
    ''' dictionaries, in the order of the filtered store. A type with no rows gives an empty list.
    ''' </summary>
    Public Function GetCustomSearches(ByVal as_objectType As String) As List(Of SearchItem)

        Dim customSearchReport As DataStoreLite

        customSearchReport = GetCustomSearchReport()

        Using customSearchReport

            'Make sure the Case sensitive setting is false, so you can search for
            'company or Company or COMPANY and get the same datarow returned.
            customSearchReport.DataTable.CaseSensitive = False

            customSearchReport.SetFilter("(objecttype = '" & LCase(as_objectType) & "') AND " & GetDictionaryFilterString())

            Dim customSearches As List(Of SearchItem)

            customSearches = GetCustomSearches(customSearchReport)

            Return customSearches

        End Using

    End Function


    ''' <summary>
    ''' Returns the first custom search that matches both object type and search id within the
    ''' user's dictionaries, or Nothing if no row matches.
    ''' </summary>
    Public Function GetCustomSearch(ByVal objectType As String, ByVal searchId As String) As SearchItem

        Dim customSearchReport As DataStoreLite

        customSearchReport = GetCustomSearchReport()

        Using customSearchReport

            customSearchReport.SetFilter("(objecttype = '" & LCase(objectType) & "' AND searchid = '" & LCase(searchId) & "') AND " & GetDictionaryFilterString())

            Dim customSearches As List(Of SearchItem)
            customSearches = GetCustomSearches(customSearchReport)

            If customSearches.Count >= 1 Then
                Return customSearches.Item(0)
            Else
                Return Nothing
            End If

        End Using

    End Function

    ''' <summary>
    ''' Maps each row of a store that has already been filtered to a SearchItem, reading rows 1 to
    ''' RowCount, so an empty store gives an empty list. Lock and QueryMode become True only for the
    ''' exact string "1"; any other value, such as "0" or an empty string, gives False.
    ''' </summary>
    Private Function GetCustomSearches(ByVal ao_report As DataStoreLite) As List(Of SearchItem)

        Dim customSearches As New List(Of SearchItem)
        Dim customSearchDict As New Dictionary(Of String, Integer)
        Dim customSearch As SearchItem
        Dim li_index As Integer

        Dim li_rowCount As Integer

        li_rowCount = ao_report.RowCount()

        For li_index = 1 To li_rowCount
            customSearch = New SearchItem
            customSearch.SearchId = ao_report.GetItem(li_index, "searchid")
            customSearch.ObjectType = ao_report.GetItem(li_index, "objecttype")
            customSearch.DisplayName = ao_report.GetItem(li_index, "displayname")
            customSearch.Dictionary = ao_report.GetItem(li_index, "dictionary")
            customSearch.RetrievalArgumentsReport = ao_report.GetItem(li_index, "argumentsform")
            customSearch.MainReport = ao_report.GetItem(li_index, "reportid")
            customSearch.Sequence = ao_report.GetItem(li_index, "sequence")
            If ao_report.GetItem(li_index, "lock") = "1" Then
                customSearch.Lock = True
            Else
                customSearch.Lock = False
            End If
            If ao_report.GetItem(li_index, "querymode") = "1" Then
                customSearch.QueryMode = True
            Else
                customSearch.QueryMode = False
            End If

            customSearches.Add(customSearch)

        Next

        Return customSearches

    End Function
#End Region

#Region "Get Report Searches for the search screen."

    ''' <summary>
    ''' Builds a plain report item in the default dictionary, with no arguments form and query mode
    ''' off. The reportId overload falls back to this item when the menu has no matching row.
    ''' </summary>
    Public Function GetDatabaseReportSearchItem(ByVal reportid As String, ByVal displayname As String) As SearchItem

        Dim reportItem As New SearchItem

        With reportItem

            .SearchId = reportid
            .ObjectType = "report"
            .DisplayName = displayname
            .Dictionary = "default"
            .RetrievalArgumentsReport = ""
            .MainReport = reportid
            .Sequence = 0
            .Lock = False
            .QueryMode = False

        End With

        Return reportItem

    End Function

    ''' <summary>
    ''' Shared builder for report items. SearchId and MainReport both take the report id, and
    ''' Sequence is 0.
    ''' </summary>
    Private Function GetCustomReportSearchItem(ByVal reportId As String, ByVal displayName As String, ByVal dictionary As String, ByVal argumentsForm As String, ByVal queryMode As Boolean) As SearchItem

        Dim reportItem As New SearchItem

        With reportItem

            .SearchId = reportId
            .ObjectType = "report"
            .DisplayName = displayName
            .Dictionary = dictionary
            .RetrievalArgumentsReport = argumentsForm
            .MainReport = reportId
            .Sequence = 0
            .Lock = False
            .QueryMode = queryMode

        End With

        Return reportItem

    End Function

    ''' <summary>
    ''' Reads row 1 of a report store that has already been retrieved. The store is kept on the item
    ''' so it can be reached later through DataStore.
    ''' </summary>
    Public Function GetCustomReportSearchItem(ByVal report As WeldaVan.DataWindow.DataStore) As SearchItem

        Dim reportItem As SearchItem = Me.GetCustomReportSearchItem(report.GetItem(1, "reportid"), report.GetItem(1, "displayname"),
                                          report.GetItem(1, "dictionary"), report.GetItem(1, "argumentsform"),
                                          report.GetItem(1, "querymode") = "1")

        reportItem.DataStore = report

        Return reportItem

    End Function

    ''' <summary>
    ''' Looks up a report in the cached reports menu within the user's dictionaries. An unknown
    ''' report still yields an item, with an empty display name, rather than Nothing.
    ''' </summary>
    Public Function GetCustomReportSearchItem(ByVal reportId As String) As SearchItem

        Using reportsMenu As DataStoreLite = GetCacheManager().GetDataStoreLite(New WeldaVan.Configuration.CacheManager.LoadCachedDataStoreLiteParameters With {
                .Name = "d_cache_reportsmenu",
                .DependantSections = {"datavalues\system_reportsmenu"}
            })
        With reportsMenu

            .SetFilter("(reportid = '" & LCase(reportId) & "') AND " & GetDictionaryFilterString())

            ' Returning inside the With block still leaves the Using block, so reportsMenu is
            ' disposed on both return paths.
            If .RowCount = 0 Then
                Return GetDatabaseReportSearchItem(reportId, "")
            End If

            Return GetCustomReportSearchItem(.GetItem(1, "reportid"), .GetItem(1, "displayname"),
                                             .GetItem(1, "dictionary"), .GetItem(1, "argumentsform"),
                                             .GetItem(1, "querymode") = "1")

        End With
        End Using

    End Function

#End Region

    Protected Overrides Function GetNewInternalObject() As Object
        Return ""
    End Function

End Class
End Namespace
