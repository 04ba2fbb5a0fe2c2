' Lists the contacts that a message of a given type is denied for, and lets the user send anyway
' (Yes), skip them (No) or cancel. The ShowDialog overload stores the type and the contact numbers
' before showing the form. OnShown reads both values to load the grid, so showing the form through
' the base ShowDialog would leave the contact list unset.
Imports System.Windows.Forms
Imports System.Linq
Imports WeldaVan.DataWindow
Imports WeldaVan.Messaging

Namespace Messaging
Public Class DeniedContactDetailsDialog
    Inherits Forms.BaseForm

    Private ReadOnly _app As App
    Private _type As MessageType
    Private _contactNumbers As IEnumerable(Of Integer)

    Public Sub New(appObject As App)
        ' Falls back to the shared App when none is passed.
        _app = If(appObject, App.SharedInstance)
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        lblRemainingContacts.Text = $"{_contactNumbers.Count} contact(s)"
        Using ds As New DataStore(_app)
            ds.Create(My.Resources.DataWindow_ContactList)
            ' The arguments are the message type as an integer and the contact numbers as an
            ' array.
            ds.SetRetrievalArgs(CInt(_type), _contactNumbers.ToArray())
            ds.Retrieve()
            ' The grid takes a copy of the temporary store's full state, so the store can be
            ' disposed when the Using block ends.
            rvContacts.DataWindowControl.SetFullState(ds.GetFullState())
        End Using
        ' Hides the recipient column after the data is loaded.
        rvContacts.Modify("recipient.visible=0")
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub btnSendAnyway_Click(sender As Object, e As EventArgs) Handles btnSendAnyway.Click
        DialogResult = DialogResult.Yes
        Close()
    End Sub

    Private Sub btnDontSend_Click(sender As Object, e As EventArgs) Handles btnDontSend.Click
        DialogResult = DialogResult.No
        Close()
    End Sub

    Public Function ShowDialog(owner As IWin32Window, type As MessageType, contactNumbers As IEnumerable(Of Integer)) As DialogResult
        _type = type
        _contactNumbers = contactNumbers
        Return MyBase.ShowDialog(owner)
    End Function

End Class
End Namespace
