''' <summary>
''' A schedule plug-in as an integration writes one (cf. the accounting integrations): its schedule
''' extension, its schedule item and the batch items that schedule offers. The tests load it through the
''' extension loader from the extensions folder.
''' </summary>
Public Class TestScheduleExtension
    Inherits ScheduleExtension

    ''' <summary>
    ''' The same string is returned as both the assembly name and the plug-in name. Upper-cased, it
    ''' is the extension id the tests register in dba.system_extensions.
    ''' </summary>
    Public Const Id As String = "WeldaVan.Integration.Tests.TestScheduleExtension"

    Public Sub New(app As App)
        MyBase.New(app)
    End Sub

    Public Overrides Function GetAssemblyName() As String
        Return Id
    End Function

    ''' <summary>
    ''' Each schedule item this method returns is a TestScheduleItem on the extension's App, which
    ''' carries the five test batch items.
    ''' </summary>
    Public Overrides Function GetNewScheduleItemInstance() As ScheduleItem
        Return New TestScheduleItem(AppObject)
    End Function

    Public Overrides Function GetPluginName() As String
        Return Id
    End Function

    Public Overrides Function GetPluginVersion() As String
        Return "1.0"
    End Function

    Public Overrides Function GetDeveloperName() As String
        Return "WeldaVan"
    End Function

    Public Overrides Function GetFriendlyName() As String
        Return "Test integration"
    End Function
End Class

Public Class TestScheduleItem
    Inherits ScheduleItem

    Public Sub New(app As App)
        MyBase.New(app)
    End Sub

    ''' <summary>
    ''' A new list of new items is built on each call. The tests depend on this order: index 2 is
    ''' "Stock" and "Orders" comes last.
    ''' </summary>
    Public Overrides Function GetAvailableBatchItems() As List(Of BatchIntegrationItem)
        Return New List(Of BatchIntegrationItem) From {
            New TestBatchItem(AppObject, "Currencies"), New TestBatchItem(AppObject, "Prices"),
            New TestBatchItem(AppObject, "Stock"), New TestBatchItem(AppObject, "Discounts"), New TestBatchItem(AppObject, "Orders")}
    End Function
End Class

''' <summary>Reports that it ran; "Prices" fails; "Orders" finds the CRM core refused to confirm quote 92702.</summary>
Public Class TestBatchItem
    Inherits BatchIntegrationItem

    ''' <summary>
    ''' The title alone decides what Start does.
    ''' </summary>
    Private ReadOnly _title As String

    Public Sub New(app As App, title As String)
        MyBase.New(app)
        _title = title
    End Sub

    Public Overrides Function GetTitle() As String
        Return _title
    End Function

    ''' <summary>
    ''' "Prices" throws before reporting, so it never logs "Prices imported"; the tests expect its
    ''' exception text among the run's error messages. "Orders" records the refusal of quote 92702
    ''' first and then still reports itself as imported. Every other title only reports that it was
    ''' imported.
    ''' </summary>
    Public Overrides Sub Start()
        If _title = "Prices" Then Throw New ApplicationException("The price list could not be read")
        If _title = "Orders" Then ScheduleItem.HandleOrderConfirmationFailure(92702, "The order could not be confirmed")
        OnMessage(_title & " imported")
    End Sub
End Class

''' <summary>The plug-in's integration extension: its factories are 027's own.</summary>
Public Class TestIntegrationExtension
    Inherits IntegrationExtension

    Public Const Id As String = "WeldaVan.Integration.Tests.TestIntegrationExtension"

    Public Sub New(app As App)
        MyBase.New(app)
    End Sub

    Public Overrides ReadOnly Property ExtensionName As String
        Get
            Return Id
        End Get
    End Property

    ''' <summary>
    ''' The extension answers False for every feature.
    ''' </summary>
    Public Overrides Function IsFeatureSupported(ao_feature As IntegrationFeature) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Builds a plain ConnectionManager over the given factory, with no integration-specific
    ''' behaviour.
    ''' </summary>
    Public Overrides Function GetNewConnectionManager(connectionName As String, connectionFactory As Database.ConnectionFactory) As Database.ConnectionManager
        Return New Database.ConnectionManager(connectionName, AppObject, connectionFactory)
    End Function

    Public Overrides Function GetDeveloperName() As String
        Return "WeldaVan"
    End Function

    Public Overrides Function GetFriendlyName() As String
        Return "Test integration"
    End Function

    ''' <summary>
    ''' Each call returns a new TestProductFactory, so its Accounts and Pushed start empty. A test
    ''' must keep the one instance it fills.
    ''' </summary>
    Public Overrides Function GetProductFactory() As ProductFactory
        Return New TestProductFactory(Me)
    End Function

    ''' <summary>
    ''' Returns a new one-element List on each call. ValidationTests relies on that concrete type
    ''' when it casts and takes Single.
    ''' </summary>
    Public Overrides Function GetValidationItems() As IEnumerable(Of Validation.ValidationItem)
        Return New List(Of Validation.ValidationItem) From {New ScheduleExtensionRegisteredItem(AppObject)}
    End Function
End Class

''' <summary>The plug-in's check that its schedule extension is registered; the automatic solution registers it.</summary>
Public Class ScheduleExtensionRegisteredItem
    Inherits Validation.ValidationItem

    Public Sub New(app As App)
        MyBase.New(app)
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Schedule extension registered"
        End Get
    End Property

    Protected Overrides Sub Start()
        Dim manager = AppObject.GetConnectionFactory().GetConnectionManager()
        ' The check counts rows under the upper-cased id, the same key the Register solution
        ' inserts. Any count above zero leaves ErrorList empty.
        If CInt(manager.ExecuteScalar("select count(*) from dba.system_extensions where extensionid = ?", UCase(TestScheduleExtension.Id))) > 0 Then Return
        ' Reports one error with two solutions. "Register" inserts the missing row and is the only
        ' one given an AutoApplyPriority (1). "Ask" throws SolutionFailedException when applied,
        ' so a pass that applies every solution would fail on it.
        ErrorList.Add(New Validation.ValidationErrorItem("Not registered", "The schedule extension is not registered", New List(Of Validation.SolutionItem) From {
            New Validation.SolutionItem(AppObject, "Register", "Register the schedule extension",
                Sub() manager.ExecuteNonQuery("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values (?, 'Integration:ScheduleExtension', ?, 0)",
                                              UCase(TestScheduleExtension.Id), TestScheduleExtension.Id)) With {.AutoApplyPriority = 1},
            New Validation.SolutionItem(AppObject, "Ask", "Ask the administrator", Sub() Throw New Validation.SolutionFailedException("Only by hand"))}))
    End Sub
End Class

''' <summary>The plug-in's product push: the accounts system holds the products listed in Accounts; what is pushed is recorded.</summary>
Public Class TestProductFactory
    Inherits ProductFactory

    ''' <summary>
    ''' The products the accounts system is taken to hold; DoesProductExist answers from this set
    ''' alone.
    ''' </summary>
    Public ReadOnly Accounts As New HashSet(Of String)
    ''' <summary>
    ''' Records "create &lt;prodref&gt;" or "update &lt;prodref&gt;" in call order; both push
    ''' methods return 1.
    ''' </summary>
    Public ReadOnly Pushed As New List(Of String)

    Public Sub New(extension As IntegrationExtension)
        MyBase.New(extension)
    End Sub

    Public Overrides Function DoesProductExist(opco As String, prodref As String) As Boolean
        Return Accounts.Contains(prodref)
    End Function

    Public Overrides Function CreateProduct(opco As String, prodref As String) As Integer
        Pushed.Add("create " & prodref)
        Return 1
    End Function

    Public Overrides Function UpdateProduct(opco As String, prodref As String) As Integer
        Pushed.Add("update " & prodref)
        Return 1
    End Function
End Class
