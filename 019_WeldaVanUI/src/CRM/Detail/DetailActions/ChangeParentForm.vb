' Dialog for picking which kind of parent to attach a record to, and then which record of that
' kind. SetParentId must be called before ShowDialog, because the Load handler uses the stored
' type for the instructions text and builds one button per allowed type. A button click opens the
' search for its type. When a value comes back, the form stores it and closes with OK, and the
' caller reads it through GetSelectedValue.
Imports WeldaVan.UI.DataWindow.DrillDownService
Imports WeldaVan.UI.CRM.General
Imports WeldaVan.UI.CRM.Detail.DetailActions

Namespace CRM.Detail.DetailActions
    Public Class ChangeParentForm

        Private _objectType As String
        Private _objectId As String
        ''' <summary>
        ''' Starts as an empty list, so no type buttons appear unless SetParentId replaces it.
        ''' </summary>
        Private _availableOpitons As New List(Of String)
        Private _selectedValue As DrillDownValue

        Public Sub SetParentId(objectType As String, objectId As String, availableOptions As List(Of String))
            ' Lowercased so the case-sensitive matches in GetObjectTypeDesc work whatever casing
            ' the caller passes.
            _objectType = LCase(objectType)
            _objectId = LCase(objectId)
            _availableOpitons = availableOptions
        End Sub

        ''' <summary>
        ''' Stays Nothing until a search returns a value, so it is only meaningful after the dialog
        ''' returned OK.
        ''' </summary>
        Public Function GetSelectedValue() As DrillDownValue
            Return _selectedValue
        End Function

        Private Sub ChangeParentForm_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
            Try
                LoadDetail()
                LoadAvailableOptions()
            Catch ex As Exception
                ErrorHandler.ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub LoadDetail()
            ' Replaces the [OBJECT_TYPE] placeholder in the label text, so "contact" shows as
            ' "Contact".
            lblInstructions.Text = lblInstructions.Text.Replace("[OBJECT_TYPE]", GetObjectTypeDesc())
        End Sub

        Private Function GetObjectTypeDesc() As String
            Select Case _objectType
                Case "campaignac", "campaignactivity"
                    Return "Campaign Activity"
                Case Else
                    ' Capitalises the first letter only, so "quotehdr" becomes "Quotehdr". An
                    ' empty type would fail on Substring.
                    Return _objectType.Substring(0, 1).ToUpper & _objectType.Substring(1).ToLower
            End Select
        End Function

        Private Sub LoadAvailableOptions()
            ' Each button is 32 px high and sits 38 px below the previous one, and the form grows
            ' 38 px per button. With three options the buttons sit at y = 57, 95 and 133, and the
            ' form is 114 px taller.
            Dim x = 15
            Dim y = 57
            For Each item In _availableOpitons
                Dim cb = New Forms.Button
                cb.Name = "cb" & item
                cb.Text = "Select " & UCase(item.Substring(0, 1)) & item.Substring(1)
                Controls.Add(cb)
                cb.Size = New Size(123, 32)
                cb.Location = New Point(x, y)
                ' The Tag carries the object type that HandleButtonClicked reads back to choose
                ' the search dialog.
                cb.Tag = item
                y += 38
                Height += 38
                AddHandler cb.Click, AddressOf HandleButtonClicked
            Next
        End Sub

        Private Sub HandleButtonClicked(sender As System.Object, e As System.EventArgs)
            Try
                Dim objectType = CStr(DirectCast(sender, UI.Forms.Button).Tag)
                Dim selectedValue = Search.SearchFactory.LoadSearchDialog(objectType)
                ' A cancelled search leaves the form open, so the user can try another type.
                If selectedValue Is Nothing Then Exit Sub
                _selectedValue = selectedValue
                ' Setting DialogResult on the modal form closes it and makes ShowDialog return OK.
                DialogResult = DialogResult.OK
            Catch ex As Exception
                ErrorHandler.ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub cbCancel_Click(sender As System.Object, e As System.EventArgs) Handles cbCancel.Click
            DialogResult = Windows.Forms.DialogResult.Cancel
        End Sub
    End Class
End Namespace
