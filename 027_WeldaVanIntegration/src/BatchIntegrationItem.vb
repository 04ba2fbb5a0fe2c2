' Provides the base for a batch integration job: subclasses supply Start and GetTitle, and a
' caller runs PreStart, then Start, then PostFinish. PreStart resets the counters, stamps the
' start time and raises a cancellable Starting event. PostFinish stamps the end time, reports a
' status line and raises Finished. The settings object and the visual control are created on first
' request through overridable factories and bound back to this item, and Reset disposes them so
' they are rebuilt. Once Initialise(ScheduleItem) has attached a schedule item, the stop flag and
' the operating company come from it, and messages, errors and status lines go to the app logger
' before their events are raised.
Imports System.ComponentModel
Imports WeldaVan.ErrorHandler

Public MustInherit Class BatchIntegrationItem
    Inherits BaseObject

    Public Event Starting As EventHandler(Of CancelEventArgs)
    Public Event Finished As EventHandler
    Public Event Message As EventHandler(Of MessageEventArgs)
    Public Event IntegrationError As EventHandler(Of ErrorEventArgs)
    Public Event StatusMessage As EventHandler(Of MessageEventArgs) 'The job status

    ''' <summary>
    ''' Created by GetIntegrationItemSettings on first use; Reset and Dispose dispose it and clear
    ''' it.
    ''' </summary>
    Private io_integrationItemSettings As IntegrationItemSettings
    ''' <summary>
    ''' Created by GetVisualComponent on first use; Reset and Dispose dispose it and clear it.
    ''' </summary>
    Private io_visualComponent As IntegrationItemControl
    Private is_operatingCompany As String
    Private is_instanceId As String
    Protected idt_startTime As Date
    Protected idt_endTime As Date

    ''' <summary>
    ''' Set only by Initialise(ScheduleItem); while set, StopRequested and OperatingCompany read
    ''' from it.
    ''' </summary>
    Private io_scheduleItem As ScheduleItem

    ''' <summary>
    ''' Backs StopRequested only while no schedule item is attached.
    ''' </summary>
    Private ib_stopRequested As Boolean
    ''' <summary>
    ''' Created by GetCompression on first call; only Dispose releases it.
    ''' </summary>
    Private io_compression As Compression
    Private io_settingsProfile As SettingsProfile

    Private disposedValue As Boolean = False


    Public MustOverride Sub Start()


    Public MustOverride Function GetTitle() As String


    Protected Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' An empty hook; nothing in this class calls it.
    ''' </summary>
    Public Overridable Sub Finish()

    End Sub

    ''' <summary>
    ''' Override to supply a subclass-specific control; it runs only when no control is cached,
    ''' which is once per Reset.
    ''' </summary>
    Protected Overridable Function GetNewVisualComponent() As IntegrationItemControl
        Return New IntegrationItemControl()
    End Function

    Protected Overridable Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New IntegrationItemSettings(AppObject)
    End Function

    ''' <summary>
    ''' Creates the Compression object on first call and returns the same instance after that.
    ''' </summary>
    Protected Function GetCompression() As Compression
        If io_compression Is Nothing Then
            io_compression = New Compression(Me.AppObject)
        End If
        Return io_compression
    End Function

    ''' <summary>
    ''' Once a schedule item is attached, reads and writes go to it, so a stop set on either side is
    ''' seen by both; before that the local flag is used.
    ''' </summary>
    Public Overridable Property StopRequested As Boolean
        Get
            If io_scheduleItem IsNot Nothing Then
                Return io_scheduleItem.StopRequested
            Else
                Return ib_stopRequested
            End If
        End Get
        Set(value As Boolean)
            If io_scheduleItem IsNot Nothing Then
                io_scheduleItem.StopRequested = value
            Else
                ib_stopRequested = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Compression is not touched here, so it survives a Reset and is released only by Dispose.
    ''' </summary>
    Public Overridable Sub Reset()
        If io_visualComponent IsNot Nothing Then
            io_visualComponent.Dispose()
        End If
        io_visualComponent = Nothing

        If io_integrationItemSettings IsNot Nothing Then
            io_integrationItemSettings.Dispose()
        End If
        io_integrationItemSettings = Nothing
    End Sub

    Public Overridable Function GetVisualComponent() As IntegrationItemControl
        If io_visualComponent Is Nothing Then
            io_visualComponent = GetNewVisualComponent()
            ' Binds the new control back to this item before anyone else receives it.
            io_visualComponent.SetIntegrationItem(Me)
        End If
        Return io_visualComponent
    End Function

    Public Property InstanceId() As String
        Get
            Return is_instanceId
        End Get
        Set(value As String)
            is_instanceId = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False when a Starting handler cancelled, so the caller does not start the item.
    ''' </summary>
    Public Function PreStart() As Boolean
        ' The counters are zeroed before Starting is raised, so handlers and the run start from 0.
        ErrorCount = 0
        MessageCount = 0
        Dim lo_startingArgs As New CancelEventArgs()
        OnStarting(lo_startingArgs)
        ' Cancel starts False; if any Starting handler sets it to True, this returns False.
        Return Not lo_startingArgs.Cancel
    End Function

    Public Sub PostFinish()
        OnFinished(New EventArgs())
    End Sub

    Public Property OperatingCompany As String
        Get
            ' A value that was set explicitly wins; otherwise the first read copies the schedule
            ' item's value and keeps it.
            If is_operatingCompany Is Nothing And io_scheduleItem IsNot Nothing Then
                is_operatingCompany = io_scheduleItem.OperatingCompany
            End If
            Return is_operatingCompany
        End Get
        Set(value As String)
            is_operatingCompany = value
        End Set
    End Property

    Public ReadOnly Property ScheduleItem As ScheduleItem
        Get
            Return io_scheduleItem
        End Get
    End Property


    Public Overridable Function GetIntegrationItemSettings() As IntegrationItemSettings
        If io_integrationItemSettings Is Nothing Then
            io_integrationItemSettings = GetNewIntegrationItemSettings()
            io_integrationItemSettings.SetIntegrationItem(Me)
        End If
        Return io_integrationItemSettings
    End Function

    Protected Overridable Sub OnStarting(ByVal e As CancelEventArgs)
        ' The start time is stamped before the event, so Starting handlers can already read
        ' StartTime.
        idt_startTime = Now()
        RaiseEvent Starting(Me, e)
    End Sub

    Protected Overridable Sub OnFinished(ByVal e As EventArgs)
        idt_endTime = Now()
        ' The end time is stamped first so it appears here; a title of Orders gives: Item "Orders"
        ' started at <StartTime> and completed at <EndTime>.
        OnStatusUpdated("Item """ & GetTitle() & """ started at " & StartTime & " and completed at " & EndTime)
        RaiseEvent Finished(Me, e)
    End Sub

    Protected Sub OnMessage(ByVal ls_message As String)
        AppObject.GetLogger.WriteLine("Integration Message: " & ls_message, "batchintegrationitem.message")

        RaiseEvent Message(Me, New MessageEventArgs(ls_message))
    End Sub

    Protected Sub OnError(ByVal ex As Exception)
        ' Wraps the exception so both overloads log and raise through the overridable version.
        OnError(New ErrorObject(ex))
    End Sub

    Protected Overridable Sub OnError(ByVal errorObject As ErrorObject)
        AppObject.GetLogger.WriteLine("Integration Error: " & errorObject.ToString(), "batchintegrationitem.message")

        RaiseEvent IntegrationError(Me, New ErrorEventArgs(errorObject))
    End Sub

    Protected Sub OnStatusUpdated(ByVal ls_message As String)
        AppObject.GetLogger.WriteLine("Status Message: " & ls_message, "batchintegrationitem.message")

        RaiseEvent StatusMessage(Me, New MessageEventArgs(ls_message))
    End Sub

    Public Overridable Sub Initialise()
        ' Forces the settings object to be created now rather than on first request.
        GetIntegrationItemSettings()
    End Sub

    Public Overridable Sub Initialise(ao_scheduleItem As ScheduleItem)
        io_scheduleItem = ao_scheduleItem
        ' The profile is taken before Initialise() runs, so settings creation can already read
        ' GetSettingsProfile; a Nothing argument fails here.
        io_settingsProfile = io_scheduleItem.GetSettingsProfile
        Initialise()
    End Sub


    ''' <summary>
    ''' Returns Nothing until Initialise(ScheduleItem) has run.
    ''' </summary>
    Public ReadOnly Property GetSettingsProfile As SettingsProfile
        Get
            Return io_settingsProfile
        End Get
    End Property

    Public Property StartTime As Date
        Get
            Return idt_startTime
        End Get
        Set(value As Date)
            idt_startTime = value
        End Set
    End Property

    Public Property EndTime As Date
        Get
            Return idt_endTime
        End Get
        Set(value As Date)
            idt_endTime = value
        End Set
    End Property

    Public Property ErrorCount As Integer
    Public Property MessageCount As Integer


    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The base is disposed first, and the disposedValue flag keeps a second call from
        ' disposing the owned objects again.
        MyBase.Dispose(disposing)
        If Not Me.disposedValue Then
            If disposing Then
                If io_integrationItemSettings IsNot Nothing Then
                    io_integrationItemSettings.Dispose()
                    io_integrationItemSettings = Nothing
                End If

                If io_visualComponent IsNot Nothing Then
                    io_visualComponent.Dispose()
                    io_visualComponent = Nothing
                End If

                If io_compression IsNot Nothing Then
                    io_compression.Dispose()
                    io_compression = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub


#Region " INTERNAL OBJECT STUFF "

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

#End Region


End Class
