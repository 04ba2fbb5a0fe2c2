Imports Telerik.WinControls.UI

Namespace Forms

  ''' <summary>
  ''' A form whose top is a Telerik ribbon bar (the CRM shell, the HTML editor). The derived form
  ''' names its ribbon; StyleRibbon and StyleForm apply the suite's theme; the form icon opens
  ''' the window's system menu (ShowSystemMenu) whose choice ProcessSystemCommand carries out.
  ''' </summary>
  Public MustInherit Class RibbonForm
    Inherits RadForm

    Public Const SC_RESTORE As Integer = &HF120
    Public Const SC_MINIMIZE As Integer = &HF020
    Public Const SC_MAXIMIZE As Integer = &HF030
    Public Const SC_CLOSE As Integer = &HF060

    Public MustOverride ReadOnly Property Ribbon As RadRibbonBar

    Protected Overridable Sub StyleRibbon()
      If Ribbon Is Nothing Then Return
      Dim themer As New Themes.RibbonThemer(Config.ActiveTheme)
      themer.ApplyStyles(Ribbon)
    End Sub

    Protected Overridable Sub StyleForm()
      Me.ThemeName = "Windows8"
      Me.BackColor = Config.ActiveTheme.BackgroundColour
      Me.Icon = Config.ActiveTheme.GetFormIcon()
    End Sub

    ''' <summary>
    ''' Shows the system menu (restore, minimise, maximise, close) under the cursor and returns the
    ''' SC_ command chosen, or 0 when the menu is closed without a choice.
    ''' </summary>
    Protected Function ShowSystemMenu() As Integer
      Dim chosen As Integer = 0
      Using menu As New ContextMenuStrip()
        Dim add = Sub(text As String, command As Integer, enabled As Boolean)
                    Dim item = menu.Items.Add(text)
                    item.Enabled = enabled
                    AddHandler item.Click, Sub() chosen = command
                  End Sub
        add("Restore", SC_RESTORE, Me.WindowState <> FormWindowState.Normal)
        add("Minimise", SC_MINIMIZE, Me.MinimizeBox)
        add("Maximise", SC_MAXIMIZE, Me.MaximizeBox AndAlso Me.WindowState <> FormWindowState.Maximized)
        menu.Items.Add(New ToolStripSeparator())
        add("Close", SC_CLOSE, True)
        Dim closed As Boolean = False
        AddHandler menu.Closed, Sub() closed = True
        menu.Show(Cursor.Position)
        While Not closed
          System.Windows.Forms.Application.DoEvents()
          System.Threading.Thread.Sleep(10)
        End While
        System.Windows.Forms.Application.DoEvents()
      End Using
      Return chosen
    End Function

    Protected Sub ProcessSystemCommand(command As Integer)
      Select Case command
        Case SC_RESTORE : Me.WindowState = FormWindowState.Normal
        Case SC_MINIMIZE : Me.WindowState = FormWindowState.Minimized
        Case SC_MAXIMIZE : Me.WindowState = FormWindowState.Maximized
        Case SC_CLOSE : Me.Close()
      End Select
    End Sub
  End Class

End Namespace
