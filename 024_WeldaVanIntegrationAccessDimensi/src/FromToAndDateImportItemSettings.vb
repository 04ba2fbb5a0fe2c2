' Holds From/To range settings plus a start date for an import and turns them into retrieval
' arguments for the source and target reports. The date is persisted through FromDate_String with
' a default of 2001-01-01. ValidateSettings normalises the range before the base validation runs.
Imports WeldaVan.Database
Imports WeldaVan.Import.Common


Public Class FromToAndDateImportItemSettings
    Inherits WeldaVan.Import.FromToImportItemSettings

#Region "Properties"

    Public Property FromDate As Date

    <IntegrationItemSettingAttribute("2001-01-01")>
    Public Property FromDate_String As String
        Get
            Return Me.FromDate.ToShortDateString()
        End Get
        Set(value As String)
            ' A value that is not a date is ignored, leaving FromDate as it was.
            If IsDate(value) Then
                Me.FromDate = CDate(value)
            End If
        End Set
    End Property

#End Region

    Public Sub New(appObject As App, Optional allowNonAlphanumericRanges As Boolean = True)

        MyBase.New(appObject)
        _allowNonAlphanumericRanges = allowNonAlphanumericRanges

    End Sub

    Public Overrides Function GetNewVisualComponent() As IntegrationItemSettingsControl

        Return New FromToAndDateImportItemSettingsControl()

    End Function

    ''' <summary>
    ''' The order matters: From, To, RangeType, then the date as yyyy-MM-dd. The target list below
    ''' adds the operating company in front.
    ''' </summary>
    Public Overrides Function GetSourceRetrievalArguments() As Object()

        Return {From, [To], RangeType, FromDate.ToString("yyyy-MM-dd")}

    End Function

    Public Overrides Function GetTargetRetrievalArguments() As Object()

        Return {Me.GetIntegrationItem().OperatingCompany, From, [To], RangeType, FromDate.ToString("yyyy-MM-dd")}

    End Function

    ''' <summary>
    ''' A To value starting with "Z" becomes "0999999999". Both ends are then trimmed and
    ''' zero-padded to 10 characters, so "123" becomes "0000000123". The alphanumeric check runs
    ''' only when the constructor disallowed non-alphanumeric ranges.
    ''' </summary>
    Public Overrides Function ValidateSettings() As Long

        If Left([To], 1) = "Z" Then
            [To] = "0999999999"
        End If

        From = From.Trim().PadLeft(10, "0"c)
        [To] = [To].Trim().PadLeft(10, "0"c)

        If (Not _allowNonAlphanumericRanges) And (RangeType = WeldaVan.Import.RangeType.Alphanumeric) Then
            Me.ErrorIfRangeNonAlphaNumeric()
        End If

        Return MyBase.ValidateSettings()

    End Function

    Private _allowNonAlphanumericRanges As Boolean

End Class
