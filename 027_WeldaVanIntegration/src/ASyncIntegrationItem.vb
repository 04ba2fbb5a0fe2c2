''' <summary>
''' Adds a thread count to the base integration-item settings. It is read under the key
''' "NumberOfThreads", with "2" passed in, before the base settings load, and it is stored before
''' the base settings save. The class also supplies the matching settings control. ASyncItem only
''' requires subclasses to provide Start.
''' </summary>
Public Class ASyncIntegrationItemSettings
    Inherits IntegrationItemSettings

    Private ii_numberOfThreads As Int32
    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub

    Public Property NumberOfThreads() As Int32
        Get
            Return Me.ii_numberOfThreads
        End Get
        Set(Value As Int32)
            Me.ii_numberOfThreads = Value
        End Set
    End Property

    Public Overrides Function LoadSettings() As Long
        ' The value LoadSetting returns is converted to Int32 when it is assigned; "2" is the
        ' second argument passed for this key.
        Me.NumberOfThreads = Me.LoadSetting("NumberOfThreads", "2")
        Return MyBase.LoadSettings()
    End Function

    Public Overrides Function SaveSettings() As Long
        ' The thread count is stored before the base class saves, so it is written together with
        ' the inherited settings.
        Me.StoreSetting("NumberOfThreads", Me.NumberOfThreads)
        Return MyBase.SaveSettings()
    End Function

    Public Overrides Function GetNewVisualComponent() As IntegrationItemSettingsControl
        Return New ASyncIntegrationItemSettingsControl
    End Function
End Class


Public MustInherit Class ASyncItem
    Public MustOverride Sub Start()
End Class
