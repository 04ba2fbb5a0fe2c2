Imports System.Runtime.CompilerServices
Imports System.Threading

''' <summary>
''' The shell's access to the API object: SharedInstance is App.SharedInstance.
''' </summary>
Friend Module AppAccess
  Friend ReadOnly Property SharedInstance As App
    Get
      Return App.SharedInstance
    End Get
  End Property
End Module

Namespace CrmCore

  ''' <summary>
  ''' Window message numbers the shell sends itself.
  ''' </summary>
  Friend Module Win32
    Public Const WM_SETREDRAW As Integer = &HB
  End Module

  Public Module Extensions
    ''' <summary>
    ''' Scales the control's font (and its children's, when includeChildren) by the screen's DPI
    ''' relative to 96.
    ''' </summary>
    Public Sub ScaleFont(control As Control, includeChildren As Boolean)
      Dim factor As Single
      Using g = control.CreateGraphics()
        factor = g.DpiY / 96.0F
      End Using
      If factor = 1.0F Then Return
      control.Font = New Font(control.Font.FontFamily, control.Font.Size * factor, control.Font.Style)
      If includeChildren Then
        For Each child As Control In control.Controls
          ScaleFont(child, True)
        Next
      End If
    End Sub
  End Module

End Namespace

Namespace CrmCoreHelper

  Public Module ThreadExtensions
    ''' <summary>
    ''' Waits for the thread to end while a progress window with the text is shown.
    ''' </summary>
    <Extension>
    Public Sub JoinWithProgressForm(thread As Thread, text As String)
      If Not thread.IsAlive Then Return
      WeldaVan.UI.Forms.ProgressForm.Run(Sub() thread.Join(), text)
    End Sub
  End Module

End Namespace
