' Shows a customer's CRM address and ledger address in two identical field groups. The caller sets
' P365Data, AccountData, ObjectID and Opco and calls SetAddressChangeController before showing the
' form, because OnLoad asks that controller for the country list. The copy buttons read both
' groups into the objects ShallowCopy returns, let the controller transfer one onto the other, and
' redisplay the target. Only Save writes the screen into P365Data and AccountData and passes them
' to the controller.
Imports WeldaVan.CrmCore.AddressUtilities.Controllers

Namespace CrmCore.AddressUtilities

  ''' <summary>
  ''' Edits a customer's address in the CRM (P365Data) and in the accounts ledger (AccountData)
  ''' side by side; either side can be copied onto the other. Save hands both to the controller
  ''' (division or B2C), which writes them; its message, if any, keeps the dialog open.
  ''' </summary>
  Public Class AddressChangeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every handler and OnLoad call this without checking it, so it must be set before the form
    ''' loads.
    ''' </summary>
    Private _controller As IAddressChangeController
    Private ReadOnly _crmFields As AddressFields
    Private ReadOnly _accountFields As AddressFields
    Private WithEvents btnCopyToAccount As New Button With {.Text = "Copy to account >>", .AutoSize = True}
    Private WithEvents btnCopyToCrm As New Button With {.Text = "<< Copy to CRM", .AutoSize = True}
    Private WithEvents btnSave As New Button With {.Text = "Save", .AutoSize = True}
    ''' <summary>
    ''' Has no handler: through its DialogResult and the form's CancelButton it closes the dialog
    ''' without the controller's save being called.
    ''' </summary>
    Private ReadOnly btnCancel As New Button With {.Text = "Cancel", .AutoSize = True, .DialogResult = DialogResult.Cancel}

    Public Property P365Data As AddressDetails
    Public Property AccountData As AddressDetails
    Public Property ObjectID As Integer
    Public Property Opco As String

    Public Sub New()
      Me.Text = "Change Address"
      Me.FormBorderStyle = FormBorderStyle.FixedDialog
      Me.StartPosition = FormStartPosition.CenterParent
      Me.MinimizeBox = False
      Me.MaximizeBox = False
      Me.ClientSize = New Size(640, 380)
      Me.CancelButton = btnCancel
      _crmFields = New AddressFields("CRM address", New Point(10, 10))
      _accountFields = New AddressFields("Account address", New Point(330, 10))
      Me.Controls.Add(_crmFields)
      Me.Controls.Add(_accountFields)
      Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 40}
      ' With right-to-left flow the first control added sits at the right edge, so left to right
      ' the buttons read Copy to account, Copy to CRM, Save, Cancel.
      buttons.Controls.AddRange(New Control() {btnCancel, btnSave, btnCopyToCrm, btnCopyToAccount})
      Me.Controls.Add(buttons)
    End Sub

    Public Sub SetAddressChangeController(controller As IAddressChangeController)
      _controller = controller
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
      MyBase.OnLoad(e)
      Dim countries = _controller.GetCountryList(True)
      _crmFields.SetCountries(countries)
      _accountFields.SetCountries(countries)
      ' Show disables a group whose data is Nothing; with no AccountData both copy buttons are
      ' disabled too, so the copy handlers never call ShallowCopy on Nothing.
      _crmFields.Show(P365Data)
      _accountFields.Show(AccountData)
      btnCopyToAccount.Enabled = AccountData IsNot Nothing
      btnCopyToCrm.Enabled = AccountData IsNot Nothing
    End Sub

    Private Sub btnCopyToAccount_Click(sender As Object, e As EventArgs) Handles btnCopyToAccount.Click
      ' Reads into the objects ShallowCopy returns, not into P365Data and AccountData, so a copy
      ' changes only what is displayed.
      Dim fromData = _crmFields.Read(P365Data.ShallowCopy())
      ' The target side is read as well, so edits typed there survive in any field the transfer
      ' leaves alone.
      Dim toData = _accountFields.Read(AccountData.ShallowCopy())
      _controller.TransferAddressDetails(fromData, toData)
      _accountFields.Show(toData)
    End Sub

    Private Sub btnCopyToCrm_Click(sender As Object, e As EventArgs) Handles btnCopyToCrm.Click
      Dim fromData = _accountFields.Read(AccountData.ShallowCopy())
      Dim toData = _crmFields.Read(P365Data.ShallowCopy())
      _controller.TransferAddressDetails(fromData, toData)
      _crmFields.Show(toData)
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
      ' Reads into the bound objects themselves, so they hold the edits even when a message keeps
      ' the dialog open.
      _crmFields.Read(P365Data)
      If AccountData IsNot Nothing Then _accountFields.Read(AccountData)
      ' ObjectID goes as decimal text (1234 becomes "1234"). P365Data, a property passed ByRef, is
      ' copied back if the controller reassigns it; the If expression is not a variable, so
      ' nothing is written back to AccountData.
      Dim message As String = _controller.SaveAddressDetails(CStr(ObjectID), Opco, P365Data, If(AccountData, New AddressDetails()))
      If Not String.IsNullOrEmpty(message) Then
        MessageBox.Show(Me, message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return
      End If
      ' Setting DialogResult on a modal form closes it with OK.
      Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' One address: name, five lines, postcode, country, phone and fax.
    ''' </summary>
    Private Class AddressFields
      Inherits GroupBox

      Private ReadOnly _boxes As New Dictionary(Of String, TextBox)
      Private ReadOnly _country As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
      ''' <summary>
      ''' These names are both the dictionary keys and the TextBox names that Show and Read use.
      ''' Rows are 26 pixels apart from 20, and Country is inserted after Postcode: Postcode at 176,
      ''' Country 202, Phone 228, Fax 254.
      ''' </summary>
      Private Shared ReadOnly Fields As String() = {"Name", "Address1", "Address2", "Address3", "Address4", "Address5", "Postcode", "Phone", "Fax"}

      Public Sub New(title As String, location As Point)
        Me.Text = title
        Me.Location = location
        Me.Size = New Size(300, 320)
        Dim top = 20
        For Each field In Fields
          Me.Controls.Add(New Label With {.Text = field, .Location = New Point(8, top + 3), .AutoSize = True})
          Dim box As New TextBox With {.Name = field, .Location = New Point(90, top), .Width = 200}
          _boxes(field) = box
          Me.Controls.Add(box)
          top += 26
          If field = "Postcode" Then
            Me.Controls.Add(New Label With {.Text = "Country", .Location = New Point(8, top + 3), .AutoSize = True})
            _country.Location = New Point(90, top)
            _country.Width = 200
            Me.Controls.Add(_country)
            top += 26
          End If
        Next
      End Sub

      ''' <summary>
      ''' Clears first, so calling it again replaces the list rather than appending to it.
      ''' </summary>
      Public Sub SetCountries(countries As List(Of ComboBoxItem))
        _country.Items.Clear()
        _country.Items.AddRange(countries.ToArray())
      End Sub

      Public Overloads Sub Show(data As AddressDetails)
        Me.Enabled = data IsNot Nothing
        If data Is Nothing Then Return
        _boxes("Name").Text = data.Name
        _boxes("Address1").Text = data.Address1
        _boxes("Address2").Text = data.Address2
        _boxes("Address3").Text = data.Address3
        _boxes("Address4").Text = data.Address4
        _boxes("Address5").Text = data.Address5
        _boxes("Postcode").Text = data.Postcode
        _boxes("Phone").Text = data.Phone
        _boxes("Fax").Text = data.Fax
        ' Matches on code or display text; with no match FirstOrDefault gives Nothing, which
        ' clears the selection.
        _country.SelectedItem = _country.Items.Cast(Of ComboBoxItem).FirstOrDefault(Function(c) c.Code = data.Country OrElse c.Display = data.Country)
      End Sub

      Public Function Read(data As AddressDetails) As AddressDetails
        ' Returns Nothing without touching any field.
        If data Is Nothing Then Return Nothing
        data.Name = _boxes("Name").Text
        data.Address1 = _boxes("Address1").Text
        data.Address2 = _boxes("Address2").Text
        data.Address3 = _boxes("Address3").Text
        data.Address4 = _boxes("Address4").Text
        data.Address5 = _boxes("Address5").Text
        data.Postcode = _boxes("Postcode").Text
        data.Phone = _boxes("Phone").Text
        data.Fax = _boxes("Fax").Text
        Dim country = TryCast(_country.SelectedItem, ComboBoxItem)
        ' With no country selected, Country and CountryDesc keep the values the object already
        ' held.
        If country IsNot Nothing Then
          data.Country = country.Code
          data.CountryDesc = country.Display
        End If
        Return data
      End Function
    End Class
  End Class

End Namespace
