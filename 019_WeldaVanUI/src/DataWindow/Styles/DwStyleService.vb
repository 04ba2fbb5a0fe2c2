Imports WeldaVan.DataWindow
Imports WeldaVan.Configuration
Imports Sybase.DataWindow

Namespace DataWindow.Styles
    ''' <summary>
    ''' Class to apply styles to the datawindow
    ''' </summary>
    ''' <remarks></remarks>
    Public Class DwStyleService
        Inherits BaseObject


#Region "Private Constants"
        ''' <summary>
        ''' Passed as retrieval arguments when loading the admin layout rows.
        ''' </summary>
        Protected Const ACTIONTYPE_LOAD As String = "LOAD"

        Protected Const DICTIONARY_DEFAULT As String = "default"
#End Region

#Region "Private Variables"

        ''' <summary>
        ''' Shared by all instances and created on first use through AdminLayoutDs.
        ''' </summary>
        Protected Shared _adminLayout As DataStoreLite
        ''' <summary>
        ''' The Datawindow
        ''' </summary>
        ''' <remarks></remarks>
        Protected WithEvents _dw As DataWindowControl

        ''' <summary>
        ''' Shared lock, because the admin layout store it guards is shared across all instances.
        ''' </summary>
        Protected Shared _syncLockAdminLayout As New Object()

#End Region

#Region "Public Properties"


        ''' <summary>
        ''' Property to set the context for the datawindow
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Context() As String

        ''' <summary>
        ''' The name of the datawindow
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DwName() As String


#End Region

#Region "Public Constructors"

        ''' <summary>
        ''' public constructor for DwStyleService
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            MyBase.New(App.SharedInstance)
        End Sub
#End Region

#Region "Public Functions"

        ''' <summary>
        ''' Inherited classes will have to use the DataWindow control and place them here.
        ''' </summary>
        ''' <param name="dw">Datawindow</param>
        ''' <param name="dataWindowName">Datawindow Name</param>
        ''' <param name="contextName">Datawindow context</param>
        ''' <remarks></remarks>
        Public Overridable Sub SetDataWindow(dw As DataWindowControl, dataWindowName As String, contextName As String)
            ' _dw must be set here before GetNewContextMenu is called, or the menu is built with
            ' Nothing.
            DwName = dataWindowName
            Context = contextName
            _dw = dw
        End Sub
        Public Overridable Sub Initialise()
        End Sub

        ''' <summary>
        ''' Filter the datastore
        ''' </summary>
        ''' <param name="ai_row">the selected row</param>
        ''' <param name="as_columnName">the column filtering by</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function FilterBySelection(ai_row As Integer, as_columnName As String) As Long
            ' The base performs no filtering and returns -1. Subclasses supply the real behaviour.
            Return -1
        End Function

        ''' <summary>
        ''' Filter By Excluding Selection
        ''' </summary>
        ''' <param name="ai_row">the selected row</param>
        ''' <param name="as_columnName">the column filtering by</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function FilterExcludingSelection(ai_row As Integer, as_columnName As String) As Long
            Return -1
        End Function

        ''' <summary>
        ''' Remove the filterSelection
        ''' </summary>
        ''' <param name="ai_row">the selected row</param>
        ''' <param name="as_columnName">the column filtering by</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function RemoveFilterSelection(ai_row As Integer, as_columnName As String) As Long
            Return -1
        End Function

        ''' <summary>
        ''' Restore the original Selection
        ''' </summary>
        ''' <param name="ai_row">the selected row</param>
        ''' <param name="as_columnName">the column filtering by</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function RestoreOriginalFilterSelection(ai_row As Integer, as_columnName As String) As Long
            Return -1
        End Function

        ''' <summary>
        ''' restore the original filtered Selection
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function RestoreSavedFilter() As Long
            ' Unlike the filter functions above, the base version returns 1.
            Return 1
        End Function

        ''' <summary>
        ''' Get New Context Menu
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function GetNewContextMenu() As DWContextMenuService
            ' A new menu is created on every call, bound to the datawindow current at that moment.
            Return New DWContextMenuService(_dw)
        End Function


#End Region

#Region "Protected Functions"
        ''' <summary>
        ''' Returns no internal object
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function GetNewInternalObject() As Object
            Return Nothing
        End Function

        ''' <summary>
        ''' Initialised from the resource manager on first access. Later calls reuse the same
        ''' instance.
        ''' </summary>
        Protected Shared ReadOnly Property AdminLayoutDs() As DataStoreLite
            Get
                If (_adminLayout Is Nothing) Then
                    _adminLayout = New DataStoreLite()
                    _adminLayout.Initialise("d_update_dwlayout_bydw", My.Resources.Resources.ResourceManager)
                End If
                Return _adminLayout
            End Get
        End Property

        Private Sub ClearStyleSettings(dataWindowName As String, context As String, userCode As String)
            Dim li_max As Integer

            SyncLock _syncLockAdminLayout
                ' The arguments are in the order dataWindowName, context, action type, dictionary,
                ' user code.
                AdminLayoutDs.Retrieve(dataWindowName, context, ACTIONTYPE_LOAD, DICTIONARY_DEFAULT, userCode)
                li_max = AdminLayoutDs.RowCount
                ' Always deletes row 1, because each delete moves the remaining rows up. Deleting
                ' row li_count instead would skip every second row.
                For li_count As Integer = 1 To li_max
                    AdminLayoutDs.DeleteRow(1)
                Next

                ' Saved once after all deletes, inside the lock, so no other instance retrieves
                ' into the shared store in between.
                AdminLayoutDs.Save(True)

            End SyncLock


        End Sub


#End Region

#Region "Overrides Function"

        Public Overridable Function OnClick(ao_location As System.Drawing.Point, ai_row As Integer, ao_dwObject As GraphicObject, ab_controlPressed As Boolean) As Long
            Return 1
        End Function
        ''' <summary>
        ''' Refresh style function
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub RefreshStyle()

        End Sub


        Public Overridable Sub Sort(as_columName As String, ao_sortDirection As WeldaVan.Database.SortDirection)

        End Sub

        Public Overridable Sub ResetToOriginalSort()

        End Sub


#End Region
    End Class
End Namespace
