Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Forms
Imports System.Text.RegularExpressions

Namespace Forms

	''' <summary>
	''' Represents an embedded controller for editing HTML content.
	''' </summary>
	Public Class EmbeddedHtmlEditor
		Inherits System.Windows.Forms.UserControl

#Region "Private Constants"

		''' <summary>
		''' The default text.
		''' </summary>
		Private Const DEFAULT_TEXT As String = "<p><br></p>"

#End Region

#Region "Private Variables"

		''' <summary>
		''' Indicates whether the browser document has been initialized.
		''' </summary>
		Private _initDocument As Boolean = False

		''' <summary>
		''' The text associated with the editor.
		''' </summary>
		Private _text As String = DEFAULT_TEXT

		''' <summary>
		''' The placeholder text.
		''' </summary>
		Private _placeholder As String

#End Region

#Region "Public Properties"

		''' <summary>
		''' Gets or sets the HTML contained within the control.
		''' </summary>
		''' <returns>The text associated with the editor.</returns>
		<Bindable(True)> <Browsable(True)> <Category("Appearance")> <DefaultValue("<p><br></p>")> <Description("Gets or sets the HTML contained within the control.")> <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> <DesignOnly(False)> <EditorBrowsable(EditorBrowsableState.Always)> _
		Public Overrides Property Text() As String
			Get
				' Until DocumentCompleted runs, the page scripts are not available, so this
				' returns the last value set. After load, the browser content is read instead, and
				' user edits never flow back into _text.
				If _initDocument AndAlso brwEditor.Document IsNot Nothing Then
					Return brwEditor.Document.InvokeScript("getHtml").ToString()
				End If

				Return _text
			End Get
			Set
				' Stored even before load, so that DocumentCompleted can replay it into the page.
				_text = Value
				If _initDocument AndAlso brwEditor.Document IsNot Nothing Then
					brwEditor.Document.InvokeScript("setHtml", (New Object() {Value}))
				End If
			End Set
		End Property

		''' <summary>
		''' Gets the plain text contained within the control.
		''' </summary>
		''' <returns>The plain text associated with the editor.</returns>
		<Browsable(False)> <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> <DesignOnly(False)> <EditorBrowsable(EditorBrowsableState.Always)> _
		Public ReadOnly Property Plaintext() As String
			Get
				If _initDocument AndAlso brwEditor.Document IsNot Nothing Then
					Dim plainTextValue As String = brwEditor.Document.InvokeScript("getText").ToString()
					' Converts every CR/LF form to Environment.NewLine. "\r\n" is listed first so
					' a CRLF pair becomes one line break, not two: "a\nb\rc" becomes
					' "a\r\nb\r\nc".
					plainTextValue = Regex.Replace(plainTextValue, "\r\n|\n\r|\n|\r", Environment.NewLine)
					Return plainTextValue
				End If

				' Before load this returns the stored HTML markup, not plain text.
				Return _text
			End Get
		End Property

		''' <summary>
		''' Gets or sets the placeholder text associated with the control.
		''' </summary>
		''' <returns>The placeholder text.</returns>
		<Bindable(True)> <Browsable(True)> <Category("Appearance")> <DefaultValue("")> <Description("Gets or sets the placeholder text displayed when the editor is empty.")> <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> <EditorBrowsable(EditorBrowsableState.Always)> _
		Public Property Placeholder() As String
			Get
				Return _placeholder
			End Get
			Set
				_placeholder = Value
				If _initDocument AndAlso brwEditor.Document IsNot Nothing Then
					brwEditor.Document.InvokeScript("setPlaceholder", (New Object() {Value}))
				End If
			End Set
		End Property

#End Region

#Region "Public Methods"

		''' <summary>
		''' Selects the text contained in the editor.
		''' </summary>
		Public Sub SelectAll()
			' Calls made before the document loads are ignored, not queued.
			If Not _initDocument OrElse brwEditor.Document Is Nothing Then
				Return
			End If

			brwEditor.Document.InvokeScript("selectAll")
		End Sub

		''' <summary>
		''' Inserts text into the editor.
		''' </summary>
		Public Sub InsertText(value As String)
			' Text inserted before the document loads is dropped and never replayed.
			If Not _initDocument OrElse brwEditor.Document Is Nothing Then
				Return
			End If

			brwEditor.Document.InvokeScript("insertText", (New Object() {value}))
		End Sub

#End Region

#Region "Protected Methods"

		''' <summary>
		''' Creates the editor and loads the main html file.
		''' </summary>
		''' <param name="e">The event arguments.</param>
		Protected Overrides Sub OnLoad(e As EventArgs)
			MyBase.OnLoad(e)

			' The document loads asynchronously, and scripts become callable only once
			' DocumentCompleted fires.
			brwEditor.DocumentText = My.Resources.HtmlEditor_Main
		End Sub

		''' <summary>
		''' Applies the stored placeholder and text once the document has loaded.
		''' </summary>
		''' <param name="e">The event arguments.</param>
		Private Sub brwEditor_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles brwEditor.DocumentCompleted
			' The flag must be set before replaying, so the setters below push their values into
			' the page instead of only storing them.
			_initDocument = True

			Placeholder = _placeholder
			Text = _text
		End Sub


#End Region

	End Class
End Namespace
