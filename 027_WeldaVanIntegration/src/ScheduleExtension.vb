Imports WeldaVan.Configuration
Imports WeldaVan.Extensibility

''' <summary>
''' Base for an extension that owns a set of automation schedules. A schedule belongs to the
''' extension whose assembly name is stored as its ExtensionId. Derived classes supply the concrete
''' ScheduleItem type.
''' </summary>
Public MustInherit Class ScheduleExtension
    Inherits BaseExtension

#Region "Private Member Variables"

    ''' <summary>
    ''' Stays Nothing until GetAllSchedules or CreateNewSchedule first fills it. LoadConfigurations
    ''' swaps in a new list, so lists already handed out keep their old contents.
    ''' </summary>
    Private io_configurations As List(Of ScheduleItem)
    Private io_integrationExtensionFactory As ExtensionFactory

#End Region

    ''' <summary>
    ''' This property is responsible for creating a new instance of the specific derrived class of the current schedule.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function GetNewScheduleItemInstance() As ScheduleItem

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' This function overrides the function in the base class by defining the name to be the assembly name.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetPluginName() As String
        Return GetAssemblyName()
    End Function

    ''' <summary>
    ''' This function overrides the function in the base class with a hard coded version of zero.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetPluginVersion() As String
        Return 0
    End Function

    ''' <summary>
    ''' This function creates a new schedule for a specific implementation.
    ''' </summary>
    ''' <param name="as_displayName"></param>
    ''' <param name="as_operatingCompany"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function CreateNewSchedule(as_displayName As String, as_operatingCompany As String) As ScheduleItem

        Dim lo_automationSchedule As New Integration.Models.AutomationSchedule()
        lo_automationSchedule.DisplayName = as_displayName
        lo_automationSchedule.OperatingCompanyCode = as_operatingCompany

        ' GetListOfSchedules filters on this same assembly name, so the two values must match or
        ' the new schedule is never listed.
        lo_automationSchedule.ExtensionId = GetAssemblyName()

        ' The posted object is replaced by the server's response, which carries the assigned
        ' ScheduleId. If that id is empty, reading .Value throws.
        lo_automationSchedule = _appObject.ODataHelper.PostRequest(Of Integration.Models.AutomationSchedule)("AutomationSchedules", lo_automationSchedule)
        Dim lo_newSchedule As ScheduleItem = GetNewScheduleItemInstance()
        lo_newSchedule.LoadSchedule(lo_automationSchedule.ScheduleId.Value)
        lo_newSchedule.SetIntegrationExtensionManager(Me.IntegrationExtensionManager)
        ' Rebuilds the cache so GetAllSchedules includes the new schedule. The returned item is a
        ' separate instance from the one held in the cache.
        LoadConfigurations()
        Return lo_newSchedule
    End Function

    ''' <summary>
    ''' This method is responsible for removing a schedule 
    ''' </summary>
    ''' <param name="ai_scheduleId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function RemoveSchedule(ai_scheduleId As Integer) As Long
        ' Retiring is a soft delete. The local service is stopped and removed first, and then the
        ' record is flagged Obsolete so it drops out of GetListOfSchedules.
        Dim lo_serviceManager As ServiceManager = New ServiceManager()
        ' The Integer is converted to String here and back with CInt inside GetSchedule.
        Dim lo_scheduleToBeRemoved As ScheduleItem = GetSchedule(ai_scheduleId)

        If lo_scheduleToBeRemoved IsNot Nothing Then
            'stop the schedule service if it is running 
            If lo_serviceManager.IsScheduleServiceRunningOnMachine(lo_scheduleToBeRemoved.ScheduleItemID) Then
                ' Waits up to 30 seconds for the service to stop before the install state is
                ' checked.
                lo_serviceManager.StopScheduleService(lo_scheduleToBeRemoved.ScheduleItemID, New TimeSpan(0, 0, 30))
            End If

            'uninstall the schedule if it is attached to this machine
            If lo_serviceManager.IsScheduleServiceInstalledOnMachine(lo_scheduleToBeRemoved.ScheduleItemID) Then
                lo_serviceManager.InstallScheduleService(lo_scheduleToBeRemoved.ScheduleItemID, AppObject.GetProfile(), True)
            End If
        End If

        Dim lo_automationSchedule As New Integration.Models.AutomationSchedule() With {
            .Obsolete = 1
        }

        ' Runs whether or not the local service steps did anything. Only the Obsolete field is
        ' set. The cached list is not reloaded here, so GetAllSchedules keeps returning this
        ' schedule until LoadConfigurations runs again.
        _appObject.ODataHelper.PatchRequest(Of Integration.Models.AutomationSchedule)("AutomationSchedules", ai_scheduleId, lo_automationSchedule)
        Return 1
    End Function

    ''' <summary>
    ''' This method removes a schedule based on the string id passed to the function by the caller.
    ''' </summary>
    ''' <param name="as_scheduleId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function RemoveSchedule(as_scheduleId As String) As Long
        ' CInt throws for text that is not numeric.
        Return RemoveSchedule(CInt(as_scheduleId))
    End Function


    ''' <summary>
    ''' This function gets all of the schedules and loads them into the underlying cache.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function GetAllSchedules() As List(Of ScheduleItem)
        ' The first call loads the cache. Later calls return the same list instance.
        If io_configurations Is Nothing Then
            LoadConfigurations()
        End If

        Return Me.io_configurations
    End Function

    ''' <summary>
    ''' This function gets a schedule based on the string id passed in from the caller.
    ''' </summary>
    ''' <param name="as_scheduleId"></param>
    ''' <returns>A ScheduleItem value is returned by this function.</returns>
    ''' <remarks></remarks>
    Public Function GetSchedule(as_scheduleId As String) As ScheduleItem
        ' Always builds and loads a fresh instance from the store and never reads the cached list.
        Dim lo_schedule As ScheduleItem = GetNewScheduleItemInstance()

        lo_schedule.LoadSchedule(CInt(as_scheduleId))
        lo_schedule.SetIntegrationExtensionManager(Me.IntegrationExtensionManager)

        Return lo_schedule
    End Function

    ''' <summary>
    ''' This function compiles a list of the schedule ids and then loads and adds each schedule to the internal collection.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub LoadConfigurations()
        io_configurations = New List(Of ScheduleItem)

        ' Each id costs its own LoadSchedule call, so load time grows with the number of active
        ' schedules.
        For Each scheduleID As Integer In GetListOfSchedules()
            Dim lo_schedule As ScheduleItem = GetNewScheduleItemInstance()
            lo_schedule.LoadSchedule(scheduleID)
            lo_schedule.SetIntegrationExtensionManager(Me.IntegrationExtensionManager)
            io_configurations.Add(lo_schedule)
        Next
    End Sub

    ''' <summary>
    ''' This function is responsible for retrieving a list of the schedules.
    ''' </summary>
    ''' <returns>A list of Integer values corresponding to the schedule ids will be returned by this function.</returns>
    ''' <remarks></remarks>
    Protected Overridable Function GetListOfSchedules() As List(Of Integer)
        ' Only ScheduleId is selected. Obsolete schedules and those of other extensions are
        ' excluded by the filter.
        Dim ls_schedules As String = $"AutomationSchedules?$select=ScheduleId&$filter=Obsolete eq 0 AND ExtensionId eq '{GetAssemblyName()}'"

        Dim automationSchedules As Models.AutomationSchedule() = _appObject.ODataHelper _
            .GetRequest(Of Integration.Models.AutomationSchedule)(ls_schedules).Value

        Dim llist As List(Of Integer) = New List(Of Integer)
            ' An empty result gives an empty list. Ids keep the order the server returns.
            For Each automationSchedule As Models.AutomationSchedule In automationSchedules
                llist.Add(automationSchedule.ScheduleId.Value)
            Next

        Return llist
    End Function

    ''' <summary>
    ''' This function overrides the function in the base class by defining the name to be the friendly name.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Return GetFriendlyName()
    End Function

    ''' <summary>
    ''' This method is used to sets the extension manager used for integrations.
    ''' </summary>
    ''' <param name="ao_manager">An ExtensionManager object is passed to this function by the caller.</param>
    ''' <remarks></remarks>
    Public Sub SetIntegrationExtensionManager(ao_manager As ExtensionFactory)
        Me.io_integrationExtensionFactory = ao_manager
    End Sub

    ''' <summary>
    ''' This property retrieves the extension manager used for integrations.
    ''' </summary>
    ''' <value></value>
    ''' <returns>An ExtensionManager object is returned from this property.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IntegrationExtensionManager As ExtensionFactory
        Get
            Return Me.io_integrationExtensionFactory
        End Get
    End Property

    ''' <summary>
    ''' This function creates a set of default schedules for every operating company setup.
    ''' </summary>
    ''' <returns>An enumerator of ScheduleItem objects is returned by this function.</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetDefaultSchedules() As IEnumerable(Of ScheduleItem)
        Dim llist As List(Of ScheduleItem) = New List(Of ScheduleItem)

        ' Nothing checks for existing schedules with these names, so every call adds another pair
        ' per company. Each CreateNewSchedule does a POST and a full reload, for example 3
        ' companies give 6 schedules, 6 posts and 6 reloads.
        For Each ls_operatingCompany As String In GetOperatingCompanyList()
            llist.Add(CreateNewSchedule("Manual Run", ls_operatingCompany))
            llist.Add(CreateNewSchedule("Main Service", ls_operatingCompany))
        Next
        Return llist
    End Function

    ''' <summary>
    ''' This method retrieves the currently enabled operating companies.
    ''' </summary>
    ''' <returns>An array of string values are returned by this function.  Each array element contains a reference to the operating company code.</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetOperatingCompanyList() As IEnumerable(Of String)
        Dim lo_operatingCompanies As List(Of OperatingCompany) = Me.AppObject.GetPsSystem.GetOperatingCompanies()
        ' Select is deferred, so codes are read from this list each time the result is enumerated.
        Return lo_operatingCompanies.Select(Function(x) x.Code)
    End Function

End Class
