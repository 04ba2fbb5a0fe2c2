' Lists the machine's ODBC data source names whose driver path matches a fixed DLL pattern, lets
' the user pick exactly one, and exposes it after the dialog closes. On load, the registry key of
' system data sources is scanned, and each matching name becomes a list row. The Select button and
' a double click both run the same single-selection check, which stores the name and closes with
' OK. Cancel closes without touching the stored name, so callers should read SelectedDsn only
' after an OK result.
Imports Microsoft.Win32
Imports WeldaVan.UI

Public Class DsnListForm

    ''' <summary>
    ''' Stays Nothing until SelectDsn accepts exactly one row, and is read through SelectedDsn.
    ''' </summary>
    Private _selectedDSN As String
    Const ASA_KEY_NAME As String = "Adaptive Server Anywhere 9.0"

    Private Sub DsnListForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.lvMain.Items.Clear()

            ' Opened read-only under HKLM, so only data sources defined for the whole machine are
            ' listed, not per-user ones.
            Dim parentKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ODBC\ODBC.INI", False)
            Dim subKey As RegistryKey
            Dim driverName As String
            Dim dsnKeys() As String = parentKey.GetSubKeyNames()

            For Each dsnKey As String In dsnKeys
                subKey = parentKey.OpenSubKey(dsnKey, False)
                driverName = subKey.GetValue("driver")

                ' The leading * lets any full path ending in that file name match, for example a
                ' driver value of "C:\x\dbodbc9.dll".
                If driverName Like "*dbodbc9.dll" Then
                    AddItemToGroup(dsnKey)
                End If
                subKey.Close()
            Next
            parentKey.Close()

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
        
    End Sub

    Private Sub AddItemToGroup(ByVal as_dsnName As String)
        Dim lvi As New ListViewItem(as_dsnName)
        Me.lvMain.Items.Add(lvi)
        ' The second column always shows the same constant label, whatever driver path matched.
        lvi.SubItems.Add(ASA_KEY_NAME)
    End Sub

    Private Sub cbCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCancel.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
        
    End Sub

    Private Sub cbSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSelect.Click
        Try
            SelectDsn()

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
        
    End Sub

    Public ReadOnly Property SelectedDsn() As String
        Get
            Return _selectedDSN
        End Get
    End Property

    Private Sub lvMain_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvMain.DoubleClick
        Try
            SelectDsn()
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
        
    End Sub

    Private Sub SelectDsn()

        Dim li_selectionCount As Integer = Me.lvMain.SelectedItems.Count

        If li_selectionCount = 0 Then
            MsgBox("Please select a DSN.", MsgBoxStyle.Information, My.Application.Info.ProductName)
        ElseIf li_selectionCount > 1 Then
            MsgBox("Please only select one DSN.", MsgBoxStyle.Information, My.Application.Info.ProductName)

        ElseIf li_selectionCount = 1 Then
            _selectedDSN = Me.lvMain.SelectedItems(0).Text
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        End If
    End Sub

End Class
