' A dialog that hosts a search control for picking records, with an optional detail tab that
' follows the selected row. SetSearch wires a search into MainSearchControl and makes sure its
' drilldown service is a SearchFormDrilldown, because the GetDrillDown methods cast to that type
' to read the selection. OK and Cancel first ask the selected search type's service, which can
' veto through CancelEventArgs, and only then set DialogResult. Calling SetDetail before the form
' loads keeps the detail panel; otherwise Load collapses it.
Imports WeldaVan.UI.DataWindow.DrillDownService
Imports WeldaVan.UI.CRM.Detail

Namespace CRM.Search
Public Class ReportDialog

    Public ReadOnly Property ButtonOK() As Button
        Get
            Return btnOK
        End Get
    End Property

    Public ReadOnly Property ButtonCancel() As Button
        Get
            Return btnCancel
        End Get
    End Property

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()
        ' The theme colour is applied after InitializeComponent so it overrides the designer's
        ' background.
        Me.BackColor = Config.ActiveTheme.BackgroundColour
    End Sub

    Private _search As SearchBase


    Public Function GetSearchControl() As Controls.SearchControl
        Return Me.MainSearchControl
    End Function

    ''' <summary>
    ''' Must run before the dialog is shown and before any GetDrillDown call, since those read the
    ''' drilldown service configured here.
    ''' </summary>
    Public Sub SetSearch(search As SearchBase)
        _search = search

        ' Only the default DrillDownService is swapped for SearchFormDrilldown, which the getters
        ' below cast to; any other type already set on the search is kept as is.
        Dim drillDownServiceType = search.DrillDownServiceType

        If search.DrillDownServiceType Is GetType(UI.DataWindow.DrillDownService) Then
            drillDownServiceType = GetType(SearchFormDrilldown)
        End If

        _search.DrillDownServiceType = drillDownServiceType

        Me.MainSearchControl.SetSearch(_search)

        ' Inside the dialog the embedded title bar must not close itself or offer its usual
        ' context menu, so closing stays with OK and Cancel.
        MainSearchControl.TitleBar.SetButtonVisible("close", False)
        MainSearchControl.TitleBar.SetDefaultContextMenuEnabled(False)

        Text = _search.GetTitleText

        Dim bmpImage = DirectCast(Resources.ResourceManager.GetImage(_search.GetMainImage, Resources.ResourceManager.ImageSize.Size16), Bitmap)
        ' GetHicon makes an unmanaged icon handle that Icon.FromHandle does not own, so the icon
        ' is cloned into a managed copy and the handle is freed in Finally, even if cloning fails.
        Dim hIcon = bmpImage.GetHicon
        Try
            Using tmpIcon = System.Drawing.Icon.FromHandle(hIcon)
                Icon = DirectCast(tmpIcon.Clone, System.Drawing.Icon)
            End Using
        Finally
            UI.Native.NativeMethods.DestroyIcon(hIcon)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the selection that the OK click's DrillDown left in the SearchFormDrilldown; call
    ''' after the dialog returns OK.
    ''' </summary>
    Public Function GetDrillDownValues() As DrillDownValue()
        Return DirectCast(MainSearchControl.GetSelectedSearchType.GetDrilldownService, SearchFormDrilldown).SelectedItems.ToArray
    End Function

    Public Function GetDrillDownValue() As DrillDownValue
        ' Returns Nothing when no item was drilled down.
        Return DirectCast(MainSearchControl.GetSelectedSearchType.GetDrilldownService, SearchFormDrilldown).SelectedItems.FirstOrDefault
    End Function


    Public Function GetDrillDownIds() As String()
        Return DirectCast(MainSearchControl.GetSelectedSearchType.GetDrilldownService, SearchFormDrilldown).SelectedIDs.ToArray
    End Function

    Public Function GetDrillDownType() As String
        Return DirectCast(MainSearchControl.GetSelectedSearchType.GetDrilldownService, SearchFormDrilldown).SelectedType
    End Function

    Protected Overridable Sub OnOkClicked(e As Object)
        ' DrillDown returns how many rows were taken; with zero the message is shown and
        ' DialogResult stays unset, so the modal dialog stays open.
        Dim ddCount = MainSearchControl.GetSelectedSearchType.GetSearchTypeControl(True).DrillDown()

        If ddCount < 1 Then
            MsgBox("You must select a row first.", MsgBoxStyle.OkOnly, Config.ApplicationTitle)
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        Dim cea As New System.ComponentModel.CancelEventArgs

        ' The search service gets first say; if it sets Cancel, the dialog neither drills down nor
        ' closes.
        Me.MainSearchControl.GetSelectedSearchType().SearchService.OnOkClicked(cea)

        If (Not cea.Cancel) Then
            Me.OnOkClicked(e)
        End If
    End Sub

    Protected Overridable Sub OnCancelClicked(e As Object)
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        ' Same veto as OK: the service can keep the dialog open by setting Cancel.
        Dim cea As New System.ComponentModel.CancelEventArgs
        Me.MainSearchControl.GetSelectedSearchType().SearchService.OnCancelClicked(cea)
        If Not cea.Cancel Then
            Me.OnCancelClicked(e)
        End If
    End Sub

    Private Sub MainSearchControl_CloseRequested(sender As System.Object, e As System.EventArgs) Handles MainSearchControl.CloseRequested
        ' Closing from the search control's title bar counts as Cancel.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cbSelectAll_Click(sender As Object, e As EventArgs) Handles cbSelectAll.Click

        Try
            MainSearchControl.PerformSelectAll()
        Catch ex As Exception
            Call ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub cbSelectNone_Click(sender As Object, e As EventArgs) Handles cbSelectNone.Click

        Try
            MainSearchControl.PerformSelectNone()
        Catch ex As Exception
            Call ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub ReportDialog_Load(sender As Object, e As EventArgs) Handles Me.Load

        Try
            ' The select-all and select-none buttons are only useful in multi-select mode;
            ' MultiSelectChanged keeps them in step later.
            If MainSearchControl.MultiSelect Then
                flpSelectButtons.Visible = True
            End If

            ' Without a detail set by SetDetail before load, the second split panel is hidden and
            ' collapsed so the search fills the dialog.
            If _detail Is Nothing Then
                scMain.Panel2.Visible = False

                scMain.Panel2Collapsed = True
            End If
        Catch ex As Exception
            Call ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub MainSearchControl_MultiSelectChanged(sender As Object, e As EventArgs) Handles MainSearchControl.MultiSelectChanged

        Try
            If MainSearchControl.MultiSelect Then
                flpSelectButtons.Visible = True
            Else
                flpSelectButtons.Visible = False
            End If
        Catch ex As Exception
            Call ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private _detail As ProditemForSearchDetail

    Public Sub SetDetail(detail As Detail.BaseDetail)
        ' The detail must be a ProditemForSearchDetail, or the cast throws.
        _detail = DirectCast(detail, ProditemForSearchDetail)

        tabMain.SetDetail(_detail)
    End Sub

    Private Sub MainSearchControl_SelectedRecordChanged(sender As Object, e As SelectedRecordChangedEventArgs) Handles MainSearchControl.SelectedRecordChanged
        Try

            ' With no detail there is nothing to refresh, so selection changes are ignored.
            If _detail Is Nothing Then Return

            tabMain.Enabled = True

            ' The detail's arguments are the selected record's ObjectId followed by any global
            ' arguments; for ObjectId 42 and globals {"A","B"} it receives {42, "A", "B"}.
            Dim reportArgs As New List(Of Object)

            reportArgs.Add(e.SelectedRecord.ObjectId)

            Dim reportGlobalArgs = GetSearchControl.GetGlobalsArgs

            If Not reportGlobalArgs Is Nothing Then
                If reportGlobalArgs.Count > 0 Then
                    reportArgs.AddRange(GetSearchControl.GetGlobalsArgs)
                End If
            End If

            _detail.SetArgs(reportArgs.ToArray)
        Catch ex As Exception
            Call ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
End Namespace
