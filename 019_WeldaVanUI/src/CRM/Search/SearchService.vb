Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports TD.SandDock

Namespace CRM.Search


''' <summary>
''' Extensibility service for search
''' </summary>
<ComClass(SearchService.ClassId, SearchService.InterfaceId,
    SearchService.EventsId)>
Public Class SearchService

    ''' <summary>
    ''' COM identifiers for the class, interface and events. Changing any of them breaks COM clients
    ''' registered against the old values.
    ''' </summary>
    Public Const ClassId As String = "8abd7f71-fbb0-4254-8f7c-b631a060c321"
    Public Const InterfaceId As String = "604f5e9c-8d72-40b7-b310-cf3cf1e7edf4"
    Public Const EventsId As String = "f1f6c627-91e8-4944-a311-fe39c0edd32d"

    Private _dirty As Boolean = False
    Protected Dialog As ReportDialog

    ''' <summary>
    ''' Readable by anyone, but set only by this class or derived services.
    ''' </summary>
    Public Property IsDirty() As Boolean
        Get
            Return _dirty
        End Get
        Protected Set(value As Boolean)
            _dirty = value
        End Set
    End Property

    ''' <summary>
    ''' Initialise
    ''' </summary>
    <ComVisible(False)>
    Public Overridable Sub Initialise(ByVal searchDialog As ReportDialog)
        ' Stores the dialog for derived services. This method and the click hooks are
        ' ComVisible(False), so only .NET callers can reach them.
        Dialog = searchDialog
    End Sub


    ''' <summary>
    ''' Process saved item when the user clicks OK
    ''' </summary>
    <ComVisible(False)>
    Public Overridable Sub OnOkClicked(ByVal e As CancelEventArgs)

    End Sub

    ''' <summary>
    ''' Process saved item when the user clicks cancel.
    ''' </summary>
    <ComVisible(False)>
    Public Overridable Sub OnCancelClicked(ByVal e As CancelEventArgs)

    End Sub

End Class
End Namespace
