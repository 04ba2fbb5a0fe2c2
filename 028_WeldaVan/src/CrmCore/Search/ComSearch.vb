Imports System.Runtime.InteropServices
Imports WeldaVan.UI.CRM.Search
Imports WeldaVan.UI.CRM.Search.Controls
Imports WeldaVan.UI.ErrorHandler

Namespace CrmCore.Search

  ''' <summary>
  ''' Base of the COM wrappers that ComSearchFactory hands out: it holds the search configuration.
  ''' </summary>
  <ComVisible(False)>
  Public MustInherit Class ComSearchBase
    Protected _search As SearchBase

    Public Overridable Sub SetInternalDetail(search As SearchBase)
      _search = search
    End Sub

    Friend ReadOnly Property InternalSearch As SearchBase
      Get
        Return _search
      End Get
    End Property
  End Class

  ''' <summary>
  ''' A search or report shown as a list control in a host window: Initialise(handle) places it
  ''' in the window with that handle (the sheet); Search runs it.
  ''' </summary>
  <ComClass(ComSearch.ClassId, ComSearch.InterfaceId, ComSearch.EventsId)>
  Public Class ComSearch
    Inherits ComSearchBase
    Public Const ClassId As String = "5b0c2d38-4f0e-4a55-9a2e-6d1c3a1f7e01"
    Public Const InterfaceId As String = "5b0c2d38-4f0e-4a55-9a2e-6d1c3a1f7e02"
    Public Const EventsId As String = "5b0c2d38-4f0e-4a55-9a2e-6d1c3a1f7e03"

    Private ReadOnly _control As New SearchControl

    <ComVisible(False)>
    Public ReadOnly Property SearchControl As SearchControl
      Get
        Return _control
      End Get
    End Property

    <ComVisible(False)>
    Public Overrides Sub SetInternalDetail(search As SearchBase)
      MyBase.SetInternalDetail(search)
      _control.SetSearch(search)
    End Sub

    Public Function Initialise(handle As Integer) As Integer
      Try
        _control.Initialise(handle)
        Return 1
      Catch ex As Exception
        ExceptionManager.HandleError(ex)
        Return -1
      End Try
    End Function

    ''' <summary>
    ''' Starts the search: it runs in the background and its rows appear in the control (1 when
    ''' started, -1 on an error).
    ''' </summary>
    Public Function Search() As Integer
      Try
        _control.PerformSearch()
        Return 1
      Catch ex As Exception
        ExceptionManager.HandleError(ex)
        Return -1
      End Try
    End Function
  End Class

  ''' <summary>
  ''' A search or report shown as a modal dialog; after ShowDialog returns 1 the chosen rows'
  ''' ids and object type can be read.
  ''' </summary>
  <ComClass(ComSearchDialog.ClassId, ComSearchDialog.InterfaceId, ComSearchDialog.EventsId)>
  Public Class ComSearchDialog
    Inherits ComSearchBase
    Public Const ClassId As String = "5b0c2d38-4f0e-4a55-9a2e-6d1c3a1f7e11"
    Public Const InterfaceId As String = "5b0c2d38-4f0e-4a55-9a2e-6d1c3a1f7e12"
    Public Const EventsId As String = "5b0c2d38-4f0e-4a55-9a2e-6d1c3a1f7e13"

    Private _ids As String() = New String() {}
    Private _type As String = ""
    Private _service As SearchService

    ''' <summary>
    ''' The service the dialog's searches run with (a quote's MultiLineOrderEntrySearchService), handed to its search
    ''' control before the searches load.
    ''' </summary>
    Public Sub SetService(service As SearchService)
      _service = service
    End Sub

    Public Function ShowDialog() As Integer
      Try
        Using dialog As New ReportDialog
          If _service IsNot Nothing Then dialog.GetSearchControl().SetService(_service)
          dialog.SetSearch(_search)
          If dialog.ShowDialog(WeldaVan.UI.Config.ParentForm()) <> DialogResult.OK Then Return 0
          _ids = dialog.GetDrillDownIds()
          _type = dialog.GetDrillDownType()
          Return 1
        End Using
      Catch ex As Exception
        ExceptionManager.HandleError(ex)
        Return -1
      End Try
    End Function

    Public Function GetSelectedIds() As String()
      Return _ids
    End Function

    Public Function GetSelectedType() As String
      Return _type
    End Function
  End Class

End Namespace
