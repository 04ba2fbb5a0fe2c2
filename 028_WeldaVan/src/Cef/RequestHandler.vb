Imports WeldaVan.CrmCore.Cef.Browser

Namespace Cef

  ''' <summary>
  ''' The browser's request handler for the CRM's web pages. The web detail forwards
  ''' NewRecordCreated to its channel, so a record saved in the page gets its id in the window.
  ''' </summary>
  Public Class RequestHandler
    Implements CefSharp.IRequestHandler

    Public Event NewRecordCreated As EventHandler(Of RecordCreatedEventArgs)

    ''' <summary>
    ''' Raised for a response of the web API that created a record (its id and the id of the detail
    ''' window whose page asked for it).
    ''' </summary>
    Public Sub OnRecordCreated(recordId As String, detailWindowId As String)
      RaiseEvent NewRecordCreated(Me, New RecordCreatedEventArgs(recordId, detailWindowId))
    End Sub
  End Class

End Namespace
