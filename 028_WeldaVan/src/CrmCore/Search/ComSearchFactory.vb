' Builds COM-visible search and report objects for COM clients. Each public method creates a
' ComSearch or ComSearchDialog and loads its configuration through SetInternalSearch, which asks
' SearchFactory.GetSearchConfig for the named search. Report variants always use the search name
' "report" and pass the report name as the second argument. The non-dialog variants also route the
' control's close request and Escape key to one handler that closes the frame. Errors go to
' ExceptionManager, and the method then returns Nothing.
Imports System.Runtime.InteropServices
Imports WeldaVan.Configuration
Imports WeldaVan.CrmCore.Search
Imports WeldaVan.UI
Imports WeldaVan.UI.CRM
Imports WeldaVan.UI.CRM.Controls
Imports WeldaVan.UI.CRM.Search.Controls
Imports WeldaVan.UI.ErrorHandler

Namespace CrmCore.Search
<ComClass(ComSearchFactory.ClassId, ComSearchFactory.InterfaceId, ComSearchFactory.EventsId)> _
Public Class ComSearchFactory
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "1f0a059d-fad1-436f-a202-b89b6aaa7c91"
    Public Const InterfaceId As String = "43d061c3-d2ce-4255-9b3b-e447e90e03d4"
    Public Const EventsId As String = "6819f080-0646-4399-93b0-c462baa774ca"
#End Region

    ''' <summary>
    ''' Any error while loading the configuration is handled here and not rethrown, so the calling
    ''' getter still returns its object without that configuration.
    ''' </summary>
    Private Sub SetInternalSearch(ByVal search As CrmCore.Search.ComSearchBase, ByVal searchName As String, Optional ByVal reportName As String = Nothing)
        Try
            search.SetInternalDetail(WeldaVan.UI.CRM.Search.SearchFactory.GetSearchConfig(searchName, reportName, Nothing))
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Get a search Dialog
    ''' </summary>
    ''' <param name="searchName"></param>
    ''' <returns></returns>
    Public Function GetSearchDialog(ByVal searchName As String) As ComSearchDialog
        Try
            Dim search As New ComSearchDialog
            SetInternalSearch(search, searchName)
            Return search
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get a search control
    ''' </summary>
    ''' <param name="searchName"></param>
    ''' <returns></returns>
    Public Function GetSearch(ByVal searchName As String) As ComSearch
        Try
            Dim search As New ComSearch
            SetInternalSearch(search, searchName)
            ' The control is cast to two types, ContainerWithTitleBarControl and CrmDotNetFrame.
            ' If it is not both, the cast throws, and GetSearch returns Nothing even though the
            ' object was already configured.
            AddHandler CType(search.SearchControl, ContainerWithTitleBarControl).CloseRequested, AddressOf SearchControl_CloseRequested
            AddHandler CType(search.SearchControl, CrmDotNetFrame).EscapePressed, AddressOf SearchControl_CloseRequested
            Return search
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get a report as a search control
    ''' </summary>
    ''' <param name="reportName"></param>
    ''' <returns></returns>
    Public Function GetReport(ByVal reportName As String) As ComSearch
        Try
            Dim search As New ComSearch
            ' Tracking runs before configuration, so the report open is recorded even if loading
            ' it later fails.
            ClientTracking.TrackActivity("open-report", New Dictionary(Of String, String) From {{"reportname", reportName}}, False)
            SetInternalSearch(search, "report", reportName)
            AddHandler CType(search.SearchControl, ContainerWithTitleBarControl).CloseRequested, AddressOf SearchControl_CloseRequested
            AddHandler CType(search.SearchControl, CrmDotNetFrame).EscapePressed, AddressOf SearchControl_CloseRequested
            Return search
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get a report as a search Dialog
    ''' </summary>
    ''' <param name="reportName"></param>
    ''' <returns></returns>
    Public Function GetReportDialog(ByVal reportName As String) As ComSearchDialog
        Try
            Dim search As New ComSearchDialog
            ' Unlike GetReport, this dialog variant records no tracking activity and attaches no
            ' close handlers.
            SetInternalSearch(search, "report", reportName)
            Return search
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            Return Nothing
        End Try
    End Function

    Private Sub SearchControl_CloseRequested(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The sender is the SearchControl wired up in GetSearch or GetReport, and closing it
            ' relies on that control also being a CrmDotNetFrame.
            CType(CType(sender, SearchControl), CrmDotNetFrame).Close()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
End Namespace
