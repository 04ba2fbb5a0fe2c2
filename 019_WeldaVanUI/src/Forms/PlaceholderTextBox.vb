Imports System.ComponentModel

Namespace Forms

	''' <summary>
	''' A text box with support for a placeholder.
	''' </summary>
	Public Class PlaceholderTextBox
		Inherits TextBox

#Region "Private Constants"

		''' <summary>
		''' The message that sets the cue banner text of an edit control.
		''' </summary>
		Private Const EM_SETCUEBANNER As Integer = &H1501

		''' <summary>
		''' The default placeholder text.
		''' </summary>
		Private Const DEFAULT_PLACEHOLDER As String = "Enter text..."

#End Region

#Region "Private Variables"

		''' <summary>
		''' The placeholder text.
		''' </summary>
		Private _placeholder As String = DEFAULT_PLACEHOLDER

#End Region

#Region "Public Properties"

		''' <summary>
		''' Gets or sets the placeholder text associated with the control.
		''' </summary>
		''' <returns>The placeholder text.</returns>
		<Bindable(True)> <Browsable(True)> <Category("Appearance")> <DefaultValue("Enter text...")> <Description("Gets or sets the placeholder text associated with the control.")> <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> <DesignOnly(False)> _
		Public Property Placeholder() As String
			Get
				Return _placeholder
			End Get
			Set
				_placeholder = Value
				' Reading Handle creates the window handle if it does not exist yet. Nothing is
				' sent as an empty string, which clears the banner. A wParam of 0 means the banner
				' disappears when the box gets focus, not only when text is typed.
				SendMessage(Handle, EM_SETCUEBANNER, 0, If(Value, String.Empty))
			End Set
		End Property

#End Region

#Region "Private Methods"

		''' <summary>
		''' Applies the placeholder text whenever the window handle is created.
		''' </summary>
		''' <param name="e">The event data.</param>
		Protected Overrides Sub OnHandleCreated(e As EventArgs)
			MyBase.OnHandleCreated(e)
			SendMessage(Handle, EM_SETCUEBANNER, 0, If(_placeholder, String.Empty))
		End Sub

		''' <summary>
		''' Sends a message to the control's underlying window.
		''' </summary>
		''' <param name="hWnd">The handle of the window.</param>
		''' <param name="msg">The message.</param>
		''' <param name="wParam">Message dependent information.</param>
		''' <param name="lParam">Message dependent information.</param>
		<System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
		Private Shared Function SendMessage(hWnd As IntPtr, msg As Integer, wParam As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> lParam As String) As Integer
		End Function

#End Region

	End Class

End Namespace
