' Base for one tab of a detail screen: it keeps a back-reference to its owning detail and creates
' its visual page on demand. Initialise must run before GetArgs, which delegates to that detail.
' Derived classes supply the page through GetNewVisualControl.
Namespace CRM.Detail
Public MustInherit Class BaseDetailTabItem
    Inherits BaseObject


#Region " Instance Variables "
    Private _detail As BaseDetail
    Private _control As DetailTabPageControl
#End Region


#Region " Properties "
    Public Property IsReadOnly() As Boolean
    'Set to true if the detail tab cannot be edited.

    Public Property Sequence() As Double
    Public ReadOnly Property PbName() As String
    Public Property Text() As String
#End Region


#Region " Methods "
#Region " Public "
    Public Overridable Sub Initialise(ByVal detail As BaseDetail)
        _detail = detail
    End Sub

    Public Overridable Function GetArgs() As Object()
        ' Fails if Initialise has not set _detail first.
        Return _detail.GetArgs()
    End Function

    Public MustOverride Function GetNewVisualControl() As DetailTabPageControl

    Public Function GetVisualControl() As DetailTabPageControl
        ' The page is built once and linked back to this item; later calls return the same
        ' instance.
        If _control Is Nothing Then
            _control = GetNewVisualControl()
            _control.SetDetailTabItem(Me)
        End If

        Return _control
    End Function
#End Region


#Region " Overrides "
    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function
#End Region
#End Region


#Region " Constructors "
    Public Sub New(ByVal text As String, ByVal pbName As String)
        ' Uses the shared App instance when none is supplied.
        Me.New(App.SharedInstance, text, pbName)
    End Sub

    Public Sub New(ByVal appObject As App, ByVal text As String, ByVal pbName As String)
        MyBase.New(appObject)
        Me.Text = text
        _PbName = pbName
    End Sub
#End Region
End Class
End Namespace
