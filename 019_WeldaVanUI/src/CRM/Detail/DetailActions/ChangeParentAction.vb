' Lets the user move a CRM record under a different parent record. Run first maps the record's
' detail name to the parent types it may take. With one type it opens that type's search dialog
' directly. With several it shows ChangeParentForm, where the user picks a type and then a record.
' The chosen DrillDownValue goes to ProcessChangeParent, which runs under a progress form. It
' calls a stored procedure named after the detail name, passing the record's id and the new
' parent's type and id.
Imports WeldaVan.UI.DataWindow.DrillDownService
Imports WeldaVan.UI.CRM.Detail.DetailActions

Namespace CRM.Detail.DetailActions
    Friend Class ChangeParentAction
        ''' <summary>
        ''' Runs the change parent dialog and moves the record to the correct parent.
        ''' </summary>
        ''' <param name="detail"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Run(detail As BaseDetail) As Boolean
            ' Inventory records skip the whole flow, with no dialog and no database call.
            If detail.DetailName.Equals("inventory") Then
                Return True
            End If

            ' The id is read before any dialog so the chooser form can be told which record is
            ' being moved.
            Dim currentObjectId = detail.GetObjectId()
            Dim selectedValue As DrillDownValue = Nothing

            Dim availableOptions As List(Of String) = GetAvailableOptions(detail)
            If availableOptions.Count = 0 Then
                MessageBox.Show("You cannot change parent on this record.")
                Return True
            ElseIf availableOptions.Count = 1 Then
                ' With a single option no chooser is shown; for a division the list is
                ' {"company"}, so the company search opens at once. Nothing means the user backed
                ' out and the record is left unchanged.
                Dim ddv = Search.SearchFactory.LoadSearchDialog(availableOptions(0))
                If ddv Is Nothing Then
                    Return True
                End If
                selectedValue = ddv
            Else
                ' The selected value is read inside the Using block, before the form is disposed.
                Using f = New ChangeParentForm()
                    f.SetParentId(detail.DetailName, currentObjectId, availableOptions)
                    If f.ShowDialog(Config.ParentForm) = DialogResult.OK Then
                        selectedValue = f.GetSelectedValue()
                    Else
                        Return True
                    End If
                End Using
            End If

            ' selectedValue is never Nothing here, because every path that leaves it Nothing has
            ' already returned.
            Forms.ProgressForm.Run(Sub() ProcessChangeParent(detail, selectedValue), "Changing Parent...")
            Return True
        End Function

        ''' <summary>
        ''' The order of types here is the order of the buttons in ChangeParentForm. For example,
        ''' "quote" yields division, contact, lead and problem, so four buttons.
        ''' </summary>
        Private Shared Function GetAvailableOptions(detail As BaseDetail) As List(Of String)
            Dim options As New List(Of String)
            Select Case detail.DetailName
                Case "company", "campaign"
                    ' These types throw instead of returning an empty list, so the message goes
                    ' through the exception, not the Count = 0 branch.
                    Throw New InvalidOperationException("You cannot change parent on " & detail.DetailName & " records.")
                Case "division"
                    options.Add("company")
                Case "contact", "contract"
                    options.Add("division")
                Case "lead"
                    options.Add("division")
                    options.Add("contact")
                Case "problem"
                    options.Add("division")
                    options.Add("contact")
                    options.Add("lead")
                Case "quote", "quotehdr"
                    options.Add("division")
                    options.Add("contact")
                    options.Add("lead")
                    options.Add("problem")
                Case "document"
                    options.Add("division")
                    options.Add("contact")
                    options.Add("lead")
                    options.Add("problem")
                    options.Add("quote")
                Case "campaignac", "campaignactivity"
                    options.Add("campaign")
                Case Else
                    Throw New InvalidOperationException("Unknown objecttype: " & detail.DetailName)
            End Select
            Return options
        End Function

        Private Shared Sub ProcessChangeParent(detail As BaseDetail, selectedValue As DrillDownValue)
            Try
                ' The procedure name comes from the detail name: "contact" calls
                ' dba.changeparent_contact, with parameters in the order record id, new parent
                ' type, new parent id.
                Dim sql = "CALL dba.changeparent_" & detail.DetailName & "(?,?,?);"
                Dim objectId = detail.GetObjectId()
                Dim objectType = selectedValue.ObjectType
                Dim newParentId = selectedValue.ObjectId
                App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(sql, objectId, objectType, newParentId)
            Catch ex As Exception
                ' Errors are passed to the exception manager, not raised out of the progress
                ' callback, so Run still returns True after a failed change.
                ErrorHandler.ExceptionManager.HandleError(ex)
            End Try
        End Sub
    End Class
End Namespace
