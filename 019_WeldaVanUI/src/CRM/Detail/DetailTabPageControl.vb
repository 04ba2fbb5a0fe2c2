' Base page for a detail tab, holding the tab item it shows and two flags that DetailTabControl
' reads. HasLoaded, set by InitialiseTab, decides whether a page is initialised on its first
' selection. RequiresRefresh, taken from LoadTab's delayRefresh, decides whether the page is
' reloaded later. Subclasses override InitialiseTab and LoadTab to fill their own controls and
' keep these flags current.
Imports WeldaVan.UI.CRM
Imports WeldaVan.Framework
Imports WeldaVan.UI.Forms

Namespace CRM.Detail
Public Class DetailTabPageControl
    Inherits WeldaVan.UI.Forms.UserControl

    Private _hasLoaded As Boolean = False ' Whether the Tab has previously Loaded or not
    Private _detail As BaseDetailTabItem
    Private _requiresRefresh As Boolean = False
    Private _imageIndex As Integer = 0
    Private _args() As Object

    ' Initialise the tab layout
    Public Overridable Function InitialiseTab() As Long
        HasLoaded = True
        RequiresRefresh = False
        Return 1
    End Function

    ' Load the data into this tab
    Public Overridable Function LoadTab(ByVal e As System.ComponentModel.CancelEventArgs, ByVal delayRefresh As Boolean) As Long
        ' Loads nothing itself; a delayed call leaves the page flagged so the tab control reloads
        ' it on its next selection.
        RequiresRefresh = delayRefresh
        Return 1
    End Function

    Public Overridable Function GetTitle() As String

        Return Me.Name

    End Function

    ''' <summary>
    ''' Hidden from designer serialization so the designer does not write these runtime flags into a
    ''' page's generated setup.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property HasLoaded() As Boolean
        Get
            Return _hasLoaded
        End Get
        Set(ByVal Value As Boolean)
            _hasLoaded = Value
        End Set
    End Property
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property RequiresRefresh() As Boolean
        Get
            Return _requiresRefresh
        End Get
        Set(ByVal Value As Boolean)
            _requiresRefresh = Value
        End Set
    End Property

    Public Overridable Sub SetDetailTabItem(ByVal detailTabItem As BaseDetailTabItem)

        _detail = detailTabItem

    End Sub

    Protected Function GetDetailObject() As BaseDetailTabItem
        Return _detail
    End Function
    Public Overridable Function GetImageIndex() As Integer
        Return _imageIndex
    End Function
    Public Overridable Sub SetImageIndex(ByVal index As Integer)
        _imageIndex = index
    End Sub
End Class
End Namespace
