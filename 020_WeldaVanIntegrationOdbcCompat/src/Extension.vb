''' <summary>
''' The ODBC import extension (Integration:IntegrationExtension): offers the eight ODBC import items of the
''' licensed modules, as the other integrations' extensions offer theirs.
''' </summary>
Public Class IntegrationExtension
    Inherits WeldaVan.Integration.IntegrationExtension

    ''' <summary>
    ''' Binds this extension to the given app, which the methods below reach through AppObject.
    ''' </summary>
    Public Sub New(app As WeldaVan.App)
        MyBase.New(app)
    End Sub

    ''' <summary>
    ''' The parameterless form binds to WeldaVan.App.SharedInstance, so the extension can be created
    ''' without passing in an app object.
    ''' </summary>
    Public Sub New()
        MyBase.New(WeldaVan.App.SharedInstance)
    End Sub

    Public Overrides ReadOnly Property ExtensionName As String
        Get
            Return "WeldaVan.Integration.OdbcCompat.IntegrationExtension"
        End Get
    End Property

    ''' <summary>
    ''' Reports every integration feature as unsupported, whatever feature is asked about.
    ''' </summary>
    Public Overrides Function IsFeatureSupported(ao_feature As IntegrationFeature) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Builds a plain ConnectionManager from the given name and factory plus this extension's
    ''' AppObject; nothing ODBC-specific is created here.
    ''' </summary>
    Public Overrides Function GetNewConnectionManager(connectionName As String, connectionFactory As WeldaVan.Database.ConnectionFactory) As WeldaVan.Database.ConnectionManager
        Return New WeldaVan.Database.ConnectionManager(connectionName, AppObject, connectionFactory)
    End Function

    Public Overrides Function GetDeveloperName() As String
        Return "WeldaVan"
    End Function

    Public Overrides Function GetFriendlyName() As String
        Return "WeldaVan Integration to ODBC accounts"
    End Function

    Public Overrides Function FriendlyName() As String
        Return GetFriendlyName()
    End Function

    ''' <summary>
    ''' The version is taken from this assembly's own info at call time.
    ''' </summary>
    Public Overrides Function GetPluginVersion() As String
        Return My.Application.Info.Version.ToString()
    End Function

    ''' <summary>
    ''' The list is rebuilt on each call from licence checks. Products and pricing adds six items,
    ''' and each ledger module adds one; if no module is licensed, the list is empty. For example,
    ''' with only the sales ledger and purchase ledger licensed, the list holds two items.
    ''' </summary>
    Public Overrides Function GetAvailableBatchItems() As List(Of BatchIntegrationItem)
        Dim lo_list As New List(Of BatchIntegrationItem)
        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.ProductsAndPricing) Then
            lo_list.AddRange({New WarehousesImportItem(), New ProductCategoriesImportItem(), New ProductItemsImportItem(),
                              New StockLevelsImportItem(), New VatRatesImportItem(), New VatCountriesImportItem()})
        End If
        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.SalesLedgerIntegration) Then lo_list.Add(New SalesLedgersImportItem())
        If AppObject.GetPsSystem.IsModuleLicensed(PscrmModules.PurchaseLedger) Then lo_list.Add(New PurchaseLedgerImportItem())
        Return lo_list
    End Function
End Class

''' <summary>The ODBC import's schedules (Integration:ScheduleExtension).</summary>
Public Class ScheduleExtension
    Inherits WeldaVan.Integration.ScheduleExtension

    Public Sub New(app As WeldaVan.App)
        MyBase.New(app)
    End Sub

    Public Overrides Function GetAssemblyName() As String
        Return "WeldaVan.Integration.OdbcCompat.ScheduleExtension"
    End Function

    ''' <summary>
    ''' Each call returns a new ScheduleItem that shares this extension's AppObject.
    ''' </summary>
    Public Overrides Function GetNewScheduleItemInstance() As WeldaVan.Integration.ScheduleItem
        Return New ScheduleItem(AppObject)
    End Function

    ''' <summary>
    ''' The plug-in name is the same string that GetAssemblyName returns.
    ''' </summary>
    Public Overrides Function GetPluginName() As String
        Return GetAssemblyName()
    End Function

    Public Overrides Function GetPluginVersion() As String
        Return My.Application.Info.Version.ToString()
    End Function

    Public Overrides Function GetDeveloperName() As String
        Return "WeldaVan"
    End Function

    Public Overrides Function GetFriendlyName() As String
        Return "WeldaVan Integration to ODBC accounts"
    End Function
End Class

''' <summary>A schedule of ODBC imports: runs the items the extension offers.</summary>
Public Class ScheduleItem
    Inherits WeldaVan.Integration.ScheduleItem

    Public Sub New(app As WeldaVan.App)
        MyBase.New(app)
    End Sub

    ''' <summary>
    ''' Delegates to a short-lived IntegrationExtension on the same app, so a schedule sees exactly
    ''' the licence-filtered list that exists at the moment of the call. That extension is disposed
    ''' once the list has been taken.
    ''' </summary>
    Public Overrides Function GetAvailableBatchItems() As List(Of BatchIntegrationItem)
        Using lo_extension As New IntegrationExtension(AppObject)
            Return lo_extension.GetAvailableBatchItems()
        End Using
    End Function

    ''' <summary>
    ''' Returns the same extension name whatever connection module is passed in.
    ''' </summary>
    Public Overrides Function GetRequiredExtensionName(ao_module As WeldaVan.Database.ConnectionModule) As String
        Return "WeldaVan.Integration.OdbcCompat"
    End Function
End Class
