''' <summary>
''' Shows a ledger's details for editing. Assigning the Ledger property copies all its fields into
''' the text boxes. OK writes only the address lines, postcode and contact name back to the held
''' ledger, then closes with OK. Cancel closes without changing it.
''' </summary>
Public Class EditAccountDialog
    Private mo_ledger As Ledger

    Public Sub New()
        ' A new empty Ledger gives the setter a value to read from.
        Me.New(New Ledger())
    End Sub
    ''' <summary>
    ''' Ledger is assigned after InitializeComponent because its setter writes to text boxes that
    ''' must already exist.
    ''' </summary>
    Public Sub New(ByVal ao_ledger As Ledger)

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Ledger = ao_ledger
    End Sub

    Public Property Ledger() As Ledger
        Get
            Return mo_ledger
        End Get
        Set(value As Ledger)
            ' Setting a new ledger refreshes the text boxes from it.
            mo_ledger = value

            txtAccountCode.Text = mo_ledger.Code
            txtAccountName.Text = mo_ledger.Name

            txtPhone.Text = mo_ledger.Phone
            txtFax.Text = mo_ledger.Fax
            txtMobile.Text = mo_ledger.Mobile

            txtAddress1.Text = mo_ledger.Address1
            txtAddress2.Text = mo_ledger.Address2
            txtAddress3.Text = mo_ledger.Address3
            txtAddress4.Text = mo_ledger.Address4
            txtAddress5.Text = mo_ledger.Address5

            txtPostcode.Text = mo_ledger.Postcode
            txtName.Text = mo_ledger.ContactName
        End Set
    End Property

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' Setting DialogResult closes a modal dialog and leaves the ledger unchanged.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' The code, name, phone, fax and mobile boxes are not copied back, so edits to them are lost.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        mo_ledger.Address1 = txtAddress1.Text
        mo_ledger.Address2 = txtAddress2.Text
        mo_ledger.Address3 = txtAddress3.Text
        mo_ledger.Address4 = txtAddress4.Text
        mo_ledger.Address5 = txtAddress5.Text
        mo_ledger.Postcode = txtPostcode.Text
        mo_ledger.ContactName = txtName.Text

        Me.DialogResult = DialogResult.OK

    End Sub

End Class
