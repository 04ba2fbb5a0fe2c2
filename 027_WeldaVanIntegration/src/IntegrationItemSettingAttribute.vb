''' <summary>
''' Attribute holding a setting's default value as text, plus an optional name and visibility flag.
''' The one-argument constructor leaves Name as Nothing and Visible as False; the three-argument
''' constructor sets all three values. All three properties are read-only.
''' </summary>
Public Class IntegrationItemSettingAttribute
    Inherits Attribute

    Private is_name As String
    Private ib_visible As Boolean

    Public ReadOnly Property Name As String
        Get
            Return is_name
        End Get
    End Property

    Public ReadOnly Property Visible As Boolean
        Get
            Return ib_visible
        End Get
    End Property

    Private is_defaultValue As String

    Public ReadOnly Property DefaultValue As String
        Get
            Return is_defaultValue
        End Get
    End Property

    Public Sub New(as_defaultValue As String)
        is_defaultValue = as_defaultValue
    End Sub

    Public Sub New(as_defaultValue As String, as_name As String, ab_visible As Boolean)
        is_defaultValue = as_defaultValue
        is_name = as_name
        ib_visible = ab_visible
    End Sub
End Class
