' Binds six price-list check boxes two-way to feature flags on the integration item settings,
' after handing those settings to the base class first. A private helper reads them back from the
' base, cast to the price-list import settings type.
Imports WeldaVan.Import

Public Class PricelistCustomerImportItemSettingsControl

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


    End Sub

    Public Overloads Overrides Sub SetIntegrationItemSettings(ByVal ao_integrationItemSettings As IntegrationItemSettings)
        MyBase.SetIntegrationItemSettings(ao_integrationItemSettings)

        ' Bind the price list controls.
        chkBandPrices.DataBindings.Add("Checked", ao_integrationItemSettings, "SupportsBandPrice", False, DataSourceUpdateMode.OnPropertyChanged)
        ' False turns off formatting, and OnPropertyChanged writes each tick to the settings at
        ' once, not only when the box loses focus.
        chkEffectiveDates.DataBindings.Add("Checked", ao_integrationItemSettings, "SupportsEffectiveDates", False, DataSourceUpdateMode.OnPropertyChanged)
        chkMargin.DataBindings.Add("Checked", ao_integrationItemSettings, "SupportsMargin", False, DataSourceUpdateMode.OnPropertyChanged)
        chkMarkup.DataBindings.Add("Checked", ao_integrationItemSettings, "SupportsMarkup", False, DataSourceUpdateMode.OnPropertyChanged)
        chkQtyBreaks.DataBindings.Add("Checked", ao_integrationItemSettings, "SupportsQtyBreaks", False, DataSourceUpdateMode.OnPropertyChanged)
        chkSpecialPrices.DataBindings.Add("Checked", ao_integrationItemSettings, "SupportsSpecialPrice", False, DataSourceUpdateMode.OnPropertyChanged)

    End Sub

    Private Function GetIntegrationItemSettings() As PricelistCustomerImportItemSettings
        ' CType throws InvalidCastException if the base holds another settings type; Nothing
        ' passes through unchanged.
        Return CType(MyBase.GetIntegrationItemSettings(), PricelistCustomerImportItemSettings)
    End Function
End Class
