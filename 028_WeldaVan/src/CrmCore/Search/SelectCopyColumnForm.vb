Namespace CrmCore.Search

  ''' <summary>
  ''' Lets the user pick which "copyqty" column of the order entry list to copy into the quantity
  ''' column: each is listed by its heading text (else its name); SelectedColumnName is the pick.
  ''' </summary>
  Public Class SelectCopyColumnForm
    Inherits System.Windows.Forms.Form

    Private ReadOnly lstColumns As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
    Private ReadOnly btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
    Private ReadOnly btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Private Class ColumnItem
      Public Property Name As String
      Public Property Heading As String
      Public Overrides Function ToString() As String
        Return If(String.IsNullOrWhiteSpace(Heading), Name, Heading)
      End Function
    End Class

    Public Sub New()
      Me.Text = "Copy Quantities From"
      Me.FormBorderStyle = FormBorderStyle.FixedDialog
      Me.StartPosition = FormStartPosition.CenterParent
      Me.MinimizeBox = False
      Me.MaximizeBox = False
      Me.ClientSize = New Size(280, 240)
      Me.AcceptButton = btnOK
      Me.CancelButton = btnCancel
      Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
      buttons.Controls.AddRange(New Control() {btnCancel, btnOK})
      Me.Controls.Add(lstColumns)
      Me.Controls.Add(buttons)
      AddHandler lstColumns.DoubleClick, Sub(s, e) If lstColumns.SelectedItem IsNot Nothing Then Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' The name of the chosen column, or Nothing when none is chosen.
    ''' </summary>
    Public ReadOnly Property SelectedColumnName As String
      Get
        Dim item = TryCast(lstColumns.SelectedItem, ColumnItem)
        Return If(item Is Nothing, Nothing, item.Name)
      End Get
    End Property

    Public Sub SetColumns(dwControl As WeldaVan.UI.DataWindow.DataWindowControl, columns As List(Of WeldaVan.DataWindow.BaseDataWindowChild))
      lstColumns.Items.Clear()
      For Each column In columns
        Dim label = column.GetTextLabel()
        lstColumns.Items.Add(New ColumnItem With {.Name = column.Name, .Heading = If(label Is Nothing, Nothing, dwControl.Describe(label.Name & ".Text"))})
      Next
      If lstColumns.Items.Count > 0 Then lstColumns.SelectedIndex = 0
      btnOK.Enabled = lstColumns.Items.Count > 0
    End Sub
  End Class

End Namespace
