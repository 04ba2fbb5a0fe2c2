Imports System.Text
Imports WeldaVan.UI.Forms
Imports WeldaVan.Extensibility

''' <summary>
''' Lists extensions that failed to load, with their errors, and can copy those errors to the
''' clipboard.
''' </summary>
Public Class ExtensionLoadFailedForm
    Inherits BaseForm


#Region " Private Members "

    ''' <summary>
    ''' Localised collection of extensions
    ''' </summary>
    Private _extensions As List(Of ExtensionLoadedEventArgs)

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ExtensionLoadFailedForm" /> class.
    ''' </summary>
    ''' <param name="integrationExtensions">The integration extensions.</param>
    ''' <param name="scheduleExtensions">The schedule extensions.</param>
    Public Sub New(ByVal integrationExtensions As List(Of ExtensionLoadedEventArgs), ByVal scheduleExtensions As List(Of ExtensionLoadedEventArgs))

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Both lists must be non-null. Only the integration list is kept; the schedule list
        ' affects only this empty check.
        If integrationExtensions.Count = 0 AndAlso
            scheduleExtensions.Count = 0 Then

            pbStatus.Image = My.Resources.Tick
            lblStatus.Text = "There were no exceptions while loading the extensions."
            panHolder.Visible = False
            ' Shrinks to the 90-pixel minimum height so that only the icon and the label show.
            Height = MinimumSize.Height
        End If

        ' Add any initialization after the InitializeComponent() call.
        _extensions = integrationExtensions
    End Sub

#End Region

#Region " Private Subs "

    ''' <summary>
    ''' Initialises the extensions list view.
    ''' </summary>
    ''' <param name="integrationExtensions">The integration extensions.</param>
    Private Sub InitialiseExtensionsListView(ByVal integrationExtensions As List(Of ExtensionLoadedEventArgs))
        If integrationExtensions.Count > 0 Then
            ' The row key is assembly name, ".", class name, e.g. "MyLib" and "Importer" give
            ' "MyLib.Importer".
            For Each extension As ExtensionLoadedEventArgs In integrationExtensions
                'Add a new row based on the current extension
                Me.dgvIntegrationExtensions.Rows.Add(extension.ErrorObject.ExceptionDetails("Assembly Name") + "." + extension.ErrorObject.ExceptionDetails("Class Name"), extension.ErrorObject.ToString())
            Next
            ' Rows are resized after all adds so that wrapped exception text gets its full height.
            dgvIntegrationExtensions.AutoResizeRows()
        Else
            dgvIntegrationExtensions.Visible = False
        End If
    End Sub

#End Region

#Region " Control Events "

    ''' <summary>
    ''' Handles the Load event of the ExtensionLoadFailedForm.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub ExtensionLoadFailedForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Initalise the extensions listview
        Try
            ' After construction this is never Nothing, because the constructor has already read
            ' Count on the same list.
            If _extensions IsNot Nothing Then InitialiseExtensionsListView(_extensions)
        Catch ex As Exception
            MsgBox("It looks like we couldn't open this window. The following error was returned: " & ex.Message, MsgBoxStyle.OkOnly, "Automation Manager")
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Click event of the btnCopyToClipboard control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub btnCopyToClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyToClipboard.Click
        Try
            'Prepare a string for exceptions
            Dim errors As New StringBuilder

            'Create the contents for the clipboard
            For Each extension As ExtensionLoadedEventArgs In _extensions
                ' AppendLine adds a second newline, so entries are separated by a blank line.
                Dim value As String = extension.ErrorObject.ToString() & ControlChars.NewLine
                errors.AppendLine(value)
            Next

            'Set the string as the clipboard contents
            My.Computer.Clipboard.SetText(errors.ToString())
        Catch ex As Exception
            ' With no entries the text is empty, which SetText rejects, so this message also shows
            ' then.
            MsgBox("We were unable to copy the details to your clipboard.", MsgBoxStyle.OkOnly, "Automation Manager")
        End Try
    End Sub

#End Region


End Class
