' Lets the user build a multi-level sort for another DataWindowControl and push it back to that
' control. The caller must call SetSourceDataWindow before the form loads, because the Load
' handler reads the source right away. Load fills the sortcolumn dropdown of dwMain from the
' source's column and compute controls and preloads one row per existing sort key. The Add and
' Remove buttons edit those rows. Apply rebuilds the source's sort from them in row order, so row
' 1 becomes the primary key.
Imports WeldaVan.DataWindow

Namespace DataWindow
Public Class DataWindowSortForm
#Region " Member Variables "
    ''' <summary>
    ''' Holds the control whose sort is read on load and replaced on apply; it is only set through
    ''' SetSourceDataWindow.
    ''' </summary>
    Private io_sourceDataWindow As DataWindowControl
#End Region

#Region " Constructors/Destructors "
    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region

#Region " Methods "
    'sets the source DataWindowControl
    Public Sub SetSourceDataWindow(ByRef ao_sourceDataWindow As DataWindowControl)
        Me.io_sourceDataWindow = ao_sourceDataWindow
    End Sub

    Private Sub DataWindowSortForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim lstVisibleColumns As List(Of String) = New List(Of String)
        Dim dwColumn As DWColumn
        Dim ls_displayName As String = ""

        Try
            Dim oInst As Configuration.Installation = New Configuration.Installation(App.SharedInstance)

            Dim dwSource As DataStore = New DataStore("sortlist", oInst.GetCrmLibraryList(), App.SharedInstance)

            'get the DW's current visible columns
            lstVisibleColumns.Clear()
            ' Only COLUMN and COMPUTE controls are offered, in the order GetChildControls returns
            ' them.
            For Each item As KeyValuePair(Of String, Object) In io_sourceDataWindow.GetChildControls().ToList()
                If io_sourceDataWindow.GetControlType(item.Value.ShortName) = ControlType.COLUMN Or _
                    io_sourceDataWindow.GetControlType(item.Value.ShortName) = ControlType.COMPUTE Then
                    lstVisibleColumns.Add(item.Value.ShortName)
                End If
            Next item

            'populate Select Column list
            dwColumn = dwMain.GetControlObject(Of DWColumn)("sortcolumn")
            For i As Integer = 0 To lstVisibleColumns.Count - 1
                ' A matching text control named with an "_t" suffix supplies the label; without
                ' one the raw name is shown.
                If io_sourceDataWindow.GetControls().Contains(lstVisibleColumns(i) & "_t") Then
                    ls_displayName = io_sourceDataWindow.GetControlObject(Of DWText)(lstVisibleColumns(i) & "_t").Text
                Else
                    ls_displayName = lstVisibleColumns(i)
                End If
                ' Each entry joins the label and the column name with "~t". For example, column
                ' cust_name with a cust_name_t text of "Customer" gives "Customer~tcust_name", and
                ' a column without a text control gives "cust_name~tcust_name".
                ls_displayName = ls_displayName & "~t" & lstVisibleColumns(i)
                lstVisibleColumns(i) = ls_displayName
            Next i
            dwColumn.SetValues(lstVisibleColumns.ToArray())

            ' Set the popup columns
            For i = 0 To Me.io_sourceDataWindow.GetSort().Count - 1
                ' The row number i + 1 assumes dwMain has no rows yet and that InsertRow(0) adds
                ' each new row at the end.
                dwMain.InsertRow(0)
                dwMain.SetItem(i + 1, "sortcolumn", io_sourceDataWindow.GetSort()(i).Column)
                ' The direction is stored as the enum name, such as "ASCENDING", and ApplySort
                ' reads only its first letter.
                dwMain.SetItem(i + 1, "sortdirection", io_sourceDataWindow.GetSort()(i).Direction.ToString())
            Next
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cbClose_Click(sender As System.Object, e As System.EventArgs) Handles cbClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cbApply_Click(sender As System.Object, e As System.EventArgs) Handles cbApply.Click
        Try
            Me.ApplySort()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the source sort first, then checks and adds the rows one at a time. A row with a
    ''' missing column or direction shows a message and returns before ApplySort runs, so the sort
    ''' is not reapplied.
    ''' </summary>
    Private Sub ApplySort()
        Dim ls_sortColumn As String
        Dim le_sortDirection As Database.SortDirection

        'first clear any existing sort
        Me.io_sourceDataWindow.ClearSort()

        'loop on the rows of the DW and apply the sort
        For i = 1 To dwMain.RowCount()
            'ensure column and direction have been entered
            If dwMain.IsItemNull(i, "sortcolumn") Then
                MessageBox.Show("Please select a sort column on row: " & i, My.Application.Info.ProductName)
                Return
            End If
            ls_sortColumn = dwMain.GetItem(i, "sortcolumn")
            If dwMain.IsItemNull(i, "sortdirection") Then
                MessageBox.Show("Please select a sort direction on row: " & i, My.Application.Info.ProductName)
                Return
            End If
            ' Any value that does not start with "A" is treated as descending.
            If dwMain.GetItem(i, "sortdirection").Chars(0) = "A" Then
                le_sortDirection = Database.SortDirection.ASCENDING
            Else
                le_sortDirection = Database.SortDirection.DESCENDING
            End If

            io_sourceDataWindow.AddSort(ls_sortColumn, le_sortDirection)
        Next

        io_sourceDataWindow.ApplySort()
    End Sub

    Private Sub cbAdd_Click(sender As System.Object, e As System.EventArgs) Handles cbAdd.Click
        Try
            dwMain.InsertRow(0)
            dwMain.Focus()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cbRemove_Click(sender As System.Object, e As System.EventArgs) Handles cbRemove.Click
        Try
            ' A CurrentRow of 0 means no row is selected, so nothing is deleted.
            If dwMain.CurrentRow > 0 Then
                Me.dwMain.DataWindowControl.DeleteRow(dwMain.CurrentRow())
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region
End Class
End Namespace
