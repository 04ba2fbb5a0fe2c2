' Describes one configured search and builds the search-type object that runs it. GetSearchType
' picks the advanced type when QueryMode is set, otherwise a report type with or without retrieval
' arguments, then gives the new object this item and the stored default arguments.
Namespace CRM.Search
Public Class SearchItem

    Public Property MainReport As String
    Public Property DataStore As WeldaVan.DataWindow.DataStore
    Public Property RetrievalArgumentsReport As String
    Public Property SearchId As String
    Public Property ObjectType As String
    Public Property DisplayName As String
    Public Property Dictionary As String
    Public Property Sequence As Integer
    Public Property Lock As Boolean
    Public Property QueryMode As Boolean
    Public Property QuickSearch As Boolean
    Public Property ListObject As ListObject
    ''' <summary>
    ''' Kept until GetSearchType hands them on; stays Nothing if SetDefaultArguments was never
    ''' called.
    ''' </summary>
    Private _defaultarguments As Object()
    Public Sub SetDefaultArguments(ByVal args As Object())

        Me._defaultarguments = args

    End Sub


    Public Function GetSearchType(ByVal searchControl As Controls.SearchControl) As Controls.SearchType

        Dim searchType As Controls.SearchType

        If Me.QueryMode Then
            searchType = New Controls.AdvancedSearchType(searchControl)
        Else
            ' Whitespace-only text counts as empty, so "  " picks BasicReportSearchType.
            If Trim(Me.RetrievalArgumentsReport) = "" Then
                searchType = New Controls.BasicReportSearchType(searchControl)
            Else
                searchType = New Controls.ReportWithArgsSearchType(searchControl)
            End If
        End If

        searchType.SetCustomSearch(Me)
        searchType.SetDefaultArguments(Me._defaultarguments)

        Return searchType

    End Function


    ''' <summary>
    ''' Anything formatting the item as text shows DisplayName.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.DisplayName
    End Function

End Class
End Namespace
