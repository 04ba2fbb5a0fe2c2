' Specialises the column wrapper for checkbox columns. It adds the CheckBox sub-properties (the
' values stored for on, off and other, the label text, and the layout flags) as reads and writes
' through Describe and Modify. It fixes Required to False and Style to CheckBox. Enabled is
' layered on the inherited Protect flag, so enabling and protecting stay inverses of each other.
Imports WeldaVan.DataWindow
Imports Sybase.DataWindow

Namespace DataWindow

Public Class DWColumnCheckbox
    Inherits DWColumn

    Public Sub New()
    End Sub

#Region "CheckBox Columns Only"

    Public Property LeftText() As Boolean
        Get
            ' As with the other yes/no flags here, only the exact reply "yes" counts as True.
            If Describeable.Describe(Name + ".CheckBox.LeftText") = "yes" Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value = True Then Describeable.Modify(Name + ".CheckBox.LeftText='yes'") Else Describeable.Modify(Name + ".CheckBox.LeftText='no'")
        End Set
    End Property

    Public Property OffValue() As String
        Get
            Return Describeable.Describe(Name + ".CheckBox.Off")
        End Get
        Set(ByVal value As String)
            ' The value stored in the row when the box is cleared; the text is written between
            ' single quotes.
            Describeable.Modify(Name + ".CheckBox.Off='" & value & "'")
        End Set
    End Property

    Public Property OnValue() As String
        Get
            Return Describeable.Describe(Name + ".CheckBox.On")
        End Get
        Set(ByVal value As String)
            Describeable.Modify(Name + ".CheckBox.On='" & value & "'")
        End Set
    End Property

    Public Property OtherValue() As String
        Get
            Return Describeable.Describe(Name + ".CheckBox.Other")
        End Get
        Set(ByVal value As String)
            Describeable.Modify(Name + ".CheckBox.Other='" & value & "'")
        End Set
    End Property

    Public Property Scale() As Boolean
        Get
            If Describeable.Describe(Name + ".CheckBox.Scale") = "yes" Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value = True Then Describeable.Modify(Name + ".CheckBox.Scale='yes'") Else Describeable.Modify(Name + ".CheckBox.Scale='no'")
        End Set
    End Property


    Public Property ThreeD() As Boolean
        Get
            If Describeable.Describe(Name + ".CheckBox.ThreeD") = "yes" Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value = True Then Describeable.Modify(Name + ".CheckBox.ThreeD='yes'") Else Describeable.Modify(Name + ".CheckBox.ThreeD='no'")
        End Set
    End Property


    Public Property ThreeStates() As Boolean
        Get
            ' Read through SafeDescribe with an empty default. Any reply other than "yes" reads as
            ' False.
            If SafeDescribe(Name + ".CheckBox.ThreeStates", "") = "yes" Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value = True Then Describeable.Modify(Name + ".CheckBox.ThreeStates='yes'") Else Describeable.Modify(Name + ".CheckBox.ThreeStates='no'")
        End Set
    End Property


    Public Property Text() As String
        Get
            Return Describeable.Describe(Name + ".CheckBox.Text")
        End Get
        Set(ByVal value As String)
            Describeable.Modify(Name + ".CheckBox.Text='" & value & "'")
        End Set
    End Property

#End Region

#Region "Overridden Properties"
    ''' <summary>
    ''' Because this always returns False, both ApplyDetail methods always take their non-required
    ''' branch for checkbox columns.
    ''' </summary>
    Public Overrides Property Required() As Boolean
        Get
            ' In a checkbox, required is meaningless, always return false.
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' In a checkbox, required is meaningless, ignore the value.
        End Set
    End Property

    Public Overrides ReadOnly Property Style() As EditStyle
        Get
            Return EditStyle.Checkbox
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The inverse of Protect. For example, setting Enabled to False calls SetProtect(True), which
    ''' writes Protect=1, and Enabled then reads as False.
    ''' </summary>
    Public Property Enabled As Boolean
        Get
            Return Not Protect
        End Get
        Set(value As Boolean)
            Me.SetProtect(Not value)
        End Set
    End Property
End Class

End Namespace
