Imports System.ComponentModel
Imports System.Reflection
Imports Newtonsoft.Json

''' <summary>
''' A log section an integration offers (009's log section list): its code and what it covers.
''' </summary>
Public Class LogSection
    Public ReadOnly Property SectionCode As String
    Public ReadOnly Property Description As String

    Public Sub New(sectionCode As String, description As String)
        Me.SectionCode = sectionCode
        Me.Description = description
    End Sub
End Class

''' <summary>
''' A message an integration item or factory reports while it works.
''' </summary>
Public Class MessageEventArgs
    Inherits EventArgs

    Public ReadOnly Property Message As String

    Public Sub New(message As String)
        Me.Message = message
    End Sub
End Class

Namespace Models
    ''' <summary>
    ''' One setting of an automation schedule (OData AutomationScheduleSettings): section, name and value.
    ''' </summary>
    Public Class AutomationScheduleSetting
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property ScheduleId As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Section As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Name As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Value As String
    End Class

    ''' <summary>
    ''' An automation schedule (OData AutomationSchedules). Every field is nullable and left out of the
    ''' JSON when Nothing, so a PATCH sends only what is set (RemoveSchedule sends Obsolete alone).
    ''' </summary>
    Public Class AutomationSchedule
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property ScheduleId As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property DisplayName As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property OperatingCompanyCode As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property ExtensionId As String
        ''' <summary>The ScheduleType's number as text.</summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property RunType As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property StartTime As Date?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property EndTime As Date?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Interval As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property RunOnMonday As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property RunOnTuesday As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property RunOnWednesday As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property RunOnThursday As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property RunOnFriday As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property RunOnSaturday As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property RunOnSunday As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Obsolete As Integer?
    End Class

    ''' <summary>
    ''' A message logged against a schedule run (OData AutomationMessages): Type I, W, E or S.
    ''' </summary>
    Public Class AutomationMessage
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property MessageId As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property ScheduleId As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property ScheduleRunId As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Type As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Text As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property ImportItem As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property EntityType As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property EntityId As String
    End Class

    ''' <summary>
    ''' A CRM product (OData ProductItems), as ProductFactory and the plug-ins' product helpers read it.
    ''' </summary>
    Public Class ProductItem
        Public Property OperatingCompanyCode As String
        Public Property ProductItemId As String
        Public Property CatalogueCode As String
        ' What the plug-ins' product push (024's stock record procedure, 002's Sage product) reads; nulls are left out of a patch.
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Description As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property InternalNotes As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property DecimalSellingPrice As Decimal?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property DecimalCostPrice As Decimal?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property AlternateReference1 As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property AlternateReference2 As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property AlternateReference3 As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property AlternateReference4 As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Warranty As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property WarrantyDefault As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Barcode As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property BinLocation As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Obsolete As Integer?
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property TemplateProductItemId As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property SalesAnalysis As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property PurchaseAnalysis As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property CategoryId As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property DefaultWarehouse As String
    End Class
End Namespace

''' <summary>
''' The settings of one batch item of a schedule, kept in the schedule's settings profile under the
''' section named after the item's title: whether it runs (Active), every property marked
''' IntegrationItemSetting, and what derived settings store themselves.
''' </summary>
Public Class IntegrationItemSettings
    Inherits BaseObject
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _item As BatchIntegrationItem
    Private _visualComponent As IntegrationItemSettingsControl
    Private _active As Boolean = True

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

    Public Property Active As Boolean
        Get
            Return _active
        End Get
        Set(value As Boolean)
            If value = _active Then Return
            _active = value
            NotifyPropertyChanged("Active")
        End Set
    End Property

    Protected Sub NotifyPropertyChanged(name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    ''' <summary>Links the settings to their item and loads what the item's schedule holds for them.</summary>
    Public Sub SetIntegrationItem(item As BatchIntegrationItem)
        _item = item
        LoadSettings()
    End Sub

    Public Function GetIntegrationItem() As BatchIntegrationItem
        Return _item
    End Function

    Public ReadOnly Property GetSettingsProfile As SettingsProfile
        Get
            Return If(_item Is Nothing, Nothing, _item.GetSettingsProfile)
        End Get
    End Property

    Private Function Key(name As String) As String
        Return If(_item Is Nothing, "", _item.GetTitle()) & "/" & name
    End Function

    Protected Function LoadSetting(name As String, defaultValue As String) As String
        Dim value As String = If(GetSettingsProfile() Is Nothing, Nothing, GetSettingsProfile()(Key(name)))
        Return If(String.IsNullOrEmpty(value), defaultValue, value)
    End Function

    Protected Sub StoreSetting(name As String, value As String)
        If GetSettingsProfile() IsNot Nothing Then GetSettingsProfile()(Key(name)) = value
    End Sub

    Private Iterator Function SettingProperties() As IEnumerable(Of KeyValuePair(Of PropertyInfo, IntegrationItemSettingAttribute))
        For Each prop As PropertyInfo In Me.GetType().GetProperties()
            Dim attribute = prop.GetCustomAttribute(Of IntegrationItemSettingAttribute)()
            If attribute IsNot Nothing Then Yield New KeyValuePair(Of PropertyInfo, IntegrationItemSettingAttribute)(prop, attribute)
        Next
    End Function

    Public Overridable Function LoadSettings() As Long
        Active = LoadSetting("Active", "1") = "1"
        For Each setting In SettingProperties()
            setting.Key.SetValue(Me, LoadSetting(If(setting.Value.Name, setting.Key.Name), setting.Value.DefaultValue))
        Next
        Return 1
    End Function

    Public Overridable Function SaveSettings() As Long
        StoreSetting("Active", If(Active, "1", "0"))
        For Each setting In SettingProperties()
            StoreSetting(If(setting.Value.Name, setting.Key.Name), CStr(setting.Key.GetValue(Me)))
        Next
        Return 1
    End Function

    ''' <summary>A text for the run's start message that tells the range the item runs over; Nothing when it has none.</summary>
    Public Overridable Function GetRangeSettings() As String
        Return Nothing
    End Function

    Public Overridable Function GetNewVisualComponent() As IntegrationItemSettingsControl
        Return New IntegrationItemSettingsControl()
    End Function

    ''' <summary>Built once, linked to these settings, and disposed with them.</summary>
    Public Function GetVisualComponent() As IntegrationItemSettingsControl
        If _visualComponent Is Nothing Then
            _visualComponent = GetNewVisualComponent()
            _visualComponent.SetIntegrationItemSettings(Me)
        End If
        Return _visualComponent
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        If disposing AndAlso _visualComponent IsNot Nothing Then
            _visualComponent.Dispose()
            _visualComponent = Nothing
        End If
    End Sub
End Class

''' <summary>
''' The panel above an item's output in the schedule screen where its settings are edited.
''' </summary>
Public Class IntegrationItemSettingsControl
    Inherits UserControl

    Private _settings As IntegrationItemSettings

    Public Overridable Sub SetIntegrationItemSettings(settings As IntegrationItemSettings)
        _settings = settings
    End Sub

    Public Function GetIntegrationItemSettings() As IntegrationItemSettings
        Return _settings
    End Function
End Class

Partial Public MustInherit Class IntegrationExtension
    ''' <summary>
    ''' Creates a product in the accounting system from a template product and the CRM product's fields
    ''' (the product-dictionary path of the quote-line CreateProduct); integrations override.
    ''' </summary>
    Public Overridable Sub CreateProduct(opco As String, templateProdref As String, updateFields As Dictionary(Of String, Object))
        Throw New NotImplementedException("The function 'CreateProduct' has not been implemented.")
    End Sub

    ''' <summary>
    ''' Updates a product in the accounting system with the CRM product's fields; integrations override.
    ''' </summary>
    Public Overridable Sub UpdateProduct(opco As String, prodref As String, updateFields As Dictionary(Of String, Object))
        Throw New NotImplementedException("The function 'UpdateProduct' has not been implemented.")
    End Sub
End Class

''' <summary>
''' A batch item that works through a queue of ASyncItems on as many threads as its settings give
''' (NumberOfThreads); a derived item fills the queue in LoadItems. Its control shows the queue.
''' </summary>
Public MustInherit Class ASyncIntegrationItem
    Inherits BatchIntegrationItem

    Public Event ItemAddedToQueue As EventHandler(Of EventArgs)
    Public Event ItemRemovedFromQueue As EventHandler(Of EventArgs)
    Public Event ItemProcessed As EventHandler(Of EventArgs)
    Public Event StatusChanged As EventHandler(Of EventArgs)
    Public Event TotalItemsToLoadChanged As EventHandler(Of EventArgs)

    Private ReadOnly _queue As New Concurrent.ConcurrentQueue(Of ASyncItem)
    Private _status As String
    Private _totalItemsToLoad As Integer
    Private _itemsLoaded As Integer
    Private _itemsProcessed As Integer

    Protected Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>Puts the items to work on into the queue (AddToQueue).</summary>
    Protected MustOverride Sub LoadItems()

    Protected Sub AddToQueue(item As ASyncItem)
        _queue.Enqueue(item)
        Threading.Interlocked.Increment(_itemsLoaded)
        RaiseEvent ItemAddedToQueue(Me, EventArgs.Empty)
    End Sub

    Public ReadOnly Property QueueCount As Integer
        Get
            Return _queue.Count
        End Get
    End Property

    Public ReadOnly Property ItemsLoaded As Integer
        Get
            Return _itemsLoaded
        End Get
    End Property

    Public ReadOnly Property ItemsProcessed As Integer
        Get
            Return _itemsProcessed
        End Get
    End Property

    Public Property TotalItemsToLoad As Integer
        Get
            Return _totalItemsToLoad
        End Get
        Protected Set(value As Integer)
            _totalItemsToLoad = value
            RaiseEvent TotalItemsToLoadChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property Status As String
        Get
            Return _status
        End Get
        Protected Set(value As String)
            _status = value
            RaiseEvent StatusChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Overrides Sub Start()
        Status = "Loading"
        LoadItems()
        Status = "Processing"
        Dim threadCount As Integer = Math.Max(1, DirectCast(GetIntegrationItemSettings(), ASyncIntegrationItemSettings).NumberOfThreads)
        Dim workers As New List(Of Threading.Thread)
        For i As Integer = 1 To threadCount
            workers.Add(New Threading.Thread(AddressOf ProcessQueue) With {.IsBackground = True})
        Next
        workers.ForEach(Sub(t) t.Start())
        workers.ForEach(Sub(t) t.Join())
        Status = If(StopRequested, "Stopped", "Finished")
    End Sub

    Private Sub ProcessQueue()
        Dim item As ASyncItem = Nothing
        While Not StopRequested AndAlso _queue.TryDequeue(item)
            RaiseEvent ItemRemovedFromQueue(Me, EventArgs.Empty)
            Try
                item.Start()
            Catch ex As Exception
                OnError(ex)
            End Try
            Threading.Interlocked.Increment(_itemsProcessed)
            RaiseEvent ItemProcessed(Me, EventArgs.Empty)
        End While
    End Sub

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New ASyncIntegrationItemSettings(AppObject)
    End Function

    Protected Overrides Function GetNewVisualComponent() As IntegrationItemControl
        Return New ASyncIntegrationItemControl()
    End Function
End Class

''' <summary>
''' The licensed modules an integration's import items are offered for (018's batch items), under the names
''' the integrations use: each is the CRM module (PscrmModules) that PsSystem.IsModuleLicensed checks.
''' </summary>
Public NotInheritable Class ImportModules
    Public Const ProductItems As PscrmModules = PscrmModules.ProductsAndPricing
    Public Const StockManagement As PscrmModules = PscrmModules.InventoryRegister
    Public Const MultipleCurrencies As PscrmModules = PscrmModules.SalesLedgerIntegration
    Public Const SalesLedgerManagement As PscrmModules = PscrmModules.SalesLedgerIntegration
    Public Const PurchaseLedgerManagement As PscrmModules = PscrmModules.PurchaseLedger
    Public Const SalesHistory As PscrmModules = PscrmModules.SalesHistory
    Public Const SalesPayments As PscrmModules = PscrmModules.SalesHistory
    Public Const PurchaseHistory As PscrmModules = PscrmModules.PurchaseHistory
    Public Const PurchasePayments As PscrmModules = PscrmModules.PurchaseHistory
End Class
