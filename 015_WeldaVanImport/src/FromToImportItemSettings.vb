' Import item settings holding a From/To string range and a RangeType that decides whether the
' range applies. From, To and the string form of RangeType carry integration setting attributes
' with defaults "00000000", "ZZZZZZZZ" and "2". The enum, integer and string forms of RangeType
' all write through one backing field. These values feed the source and target retrieval
' arguments, the IsValueInRange test and the GetRangeSettings text.
Imports WeldaVan.Integration
Imports WeldaVan.UI

Public Class FromToImportItemSettings : Inherits ImportItemSettings

#Region "CONSTRUCTORS"
    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub
#End Region

#Region "FIELDS"
    Private is_from As String
    Private is_to As String
    Private ib_useRange As Boolean
    Private _rangeType As RangeType
#End Region

#Region "PROPERTIES"
    <IntegrationItemSetting("00000000")> _
    Public Property From() As String
        Get
            Return is_from
        End Get
        Set(ByVal as_value As String)
            ' Returning early on an unchanged value means NotifyPropertyChanged fires only on a
            ' real change.
            If as_value = is_from Then Return
            is_from = as_value
            MyBase.NotifyPropertyChanged("From")
        End Set
    End Property

    <IntegrationItemSetting("ZZZZZZZZ")> _
    Public Property [To]() As String
        Get
            Return is_to
        End Get
        Set(ByVal as_value As String)
            If as_value = is_to Then Return
            is_to = as_value
            MyBase.NotifyPropertyChanged("To")
        End Set
    End Property

    <Obsolete("Use the RangeType field instead")> _
    Public Property UseRange() As Boolean
        Get
            ' Derived purely from RangeType; the setter is empty, so assigning UseRange has no
            ' effect.
            Return Me.RangeType = Import.RangeType.UseRange
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Property RangeType() As RangeType
        Get
            Return _rangeType
        End Get
        Set(ByVal value As RangeType)
            _rangeType = value
            ' The notification always names RangeTypeInt, whichever of the three properties made
            ' the change, and is raised even when the value is unchanged.
            MyBase.NotifyPropertyChanged("RangeTypeInt")
        End Set
    End Property

    Public Property RangeTypeInt As Integer
        Get
            Return Me.RangeType
        End Get
        Set(ByVal value As Integer)
            Me.RangeType = value
        End Set
    End Property

    <IntegrationItemSetting("2")> _
    Public Property RangeTypeString As String
        Get
            Return Me.RangeType
        End Get
        Set(ByVal value As String)
            ' Non-numeric text is ignored and the current type kept; numeric text such as "2" is
            ' converted implicitly to the enum.
            If Not IsNumeric(value) Then Return
            Me.RangeType = value
        End Set
    End Property
#End Region

#Region "METHODS"
    Public Overrides Function GetNewVisualComponent() As WeldaVan.Integration.IntegrationItemSettingsControl
        Return New FromToImportItemSettingsControl
    End Function

    Public Overrides Function GetSourceRetrievalArguments() As Object()
        Return New Object() {Me.From, Me.To, Me.RangeType}
    End Function

    Public Overrides Function GetTargetRetrievalArguments() As Object()
        ' Same values as the source arguments, with the integration item's operating company put
        ' first.
        Return New Object() {GetIntegrationItem.OperatingCompany, Me.From, Me.To, Me.RangeType}
    End Function

    Public Overridable Function IsValueInRange(ByVal as_value As String) As Boolean
        If Me.RangeType = Import.RangeType.UseRange Then
            ' Accepts From <= value <= To by ordinal, case-insensitive comparison (< 1 means <=
            ' 0). With From "A100" and To "B200", "a150" passes. Being string order, "9" sorts
            ' after "10".
            If String.Compare(Me.From, as_value, StringComparison.OrdinalIgnoreCase) < 1 AndAlso _
            String.Compare(Me.To, as_value, StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return True
            End If

            Return False
        End If

        ' Every range type other than UseRange accepts any value.
        Return True
    End Function

    Public Overrides Function GetRangeSettings() As String
        If Me.RangeType = Import.RangeType.AllData Then
            Return "All Data"
        ElseIf Me.RangeType = Import.RangeType.AutoRange Then
            Return "Auto Range"
        Else
            ' Any type other than AllData and AutoRange is shown as its From/To bounds, e.g. From
            ' '00000000' to 'ZZZZZZZZ'.
            Return String.Format("From '{0}' to '{1}'", Me.From, Me.To)
        End If
    End Function
#End Region

End Class
