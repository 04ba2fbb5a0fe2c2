' Exposes a detail screen to COM callers by forwarding each public member to the wrapped
' BaseDetail held in _detail and turning its outcome into an integer status, a string or a byte
' array. Loading, creating and saving run their work on a separate thread. Create and save wait
' for that thread before returning, while the out-of-process load returns at once and its result
' is collected later by WaitForLoadObjectId. Status codes mostly share one scheme: 1 success, -1
' other error, -2 key not found, -3 unauthorized, -4 user cancelled. Save differs: -4 means any
' other error and -5 an outer failure. SetInternalDetail must run before any member that uses
' _detail, and Dispose releases that detail.
Imports System.Runtime.InteropServices
Imports WeldaVan.UI.CRM.Detail
Imports WeldaVan.UI.CRM.Tab
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.UI.Utilities
Imports WeldaVan.CrmCoreHelper

Namespace UI.Detail

    ''' <summary>
    ''' The three GUID constants fix the class, interface and event identities that COM clients bind
    ''' to, so changing any of them breaks clients registered against the old values.
    ''' </summary>
    <ComVisible(True)>
    <ComClass(ComDetail.ClassId, ComDetail.InterfaceId, ComDetail.EventsId)> _
    Public Class ComDetail
        Implements IDisposable

#Region "ComClass header members"
        Public Const ClassId As String = "7ce680b8-7b9f-4085-8841-98661a16df16"
        Public Const InterfaceId As String = "31a7061a-735f-4389-97dd-f14aca43c764"
        Public Const EventsId As String = "9d3702b9-71a2-4162-a725-6dc1ebd5130f"
#End Region

        'Private methods/properties
        Private _detail As BaseDetail
        ''' <summary>
        ''' Holds the object returned by GetObjectTypeSpecificObject; it is handed the same detail
        ''' this wrapper forwards to.
        ''' </summary>
        Private _objectTypeSpecificObject As Object
        ''' <summary>
        ''' Shared between the synchronous and threaded loads: _loadObjectId writes it on whichever
        ''' thread runs it, and LoadObjectId and WaitForLoadObjectId read it afterwards.
        ''' </summary>
        Private _lastLoadObjectIdResult As Integer
        ''' <summary>
        ''' The most recent out-of-process load thread, kept so that a newer load can stop it and
        ''' WaitForLoadObjectId can join it; it stays set after the thread finishes.
        ''' </summary>
        Private _LoadObjectIdThread As System.Threading.Thread

        ''' <summary>
        ''' Written by the CreateNew worker thread and read by the calling thread after the join.
        ''' </summary>
        Private _lastCreateNewResult As Integer

        ''' <summary>
        ''' Text the detail reports after a save, shown to the user only when the save did not
        ''' succeed.
        ''' </summary>
        Private _saveErrorText As String
        Private _lastSaveResult As Integer

        <ComVisible(False)>
        Friend Sub SetObjectTypeSpecificObject(ByVal specificObject As Object)
            _objectTypeSpecificObject = specificObject
            ' This call is late-bound, so specificObject must expose a SetInternalDetail member at
            ' run time. _detail should already be set, otherwise the object receives Nothing.
            _objectTypeSpecificObject.SetInternalDetail(_detail)
        End Sub
        <ComVisible(True)>
        Public Function GetObjectTypeSpecificObject() As Object
            Return _objectTypeSpecificObject
        End Function
        <ComVisible(True)>
        Public Sub SetPbHandle(ByVal handle As Integer)
            ' The COM caller passes the window handle as a 32-bit integer, which is widened into
            ' an IntPtr here.
            _detail.PBWindowHandle = New IntPtr(handle)
        End Sub
        <ComVisible(True)>
        Public Sub SetEditMode(ByVal [edit] As Boolean)
            Try
                ' True maps to Edit and False to ReadOnly; IIf returns Object, which is converted
                ' back to the enum on assignment.
                Dim mode As DetailEditMode = IIf([edit], DetailEditMode.Edit, DetailEditMode.ReadOnly)
                _detail.SetEditMode(mode)
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
        End Sub
        <ComVisible(True)>
        Public Function LoadObjectId(ByVal objectId As String) As Integer
            Try
                ' Runs the load on the calling thread. If _loadObjectId itself lets an exception
                ' escape, the result left by the previous load is returned unchanged.
                _loadObjectId(objectId)
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
            Return _lastLoadObjectIdResult
        End Function

        <ComVisible(True)>
        Public Function GetUserRestriction() As Integer
            Return _detail.GetUserRestriction
        End Function

        ''' <summary>
        ''' Maps each load outcome to a result code. It runs either on the caller's thread or on the
        ''' worker started by LoadObjectIdOutOfProcess, which hands objectId in through
        ''' Thread.Start.
        ''' </summary>
        Private Sub _loadObjectId(ByVal objectId As String)
            Try
                ' The activity is tracked before SetObjectId, so a load that then fails is still
                ' recorded. The name is "open-" plus the lowercased detail name, for example
                ' "Customer" gives "open-customer", and the id is sent under the key "objectid".
                WeldaVan.Configuration.ClientTracking.TrackActivity(LCase("open-" & _detail.DetailName), New Dictionary(Of String, String) From {{"objectid", objectId}}, False)
                _detail.SetObjectId(objectId)
                ' Reached only when SetObjectId returns without throwing.
                _lastLoadObjectIdResult = 1
            Catch ex As System.Collections.Generic.KeyNotFoundException
                _lastLoadObjectIdResult = -2
            Catch ex As UnauthorizedAccessException
                _lastLoadObjectIdResult = -3
            Catch ex As UserCancelledException
                _lastLoadObjectIdResult = -4
            Catch ex As System.Threading.ThreadAbortException
                ' Aborted by a newer out-of-process load, which waits for this thread and sets the
                ' result itself. An error report here would wait for the UI thread it is blocking.
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
                _lastLoadObjectIdResult = -1
            End Try
        End Sub
        <ComVisible(True)>
        Public Function LoadObjectIdOutOfProcess(ByVal objectId As String) As Integer
            Try
                ' A previous load thread is aborted and then joined before a new one starts, so
                ' two loads never run against the same detail at once. The abort surfaces in
                ' _loadObjectId as the ThreadAbortException it ignores.
                If _LoadObjectIdThread IsNot Nothing Then
                    _LoadObjectIdThread.Abort()
                    _LoadObjectIdThread.Join()
                End If

                _LoadObjectIdThread = New System.Threading.Thread(AddressOf _loadObjectId)
                _LoadObjectIdThread.Start(objectId)
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
                Return -1
            End Try
            ' A result of 1 only means the thread was started; the load's own outcome comes from
            ' WaitForLoadObjectId.
            Return 1
        End Function
        <ComVisible(True)>
        Public Function WaitForLoadObjectId() As Integer
            Try
                ' When no out-of-process load was ever started, there is nothing to wait for, so
                ' the result is -1.
                If _LoadObjectIdThread Is Nothing Then
                    _lastLoadObjectIdResult = -1
                Else
                    _LoadObjectIdThread.JoinWithProgressForm("Loading detail...")
                End If
            Catch ex As Exception
                ' Unlike the other members, this one records the failure and then rethrows it to
                ' the COM caller instead of reporting it.
                _lastLoadObjectIdResult = -1
                Throw
            End Try
            Return _lastLoadObjectIdResult
        End Function
        <ComVisible(True)>
        Public Function CreateNew(ByVal ancestorReport() As Byte) As Integer
            Try
                ' Reset on every call, so a worker that ends without setting a result makes this
                ' call return 0 rather than an older value.
                _lastCreateNewResult = 0
                ' Every outcome inside the worker, including errors, is written to
                ' _lastCreateNewResult, which the caller reads only after the join.
                Dim thrd As System.Threading.Thread = New System.Threading.Thread(Sub()
                                                                                   Try
                                                                                       Dim datatable As New DataTable("ancestor")
                                                                                       Dim newAncestor As New WeldaVan.XmlApi.Ancestor(WeldaVan.App.SharedInstance)
                                                                                       ' With a null or empty report the table keeps no
                                                                                       ' schema and no rows, and the ancestor is loaded
                                                                                       ' from that empty table.
                                                                                       If ancestorReport IsNot Nothing AndAlso ancestorReport.Length <> 0 Then
                                                                                           Using schemaMemStream As New IO.MemoryStream(WeldaVan.XmlApi.Ancestor.GetXmlSchema)
                                                                                               Using memStream As New IO.MemoryStream(ancestorReport)
                                                                                                   ' The schema is read before the data so that ReadXml
                                                                                                   ' builds columns of the types the Ancestor schema
                                                                                                   ' defines.
                                                                                                   datatable.ReadXmlSchema(schemaMemStream)
                                                                                                   datatable.ReadXml(memStream)
                                                                                               End Using
                                                                                           End Using
                                                                                       End If

                                                                                       newAncestor.Load(datatable)
                                                                                       _detail.CreateNew(newAncestor)
                                                                                       _lastCreateNewResult = 1
                                                                                   Catch ex As System.Collections.Generic.KeyNotFoundException
                                                                                       _lastCreateNewResult = -2
                                                                                   Catch ex As UnauthorizedAccessException
                                                                                       _lastCreateNewResult = -3
                                                                                   Catch ex As UserCancelledException
                                                                                       _lastCreateNewResult = -4
                                                                                   Catch ex As Exception
                                                                                       ExceptionManager.HandleError(ex)
                                                                                       _lastCreateNewResult = -1
                                                                                   End Try
                                                                               End Sub) With {.Name = "Detail - Create New"}
                thrd.Start()
                ' Waits for the worker through JoinWithProgressForm before the result is read, so
                ' the returned value belongs to this call.
                thrd.JoinWithProgressForm("Creating new record...")
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
                ' Reached when starting or joining the worker fails, rather than when the create
                ' itself fails.
                _lastCreateNewResult = -1
            End Try
            Return _lastCreateNewResult
        End Function

        <ComVisible(False)>
        Public Sub SetInternalDetail(ByVal detail As BaseDetail)
            ' All forwarding members dereference _detail, so this must be called first.
            _detail = detail
        End Sub
        <ComVisible(False)>
        Public Function GetInternalDetail() As BaseDetail
            Return _detail
        End Function

        Public Function GetAncestorReport() As Byte()
            Dim m As New IO.MemoryStream()
            ' WriteXml writes only the rows, not the schema; CreateNew supplies the schema on its
            ' own from Ancestor.GetXmlSchema.
            _detail.GetAncestor.GetDataTable.WriteXml(m)
            Return m.ToArray
        End Function
        Public Function GetAncestorDataStore() As Byte()
            Dim bytes() As Byte
            ' Fills a temporary "d_list_hierarchy" DataStore from the ancestor table and copies
            ' its full state into a byte array before the Using block disposes it.
            Using newDatastore As New WeldaVan.DataWindow.DataStore("d_list_hierarchy", WeldaVan.App.SharedInstance)
                newDatastore.RetrieveByDataTable(_detail.GetAncestor.GetDataTable)
                bytes = newDatastore.GetFullState.ToByteArray()
            End Using
            Return bytes
        End Function
        Public Function GetDetailReport() As Byte()
            Return _detail.GetDetailReport.GetFullState.ToByteArray()
        End Function
        Public Function GetDetail2Report() As Byte()
            ' Returns a zero-length array when the detail has no second report; Save treats an
            ' empty data2 the same way and passes no second state.
            If _detail.GetDetail2Report() IsNot Nothing Then
                Return _detail.GetDetail2Report.GetFullState.ToByteArray()
            Else
                Return New Byte(-1) {}
            End If
        End Function
        Public Function GetRecordsExist() As String
            Return _detail.GetRecordsExist
        End Function
        Public Function GetIsValid() As String
            Return _detail.GetIsValid
        End Function
        ''' <summary>
        ''' data must hold a serialized full state, while data2 is optional. A null or empty data2
        ''' leaves the second element of the state array as Nothing.
        ''' </summary>
        Public Function Save(ByVal data As Byte(), ByVal data2 As Byte()) As Integer
            Try
                ' Both fields are reset per call, so a failed save cannot show the error text from
                ' an earlier one.
                _lastSaveResult = 0
                _saveErrorText = Nothing
                Dim thrd As System.Threading.Thread = New System.Threading.Thread(Sub()
                                                                                   Try
                                                                                       Dim detailFullState As Sybase.DataWindow.DataWindowFullState = Sybase.DataWindow.DataWindowFullState.FromByteArray(data)
                                                                                       Dim detail2FullState As Sybase.DataWindow.DataWindowFullState = Nothing
                                                                                       If data2 IsNot Nothing AndAlso data2.Length > 0 Then
                                                                                           detail2FullState = Sybase.DataWindow.DataWindowFullState.FromByteArray(data2)
                                                                                       End If

                                                                                       ' The array always has two elements, detail first
                                                                                       ' and detail2 second, and the detail's own Save
                                                                                       ' return value becomes the result.
                                                                                       _lastSaveResult = _detail.Save(New Sybase.DataWindow.DataWindowFullState() {detailFullState, detail2FullState})
                                                                                       ' The error text is read after every completed save,
                                                                                       ' but it is only used when the result is below 1.
                                                                                       _saveErrorText = _detail.GetSaveErrorText
                                                                                   Catch ex As Generic.KeyNotFoundException
                                                                                       _lastSaveResult = -2
                                                                                   Catch ex As UnauthorizedAccessException
                                                                                       _lastSaveResult = -3
                                                                                   Catch ex As Exception
                                                                                       ExceptionManager.HandleError(ex)
                                                                                       ' Here -4 means an unexpected error, not the
                                                                                       ' user-cancelled case that -4 means for load and
                                                                                       ' create.
                                                                                       _lastSaveResult = -4
                                                                                   End Try
                                                                               End Sub) With {.Name = "Detail - Save"}
                thrd.Start()
                thrd.JoinWithProgressForm("Please wait for the record to save...")
                ' The message is shown on the calling thread after the join. Trim turns Nothing
                ' into "", so the exception paths, which leave the text unset, show nothing.
                If _lastSaveResult < 1 AndAlso Trim(_saveErrorText) <> "" Then
                    MessageBox.Show(Config.ParentForm, _saveErrorText, Config.ApplicationTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
                ' -5 marks a failure in starting or joining the save thread, or in showing the
                ' message box, as opposed to failures inside the save.
                _lastSaveResult = -5
            End Try
            Return _lastSaveResult
        End Function
        Public Function GetDataWindowObjectName() As String
            Return _detail.GetDataWindowObjectName
        End Function
        Public Function GetObjectId() As String
            Return _detail.GetObjectId
        End Function
        Public Function Reload() As Integer
            Try
                _detail.Reload()
                ' A result of 1 means Reload returned without throwing; any exception is reported
                ' and turned into -1.
                Return 1
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
                Return -1
            End Try
        End Function
        Public Function GetAncestorObjectIdByObjectType(ByVal objectType As String) As String
            Try
                Return _detail.GetAncestor.GetAncestorObjectIdByObjectType(objectType)
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
            ' Errors are reported and then turned into "", which callers cannot tell apart from an
            ' empty ancestor id.
            Return ""
        End Function
        Public Function SetAncestorObjectId(ByVal objectType As String, ByVal objectId As String) As Integer
            Try
                _detail.GetAncestor.SetAncestorObjectId(objectType, objectId)
                Return 1
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
                ' -1 means the ancestor id was not set; the exception has already been reported.
                Return -1
            End Try
        End Function
        Public Function GetAncestorValue(ByVal objectType As String, ByVal field As String) As String
            Try
                Return _detail.GetAncestor.GetAncestorValue(objectType, field)
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
            ' As with the id lookup, a failed lookup returns the same "" as an empty value.
            Return ""
        End Function
        Public Function GetTabItems() As ComXtraTabItem()
            Dim list As New List(Of ComXtraTabItem)
            Dim comTabItem As ComXtraTabItem
            ' Tabs are returned in ascending TabPosition order, each wrapped in a new
            ' ComXtraTabItem that COM callers can use.
            For Each item As BaseDetailXtraTabItem In GetInternalDetail.GetXtraTabItems.OrderBy(Function(x) x.TabPosition)
                comTabItem = New ComXtraTabItem
                comTabItem.SetInteralXtraTabItem(item)
                list.Add(comTabItem)
            Next
            Return list.ToArray
        End Function

#Region " IDisposable Support "
        ' To detect redundant calls
        Private disposedValue As Boolean

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The flag makes repeated Dispose calls harmless; the detail is released only on the
            ' first call with disposing True.
            If Not disposedValue Then
                If disposing Then
                    If _detail IsNot Nothing Then
                        ' After this, every member that forwards to _detail fails, so the wrapper
                        ' must not be used once disposed.
                        _detail.Dispose()
                        _detail = Nothing
                    End If
                End If
            End If
            disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Namespace
