' Runs an interactive spell check over the text in rtbText, using the spelling methods of
' _spellBox.Child to find errors and suggestions. Setting SpellCheckText loads the same text into
' both controls, with line breaks reduced to LF so character positions match, and marks every
' error in red bold. Once the dialog is shown, CheckNextWord steps forward one error at a time
' from _error, and each button corrects, ignores or restarts that walk. Typing in the box enters a
' free-edit mode: Change applies the edit and Undo Edit restores _lastText. BeginUpdate and
' EndUpdate pause redraw and rich-edit notifications around bulk changes.
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Runtime.InteropServices

Namespace Proofing
Partial Friend Class SpellCheckDialog
    Inherits Form
#Region "Variables"
    Private _spellBox As SpellBox
    ''' <summary>
    ''' The error now shown to the user; Nothing makes the next search start from the caller's
    ''' default position.
    ''' </summary>
    Private _error As SpellCheckError

    ''' <summary>
    ''' The Undo Edit restore point, refreshed whenever code rather than the user changes rtbText.
    ''' </summary>
    Private _lastText As String
    Private _boldFont As Font
    ''' <summary>
    ''' _updatingText is True while code rewrites rtbText, so TextChanged doesn't treat the change
    ''' as a user edit; _editingText is True from the first user keystroke until Change or Undo
    ''' Edit.
    ''' </summary>
    Private _updatingText As Boolean = False
    Private _editingText As Boolean = False
    Private Const WM_USER As Integer = &H400
    Private Const EM_SETEVENTMASK As Integer = WM_USER + 69
    Private Const WM_SETREDRAW As Integer = &HB

    ''' <summary>
    ''' Converts the message to UInt32 for the native declaration and returns the native result
    ''' unchanged.
    ''' </summary>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Int32, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        Return Native.NativeMethods.SendMessage(hWnd, CUInt(msg), wParam, lParam)
    End Function
    ''' <summary>
    ''' Holds the event mask saved by the outermost BeginUpdate; _eventMaskSet stops a nested call
    ''' from overwriting it with the zero mask already in force.
    ''' </summary>
    Private OldEventMask As IntPtr
    Private _eventMaskSet As Boolean = False

#End Region


#Region "Properties"
    ''' <summary>
    ''' Start of the current error, or 0 when none is selected.
    ''' </summary>
    Private ReadOnly Property CurrentPosition() As Integer
        Get
            Return If(_error Is Nothing, 0, _error.Position)
        End Get
    End Property

    Public Property SpellCheckText() As String
        Get
            ' rtbText holds LF line breaks, so CRLF is restored for callers.
            Return rtbText.Text.Replace(vbLf, vbCrLf)
        End Get
        Set(ByVal value As String)
            _updatingText = True
            rtbText.Text = value
            _updatingText = False

            ' The spell box gets LF-only text so its character indices equal rtbText's, which lets
            ' error positions serve directly as selection offsets.
            _spellBox.Text = value.Replace(vbCrLf, vbLf)
            _lastText = rtbText.Text
            Highlight()
        End Set
    End Property

    Public ReadOnly Property HasErrors() As Boolean
        Get
            ' Any index from the start of the text means at least one misspelling remains; -1
            ' means none.
            Return _spellBox.Child.GetNextSpellingErrorCharacterIndex(0, LogicalDirection.Forward) > -1
        End Get
    End Property
#End Region


    Public Sub New()
        MyBase.New()
        InitializeComponent()
        _spellBox = New SpellBox
        _spellBox.Multiline = True
    End Sub

    Protected Overrides Sub OnShown(e As System.EventArgs)
        MyBase.OnShown(e)

        ' Empty text skips the walk, so no completion message or OK result fires on show.
        If rtbText.TextLength > 0 Then
            CheckNextWord()
        End If
    End Sub

    Private Sub rtbText_TextChanged(sender As Object, e As System.EventArgs) Handles rtbText.TextChanged
        If Not _updatingText Then
            If Not _editingText Then
                ' On the first user keystroke, strip the red bold marks, because positions no
                ' longer match the spell box; the caret position is kept.
                BeginUpdate()
                _editingText = True
                Dim pos As Integer = rtbText.SelectionStart
                rtbText.SelectAll()
                rtbText.SelectionFont = rtbText.Font
                rtbText.SelectionColor = rtbText.ForeColor
                rtbText.SelectionStart = pos
                rtbText.SelectionLength = 0
                EndUpdate()
            End If

            ' While editing, the suggestions are stale, so the list shows only the Tag placeholder
            ' and Change stays enabled to apply the edit.
            lstSuggestions.Items.Clear()
            lstSuggestions.Items.Add(lstSuggestions.Tag)
            lstSuggestions.Enabled = False
            btnChange.Enabled = True


            lblSuggestions.Enabled = False
            btnIgnoreAll.Enabled = False
            btnAddToDictionary.Enabled = False
            btnChangeAll.Enabled = False
            btnUndo.Enabled = False
            btnUndoEdit.Visible = True
        Else
            ' A code-driven change records the new text as the Undo Edit restore point.
            _lastText = rtbText.Text
        End If
    End Sub

    Private Sub AfterModifingText()
        lstSuggestions.Enabled = True

        lblSuggestions.Enabled = True
        btnIgnoreAll.Enabled = True
        btnAddToDictionary.Enabled = True
        btnChangeAll.Enabled = True
        btnUndo.Enabled = True
        btnUndoEdit.Visible = False
    End Sub

    Private Sub lstSuggestions_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lstSuggestions.MouseDoubleClick
        Dim index As Integer = lstSuggestions.IndexFromPoint(e.Location)
        ' btnChange is disabled when there are no suggestions, so this check keeps the placeholder
        ' item out of the text.
        If index <> -1 AndAlso btnChange.Enabled Then
            UpdateSpelling(lstSuggestions.Items(index).ToString())
        End If
    End Sub

    Private Sub UpdateSpelling(word As String)
        UpdateSpelling(_error, word)
        CheckNextWord()
    End Sub

    Private Sub UpdateSpelling(err As SpellCheckError)
        UpdateSpelling(err, err.Text)
    End Sub

    ''' <summary>
    ''' Correct runs only when the word differs, so passing the error's own text just resets its
    ''' formatting, which is how the ignore buttons clear a mark. Correct updates the spell box and
    ''' the selection replacement updates rtbText, keeping the two in step.
    ''' </summary>
    Private Sub UpdateSpelling(err As SpellCheckError, word As String)
        btnUndo.Enabled = True
        _updatingText = True
        If err.Text <> word Then
            err.Mistake.Correct(word)
        End If

        rtbText.SelectionStart = err.Position
        rtbText.SelectionLength = err.Length
        rtbText.SelectionFont = rtbText.Font
        rtbText.SelectionColor = rtbText.ForeColor
        rtbText.SelectedText = word

        _updatingText = False
    End Sub

    Private Sub CheckNextWord(Optional defaultPos As Integer = 0)
        ' Resumes one past the current error: an error at 10 with text "teh" resumes at 14.
        _error = GetErrors(If(_error Is Nothing, defaultPos, _error.Position + _error.Length + 1)).FirstOrDefault()

        If _error Is Nothing Then
            MessageBox.Show("The spelling check is complete.")
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            lstSuggestions.Items.Clear()
            lstSuggestions.Items.AddRange(_error.Mistake.Suggestions.ToArray())

            ' With no suggestions, show the Tag placeholder and disable Change and Change All.
            If lstSuggestions.Items.Count = 0 Then
                lstSuggestions.Items.Add(lstSuggestions.Tag)
                btnChange.Enabled = False
                btnChangeAll.Enabled = False
            Else
                lstSuggestions.SelectedIndex = 0
                btnChange.Enabled = True
                btnChangeAll.Enabled = True
            End If

            ' Places the caret just after the misspelled word.
            rtbText.SelectionStart = _error.Position + _error.Length
            rtbText.SelectionLength = 0

            rtbText.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Clears all formatting, then paints each error from startPosition in red bold; _updatingText
    ''' keeps these selection changes from entering edit mode.
    ''' </summary>
    Private Sub Highlight(Optional startPosition As Integer = 0)
        _updatingText = True
        BeginUpdate()
        rtbText.SelectAll()
        rtbText.SelectionFont = rtbText.Font
        rtbText.SelectionColor = rtbText.ForeColor

        ' One bold font serves every pass. The text box keeps using it, so it is released only
        ' with the dialog.
        If _boldFont Is Nothing Then _boldFont = New Font(rtbText.Font, FontStyle.Bold)
        For Each [error] As SpellCheckError In GetErrors(startPosition)
            rtbText.SelectionStart = [error].Position
            rtbText.SelectionLength = [error].Length
            rtbText.SelectionColor = Color.Red
            rtbText.SelectionFont = _boldFont
        Next

        rtbText.SelectionLength = 0
        rtbText.SelectionStart = 0
        EndUpdate()
        _updatingText = False
    End Sub

    Private Sub btnIgnoreOnce_Click(sender As Object, e As System.EventArgs) Handles btnIgnoreOnce.Click
        UpdateSpelling(_error.Text)
    End Sub

    Private Sub btnIgnoreAll_Click(sender As Object, e As System.EventArgs) Handles btnIgnoreAll.Click
        BeginUpdate()
        ' Matches are collected before IgnoreAll, because afterwards the spell box stops reporting
        ' them and a lazy query would yield nothing.
        Dim errs As List(Of SpellCheckError) = GetErrors(_error.Position).Where(Function(er) er.Text = _error.Text).ToList()
        _error.Mistake.IgnoreAll()
        ' Each occurrence is rewritten with its own text, which only removes its highlight.
        errs.ForEach(AddressOf UpdateSpelling)
        EndUpdate()
        CheckNextWord()
    End Sub

    Private Sub btnChange_Click(sender As Object, e As System.EventArgs) Handles btnChange.Click
        ' In edit mode, Change applies the edit: both controls reload from the edited text and
        ' checking restarts at 0 because _error is cleared.
        If _editingText Then
            _error = Nothing
            _editingText = False
            Me.SpellCheckText = rtbText.Text
            AfterModifingText()
            CheckNextWord()
        Else
            UpdateSpelling(lstSuggestions.SelectedItem.ToString())
        End If
    End Sub

    Private Sub btnChangeAll_Click(sender As Object, e As System.EventArgs) Handles btnChangeAll.Click
        BeginUpdate()
        Dim replacement As String = lstSuggestions.SelectedItem.ToString()
        ' Replaces the current occurrence and every later one with the same text by the selected
        ' suggestion.
        For Each err As SpellCheckError In GetErrors(_error.Position).Where(Function(er) er.Text = _error.Text)
            UpdateSpelling(err, replacement)
        Next
        EndUpdate()
        _lastText = rtbText.Text
        CheckNextWord()
    End Sub

    Private Sub btnUndoEdit_Click(sender As Object, e As System.EventArgs) Handles btnUndoEdit.Click
        BeginUpdate()
        _error = Nothing
        _editingText = False
        ' Reloading _lastText discards the user's edit and re-highlights it; clearing _error first
        ' makes CheckNextWord restart at 0.
        Me.SpellCheckText = _lastText
        AfterModifingText()
        EndUpdate()
        CheckNextWord()
    End Sub

    ''' <summary>
    ''' WM_SETREDRAW with 0 halts painting. EM_SETEVENTMASK with 0 turns notifications off and
    ''' returns the previous mask, which only the outermost call saves.
    ''' </summary>
    Private Sub BeginUpdate()
        SendMessage(rtbText.Handle, WM_SETREDRAW, IntPtr.Zero, IntPtr.Zero)
        If Not _eventMaskSet Then
            _eventMaskSet = True
            OldEventMask = SendMessage(rtbText.Handle, EM_SETEVENTMASK, IntPtr.Zero, IntPtr.Zero)
        End If
    End Sub

    ''' <summary>
    ''' Resumes painting, restores the saved mask and repaints. Because it clears the flag, it also
    ''' ends any enclosing BeginUpdate.
    ''' </summary>
    Private Sub EndUpdate()
        SendMessage(rtbText.Handle, WM_SETREDRAW, New IntPtr(1), IntPtr.Zero)
        SendMessage(rtbText.Handle, EM_SETEVENTMASK, IntPtr.Zero, OldEventMask)
        _eventMaskSet = False
        rtbText.Refresh()
    End Sub

    Private Sub SpellCheckDialog_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Releases the bold font shared by every Highlight pass.
        If _boldFont IsNot Nothing Then _boldFont.Dispose()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Captures one error as found, with its position, its text and the spelling error object used
    ''' to correct or ignore it; Length follows Text.
    ''' </summary>
    Private Class SpellCheckError
        Public Property Position() As Integer
        Public ReadOnly Property Length() As Integer
            Get
                Return Me.Text.Length
            End Get
        End Property
        Public Property Text() As String
        Public Property Mistake() As SpellingError
    End Class
    ''' <summary>
    ''' Lazily yields errors at or after pos, reading the spell box live at each step. For "a teh b"
    ''' from 0, it yields "teh" at 2 and resumes at 5. It stops at the end of the text or when no
    ''' index is returned.
    ''' </summary>
    Private Iterator Function GetErrors(ByVal pos As Integer) As IEnumerable(Of SpellCheckError)
        Dim nextPos As Integer = pos
        Do While nextPos < _spellBox.Child.Text.Length
            nextPos = _spellBox.Child.GetNextSpellingErrorCharacterIndex(nextPos, LogicalDirection.Forward)
            If nextPos = -1 Then
                Exit Do
            End If
            Dim err As New SpellCheckError() With {
                .Mistake = _spellBox.Child.GetSpellingError(nextPos),
                .Position = nextPos,
                .Text = _spellBox.Child.Text.Substring(nextPos, _spellBox.Child.GetSpellingErrorLength(nextPos))
            }

            nextPos += err.Length

            Yield err
        Loop
    End Function

End Class
End Namespace
