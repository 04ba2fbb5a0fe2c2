' Report page that binds its item's data store to rvMain when the control loads. On each undelayed
' load after initialisation, it retrieves the report with the item's arguments.
Namespace CRM.Detail
Public Class DetailTabPageReportControl
    Inherits DetailTabPageControl

    Private _report As WeldaVan.DataWindow.DataStore
    Protected ReadOnly Property DwSet As Boolean

    Public Overrides Function LoadTab(e As System.ComponentModel.CancelEventArgs, ab_delayRefresh As Boolean) As Long
        Dim la_args() As Object = Nothing
        If GetDetailObject IsNot Nothing Then
            la_args = GetDetailObject().GetArgs
        End If
        RequiresRefresh = ab_delayRefresh
        Dim ll_retval As Long
        ' Retrieval is skipped before InitialiseTab, when delayed, or when there are no arguments;
        ' the retrieve result is not passed on and 1 is returned.
        If HasLoaded And Not RequiresRefresh AndAlso la_args IsNot Nothing Then
            ll_retval = rvMain.RetrieveArgsByArray(la_args)
        End If
        Return 1
    End Function

    Private Sub DetailTabReportControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            If Me.DesignMode Then Exit Sub
            _report = GetDetailObject.GetDataStore
            rvMain.SetDataStore(_report, False)
            ' Sets the backing field of the read-only DwSet, which subclasses check before writing
            ' to rvMain.
            _DwSet = True
            If GetDetailObject.IsReadOnly Then rvMain.DataWindowControl.SetReadOnly(True)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The cast throws if the stored item is not a ReportDetailTabItem.
    ''' </summary>
    Public Shadows Function GetDetailObject() As ReportDetailTabItem
        Return CType(MyBase.GetDetailObject, ReportDetailTabItem)
    End Function
End Class
End Namespace
