' Base for a CRM search definition: subclasses name the object type, title, image and list object,
' and this class builds and caches what the search UI needs. Search items, operating companies,
' the list object and the search item factory are each created on first request and reused
' afterwards. The search item list begins with a quick search, whose report name comes from the
' list object's data window name, followed by the factory's custom searches for the object type.
' Dispose releases the cached list object and factory.
Namespace CRM.Search
Public MustInherit Class SearchBase
    Inherits BaseObject

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Public MustOverride Function GetObjectType() As String

    Public MustOverride Function GetTitleText() As String

    Public MustOverride Function GetMainImage() As String

    Public MustOverride Function GetNewListObject() As ListObject

    Public MustOverride Function GetCrmClientSheetName() As String
    Public MustOverride Function GetCrmClientSelectName() As String

    ''' <summary>
    ''' ReportDialog.SetSearch replaces this default with its own drilldown type.
    ''' </summary>
    Public Property DrillDownServiceType As Type = GetType(DataWindow.DrillDownService)

    Private _listObject As ListObject

    Private _searchItemFactory As SearchItemFactory

    ''' <summary>
    ''' The report name is the list object's data window name plus "_quicksearch", for example
    ''' "d_list" gives "d_list_quicksearch". The item gets its own new list object rather than the
    ''' cached one.
    ''' </summary>
    Protected Overridable Function GetNewQuickSearchItem() As SearchItem
        Dim quickSearchItem As New SearchItem

        quickSearchItem.MainReport = GetListObject.GetDataWindowObjectName & "_quicksearch"
        quickSearchItem.DisplayName = "Quick Search"
        quickSearchItem.QuickSearch = True
        quickSearchItem.ListObject = GetNewListObject()

        Return quickSearchItem
    End Function

    Private _searchItems As List(Of SearchItem)

    Protected Overridable Function GetNewSearchItems() As List(Of SearchItem)
        Dim searchItems As New List(Of SearchItem)

        Dim quickSearchItem As SearchItem = GetNewQuickSearchItem()

        ' An override can return Nothing to leave out the quick search; then only custom searches
        ' are listed.
        If Not quickSearchItem Is Nothing Then
            searchItems.Add(quickSearchItem)
        End If

        searchItems.AddRange(GetSearchItemFactory.GetCustomSearches(GetObjectType))

        Return searchItems
    End Function

    ''' <summary>
    ''' Built once and cached until Dispose clears it; later changes to the custom searches are not
    ''' seen.
    ''' </summary>
    Public Function GetSearchItems() As List(Of SearchItem)
        If _searchItems Is Nothing Then
            _searchItems = GetNewSearchItems()
        End If

        Return _searchItems
    End Function

    Private _opcoItems As List(Of WeldaVan.Configuration.OperatingCompany)

    Public Function GetOpCoItems() As List(Of WeldaVan.Configuration.OperatingCompany)
        If _opcoItems Is Nothing Then
            _opcoItems = GetNewOpCoItems()
        End If

        Return _opcoItems
    End Function

    Protected Overridable Function GetNewOpCoItems() As List(Of WeldaVan.Configuration.OperatingCompany)
        Dim opcoItems As New List(Of WeldaVan.Configuration.OperatingCompany)

        ' The first entry has an empty code and stands for all operating companies; the real
        ' companies follow it.
        opcoItems.Add(New WeldaVan.Configuration.OperatingCompany With {
                      .Code = "",
                      .Description = "All Operating Companies"})

        opcoItems.AddRange(AppObject.GetPsSystem.GetOperatingCompanies)

        Return opcoItems
    End Function

    ''' <summary>
    ''' The first call creates the list object through the subclass, and the same instance is
    ''' returned from then on.
    ''' </summary>
    Public Function GetListObject() As ListObject
        If _listObject Is Nothing Then
            _listObject = GetNewListObject()
        End If

        Return _listObject

    End Function

    Public Function GetSearchItemFactory() As SearchItemFactory

        If _searchItemFactory Is Nothing Then
            _searchItemFactory = New SearchItemFactory(AppObject)
        End If

        Return _searchItemFactory

    End Function

    ''' <summary>
    ''' Returns no internal object.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' Defaults to False; subclasses override it to return True.
    ''' </summary>
    Public Overridable Function ShowOperatingCompany() As Boolean
        Return False
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        ' Owned caches are disposed and cleared; the search item list is only dropped, not
        ' disposed.
        If disposing Then
            If Not _listObject Is Nothing Then
                _listObject.Dispose()
                _listObject = Nothing
            End If

            If Not _searchItemFactory Is Nothing Then
                _searchItemFactory.Dispose()
                _searchItemFactory = Nothing
            End If

            If Not _searchItems Is Nothing Then
                _searchItems = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stored by SetTitle; GetTitleText does not read it here.
    ''' </summary>
    Friend _title As String


    Public Sub SetTitle(title As String)
        Me._title = title
    End Sub
End Class
End Namespace
