Imports Newtonsoft.Json

''' <summary>
''' A log section an integration writes to (its name, and whether it has a verbose setting).
''' </summary>
Public Class LogSection
    Public Property Name As String
    Public Property HasVerboseSetting As Boolean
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
End Namespace

''' <summary>
''' The settings of one batch item of a schedule, kept in the schedule's settings profile under the item's
''' class name: whether it runs (Active), its range settings, and what derived settings add.
''' </summary>
Public Class IntegrationItemSettings
    Inherits BaseObject

    Private _item As BatchIntegrationItem

    Public Property Active As Boolean = True

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

    Public Sub SetIntegrationItem(item As BatchIntegrationItem)
        _item = item
    End Sub

    Private Function Key(name As String) As String
        Return If(_item Is Nothing, "", _item.GetType().Name) & "." & name
    End Function

    Private ReadOnly Property Profile As SettingsProfile
        Get
            Return If(_item Is Nothing OrElse _item.ScheduleItem Is Nothing, Nothing, _item.ScheduleItem.GetSettingsProfile)
        End Get
    End Property

    Protected Function LoadSetting(name As String, defaultValue As String) As String
        Dim value As String = If(Profile Is Nothing, Nothing, Profile(Key(name)))
        Return If(String.IsNullOrEmpty(value), defaultValue, value)
    End Function

    Protected Sub StoreSetting(name As String, value As String)
        If Profile IsNot Nothing Then Profile(Key(name)) = value
    End Sub

    Public Overridable Function LoadSettings() As Long
        Active = LoadSetting("Active", "1") = "1"
        Return 1
    End Function

    Public Overridable Function SaveSettings() As Long
        StoreSetting("Active", If(Active, "1", "0"))
        Return 1
    End Function

    Public Overridable Function GetRangeSettings() As String
        Return LoadSetting("RangeSettings", "")
    End Function
End Class

''' <summary>
''' An automation schedule (OData AutomationSchedules).
''' </summary>
Public Class AutomationSchedule
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property ScheduleId As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property DisplayName As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property OperatingCompanyCode As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property RunType As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property StartTime As DateTime?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property EndTime As DateTime?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property Interval As Integer?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property RunOnMonday As Boolean?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property RunOnTuesday As Boolean?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property RunOnWednesday As Boolean?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property RunOnThursday As Boolean?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property RunOnFriday As Boolean?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property RunOnSaturday As Boolean?
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property RunOnSunday As Boolean?
End Class
