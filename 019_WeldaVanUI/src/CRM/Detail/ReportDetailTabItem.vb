' Detail tab that displays a report. Its DataStore is loaded through the application's cache
' manager on the first GetDataStore call and kept until disposal. The shorter constructors fill in
' an empty library list, the shared App instance and the "SYSTEM" connection. GetNewVisualControl
' supplies the report page control.
#Region " Imports Statements "

Imports WeldaVan.UI.DataWindow

#End Region

Namespace CRM.Detail
    Public Class ReportDetailTabItem
        Inherits BaseDetailTabItem


#Region " Variable Declarations "

        ''' <summary>
        ''' Kept only to build the cache parameters on the first load.
        ''' </summary>
        Private _reportName, _libraryList, _connectionName As String
        Private _ds As Global.WeldaVan.DataWindow.DataStore
        Public Property IsReadOnly As Boolean

#End Region

#Region " Initialization Functions"

        Public Sub New(text As String, reportName As String, pbName As String)
            Me.New(text, reportName, "", pbName)
        End Sub

        Public Sub New(text As String, reportName As String, libraryList As String, pbName As String)
            Me.New(text, reportName, libraryList, App.SharedInstance, "SYSTEM", pbName)
        End Sub

        Public Sub New(text As String, reportName As String, libraryList As String, appObject As App, connectionName As String, pbName As String)
            MyBase.New(appObject, text, pbName)
            _reportName = reportName
            _libraryList = libraryList
            _connectionName = connectionName
        End Sub

#End Region

        Public Function GetDataStore() As Global.WeldaVan.DataWindow.DataStore
            ' After the first load the same DataStore is returned on every call, with no reload.
            If _ds Is Nothing Then
                Dim reportParameters As New Configuration.CacheManager.LoadCachedReportParameters
                reportParameters.ReportName = _reportName
                reportParameters.ConnectionName = _connectionName
                reportParameters.LibraryList = _libraryList
                ' CreateRuntimeLibrary is removed from the flags before the cached report is
                ' requested.
                reportParameters.RemoveFlag(Configuration.CacheManager.LoadCachedReportFlags.CreateRuntimeLibrary)
                _ds = AppObject.GetCacheManager().LoadCachedReport(reportParameters)
            End If
            Return _ds
        End Function

        Public Overrides Function GetNewVisualControl() As DetailTabPageControl
            Return New DetailTabPageReportControl()
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
            If disposing Then
                ' The store is disposed only on explicit disposal. It is then set to Nothing, so a
                ' later GetDataStore would reload it instead of returning a disposed object.
                If _ds IsNot Nothing Then
                    _ds.Dispose()
                    _ds = Nothing
                End If
            End If
        End Sub
    End Class
End Namespace
