' Lets the user pick a relationship type code for one from-object type and returns it through
' RelationshipTypeCode. The constructor stores the type. On form load the CRM library list may be
' extended, then the cached relationship type report is force-loaded with that type as its
' argument. The loaded rows are filtered in memory to the same from_object_type. OK copies the
' current row's relationship_code into _relType and closes with DialogResult.OK.
Imports System.Windows.Forms
Imports WeldaVan.UI.Forms
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.Core
Imports WeldaVan.Configuration
Imports WeldaVan.Integration
Imports WeldaVan.Configuration.UserProfiles
Imports Sybase.DataWindow
Imports Sybase.PowerBuilder
Imports WeldaVan.DataWindow
Imports WeldaVan.BusinessObjects
Imports WeldaVan.CrmCore
Imports WeldaVan.CrmCore.BusinessObject

Public Class SelectRelationshipType
    Inherits UI.Forms.BaseForm

    Private _app As App
    Public _fromObjectType As String
    ''' <summary>
    ''' Stays empty until OK reads a row, so callers should check DialogResult first.
    ''' </summary>
    Public _relType As String

    ' Property Get - Code
    Public ReadOnly Property RelationshipTypeCode() As String
        Get
            Return _relType
        End Get
    End Property

    ''' <summary>
    ''' Despite its name, the argument is stored as the from-object type used for both the report
    ''' argument and the filter.
    ''' </summary>
    Public Sub New(as_fromObjectID As String)
        ' This call is required by the windows form designer.
        _app = App.SharedInstance
        _fromObjectType = ""
        _relType = ""
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _fromObjectType = as_fromObjectID
        Me.CompatibilityName = "w_response_select_relationshiptype"
        btnOK.CompatibilityName = "cb_ok"
        btnCancel.CompatibilityName = "cb_cancel"
        rvRelationshipType.CompatibilityName = "dw_list"
    End Sub

    Private Sub SelectRelationshipType_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Dim libinstring As String = _app.GetInstallation().GetCrmLibraryList()

            ' Append only when the library file exists and is not already listed, so reopening the
            ' dialog does not keep adding the same entry.
            If System.IO.File.Exists("C:\Dev\CRM Current\Express.pbl") AndAlso Not libinstring.Contains("C:\Dev\CRM Current\Express.pbl") Then
                _app.GetInstallation().SetCrmLibraryList(libinstring & ";C:\Dev\CRM Current\Express.pbl;")
            End If

            Dim ds As WeldaVan.DataWindow.DataStore
            ds = _app.GetCacheManager().LoadCachedReport("d_cache_relationshiptype", "", CacheManager.LoadCachedMode.Force, New String() {"datavalues\relationshiptype"}, New String() {_fromObjectType})

            rvRelationshipType.SetDataStore(ds, True)
            ' The filter works on rows already in the DataStore rather than changing the retrieve,
            ' so the report's rows are narrowed on the client.
            rvRelationshipType.DataWindowControl.SetFilter("from_object_type='" & _fromObjectType & "'")
            rvRelationshipType.DataWindowControl.Filter()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            ' If no row is current or the read fails, the handler reports the error and the dialog
            ' stays open with the code unchanged.
            _relType = rvRelationshipType.GetItem(rvRelationshipType.CurrentRow, "relationship_code")
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try
            Me.DialogResult = DialogResult.Cancel
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub
End Class
