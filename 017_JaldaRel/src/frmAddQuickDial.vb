' A dialog that builds a PhoneNumber either from a row the user picks in search results or from a
' number typed by hand. Two radio buttons choose the mode, and disableFormControls enables only
' the controls for that mode. Search turns the criteria text into three patterns, runs a report
' and lists each row's display string. OK copies the chosen row's fields, or the typed text, into
' a new PhoneNumber and closes the form. The caller reads the result afterwards through
' getPhoneNumberObject. Option Strict Off is what lets the handlers read eventSender.Checked on a
' plain Object.
Option Strict Off
Option Explicit On

Imports ExceptionManager = WeldaVan.UI.ErrorHandler.ExceptionManager
Imports WeldaVan.XmlApi

Friend Class frmAddQuickDial
    Inherits System.Windows.Forms.Form
    'Holds the list of possible matches resulting from a search
    Private mo_searchResults As WeldaVan.XmlApi.Report = New WeldaVan.XmlApi.Report

    'Holds the PhoneNumber object being created by this form
    Private mo_phoneNumber As PhoneNumber

    ''' <summary>
    ''' Returns what cbOK_Click last left in the field. It is Nothing before OK is clicked, after
    ''' Cancel, and when OK found no selected row.
    ''' </summary>
    Public Function getPhoneNumberObject() As PhoneNumber
        Return mo_phoneNumber
    End Function

    Private Sub cbCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbCancel.Click
        Try
            Me.Close()

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cbOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbOK.Click
        Try
            'Build the PhoneNumber object
            mo_phoneNumber = New PhoneNumber

            If optSearchRecord.Checked Then
                'If a user searched for a number, set the number and contact ID
                If lstResults.SelectedIndex >= 0 Then
                    ' The list is zero-based but report rows start at 1, so list index 0 maps to
                    ' row 1. This holds because cbSearch_Click adds rows to the list in row order.
                    Dim record As Integer = lstResults.SelectedIndex + 1
                    mo_phoneNumber.ObjectType = mo_searchResults.GetItem(record, "objecttype")
                    mo_phoneNumber.ObjectID = mo_searchResults.GetItem(record, "objectid")
                    mo_phoneNumber.AddPhoneDesc = mo_searchResults.GetItem(record, "addphoneid")
                Else
                    ' The style is an OK button with the information icon. Exit Sub leaves
                    ' the dialog open so the user can pick a row or switch mode.
                    MsgBox("You must select a number or choose to enter one manually", MsgBoxStyle.OkOnly + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton1, "Number Required")
                    ' Discarding the half-built object keeps getPhoneNumberObject from returning
                    ' an empty number if the dialog is later closed some other way.
                    mo_phoneNumber = Nothing
                    Exit Sub
                End If
            Else
                'If a user enters 
                mo_phoneNumber.Number = txtNumber.Text
            End If

            'Close form
            Me.Close()

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cbSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbSearch.Click
        ' The button is turned off while the search runs and turned back on in both the no-results
        ' branch and the normal path.
        cbSearch.Enabled = False

        'Local Variables
        Dim ls_criteria As String
        Dim ls_divisionname As String
        Dim ls_firstname As String
        Dim ls_lastname As String

        'Get the criteria
        ls_criteria = txtCriteria.Text
        ' A comma splits the text into last name and first name. For example, "Smith, Jo" gives
        ' last "Smith%", first "Jo%" and division " ". With no comma, "Acme" gives division
        ' "Acme%", last "Acme%" and first "%". Each value is trimmed, then a % is appended.
        Dim l_comma As Integer = InStr(ls_criteria, ",", CompareMethod.Binary)
        If l_comma = 0 Then
            ls_divisionname = Trim(ls_criteria) & "%"
            ls_lastname = Trim(ls_criteria) & "%"
            ls_firstname = "%"
        Else
            ls_divisionname = " "
            ls_lastname = Trim(Mid(ls_criteria, 1, l_comma - 1)) & "%"
            ls_firstname = Trim(Mid(ls_criteria, l_comma + 1)) & "%"
        End If

        'Get any matching contacts
        Dim l_rows As Integer
        Dim ls_reportcriteria(2) As String
        Dim l_count As Integer


        ' Old data is cleared before the report is set up again, so rows from an earlier search
        ' cannot remain. The criteria array is filled in the order division, last name, first
        ' name.
        mo_searchResults.ClearData()
        mo_searchResults.SetReport("sr_tapitel_number_search", "")
        ls_reportcriteria(0) = ls_divisionname
        ls_reportcriteria(1) = ls_lastname
        ls_reportcriteria(2) = ls_firstname
        mo_searchResults.SetRetrievalCriteria(ls_reportcriteria)

        ' The list is cleared before Retrieve, so when nothing is found it is empty and no old
        ' index can point into the new results.
        lstResults.Items.Clear()
        l_rows = mo_searchResults.Retrieve()

        If l_rows > 0 Then
            For l_count = 1 To l_rows
                lstResults.Items.Add(mo_searchResults.GetItem(l_count, "stringrep"))
            Next
        Else
            MsgBox("No results found.", MsgBoxStyle.OkOnly + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton1, "")
            cbSearch.Enabled = True
            Exit Sub
        End If

        cbSearch.Enabled = True
    End Sub

    Private Sub frmAddQuickDial_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Checking the radio fires its handler only if it was not already checked. The explicit
        ' call that follows makes sure the controls are set either way.
        optSearchRecord.Checked = True
        disableFormControls()
    End Sub

    Private Sub disableFormControls()
        If optSearchRecord.Checked Then
            setFormToSearch()
        Else
            setFormToNumber()
        End If
    End Sub

    Private Sub setFormToSearch()
        txtCriteria.Enabled = True
        cbSearch.Enabled = True
        lstResults.Enabled = True
        txtNumber.Enabled = False
    End Sub

    Private Sub setFormToNumber()
        txtNumber.Enabled = True
        txtCriteria.Enabled = False
        cbSearch.Enabled = False
        lstResults.Enabled = False
    End Sub

    Private Sub frmAddQuickDial_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' Cancel is read and written back unchanged, so this handler never stops the form from
            ' closing.
            Dim cancel As Boolean = eventArgs.Cancel

            eventArgs.Cancel = cancel
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub lstResults_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstResults.DoubleClick
        Try
            ' A double-click runs the same OK logic on the row now selected.
            cbOK_Click(cbOK, New System.EventArgs())

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub optEnterNumber_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optEnterNumber.CheckedChanged
        Try
            ' CheckedChanged fires both for the button being checked and for the one being
            ' unchecked. Acting only on the checked one keeps the mode switch from running twice.
            If eventSender.Checked Then
                disableFormControls()
            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub optSearchRecord_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optSearchRecord.CheckedChanged
        Try
            If eventSender.Checked Then
                disableFormControls()
            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub txtCriteria_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCriteria.Enter
        Try
            'Get us back on the cbSearch button when we return
            Me.AcceptButton = cbSearch

            ' The placeholder is cleared only when the text matches it exactly, so anything the
            ' user typed is kept.
            If txtCriteria.Text = "<Enter contact or division name>" Then
                txtCriteria.Text = ""
            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub txtCriteria_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCriteria.Leave
        Try
            'Get us back on the OK button when we leave
            Me.AcceptButton = cbOK
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub txtNumber_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtNumber.Enter
        Try
            If txtNumber.Text = "<Enter phone number>" Then
                txtNumber.Text = ""
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
