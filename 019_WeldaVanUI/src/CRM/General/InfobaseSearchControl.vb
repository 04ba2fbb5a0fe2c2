' Provides an infobase search panel in which the user enters text, optionally picks a problem
' type, and browses matching entries, with each selected entry's symptoms and solution shown below
' the results. On load it fills the type list from a cached report and runs a search at once if
' initial text was supplied. When the control is opened for a specific problem (ProbNo above
' zero), a "useful" column is shown, and Save links every row ticked useful to that problem.
' InfobaseSearchInternal supplies the cached report objects that the control binds to.
Imports WeldaVan.DataWindow
Imports WeldaVan.Core
Imports WeldaVan.UI.DataWindow
Imports WeldaVan.UI.Forms
Imports System.ComponentModel
Imports WeldaVan.UI.ErrorHandler
Namespace CRM.General
Public Class InfobaseSearchControl

#Region " Declarations"
    Private _internalObj As InfobaseSearchInternal

    Private WithEvents _dw As DataWindowControl

    Public Sub New()

        Me.New(App.SharedInstance)

    End Sub


    Public Sub New(AppObject As App)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The designer constructs this control without a running application, so _internalObj
        ' stays Nothing there; Load checks the same condition before using it.
        If (Not Me.DesignMode AndAlso Not (LicenseManager.UsageMode = LicenseUsageMode.Designtime)) Then
            _internalObj = New InfobaseSearchInternal(AppObject)

        End If

        Me.tbMain.SetTitleImage("system:Icons\General\Search\Search.png")
        Me.tbMain.SetTitleText("Infobase", "Search")

    End Sub

    Public Property ProbNo As Integer = -1
    Public Property SearchText As String
    Public Property SearchType As String

#End Region

#Region " Control Events"
    Private Sub InfobaseSearchControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        If (Not Me.DesignMode AndAlso Not (LicenseManager.UsageMode = LicenseUsageMode.Designtime)) Then
            Try
                _dw = Me.rvResults.DataWindowControl

                Me.rvResults.SetDataStore(_internalObj.GetReport(), False)
                Me.rvResults.DataWindowControl.BorderStyle = Sybase.DataWindow.DataWindowBorderStyle.None

                ' Fills the type dropdown with code/description pairs; Dictionary.Add throws on a
                ' repeated probtypecd, and the Catch below then reports the error and asks to
                ' close.
                Dim dw As DataStore = _internalObj.GetTypesReport()
                Dim rc As Integer = dw.Retrieve()
                Dim types As New Dictionary(Of String, String)
                For i As Integer = 1 To rc
                    types.Add(dw.GetItem(i, "probtypecd"), dw.GetItem(i, "typedesc"))
                Next
                Me.cboType.DataSource = types.ToList()
                Me.cboType.ValueMember = "Key"
                Me.cboType.DisplayMember = "Value"

                ' ProbNo defaults to -1, so without a problem number the "useful" column is
                ' hidden, matching Save, which does nothing unless ProbNo > 0.
                If ProbNo < 1 Then
                    Me.rvResults.Modify("useful.visible=0")
                End If

                ' In VB, an unset (Nothing) SearchText compares equal to "", so the automatic
                ' search only runs when the caller supplied text.
                If Me.SearchText <> "" Then
                    Me.txtSearch.Text = Me.SearchText
                    Me.cboType.SelectedValue = Me.SearchType

                    Me.PerformSearch()
                End If
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
                ' Inside InfobaseSearchDialog, CloseRequested closes the form, so a failed load
                ' shuts the dialog, which still runs Save while closing.
                OnCloseRequested(Nothing)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shared by the button, the Enter key and the automatic search on load. Blank or
    ''' whitespace-only text leaves the previous results untouched.
    ''' </summary>
    Public Sub PerformSearch()

        Try
            If Trim(txtSearch.Text) <> "" Then
                Dim type = cboType.SelectedValue
                ' The "All" entry becomes an empty type argument so the retrieval is not limited
                ' to a single type.
                If type = "All" Then
                    type = ""
                End If

                Me.rvResults.DataWindowControl.SetRetrievalArgs(txtSearch.Text, type)
                Me.rvResults.DataWindowControl.Retrieve()

                ' With no rows, the details box is cleared so it does not keep the text of the
                ' previous search.
                If Me.rvResults.RowCount = 0 Then
                    Me.txtDetails.Text = ""
                Else
                    ' Clears any existing selection, then highlights the first row of the new
                    ' results.
                    Me.rvResults.SelectRow(0, False)
                    Me.rvResults.SelectRow(1, True)
                End If
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub pbBasicSearch_Click(sender As Object, e As EventArgs) Handles pbBasicSearch.Click
        Me.PerformSearch()
    End Sub

    Private Sub rvResults_RowFocusChanged(sender As Object, e As Sybase.DataWindow.RowFocusChangedEventArgs) Handles rvResults.RowFocusChanged
        Try
            ' Builds the details text from the symptoms and solution columns of the newly focused
            ' row, each under its own heading and separated by a blank line.
            Me.txtDetails.Text = "Symptoms: " + vbCrLf + Me.rvResults.GetItem(e.RowNumber, "symptoms") + vbCrLf + vbCrLf + "Solution: " + vbCrLf + Me.rvResults.GetItem(e.RowNumber, "solution")
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub pbBasicSearch_MouseEnter(sender As Object, e As EventArgs) Handles pbBasicSearch.MouseEnter

        pbBasicSearch.BackColor = Color.FromArgb(190, 230, 253)

    End Sub

    Private Sub pbBasicSearch_MouseLeave(sender As Object, e As EventArgs) Handles pbBasicSearch.MouseLeave

        pbBasicSearch.BackColor = System.Drawing.Color.White

    End Sub

    Private Sub txtSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown
        If e.KeyCode = Keys.Enter Then
            PerformSearch()
        End If
    End Sub

    Private Sub InfobaseSearchControl_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.Focus()
        Me.txtSearch.Select()
        Me.txtSearch.SelectAll()
    End Sub
    Protected Overrides Sub OnCloseRequested(e As EventArgs)
        MyBase.OnCloseRequested(e)

    End Sub
#End Region

#Region " Public Methods"

    ''' <summary>
    ''' Called from the dialog's OnFormClosing, so the links are saved on every close, including a
    ''' close after a failed load.
    ''' </summary>
    Public Sub Save()
        If ProbNo > 0 Then
            Try
                Dim rc As Integer = Me.rvResults.RowCount
                For i As Integer = 1 To rc
                    ' Example: with ProbNo 42 and rows 2 and 5 marked "1", two inserts run,
                    ' linking 42 to each of those rows' probno with today's date and the current
                    ' user. The ON EXISTING SKIP clause makes a repeated save leave existing links
                    ' alone instead of failing.
                    If Me.rvResults.GetItem(i, "useful") = "1" Then
                        _internalObj.AppObject.GetConnectionFactory().GetConnectionManager.ExecuteNonQuery("INSERT INTO DBA.infobase_seealso(probno, infobaseno, entrydate, enteredby) ON EXISTING SKIP VALUES (?, ?, today(), current user)", ProbNo, Me.rvResults.GetItem(i, "probno"))
                    End If
                Next
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
        End If
    End Sub

    Public Overrides Sub Initialise(ai_handle As Integer)
        MyBase.Initialise(ai_handle)

    End Sub


    Public Overrides Sub RedrawControl()
        MyBase.RedrawControl()

    End Sub

    Public Overrides Sub TriggerShown()
        MyBase.TriggerShown()

    End Sub

    Public Overrides Sub SendMessage(messageId As Integer, Optional wparam As Integer = 0)
        MyBase.SendMessage(messageId, wparam)

    End Sub

    Public Overrides Function AllowClose() As Boolean
        Return MyBase.AllowClose()

    End Function

    Public Overrides Sub TriggerClose()
        MyBase.TriggerClose()

    End Sub

    Public Overrides Sub TriggerActivate()
        MyBase.TriggerActivate()

    End Sub

    Public Overrides Sub TriggerDeactivate()
        MyBase.TriggerDeactivate()

    End Sub

#End Region
End Class

''' <summary>
''' Fetches the report objects for the search control through the base class's cache manager; it
''' keeps no other state of its own.
''' </summary>
Public Class InfobaseSearchInternal
    Inherits BaseObject

    Public Sub New(appObject As App)
        MyBase.New(appObject)


    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function
    Public Function GetReport() As DataStore

        ' Loads the results layout with ApplyCache mode; the control binds it to its results view
        ' and supplies the search text and type as retrieval arguments.
        Return Me.GetCacheManager.LoadCachedReport("d_list_infobase_search_results", "", Configuration.CacheManager.LoadCachedMode.ApplyCache, "datavalues\system_dwlayout", "-1", "-1")

    End Function
    Public Function GetTypesReport() As DataStore

        Return Me.GetCacheManager.LoadCachedReport("d_ddl_probtype_infosearch", "", Configuration.CacheManager.LoadCachedMode.ApplyCache, "datavalues\system_dwlayout")

    End Function

End Class
End Namespace
