' Runs a multi-page wizard dialog whose WizardPage controls are moved into the left panel of
' scMain as they are added, kept in m_pages, and tracked through m_selectedIndex. Back and Next
' ask the current page for a target and then switch through ActivatePage. ActivatePage first lets
' the current page veto leaving through OnKillActive, then hides every page and lets the new page
' veto entry through OnSetActive. Finish and Cancel consult the current page before setting
' DialogResult and closing. The public setters marshal button changes onto the UI thread, so
' worker threads may call them.
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan

Namespace Forms
Public Class WizardForm

#Region " Windows Form Designer generated code "

    'This call is required by the Windows Form Designer.
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    'This delegates are for passing events from different threads.
    'The delegates enable you to make a thread-safe call on a Windows Forms control. 
    'To make a thread-safe call, use the Invoke method, which routes the call
    'to the GUI thread, which prevents the system from entering a deadlock.
    Private Delegate Sub setWB(ByVal flags As WizardButton)

    ''' <summary>
    ''' Returned from OnWizardNext or OnWizardBack to mean "move one step in the button's direction"
    ''' instead of naming a page.
    ''' </summary>
    Public Const NextPage As String = ""
    ''' <summary>
    ''' Protected so a derived wizard can set it to False and keep its own button layout instead of
    ''' the right-aligned one computed in WizardForm_Load.
    ''' </summary>
    Protected ib_autoPositionButtons As Boolean = True
    ''' <summary>
    ''' Returned from OnWizardNext or OnWizardBack to keep the current page shown.
    ''' </summary>
    Public Const NoPageChange As String = "-1"

    ''' <summary>
    ''' Pages in the order the form received them, which is also the order Back and Next step
    ''' through.
    ''' </summary>
    Private m_pages As New List(Of WizardPage)
    ''' <summary>
    ''' -1 means no page is selected, which every button handler checks before indexing m_pages.
    ''' </summary>
    Private m_selectedIndex As Integer = -1

    ''' <summary>
    ''' The name match here is case-sensitive and stops at the first match. Returns -1 when no page
    ''' has that name, otherwise the result of the WizardPage overload.
    ''' </summary>
    Public Function ActivatePage(ByVal pageName As String) As Long
        For Each Page As WizardPage In m_pages
            If Page.Name = pageName Then
                Return ActivatePage(Page)
            End If
        Next
        Return -1

    End Function

    ''' <summary>
    ''' Returns 1 on success, -2 when the current page refuses OnKillActive, and -3 when the new
    ''' page refuses OnSetActive. m_selectedIndex changes only after the new page accepts.
    ''' </summary>
    Public Function ActivatePage(ByVal ao_page As WizardPage) As Long
        Dim li_result As Long
        Dim po_page As WizardPage

        If ao_page Is Nothing Then
            Throw New ArgumentNullException()
        End If

        li_result = DeactivateCurrentPage()
        If li_result = -1 Then Return -2

        ' All pages are hidden before OnSetActive runs, so a refusal (-3) leaves no page visible.
        For Each po_page In m_pages
            po_page.Visible = False
        Next po_page

        If Not ao_page.OnSetActive Then
            Return -3
        End If

        m_selectedIndex = m_pages.IndexOf(ao_page)
        ao_page.Visible = True
        ao_page.Focus()

        Return 1

    End Function

    ''' <summary>
    ''' Throws for an index outside 0 to Count-1, so callers such as Back and Next check bounds
    ''' before calling.
    ''' </summary>
    Public Function ActivatePage(ByVal newIndex As Integer) As Long

        If newIndex < 0 OrElse newIndex >= m_pages.Count Then
            Throw New ArgumentOutOfRangeException
        End If
        Dim lo_page As WizardPage = m_pages(newIndex)
        Return ActivatePage(lo_page)

    End Function

    ''' <summary>
    ''' Returns -1 only when the selected page vetoes OnKillActive. It returns 1 when nothing is
    ''' selected, so the first activation is never blocked here.
    ''' </summary>
    Private Function DeactivateCurrentPage() As Long
        Dim lo_page As WizardPage = Nothing

        If (m_selectedIndex <> -1) Then

            lo_page = m_pages.Item(m_selectedIndex)

            If Not (lo_page.OnKillActive) Then
                Return -1
            End If

        End If

        If lo_page IsNot Nothing Then
            lo_page.Visible = False
        End If

        Return 1

    End Function

    Private Sub OnClickBack(ByVal sender As Object, ByVal e As EventArgs) Handles m_backButton.Click

        Dim as_pageName As String

        Try
            If (m_selectedIndex <> -1) Then

                ' The page decides the target: NoPageChange, NextPage or a page name.
                as_pageName = m_pages(m_selectedIndex).OnWizardBack()
                Select Case (as_pageName)

                    Case (NoPageChange)
                        Return

                    Case (NextPage)
                        ' Stepping back from index 2 activates index 1. At index 0 the click does
                        ' nothing.
                        If m_selectedIndex - 1 >= 0 Then
                            ActivatePage(m_selectedIndex - 1)
                        End If


                    Case Else
                        For Each p As WizardPage In m_pages
                            ' Unlike ActivatePage(String), this lookup ignores case, so a name
                            ' returned as "summary" finds a page named "Summary".
                            If LCase(p.Name) = LCase(as_pageName) Then
                                ActivatePage(m_pages.IndexOf(p))
                            End If
                        Next
                End Select

            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub OnClickCancel(ByVal sender As Object, ByVal e As EventArgs) Handles m_cancelButton.Click

        Dim lo_page As WizardPage

        Try

            If (m_selectedIndex <> -1) Then

                lo_page = m_pages(m_selectedIndex)
                ' When the page refuses, DialogResult.None keeps the modal dialog open.
                If (lo_page.OnWizardCancel) Then

                    Me.DialogResult = DialogResult.Cancel
                    Me.Close()

                Else

                    Me.DialogResult = DialogResult.None

                End If

            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)

        End Try

    End Sub

    Private Sub OnClickFinish(ByVal sender As Object, ByVal e As EventArgs) Handles m_finishButton.Click

        Dim lo_page As WizardPage

        Try
            If (m_selectedIndex <> -1) Then

                lo_page = m_pages(m_selectedIndex)

                If (lo_page.OnWizardFinish) Then
                    ' The finishing page must also allow being left before the dialog closes with
                    ' OK.
                    If (lo_page.OnKillActive) Then
                        Me.DialogResult = DialogResult.OK
                    Else
                        Me.DialogResult = DialogResult.None
                        Return
                    End If
                Else
                    Me.DialogResult = DialogResult.None
                    Return
                End If

            End If

            ' The dialog stays open when the page refuses. It closes with OK only when both
            ' OnWizardFinish and OnKillActive return True.
            Me.Close()

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub OnClickNext(ByVal sender As Object, ByVal e As EventArgs) Handles m_nextButton.Click

        Dim as_pageName As String

        Try
            If (m_selectedIndex <> -1) Then

                as_pageName = m_pages(m_selectedIndex).OnWizardNext()
                Select Case (as_pageName)

                    Case (NoPageChange)
                        Return

                    Case (NextPage)
                        ' At the last page a NextPage result is ignored rather than going past the
                        ' end.
                        If m_selectedIndex + 1 < m_pages.Count Then
                            ActivatePage(m_selectedIndex + 1)
                        End If

                    Case Else
                        For Each p As WizardPage In m_pages
                            If LCase(p.Name) = LCase(as_pageName) Then
                                ActivatePage(m_pages.IndexOf(p))
                            End If
                        Next
                End Select

            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Pages dropped on the form at design time arrive here. Moving them into scMain.Panel1 sets
    ''' their docking and keeps them hidden until ActivatePage shows one.
    ''' </summary>
    Protected Overrides Sub OnControlAdded(ByVal e As System.Windows.Forms.ControlEventArgs)
        Dim lo_page As WizardPage

        Try
            MyBase.OnControlAdded(e)

            lo_page = TryCast(e.Control, WizardPage)

            If lo_page IsNot Nothing Then

                ' Izvadi go page iz bojlerot i go vrati ga
                Me.Controls.Remove(lo_page)

                ' Add the page at runtime to the main panel
                scMain.Panel1.Controls.Add(lo_page)
                lo_page.Dock = DockStyle.Fill
                lo_page.Visible = False

                ' Append New Page To Collection
                m_pages.Add(lo_page)

                ' If This Is First Page, Select It Automatically
                If (m_selectedIndex = -1) Then
                    ' The first page is selected but not yet shown. Because of this, OnLoad's
                    ' ActivatePage(0) calls OnKillActive on page 0 before that page's OnSetActive.
                    m_selectedIndex = 0
                End If

            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' MyBase.OnLoad raises Load, so WizardForm_Load positions the buttons before the first
        ' page is activated.
        If m_pages.Count > 0 Then ActivatePage(0)
    End Sub

    Public Sub SetFinishText(ByVal text As String)
        If Me.InvokeRequired Then
            ' Invoke is synchronous, so the caller waits until the UI thread has applied the text.
            ' The same pattern is used by the other setters below.
            Dim d As New Action(Of String)(AddressOf SetFinishText)
            Me.Invoke(d, New Object() {text})
        Else
            Me.m_finishButton.Text = text
        End If
    End Sub

    Public Sub SetNextText(ByVal as_text As String)
        If Me.InvokeRequired Then
            Dim d As New Action(Of String)(AddressOf SetNextText)
            Me.Invoke(d, New Object() {as_text})

        Else
            Me.m_nextButton.Text = as_text
        End If

    End Sub

    Public Sub SetCancelText(ByVal as_text As String)
        If Me.InvokeRequired Then
            Dim d As New Action(Of String)(AddressOf SetCancelText)
            Me.Invoke(d, New Object() {as_text})

        Else
            Me.m_cancelButton.Text = as_text
        End If

    End Sub

    Public Sub SetBackText(ByVal as_text As String)
        If Me.InvokeRequired Then
            Dim d As New Action(Of String)(AddressOf SetBackText)
            Me.Invoke(d, New Object() {as_text})

        Else
            Me.m_backButton.Text = as_text
        End If

    End Sub

    ''' <summary>
    ''' For example, BackButton Or FinishButton enables Back, disables and hides Next, shows an
    ''' enabled Finish, and makes Finish the Enter-key button. DisabledFinishButton alone shows
    ''' Finish disabled and still hides Next.
    ''' </summary>
    Public Sub SetWizardButtons(ByVal flags As WizardButton)
        If Me.InvokeRequired Then
            ' setWB gives Invoke a typed delegate for the WizardButton flags.
            Dim d As New setWB(AddressOf SetWizardButtons)
            Me.Invoke(d, New Object() {flags})

        Else
            m_backButton.Enabled = ((flags And WizardButton.BackButton) = WizardButton.BackButton)
            m_nextButton.Enabled = ((flags And WizardButton.NextButton) = WizardButton.NextButton)
            ' Next is shown only when neither Finish flag is set, because Finish is placed over
            ' Next in WizardForm_Load.
            m_nextButton.Visible = (((flags And WizardButton.FinishButton) = 0) AndAlso ((flags And WizardButton.DisabledFinishButton) = 0))
            m_finishButton.Enabled = ((flags And WizardButton.DisabledFinishButton) = 0)
            m_finishButton.Visible = (((flags And WizardButton.FinishButton) = WizardButton.FinishButton) OrElse ((flags And WizardButton.DisabledFinishButton) = WizardButton.DisabledFinishButton))
            If m_finishButton.Visible Then
                AcceptButton = m_finishButton
            Else
                AcceptButton = m_nextButton
            End If

        End If

    End Sub

    Public Sub SetCancelEnabled(ByVal ab_show As Boolean)
        If Me.InvokeRequired Then
            Dim d As New Action(Of Boolean)(AddressOf SetCancelEnabled)
            Me.Invoke(d, New Object() {ab_show})

        Else
            m_cancelButton.Enabled = ab_show
        End If

    End Sub

    Private Sub WizardForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Not (Me.DesignMode) Then
                If ib_autoPositionButtons Then
                    ' Buttons are right-aligned to scMain's width with gaps of 6, 6 and 3. With a
                    ' width of 400 and buttons 75 wide, Cancel sits at 319, Next at 238 and Back
                    ' at 160.
                    m_cancelButton.Left = Me.scMain.Width - (m_cancelButton.Width + 6)
                    m_cancelButton.Top = 3
                    m_nextButton.Left = Me.scMain.Width - (m_cancelButton.Width + 6 + m_nextButton.Width + 6)
                    m_nextButton.Top = 3
                    m_backButton.Left = Me.scMain.Width - (m_cancelButton.Width + 6 + m_nextButton.Width + 6 + m_backButton.Width + 3)
                    m_backButton.Top = 3
                    ' Finish takes Next's exact position, and SetWizardButtons shows only one of
                    ' the two.
                    m_finishButton.Left = m_nextButton.Left
                    m_finishButton.Top = m_nextButton.Top
                End If

            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)

        End Try


    End Sub

   
End Class
End Namespace
