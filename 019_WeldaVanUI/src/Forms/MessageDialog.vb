' Shows a modal message box with caller-supplied button captions and returns the zero-based
' position of the clicked caption in the order given, or -1 when the dialog closes without a
' button click. The shared Show overloads fill in defaults and all lead to the owner-and-icon
' overload, which creates the dialog, calls Initialise, shows it modally and reads
' ClickedButtonIndex. Initialise builds the buttons through CreateButtons and then sizes the
' window from ComputeSize, which measures the message at several wrap widths and lets GetBestFit
' choose among them. PsTabControlEventHandler passes a tab control's selection changes to the
' event manager returned by Config.GetCrmEventManager.
Namespace Forms
Public Class MessageDialog

    Private Const BUTTON_PADDING As Integer = 22

    ''' <summary>
    ''' Stays -1 unless a button's click handler stores a position, so Escape or the close box are
    ''' reported to the caller as -1.
    ''' </summary>
    Private _clickedButtonIndex As Integer = -1

    Public ReadOnly Property ClickedButtonIndex() As Integer
        Get
            Return _clickedButtonIndex
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Initialise(ByVal message As String, ByVal title As String, ByVal buttons As IEnumerable(Of String), ByVal dialogIcon As Icon)
        ' Without an icon the label moves left into the hidden picture box's place and widens by
        ' the same amount, keeping its right edge; e.g. a label at Left 60 and Width 200 with the
        ' icon at Left 12 becomes Left 12 and Width 248.
        If dialogIcon Is Nothing Then
            pbIcon.Visible = False
            Dim oldTextLeft As Integer = lblText.Left
            lblText.Left = pbIcon.Left
            lblText.Width += oldTextLeft - lblText.Left
        Else
            pbIcon.Image = dialogIcon.ToBitmap
        End If

        Dim buttonWidth As Integer = CreateButtons(buttons)
        ' Each button counts its width plus 12, and 44 is added once; e.g. two 80-pixel buttons
        ' need (80+12)*2+44 = 228.
        Dim buttonSpace As Integer = (buttonWidth + 12) * buttons.Count + 44

        lblText.Text = message
        Text = title

        Dim textSize As SizeF = ComputeSize(message)
        ' When the buttons need more width than the text, the window takes the button width and
        ' the text is measured again within it. Otherwise the width is the text plus the icon, its
        ' left offset and the panel padding.
        If buttonSpace > textSize.Width Then
            textSize = TextRenderer.MeasureText(message, Font, New Size(buttonSpace, textSize.Height))
            ClientSize = New Size(buttonSpace,
                                  Panel1.Padding.Vertical + Math.Max(pbIcon.Height, textSize.Height) + flpButtons.Height +
                                  20)
        Else
            ClientSize = New Size(textSize.Width + pbIcon.Width + pbIcon.Left + Panel1.Padding.Horizontal,
                                  Panel1.Padding.Vertical + Math.Max(pbIcon.Height, textSize.Height) + flpButtons.Height)
        End If

        ' Centering runs after ClientSize is set, so it uses the final size.
        CenterToParent()
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' A plain Escape closes the dialog here before the base class can click CancelButton, so
        ' the index stays -1.
        If Control.ModifierKeys = 0 AndAlso keyData = Keys.Escape Then
            Close()
            Return True
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function

    Private Function CreateButtons(ByVal buttons As IEnumerable(Of String)) As Integer
        ' All buttons share one width: the widest caption plus BUTTON_PADDING, at least 80; e.g. a
        ' 70-pixel caption gives 92. Max throws on an empty sequence, so at least one caption is
        ' required.
        Dim buttonWidth As Integer = Math.Max(80, buttons.Max(Function(txt) TextRenderer.MeasureText(txt, Font).Width) + BUTTON_PADDING)

        ' Buttons are added last caption first. The click handler maps panel position i back to
        ' the caller's order as Count - i - 1; e.g. with three captions, position 0 holds the last
        ' caption and reports 2.
        buttons = buttons.Reverse

        For i As Integer = 0 To buttons.Count - 1
            Dim newButton As New Button

            newButton.Text = buttons.ElementAt(i)
            newButton.Height = 26
            newButton.Width = buttonWidth

            ' Copied into a local so each handler keeps its own position instead of sharing the
            ' loop variable.
            Dim buttonIndex As Integer = i
            AddHandler newButton.Click, Sub()
                                            _clickedButtonIndex = buttons.Count - buttonIndex - 1
                                            Close()
                                        End Sub

            flpButtons.Controls.Add(newButton)
        Next

        ' Panel position 0 holds the last caption and becomes CancelButton. The final position
        ' holds the first caption and becomes AcceptButton for Enter.
        CancelButton = CType(flpButtons.Controls(0), IButtonControl)
        AcceptButton = CType(flpButtons.Controls(flpButtons.Controls.Count - 1), IButtonControl)

        Return buttonWidth
    End Function

    ''' <summary>
    ''' Measures the message at seven candidate widths: the widest line after splitting on carriage
    ''' returns, 278 times the average character width, 62.5% and 75% of the screen's working area,
    ''' and the message re-broken into 60- and 140-character pieces. GetBestFit picks one of these
    ''' sizes.
    ''' </summary>
    Private Function ComputeSize(ByVal message As String) As SizeF
        Dim currentScreen As Screen = Screen.FromControl(Me)

        Using g As Graphics = CreateGraphics()
            Dim maxSize As SizeF = ComputeRect(message, message.Split(ControlChars.Cr).Max(Function(line) TextRenderer.MeasureText(line, Font).Width), g)
            Dim for278DLU As SizeF = ComputeRect(message, 278 * ComputeDLU(), g)
            Dim for47Chars As SizeF = ComputeRect(message, currentScreen.WorkingArea.Width * 0.625, g)
            Dim for57Chars As SizeF = ComputeRect(message, currentScreen.WorkingArea.Width * 0.75, g)
            Dim for71Chars As SizeF = ComputeRect(message, currentScreen.WorkingArea.Width * 0.75, g)
            ' An empty message skips SplitChunks, which throws on empty input.
            Dim splitLineAt60Chars As SizeF = ComputeRect(If(message.Length = 0, message, String.Join(ControlChars.CrLf, SplitChunks(message, 60))), currentScreen.WorkingArea.Width * 0.625, g)
            Dim splitLineAt140Chars As SizeF = ComputeRect(If(message.Length = 0, message, String.Join(ControlChars.CrLf, SplitChunks(message, 140))), currentScreen.WorkingArea.Width * 0.625, g)

            Dim fit As SizeF = GetBestFit(currentScreen, maxSize,
                                          for278DLU,
                                          for47Chars,
                                          for57Chars,
                                          for71Chars,
                                          splitLineAt60Chars,
                                          splitLineAt140Chars)

            ' A choice wider than 62.5% of the screen and wider than the message's natural width
            ' falls back to the natural size. E.g. on a 1600-pixel screen the limit is 1000, so a
            ' fit 1200 wide with a natural width of 900 returns the natural size.
            If fit.Width > currentScreen.WorkingArea.Width * 0.625 AndAlso fit.Width > maxSize.Width Then
                Return maxSize
            Else
                Return fit
            End If
        End Using
    End Function

    ''' <summary>
    ''' Each candidate scores 1 - height/screenHeight, which favours short sizes, plus short side /
    ''' long side, which is 1 for a square. The highest sum wins, and ties keep the earlier
    ''' candidate. E.g. with a 1000-pixel screen height, 400x200 scores 0.8+0.5 = 1.3 and 300x300
    ''' scores 0.7+1 = 1.7, so 300x300 wins.
    ''' </summary>
    Private Function GetBestFit(ByVal currentScreen As Screen, ByVal ParamArray sizes() As SizeF) As SizeF
        Dim bestSize As SizeF
        Dim bestScore As Double = Double.MinValue

        For Each candidate In sizes
            Dim vertScore As Double = -((candidate.Height - currentScreen.WorkingArea.Height) / currentScreen.WorkingArea.Height)
            Dim prScore As Single = If(candidate.Height > candidate.Width, candidate.Width / candidate.Height, candidate.Height / candidate.Width)

            Dim score As Double = vertScore + prScore

            If score > bestScore Then
                bestSize = candidate
                bestScore = score
            End If
        Next

        Return bestSize
    End Function

    ''' <summary>
    ''' Measures word-wrapped text inside the given width with no height limit. The width it returns
    ''' can be narrower than the width given.
    ''' </summary>
    Private Function ComputeRect(ByVal message As String, ByVal width As Integer, ByVal targetGraphics As Graphics) As SizeF
        Return TextRenderer.MeasureText(message, Font, New Size(width, Integer.MaxValue), TextFormatFlags.WordBreak)
    End Function

    ''' <summary>
    ''' Returns the average pixel width of one character of Chunk in the dialog's font.
    ''' </summary>
    Private Function ComputeDLU() As Double
        Return TextRenderer.MeasureText(Chunk, Font).Width / Chunk.Length
    End Function

    Private Const Chunk As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789 "

#Region "Show(String, String, IEnumerable(Of String))"
    Public Overloads Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As IEnumerable(Of String),
                                          ByVal icon As Icon) As Integer
        Return Show(Nothing, text, caption, buttons, icon)
    End Function

    Public Overloads Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As IEnumerable(Of String)) _
        As Integer
        Return Show(text, caption, buttons, Nothing)
    End Function

    Public Overloads Shared Function Show(ByVal text As String, ByVal caption As String) As Integer
        Return Show(text, caption, MessageDialogButtons.OK)
    End Function

    Public Overloads Shared Function Show(ByVal text As String) As Integer
        Return Show(text, String.Empty)
    End Function
#End Region

#Region "Show(IWin32Window, String, String, IEnumerable(Of String))"
    Public Overloads Shared Function Show(ByVal owner As IWin32Window, ByVal text As String, ByVal caption As String,
                                          ByVal buttons As IEnumerable(Of String), ByVal icon As Icon) As Integer
        ' With no owner, the active form's handle is wrapped in a NativeWindow so the dialog still
        ' has a parent. Finally releases that handle whether or not the dialog throws.
        Dim window As NativeWindow = Nothing

        Try
            If owner Is Nothing AndAlso ActiveForm IsNot Nothing Then
                window = New NativeWindow
                window.AssignHandle(ActiveForm.Handle)

                owner = window
            End If

            Using dlg As New MessageDialog()
                dlg.Initialise(text, caption, buttons, icon)
                dlg.ShowDialog(owner)

                ' The index is read before Using disposes the dialog.
                Return dlg.ClickedButtonIndex
            End Using
        Finally
            If window IsNot Nothing Then window.ReleaseHandle()
        End Try
    End Function

    Public Overloads Shared Function Show(ByVal owner As IWin32Window, ByVal text As String, ByVal caption As String,
                                          ByVal buttons As IEnumerable(Of String)) As Integer
        Return Show(owner, text, caption, buttons, Nothing)
    End Function

    Public Overloads Shared Function Show(ByVal owner As IWin32Window, ByVal text As String, ByVal caption As String) _
        As Integer
        Return Show(owner, text, caption, MessageDialogButtons.OK)
    End Function

    Public Overloads Shared Function Show(ByVal owner As IWin32Window, ByVal text As String) As Integer
        Return Show(owner, text, String.Empty)
    End Function
#End Region

    ''' <summary>
    ''' The last panel control holds the first caption, so the first caption gets focus.
    ''' </summary>
    Private Sub MessageDialog_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        flpButtons.Controls(flpButtons.Controls.Count - 1).Focus()
    End Sub

    ''' <summary>
    ''' Cuts the string into fixed-length pieces, with a shorter final piece; e.g. "abcdefg" with
    ''' length 3 gives "abc", "def", "g". As an iterator it checks its arguments only when
    ''' enumeration starts.
    ''' </summary>
    Public Shared Iterator Function SplitChunks(ByVal str As String, ByVal chunkLength As Integer) As IEnumerable(Of String)
        If String.IsNullOrEmpty(str) Then Throw New ArgumentException()
        If chunkLength < 1 Then Throw New ArgumentException()

        Dim i As Integer = 0

        Do While i < str.Length
            ' Shortens the final piece so Substring stays within the string.
            If i + chunkLength > str.Length Then chunkLength = str.Length - i

            Yield str.Substring(i, chunkLength)

            i += chunkLength
        Loop
    End Function
End Class

Public Class MessageDialogButtons
    ''' <summary>
    ''' Caption set for a single OK button, used by the Show overloads that take no buttons.
    ''' </summary>
    Public Shared ReadOnly OK() As String = New String() {"OK"}

End Class

Public Class PsTabControlEventHandler
    Inherits PsControlEventHandler

    Private WithEvents _tab As TabControl

#Region " Local Event Constants "
    Private Const EVENT_SELECTEDINDEXCHANGED_AFTER As String = ".selectedindexchanged.after"
#End Region

    Friend Sub New(ByVal tab As TabControl)
        MyBase.New(tab)
        _tab = tab
        Me.InitialiseEventHandlers()
    End Sub

    Protected Sub InitialiseEventHandlers()
        AddHandler _tab.SelectedIndexChanged, AddressOf _tab_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' When FullName plus the suffix is a registered event, this clears EventMessage and processes
    ''' the event. Otherwise, once the manager reports Initialised, the handler detaches itself so
    ''' later changes skip the lookup. Before that point it stays attached and checks again on the
    ''' next change. Exceptions go to ExceptionManager rather than out of the event.
    ''' </summary>
    Private Sub _tab_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim eventName As String = _tab.FullName + EVENT_SELECTEDINDEXCHANGED_AFTER
            If Config.GetCrmEventManager.IsRegisteredEvent(eventName) Then
                EventMessage.ClearData()
                Config.GetCrmEventManager.ProcessEvent(eventName, Me.GetControl, Nothing, e)
            Else
                If Config.GetCrmEventManager.Initialised Then
                    RemoveHandler _tab.SelectedIndexChanged, AddressOf _tab_SelectedIndexChanged
                End If
            End If

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

End Class
End Namespace
