' Holds settings for the customer price-list import. They extend the From/To range settings with
' six on/off flags that say which kinds of pricing the import handles. Each setter raises a
' property-changed notification for the bound settings control that GetNewVisualComponent
' provides. Saving writes the flags as "1" or "0" only after the base settings save returns 1.
' Loading reads the flags with a default of "1" before handing over to the base load.
Imports WeldaVan.DataWindow
Imports WeldaVan.Database
Imports WeldaVan.Import
Imports Enterprise04

Public Class PricelistCustomerImportItemSettings
    Inherits ExchFromToImportItemSettings

    ''' <summary>
    ''' Backing fields for the six flags. They are read and written only through the properties
    ''' below, so every change raises a notification.
    ''' </summary>
    Private ib_supportsSpecialPrice As Boolean
    Private ib_supportsBandPrice As Boolean
    Private ib_supportsMargin As Boolean
    Private ib_supportsMarkup As Boolean
    Private ib_supportsQtyBreaks As Boolean
    Private ib_supportsEffectiveDates As Boolean

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' The setter notifies even when the value does not change.
    ''' </summary>
    Public Property SupportsSpecialPrice() As Boolean
        Get
            Return ib_supportsSpecialPrice
        End Get
        Set(value As Boolean)
            ib_supportsSpecialPrice = value
            NotifyPropertyChanged("SupportsSpecialPrice")
        End Set
    End Property

    Public Property SupportsBandPrice() As Boolean
        Get
            Return ib_supportsBandPrice
        End Get
        Set(value As Boolean)
            ib_supportsBandPrice = value
            NotifyPropertyChanged("SupportsBandPrice")
        End Set
    End Property

    Public Property SupportsMargin() As Boolean
        Get
            Return ib_supportsMargin
        End Get
        Set(value As Boolean)
            ib_supportsMargin = value
            NotifyPropertyChanged("SupportsMargin")
        End Set
    End Property

    Public Property SupportsMarkup() As Boolean
        Get
            Return ib_supportsMarkup
        End Get
        Set(value As Boolean)
            ib_supportsMarkup = value
            NotifyPropertyChanged("SupportsMarkup")
        End Set
    End Property

    Public Property SupportsQtyBreaks() As Boolean
        Get
            Return ib_supportsQtyBreaks
        End Get
        Set(value As Boolean)
            ib_supportsQtyBreaks = value
            NotifyPropertyChanged("SupportsQtyBreaks")
        End Set
    End Property

    Public Property SupportsEffectiveDates() As Boolean
        Get
            Return ib_supportsEffectiveDates
        End Get
        Set(value As Boolean)
            ib_supportsEffectiveDates = value
            NotifyPropertyChanged("SupportsEffectiveDates")
        End Set
    End Property

    ''' <summary>
    ''' The flags are stored only when the base save returns 1. Any other result is returned
    ''' unchanged and leaves the flags unsaved.
    ''' </summary>
    Public Overrides Function SaveSettings() As Long
        Dim returnValue = MyBase.SaveSettings()
        If returnValue = 1 Then
            ' IIf yields an Object, so StoreSetting receives the text "1" or "0" boxed.
            StoreSetting("supportsspecialprice", IIf(SupportsSpecialPrice, "1", "0"))
            StoreSetting("supportsbandprice", IIf(SupportsBandPrice, "1", "0"))
            StoreSetting("supportsmargin", IIf(SupportsMargin, "1", "0"))
            StoreSetting("supportsmarkup", IIf(SupportsMarkup, "1", "0"))
            StoreSetting("supportsqtybreaks", IIf(SupportsQtyBreaks, "1", "0"))
            StoreSetting("supportseffectivedates", IIf(SupportsEffectiveDates, "1", "0"))
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' A key that is missing defaults to "1" and loads as True. Any stored value other than "1",
    ''' such as "0" or an empty string, loads as False.
    ''' </summary>
    Public Overrides Function LoadSettings() As Long
        SupportsSpecialPrice = LoadSetting("supportsspecialprice", "1") = "1"
        SupportsBandPrice = LoadSetting("supportsbandprice", "1") = "1"
        SupportsMargin = LoadSetting("supportsmargin", "1") = "1"
        SupportsMarkup = LoadSetting("supportsmarkup", "1") = "1"
        SupportsQtyBreaks = LoadSetting("supportsqtybreaks", "1") = "1"
        SupportsEffectiveDates = LoadSetting("supportseffectivedates", "1") = "1"
        ' The flags are assigned through their properties first, so each raises a notification,
        ' and then the base load's result is returned.
        Return MyBase.LoadSettings()
    End Function

    ''' <summary>
    ''' Each call returns a new settings control for the price-list options.
    ''' </summary>
    Public Overrides Function GetNewVisualComponent() As IntegrationItemSettingsControl
        Return New PricelistCustomerImportItemSettingsControl()
    End Function
End Class
