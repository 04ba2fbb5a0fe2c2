' Drives a borderless login splash form from its opening title animation, through optional login
' and database selection, to an Initialised event that hands control back to its caller. On show,
' the titles slide in. When that finishes, a valid encrypted client cache skips login and goes
' straight to profile loading; otherwise the embedded login browser's state decides whether to
' show login, wait, or report an error. Authentication caches the client, loads profiles, and
' animates in the database list, and picking a database raises Initialised. A nested helper builds
' each resize and title animation and keeps the last animator, so other steps can wait for it to
' finish.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.ComponentModel
Imports System.Text
Imports WeldaVan.UI.Login.Animation
Imports WeldaVan.STS
Imports WeldaVan.UI.Login.Controls
Imports System.Net

''' <summary>
''' Only one form is tracked: the constructor stores itself in the shared _instance, so a second
''' construction replaces the instance the Instance property returns.
''' </summary>
Friend Class SplashScreen
    Protected Friend Const DEBUG_LOGGING As Boolean = True

    ''' <summary>
    ''' Splash screen themes
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum Theme
        ''' <summary>
        ''' Prospect 365 branding
        ''' </summary>
        ''' <remarks></remarks>
        CRM

        ''' <summary>
        ''' White label - bespoke
        ''' </summary>
        ''' <remarks></remarks>
        Bespoke

        ''' <summary>
        ''' Automation manager branding
        ''' </summary>
        ''' <remarks></remarks>
        AutomationManager
    End Enum

    ''' <summary>
    ''' When a cached licence has fewer than this many days left, LoadCachedData warns, but only
    ''' while working offline.
    ''' </summary>
    Private Const LICENSE_EXPIRY_WARNING_DAYS As Integer = 5

    ''' <summary>
    ''' Builds the form's animations and keeps the most recent Animator, so callers can chain work
    ''' on its Animated event. Each public method except Initialise starts its animator before
    ''' returning it.
    ''' </summary>
    Private Class SplashAnimationHelper
        ''' <summary>
        ''' Form sizes in pixels: large is used while the login or sidebar is shown, and default is
        ''' the plain splash size.
        ''' </summary>
        Private Const FORM_LARGE_WIDTH As Integer = 580
        Private Const FORM_LARGE_HEIGHT As Integer = 390
        Private Const FORM_DEFAULT_WIDTH As Integer = 450
        Private Const FORM_DEFAULT_HEIGHT As Integer = 250
        ''' <summary>
        ''' Left offset of the browser panel once the title has shrunk into a left sidebar.
        ''' </summary>
        Private Const FORM_SIDEBAR_WIDTH As Integer = 150
        ''' <summary>
        ''' Form height used for one login provider; the other provider uses a literal 480 in
        ''' SizeForLoginProvider.
        ''' </summary>
        Private Const FORM_GOOGLE_HEIGHT As Integer = 620

        ''' <summary>
        ''' The SplashScreen being animated. Every lambda below reads its controls lazily through
        ''' MemberAccess.
        ''' </summary>
        Private _splash As SplashScreen
        Private _splashWidth As AnimatedElement
        Private _splashHeight As AnimatedElement
        Private _animMainLeft As AnimatedElement
        Private _animSubLeft As AnimatedElement
        Private _animMainFont As AnimatedElement
        Private _animSubFont As AnimatedElement
        ''' <summary>
        ''' Top of the sub label as it was at Initialise; ToDefault animates the sub label back to
        ''' this value.
        ''' </summary>
        Private _animSubTop As Integer
        Private _lastAnimation As Animator
        ''' <summary>
        ''' Set once by Initialise so the shared AnimatedElement fields are created only a single
        ''' time.
        ''' </summary>
        Private _isInitialised As Boolean

        Public Event TitleSlideInDone()
        Public Event ShowLoginDone()
        Public Event ShowProfilesDone()

        Public ReadOnly Property LastAnimation As Animator
            Get
                Return _lastAnimation
            End Get
        End Property

        ''' <summary>
        ''' False until some animation has been started, then it follows the latest animator only.
        ''' </summary>
        Public ReadOnly Property IsRunning As Boolean
            Get
                Return If(_lastAnimation Is Nothing, False, _lastAnimation.IsRunning)
            End Get
        End Property

        Public ReadOnly Property IsInitialised As Boolean
            Get
                Return _isInitialised
            End Get
        End Property

        Public Sub New(splash As SplashScreen)
            _splash = splash
        End Sub

        ''' <summary>
        ''' Stops only the latest animator; any earlier one that is still running is not tracked
        ''' here.
        ''' </summary>
        Public Sub StopLastAnimation()
            If _lastAnimation IsNot Nothing Then
                _lastAnimation.Stop()
            End If
        End Sub

        ''' <summary>
        ''' Shrinks the font in 0.5 pt steps until the text measures no wider than maxWidth. For
        ''' example, a 28 pt title that fits only at 19.5 pt goes through 17 loops. The original
        ''' font is returned unchanged if it already fits.
        ''' </summary>
        Private Shared Function ComputeFittingFont(text As String, font As Font, maxWidth As Integer) As Font
            Dim newFont As Font = font
            While TextRenderer.MeasureText(text, newFont).Width > maxWidth
                newFont = New Font(newFont.FontFamily, newFont.Size - 0.5F) ' Scale text down slightly until it fits
            End While
            Return newFont
        End Function

        ''' <summary>
        ''' Must run after the form's controls exist, because it reads animSub.Top directly. Public
        ''' animation methods call it first, so repeat calls are harmless.
        ''' </summary>
        Public Sub Initialise()
            If IsInitialised Then Return
            _isInitialised = True
            _splashWidth = New AnimatedElement(New MemberAccess(Function() _splash.Width))
            _splashHeight = New AnimatedElement(New MemberAccess(Function() _splash.Height))
            _animMainLeft = New AnimatedElement(New MemberAccess(Function() _splash.animMain.Left))
            _animSubLeft = New AnimatedElement(New MemberAccess(Function() _splash.animSub.Left))
            ' A plain snapshot, not an animated element, so later moves of animSub do not change
            ' the default position.
            _animSubTop = _splash.animSub.Top
            _animMainFont = New AnimatedElement(New MemberAccess(Function() _splash.animMain.Font))
            _animSubFont = New AnimatedElement(New MemberAccess(Function() _splash.animSub.Font))
        End Sub

        ''' <summary>
        ''' Opening animation, started from OnShown: over one second it centres both labels
        ''' horizontally and fades them to full opacity, then raises TitleSlideInDone.
        ''' </summary>
        Public Function TitleSlideIn() As Animator
            ' Releases mouse capture on the UI thread before animating. Each builder below repeats
            ' this step.
            _splash.Invoke(Sub() _splash.Capture = False)

            ' Create slide in animator.
            Dim animator = New Animator(TimeSpan.FromMilliseconds(1000), _splash)

            ' Centralise labels (they are aligned left)
            animator.AddTransition(
                New AnimatedElement(New MemberAccess(Function() _splash.animMain.Left)),
                Function(o) _splash.ClientSize.Width / 2 - _splash.animMain.Width / 2)
            ' Opacity target 255 is full opacity for the label's own Opacity property.
            animator.AddTransition(
                New AnimatedElement(New MemberAccess(Function() _splash.animMain.Opacity)),
                255)
            animator.AddTransition(
                New AnimatedElement(New MemberAccess(Function() _splash.animSub.Left)),
                Function(o) _splash.ClientSize.Width / 2 - _splash.animSub.Width / 2)
            animator.AddTransition(
                New AnimatedElement(New MemberAccess(Function() _splash.animSub.Opacity)),
                255)

            ' TitleSlideInDone is handled by the form, which decides between the cached login, the
            ' login page, or an error.
            AddHandler animator.Animated,
                Sub()
                    RaiseEvent TitleSlideInDone()
                End Sub
            animator.Start()

            ' Replaces the tracked animator, so IsRunning and LastAnimation now refer to this
            ' animation.
            _lastAnimation = animator
            Return animator
        End Function

        ''' <summary>
        ''' Grows the form to 580x390 while keeping its centre. For example, going from a width of
        ''' 450 moves Left by (580 - 450) / 2 = 65. At the same time it shrinks the titles to the
        ''' left and sets up the browser panel, then raises ShowLoginDone, where the form reveals
        ''' the browser.
        ''' </summary>
        Public Function ShowLogin() As Animator
            Initialise()
            Dim animator = New Animator(TimeSpan.FromMilliseconds(700), _splash)

            ' Form width transition.
            animator.AddTransition(_splashWidth, FORM_LARGE_WIDTH)

            'Centralises form
            animator.AddTransition(
                New AnimatedElement(New MemberAccess(Function() _splash.Left)),
                Function(o) _splash.Left - (FORM_LARGE_WIDTH - _splash.Width) / 2)

            ' Height gets the same centring: from 250 to 390, Top moves up by 70.
            animator.AddTransition(_splashHeight, FORM_LARGE_HEIGHT)
            animator.AddTransition(
                New AnimatedElement(New MemberAccess(Function() _splash.Top)),
                Function(o) _splash.Top - (FORM_LARGE_HEIGHT - _splash.Height) / 2)

            ' Move title text to left.
            AddShrinkTitles(animator)

            ' With the form's current ClientSize of 450 and pctClose.Right at 440, the browser
            ' panel becomes 430 - 10 = 420 wide, so its width follows the close button's right
            ' margin.
            _splash.Invoke(Sub()
                               ' Handle clicking elements inside the browser which cause it to resize larger than the default width
                               _splash.pnlBrowser.Width = 430 - (_splash.ClientSize.Width - _splash.pctClose.Right)
                               ' Setup sidebar offset
                               _splash.pnlBrowser.Left = FORM_SIDEBAR_WIDTH
                               _splash.Capture = False
                           End Sub)

            ' Added after the transitions but before Start, so the done event cannot be missed.
            AddHandler animator.Animated,
                Sub()
                    RaiseEvent ShowLoginDone()
                End Sub
            animator.Start()

            _lastAnimation = animator
            Return animator
        End Function

        ''' <summary>
        ''' Shrinks the title (main and sub) labels and moves them to the left of the form to
        ''' make room for a menu or other control.
        ''' </summary>
        Private Sub AddShrinkTitles(anim As Animator)
            ' Adds transitions to an existing animator without starting it. The caller owns the
            ' start and the duration.
            _splash.Invoke(Sub() _splash.Capture = False)
            ' Stack main and sub labels. 
            anim.AddTransition(_animMainLeft, 10)
            ' Both labels move to x = 10, so they stack at the left edge, forming the sidebar
            ' title.
            anim.AddTransition(_animSubLeft, 10)
            ' Scale the font smaller
            Dim mainFont As Double = ComputeFittingFont(_splash.animMain.Text, _splash.animMain.Font, 140).Size
            ' Each label is sized to fit a 140 px wide column, which stays inside the 150 px
            ' sidebar.
            Dim subFont As Double = ComputeFittingFont(_splash.animSub.Text, _splash.animSub.Font, 140).Size
            ' Keeps the sub text smaller than the main text. If main fits at 20 pt and sub at 22
            ' pt, sub becomes 19 pt.
            If subFont >= mainFont Then subFont = mainFont - 1

            anim.AddTransition(_animMainFont, mainFont)

            ' The callback passed with this transition puts the sub label directly below the
            ' resized main label, so the two labels stay stacked as the fonts change.
            anim.AddTransition(_animSubFont, subFont, Sub()
                                                          _splash.animSub.Top = _splash.animMain.Bottom
                                                      End Sub)
        End Sub

        ''' <summary>
        ''' Adds transitions that bring width and height back to their elements' DefaultValue, and
        ''' moves Left and Top by half of each size change, so the form shrinks around its centre.
        ''' </summary>
        Private Sub AddFormDefaultSize(anim As Animator)
            Initialise()
            _splash.Invoke(Sub() _splash.Capture = False)

            ' No target value is given here; the centring lambda below uses
            ' _splashWidth.DefaultValue as the width this transition ends at.
            anim.AddTransition(_splashWidth)

            ' Centralises form
            anim.AddTransition(
                New AnimatedElement(New MemberAccess(Function() _splash.Left)),
                Function(o) _splash.Left - (_splashWidth.DefaultValue - _splash.Width) / 2)

            anim.AddTransition(_splashHeight)

            ' Centralises form
            anim.AddTransition(
                New AnimatedElement(New MemberAccess(Function() _splash.Top)),
                Function(o) _splash.Top - (_splashHeight.DefaultValue - _splash.Height) / 2)
        End Sub

        ''' <summary>
        ''' Title shrink alone, over 750 ms. loginBrowser_FirstPageLoaded chains profile loading
        ''' onto its end.
        ''' </summary>
        Public Function ShrinkTitles() As Animator
            Initialise()
            Dim animator = New Animator(TimeSpan.FromMilliseconds(750), _splash)
            _splash.Invoke(Sub() _splash.Capture = False)
            AddShrinkTitles(animator)
            animator.Start()
            _lastAnimation = animator
            Return animator
        End Function

        ''' <summary>
        ''' Full reset used on errors and after a database is chosen: it hides the browser and
        ''' database list, restores the default form size, puts the titles back, and moves the sub
        ''' label back to its snapshot top.
        ''' </summary>
        Public Function ToDefault() As Animator
            Initialise()
            Dim animator = New Animator(TimeSpan.FromMilliseconds(700), _splash)

            ' If marshalling to the UI thread throws, the method returns an animator with no
            ' transitions that has not been started and is not stored as the last animation.
            Try
                _splash.Invoke(Sub()
                                   _splash.loginBrowser.Visible = False
                                   _splash.lstDatabases.Visible = False
                                   _splash.Capture = False
                               End Sub)
            Catch ex As Exception
                Return animator
            End Try

            AddFormDefaultSize(animator)
            ' These transitions have no explicit targets, so they go back to each element's
            ' default, undoing AddShrinkTitles.
            animator.AddTransition(_animMainLeft)
            animator.AddTransition(_animSubLeft)
            animator.AddTransition(_animMainFont)
            animator.AddTransition(_animSubFont)
            animator.AddTransition(
                New AnimatedElement(New MemberAccess(Function() _splash.animSub.Top)),
                _animSubTop)

            animator.Start()
            _lastAnimation = animator
            Return animator
        End Function

        ''' <summary>
        ''' Resizes the form back to default without touching the titles. It is used while profiles
        ''' load, so the sidebar titles stay as they are.
        ''' </summary>
        Public Function ToDefaultSize() As Animator
            Initialise()
            Dim animator = New Animator(TimeSpan.FromMilliseconds(750), _splash)
            _splash.Invoke(Sub() _splash.Capture = False)
            AddFormDefaultSize(animator)
            animator.Start()
            _lastAnimation = animator
            Return animator
        End Function

        ''' <summary>
        ''' Shrinks the titles and slides the database list, which ProfilesLoaded placed at zero
        ''' width by the close button, to x = 175 while it widens. It then raises ShowProfilesDone.
        ''' </summary>
        Public Function ShowDatabaseList() As Animator
            Initialise()

            Dim animator = New Animator(TimeSpan.FromMilliseconds(750), _splash)
            _splash.Invoke(Sub() _splash.Capture = False)

            AddShrinkTitles(animator)

            ' Translate list to the right, then expand it (This keeps the right edge in place)
            animator.AddTransition(
                New AnimatedElement(New MemberAccess(Function() _splash.lstDatabases.Left), 175))

            ' The width is fixed when this line runs. With ClientSize.Width 450 and pctClose.Right
            ' 440, it is 300 - 10 - 25 = 265.
            animator.AddTransition(
                New AnimatedElement(New MemberAccess(Function() _splash.lstDatabases.Width),
                                    300 - (_splash.ClientSize.Width - _splash.pctClose.Right) - 25))

            animator.Start()
            _lastAnimation = animator

            ' Added after Start, unlike the other builders; the ShowProfilesDone event has no
            ' handler in this form.
            AddHandler animator.Animated,
                Sub()
                    RaiseEvent ShowProfilesDone()
                End Sub

            Return animator
        End Function

        ''' <summary>
        ''' Grows the form height for the login provider chosen in the browser and keeps it
        ''' vertically centred. Other providers add no transitions, but the empty animator is still
        ''' started and becomes the last animation.
        ''' </summary>
        Public Sub SizeForLoginProvider(provider As LoginBrowser.StsLoginProvider)
            Initialise()
            Dim animator = New Animator(TimeSpan.FromMilliseconds(750), _splash)
            _splash.Invoke(Sub() _splash.Capture = False)

            ' Unlike the other builders, the Top lambdas here centre against ClientSize.Height
            ' rather than Height.
            Select Case provider
                Case LoginBrowser.StsLoginProvider.Google
                    animator.AddTransition(_splashHeight, FORM_GOOGLE_HEIGHT)
                    animator.AddTransition(New AnimatedElement(New MemberAccess(Function() _splash.Top)),
                                           Function(x) _splash.Top - (FORM_GOOGLE_HEIGHT - _splash.ClientSize.Height) / 2)
                ' 480 px has no named constant, unlike the Google height.
                Case LoginBrowser.StsLoginProvider.Microsoft
                    animator.AddTransition(_splashHeight, 480)
                    animator.AddTransition(New AnimatedElement(New MemberAccess(Function() _splash.Top)),
                                           Function(x) _splash.Top - (480 - _splash.ClientSize.Height) / 2)
            End Select

            animator.Start()
            _lastAnimation = animator
        End Sub
    End Class

    ''' <summary>
    ''' Instance of this class
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _instance As SplashScreen

    ''' <summary>
    ''' Fires when all services have been initialised.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Initialised(browser As LoginBrowser)

    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive the helper's done events.
    ''' </summary>
    Private WithEvents _animator As SplashAnimationHelper
    ''' <summary>
    ''' Holds the alternate image for each button: at first the tinted hover image, then the one
    ''' that was swapped out.
    ''' </summary>
    Private _toggleImages As New Dictionary(Of Control, Image)
    Private _profileConfig As Braberex.ProfileConfiguration
    Private _authenticatedContact As ClientInfo
    ''' <summary>
    ''' Kept so loginBrowser_PageError can ignore browser errors until the opening animation has
    ''' finished.
    ''' </summary>
    Private _slideInAnimation As Animator
    ''' <summary>
    ''' Set only when a page load fails and a cached client is used instead; it enables the licence
    ''' warnings and the offline logout prompt.
    ''' </summary>
    Private _workingOffline As Boolean
    ''' <summary>
    ''' Marks a pending profile load. GetProfilesWithAnimation clears it, so a profile request runs
    ''' once even when several events try to start it.
    ''' </summary>
    Private _profilesLoadWaiting As Boolean
    ''' <summary>
    ''' True when a valid cache let login be skipped. Later browser page, error and authentication
    ''' events are then ignored.
    ''' </summary>
    Private _skippedLogin As Boolean


    ''' <summary>
    ''' Clears the authenticated client on close, so a caller reading ClientInfo after the form
    ''' closes gets Nothing.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ClientInfo = Nothing
        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>  
    ''' Main text on form.
    ''' </summary>  
    ''' <remarks></remarks>
    Public Property MainText As String
        Set(ByVal value As String)
            Me.animMain.Text = value
        End Set
        Get
            Return Me.animMain.Text
        End Get
    End Property

    ''' <summary>
    ''' Sub text on the form, under main text.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SubText As String
        Set(ByVal value As String)
            ' Empty sub text gives the main label the whole title area at 48 pt; otherwise main is
            ' 28 pt and shorter, to make room for the sub label.
            If String.IsNullOrEmpty(value) Then
                Me.animSub.Visible = False
                Me.animMain.Font = New Drawing.Font(Me.animMain.Font.FontFamily.Name, 48)
                Me.animMain.Height = 80
            Else
                Me.animMain.Font = New Drawing.Font(Me.animMain.Font.FontFamily.Name, 28)
                Me.animSub.Visible = True
                Me.animMain.Height = 55
            End If
            Me.animSub.Text = value
        End Set
        Get
            Return Me.animSub.Text
        End Get
    End Property

    ''' <summary>
    ''' Only this form sets it, through the backing field or the private setter. It is Nothing until
    ''' a cache or login supplies a client and again after closing.
    ''' </summary>
    Public Property ClientInfo As ClientInfo
        Get
            Return _authenticatedContact
        End Get
        Private Set(value As ClientInfo)
            _authenticatedContact = value
        End Set
    End Property

    Public ReadOnly Property WorkingOffline As Boolean
        Get
            Return _workingOffline
        End Get
    End Property

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        InitializeComponent()
        ' Stored before anything else so the shared Instance property refers to this form during
        ' the rest of construction.
        _instance = Me
        MaximizeBox = False
        ' Cancel is the result unless other code changes it, so closing the splash without
        ' completing counts as cancelled.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        pnlBrowser.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Top
        ' Narrows the form to end at the browser panel's left edge, hiding the panel until
        ' ShowLogin widens the form.
        Width = Me.pnlBrowser.Left

        _animator = New SplashAnimationHelper(Me)

        ' Pings with cached client data without checking its expiry. Any failure reading the cache
        ' or pinging is swallowed, so construction still completes.
        If Not LoginProvider.ApplicationArgs.Instance.NoPing Then
            Try
                Dim ci = Me.LoadCachedData(False)
                If ci IsNot Nothing Then
                    PingManager.Ping(ci)
                End If
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Instance of this form.  
    ''' </summary>  
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Instance As SplashScreen
        Get
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Shown event handler
    ''' </summary>  
    ''' <remarks></remarks>
    Private Sub SplashScreen_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Set parent form when ready, ensures that the splash screen is not shadowed by
        ' non-top-level forms like the status form or browser
        Try
            ' Handle exists by the time Shown fires, which is why this runs here and not in the
            ' constructor.
            Config.SetParentForm(Handle)
        Catch ex As Exception
            MessageBox.Show("Failed to set the parent form: " & ex.ToString())
        End Try
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' Stores the animator so loginBrowser_PageError can tell whether the title slide-in has
        ' finished.
        _slideInAnimation = _animator.TitleSlideIn()
    End Sub

    Protected Overrides Sub OnBackColorChanged(e As EventArgs)
        MyBase.OnBackColorChanged(e)

        ' Rebuilds the hover images from the current images each time the background colour
        ' changes.
        Call _toggleImages.Clear()

        ' Each channel correction is -(255 - value) / 2. A white background gives 0, and a channel
        ' of 55 gives -(255 - 55) / 2 = -100.
        Dim rCorrect As Double = 0 - (255 - BackColor.R * 1) / 2
        Dim gCorrect As Double = 0 - (255 - BackColor.G * 1) / 2
        Dim bCorrect As Double = 0 - (255 - BackColor.B * 1) / 2

        ' Add throws if a key already exists, so the Clear above is required for repeated colour
        ' changes.
        _toggleImages.Add(pctClose, pctClose.Image.Tint(rCorrect, gCorrect, bCorrect))
        _toggleImages.Add(pctMinimize, pctMinimize.Image.Tint(rCorrect, gCorrect, bCorrect))

        Me.lstDatabases.BackColor = Me.BackColor
        Me.loginBrowser.BackColor = Me.BackColor
    End Sub

    ''' <summary>
    ''' The form is moved by dragging anywhere and cannot be maximised by a caption double-click.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Const WM_NCHITTEST As Integer = &H84
        Const WM_NCLBUTTONDBLCLK As Integer = &HA3
        Const HT_CAPTION As Integer = &H2
        ' Report the whole form as caption, so that the form 
        ' can be moved by dragging anywhere.
        If m.Msg = WM_NCHITTEST Then
            m.Result = New System.IntPtr(HT_CAPTION)
        ElseIf m.Msg = WM_NCLBUTTONDBLCLK Then
            ' Ignore double clicks on the caption, so the form is not maximised.
            m.Result = New System.IntPtr(0)
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        ' Runs on every resize, so a maximised window is put back to Normal.
        If WindowState = FormWindowState.Maximized Then WindowState = FormWindowState.Normal
    End Sub

    Private Sub pctClose_Click(sender As Object, e As EventArgs) Handles pctClose.Click
        Me.Close()
    End Sub

    Private Sub pctMinimize_Click(sender As Object, e As EventArgs) Handles pctMinimize.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub

    ''' <summary>
    ''' Each enter or leave swaps the picture box image with the stored one, so the tinted and plain
    ''' images alternate on every hover.
    ''' </summary>
    Private Sub pct_MouseEnterOrLeave(sender As Object, e As EventArgs) Handles pctClose.MouseEnter, pctClose.MouseLeave, pctMinimize.MouseEnter, pctMinimize.MouseLeave
        ' Only the two picture boxes in the Handles clause can arrive here; each has a dictionary
        ' entry from OnBackColorChanged.
        Dim pct = CType(sender, PictureBox)
        Dim t = pct.Image
        pct.Image = _toggleImages(pct)
        _toggleImages(pct) = t
    End Sub

    ''' <summary>
    ''' Error handling for any exceptions thrown within this class
    ''' </summary>
    ''' <param name="ex"></param>
    ''' <remarks></remarks>
    Friend Sub HandleError(ex As Exception)
        ' Any failure while reporting the error is swallowed, so error handling never throws to
        ' its caller.
        Try
            If Me.InvokeRequired Then
                Me.Invoke(Sub() HandleError(ex))
                Return
            End If

            ' Stops the current animation first so the reset below does not compete with it.
            _animator.StopLastAnimation()
            _animator.ToDefault()
            Me.SetStatusText(ex.Message, Color.FromArgb(235, 192, 54))
            ' The tooltip carries the inner exception when there is one; ClickThrough False lets
            ' the label take the mouse so the tooltip can show. SetStatusText resets both.
            Me.ToolTip1.SetToolTip(Me.lblInfo, If(ex.InnerException, ex).ToString())
            Me.lblInfo.ClickThrough = False
            Me.ProgressBar1.Visible = False
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' With reloadLogin the method only reloads the login page. The login animation then runs from
    ''' loginBrowser_FirstPageLoaded once the page arrives unauthenticated and no animation is
    ''' running.
    ''' </summary>
    Friend Sub ShowLogin(reloadLogin As Boolean, shouldSkipCache As Boolean)
        SkipCache = shouldSkipCache
        _skippedLogin = False

        ' SkipCache is set before anything else, so later LoadCachedData calls honour it.
        If reloadLogin Then
            loginBrowser.LoadLoginPage()
        Else
            Invoke(Sub()
                       Capture = False
                       ProgressBar1.Visible = False
                       SetStatusText("Please log in")
                   End Sub)
            _animator.ShowLogin()
        End If
    End Sub

    ''' <summary>
    ''' Shows the browser only after the form has finished growing, so the page is not revealed
    ''' while the form is still small.
    ''' </summary>
    Private Sub _animator_ShowLoginDone() Handles _animator.ShowLoginDone
        If InvokeRequired Then
            Invoke(Sub() _animator_ShowLoginDone())
            Return
        End If

        ProgressBar1.Visible = False
        pnlBrowser.Visible = True
        loginBrowser.Visible = True
    End Sub

    ''' <summary>
    ''' A cache that is valid and not expired skips login and goes straight to profiles. Otherwise
    ''' the browser's state picks the next step: show the error it already reported, show login, or
    ''' wait for LoginPageLoaded.
    ''' </summary>
    Private Sub _animator_TitleSlideInDone() Handles _animator.TitleSlideInDone
        _animator.Initialise()

        Try
            ' The check includes expiry, so an expired or epoch-zero cache gives Nothing and the
            ' user must log in.
            Dim ci = LoadCachedData(True)
            If ci IsNot Nothing Then
                _authenticatedContact = ci
                _skippedLogin = True
                GetProfiles()
                Return
            End If
        Catch ex As Exception
            ' Failed to read or parse cache
        End Try


        ' Browser errors raised during the slide-in were ignored by loginBrowser_PageError, so
        ' they are acted on here.
        If loginBrowser.HasError Then
            ShowPageLoadError(loginBrowser.StatusCode, loginBrowser.StatusOther)
        ElseIf Not loginBrowser.IsAuthenticated Then
            If loginBrowser.IsLoginPageLoaded Then
                ' Tell user to log in
                ShowLogin(False, SkipCache)
            Else
                SetStatusText("Contacting authentication server...")
                ' Still waiting for login page to load 
            End If
        End If
    End Sub

    ''' <summary>
    ''' Order of fallbacks: a hidden form returns to its caller with no client; 401 reloads login;
    ''' with no page loaded at all, a valid cache starts offline mode; then a missing network; and
    ''' finally a generic page error.
    ''' </summary>
    Private Sub ShowPageLoadError(statusCode As HttpStatusCode, other As String)
        If InvokeRequired Then
            Invoke(Sub() ShowPageLoadError(statusCode, other))
            Return
        End If

        ' Raising Initialised with a cleared contact lets the caller continue while the splash is
        ' closing.
        If Not Visible Then
            ' Splash screen closing, push back to main init process
            _authenticatedContact = Nothing
            RaiseEvent Initialised(loginBrowser)
            Return
        End If

        ' 401 is treated as a need to log in again, not as a failure.
        If statusCode = HttpStatusCode.Unauthorized Then
            loginBrowser.LoadLoginPage()
            ShowLogin(False, Me.SkipCache)
            Return
        End If

        Try
            ' Only when no page loaded at all. A server that answered with an error does not start
            ' offline mode.
            If Not loginBrowser.AnyPageLoaded Then
                Dim ci = LoadCachedData(True)
                If ci IsNot Nothing Then
                    _authenticatedContact = ci
                    _workingOffline = True
                    GetProfiles()
                    Return
                End If
            End If
        Catch ex As Exception
            ' Failed to read or parse cache
        End Try

        ' A missing network shows its own message and the retry link, instead of the generic
        ' error.
        If HandleNoNetwork() Then Return

        Me.HandleError(New SplashException("Error loading page - " & GetBrowserErrorMessage(statusCode, other)))
    End Sub

    ''' <summary>
    ''' Show offline/online messages
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function HandleNoNetwork() As Boolean
        If My.Computer.Network.IsAvailable Then Return False
        Me.HandleError(New SplashException("An internet connection is required in order to log in"))
        Me.llblRetry.Visible = True
        Me.lblInfo.AutoSize = True
        Me.llblRetry.Location = New Point(Me.lblInfo.Right, Me.lblInfo.Top)
        Return True
    End Function

    ''' <summary>
    ''' Builds the status text for a page error. A 404 gives "404 Not Found", and SeeOther shows the
    ''' given text as it is. Codes outside HttpStatusCode fall back to the browser's document title,
    ''' or "Unknown error" if that title is blank or cannot be read.
    ''' </summary>
    Public Function GetBrowserErrorMessage(statusCode As HttpStatusCode, other As String) As String
        Dim errorMessage As String = ""
        If [Enum].IsDefined(GetType(HttpStatusCode), statusCode) Then
            If statusCode = HttpStatusCode.SeeOther Then
                errorMessage += other
            Else
                errorMessage += CInt(statusCode).ToString() & " "
                errorMessage += AddSpacesToSentence(statusCode.ToString(), True)
            End If
        Else
            Try
                ' Reading the title can throw, so it is guarded separately and falls back to the
                ' same text.
                errorMessage += If(String.IsNullOrWhiteSpace(loginBrowser.wbLogin.DocumentTitle), "Unknown error", loginBrowser.wbLogin.DocumentTitle)
            Catch ex As Exception
                errorMessage += "Unknown error"
            End Try
        End If
        Return errorMessage
    End Function

    ''' <summary>
    ''' Load cache from disk
    ''' </summary>  
    ''' <remarks></remarks>
    Private Function LoadCachedData(checkExpiry As Boolean) As ClientInfo
        ' Load cache
        Dim cachePath = LoginProvider.Settings("ClientCachePath")
        ' Returns Nothing when SkipCache is set, the path setting is blank, or the file is
        ' missing. A failure to decrypt or parse throws to the caller, and each caller catches it.
        If Not Me.SkipCache AndAlso
           Not String.IsNullOrWhiteSpace(cachePath) AndAlso
           IO.File.Exists(cachePath) Then
            ' The file is Unicode XML encrypted with DPAPI for the current Windows user with no
            ' extra entropy, the reverse of CacheAuthenticatedClient.
            Dim xml As String = Encoding.Unicode.GetString(System.Security.Cryptography.ProtectedData.Unprotect(IO.File.ReadAllBytes(cachePath), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
            Dim cachedInfo As ClientInfo = ClientInfo.FromXml(xml)

            If checkExpiry Then
                ' An expiry epoch of zero counts as having no valid expiry, so the cache is
                ' refused when expiry is checked.
                If cachedInfo.ExpiryEpoch = 0R Then Return Nothing

                ' Fractional days. For example, 3.7 days left fails the under-5 check, and CInt
                ' rounds it to 4 for the message.
                Dim daysRemaining = (cachedInfo.ExpiryDate - Date.UtcNow).TotalDays

                If daysRemaining < 0 Then
                    ShowExpiredWarning()
                    Return Nothing
                End If

                ' At most one message per load: expired returns early, so only a cache that is
                ' still valid but close to expiry gets the warning.
                If daysRemaining < LICENSE_EXPIRY_WARNING_DAYS Then
                    ShowExpiryWarning(CInt(daysRemaining))
                End If
            End If

            Return cachedInfo
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Display the simple "license expired" message
    ''' </summary>  
    ''' <remarks></remarks>
    Private Sub ShowExpiredWarning()
        ' Silent unless offline mode is already on when the cache is read.
        If Not WorkingOffline Then Return

        'The full license check is performed when Braberex fires
        MsgBox("Your license has expired")
    End Sub

    ''' <summary>
    ''' Display the "license expiry" message
    ''' </summary>
    ''' <param name="ai_remaining"></param>
    ''' <remarks></remarks>
    Private Sub ShowExpiryWarning(ai_remaining As Integer)
        If Not WorkingOffline Then Return

        'The full license check is performed when Braberex fires
        MsgBox("Your license is going stale. It will expire in " & ai_remaining.ToString() & " days. Please connect online to renew your license.")
    End Sub

    ''' <summary>
    ''' Remove the existing license file
    ''' </summary>  
    ''' <remarks></remarks>
    Private Sub RemoveExistingFile()
        ' Deletes whatever file the ClientCachePath setting points to. Callers that catch, ignore
        ' delete errors.
        Dim lockPath As String = LoginProvider.Settings("ClientCachePath")
        If Not String.IsNullOrWhiteSpace(lockPath) AndAlso IO.File.Exists(lockPath) Then IO.File.Delete(lockPath)
    End Sub

    ''' <summary>
    ''' Writes the logged-in client XML, encrypted with DPAPI, to a new file named with a GUID in
    ''' the profiles cache folder. It then deletes the previous cache file and points
    ''' ClientCachePath at the new one, so only the newest cache stays referenced.
    ''' </summary>
    Private Sub CacheAuthenticatedClient()
        Dim cachePath = ProspectSettings.ProfilesCachePath.Value
        IO.Directory.CreateDirectory(cachePath)

        Dim path As String
        Dim g As Guid
        ' Repeats until an unused file name is found, so an existing cache file is never
        ' overwritten.
        Do
            g = Guid.NewGuid()
            path = cachePath & "\" & g.ToString("N") & ".client"
        Loop While IO.File.Exists(path)

        IO.File.WriteAllBytes(path, System.Security.Cryptography.ProtectedData.Protect(Encoding.Unicode.GetBytes(loginBrowser.ClientXml), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))

        Dim oldGuid = LoginProvider.Settings("ClientCachePath")

        ' Runs before the setting changes, so the file deleted is the old cache, not the one just
        ' written.
        RemoveExistingFile()
        LoginProvider.Settings("ClientCachePath") = path
    End Sub

#Region "Profile loading"
    ''' <summary>
    ''' Entry point after a client is known from the cache or from login. It hides the browser and
    ''' either waits for the current animation to finish or starts loading now.
    ''' </summary>
    Public Sub GetProfiles()
        If InvokeRequired Then
            Invoke(Sub() GetProfiles())
            Return
        End If
        _profileConfig = Nothing
        pnlBrowser.Visible = False
        SetStatusText("Loading profiles...")
        ' A running animation is awaited through its Animated event, so resizing starts only after
        ' it ends.
        If _animator.IsRunning Then
            _profilesLoadWaiting = True
            AddHandler _animator.LastAnimation.Animated, Sub()
                                                             GetProfilesWithAnimation()
                                                         End Sub
        Else
            _profilesLoadWaiting = True
            GetProfilesWithAnimation()
        End If
    End Sub

    ''' <summary>
    ''' Resizes the form to default while profiles load asynchronously. The progress bar appears
    ''' after the resize only if ProfilesLoaded has not yet stored a configuration.
    ''' </summary>
    Private Sub GetProfilesWithAnimation()
        ' Guard for repeated calls: GetProfiles and loginBrowser_FirstPageLoaded can both lead
        ' here, and only the first call with the flag set proceeds.
        If Not _profilesLoadWaiting Then Return

        _profilesLoadWaiting = False

        AddHandler _animator.ToDefaultSize().Animated, Sub()
                                                           Invoke(Sub()
                                                                      If _profileConfig Is Nothing Then ProgressBar1.Visible = True
                                                                  End Sub)
                                                       End Sub

        ' ProfileHelper calls back with the configuration, or with the error through HandleError,
        ' possibly off the UI thread.
        ProfileHelper.GetProfiles(_authenticatedContact, False, AddressOf ProfilesLoaded, AddressOf HandleError)
    End Sub

    ''' <summary>
    ''' A callback that may arrive on another thread. The first non-Nothing configuration wins, and
    ''' later ones are ignored.
    ''' </summary>
    Private Sub ProfilesLoaded(conf As Braberex.ProfileConfiguration)
        ' Ignore double load
        If _profileConfig IsNot Nothing Then Return

        ' If no version specified, try reloading config 
        If conf Is Nothing Then
            ' The second argument is True for the retry; a retry that again returns Nothing
            ' retries again.
            ProfileHelper.GetProfiles(_authenticatedContact, True, AddressOf ProfilesLoaded, AddressOf HandleError)
            Return
        End If

        ' The Nothing checks run before marshalling, so a retry can start from the calling thread.
        If InvokeRequired Then
            Invoke(Sub() ProfilesLoaded(conf))
            Return
        End If

        _profileConfig = conf

        SetStatusText("Please select a database")
        ProgressBar1.Visible = False

        ' Placed at zero width by the close button, so ShowDatabaseList can slide and widen it
        ' into view.
        lstDatabases.Width = 0
        lstDatabases.Left = pctClose.Right
        lstDatabases.Visible = True
        lstDatabases.HasReloaded = False
        lstDatabases.SetProfileList(conf, _authenticatedContact)
        _animator.ShowDatabaseList()
    End Sub


#End Region

#Region "Client DB selection"
    ''' <summary>
    ''' Copies the chosen database onto the authenticated client, records whether to remember it,
    ''' resets the form layout, and raises Initialised for the caller. A choice made with no client
    ''' does nothing.
    ''' </summary>
    Private Sub lstDatabases_DatabaseSelected(database As Braberex.Database, rememberSelection As Boolean) Handles lstDatabases.DatabaseSelected
        Try
            If _authenticatedContact Is Nothing Then Return
            lstDatabases.Visible = False
            _animator.StopLastAnimation()
            _animator.ToDefault()
            ProgressBar1.Visible = True
            _authenticatedContact.Database.Publisher = database.Publisher
            ' Only databases of type "C" keep the client's database password; every other type has
            ' it cleared.
            If database.Type <> "C" Then _authenticatedContact.Database.Password = ""
            ' Stores the publisher when the choice is to be remembered, otherwise the literal "!".
            LoginProvider.Settings("ClientDbSelection") = If(rememberSelection, database.Publisher, "!")
            RaiseEvent Initialised(loginBrowser)
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The browser reports which login provider the user picked, and the form height changes to
    ''' suit it.
    ''' </summary>
    Private Sub loginBrowser_ProviderSelected(provider As LoginBrowser.StsLoginProvider) Handles loginBrowser.ProviderSelected
        _animator.SizeForLoginProvider(provider)
    End Sub

    ''' <summary>
    ''' Sets the status label and its colour and clears the tooltip that HandleError may have set.
    ''' </summary>
    Public Sub SetStatusText(as_text As String, color As Color)
        ' Calls from other threads are queued with BeginInvoke and return before the text changes.
        If InvokeRequired Then
            Dim d As Action(Of String, Color) = AddressOf SetStatusText
            BeginInvoke(d, as_text, color)
            Return
        End If

        Me.lblInfo.Text = as_text
        Me.lblInfo.ClickThrough = True
        Me.lblInfo.ForeColor = color
        ToolTip1.SetToolTip(Me.lblInfo, "")
        ' Pumps messages so the new text paints even if the UI thread is about to block.
        Application.DoEvents()
    End Sub

    Public Sub SetStatusText(as_text As String)
        SetStatusText(as_text, Drawing.Color.White)
    End Sub

#Region "LoginBrowser event handlers"
    ''' <summary>
    ''' Runs when the login page loads. An authenticated page with a profile load pending chains the
    ''' load after the current animation and a title shrink; an unauthenticated page shows login
    ''' once no animation is running.
    ''' </summary>
    Private Sub loginBrowser_FirstPageLoaded(sender As Object, e As EventArgs) Handles loginBrowser.LoginPageLoaded
        ' After a cache skip or a browser error this event is ignored; errors are handled through
        ' PageError or TitleSlideInDone.
        If _skippedLogin OrElse loginBrowser.HasError Then Return

        ' If the page has loaded and the user is authenticated then we are online, so get database list.
        If loginBrowser.IsAuthenticated Then
            ' Clearing the flag here stops GetProfilesWithAnimation from running before the title
            ' shrink finishes; the flag is set again just before the chained call.
            If _profilesLoadWaiting Then
                _profilesLoadWaiting = False
                AddHandler _animator.LastAnimation.Animated,
                    Sub()
                        AddHandler _animator.ShrinkTitles().Animated,
                            Sub()
                                _profilesLoadWaiting = True
                                GetProfilesWithAnimation()
                            End Sub
                    End Sub
            End If
        ElseIf Not _animator.IsRunning Then
            ' We show the login page when the login page loads in a non-authenticated state
            ' and no animation is running.
            ShowLogin(False, SkipCache)
        End If
    End Sub

    ''' <summary>
    ''' When set, LoadCachedData ignores the cache file.
    ''' </summary>
    Friend Property SkipCache As Boolean

    ''' <summary>
    ''' Reloads the login page and goes back to the login layout; the retry link appears only from
    ''' HandleNoNetwork.
    ''' </summary>
    Private Sub llblRetry_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llblRetry.LinkClicked
        Me.llblRetry.Visible = False
        Me.loginBrowser.LoadLoginPage()
        Me.lblInfo.AutoSize = False
        ShowLogin(False, SkipCache)
    End Sub

    ''' <summary>
    ''' Errors before the slide-in finishes are dropped here and picked up by TitleSlideInDone
    ''' through loginBrowser.HasError.
    ''' </summary>
    Private Sub loginBrowser_PageError(statusCode As HttpStatusCode, other As String) Handles loginBrowser.PageError
        If _skippedLogin Then
            Return
        End If

        If _slideInAnimation IsNot Nothing AndAlso Not _slideInAnimation.IsRunning Then
            ShowPageLoadError(statusCode, other)
        End If
    End Sub

    ''' <summary>
    ''' A new login caches the client for the next start, then loads profiles. A failure to write
    ''' the cache does not stop the login.
    ''' </summary>
    Private Sub loginBrowser_Authenticated(sender As Object, e As EventArgs) Handles loginBrowser.Authenticated
        If _skippedLogin Then
            Return
        End If

        Try
            CacheAuthenticatedClient()
        Catch ex As Exception
            ' Don't care about errors
        End Try

        _authenticatedContact = loginBrowser.AuthenticatedClient

        GetProfiles()
    End Sub
#End Region

    ''' <summary>
    ''' Offline logout needs confirmation because the deleted cache was the only way in without a
    ''' network; confirming also closes the form. Online logout signs out in the browser and deletes
    ''' the cache.
    ''' </summary>
    Private Sub lstDatabases_Logout() Handles lstDatabases.Logout
        If _workingOffline Then
            lstDatabases.ShowOverlay(
                "Are you sure you want to log out? You are currently working offline, if you log out you will not be able to log in again until you establish a network connection.",
                Sub(result)
                    Try
                        If result = System.Windows.Forms.DialogResult.Yes Then
                            RemoveExistingFile()
                            Close()
                        End If
                    Catch ex As Exception
                        ' Not interested in delete errors here
                    End Try
                End Sub)
            Return
        End If

        ' The form stays open online; the browser's logout is left to bring back the login page.
        lstDatabases.Visible = False
        loginBrowser.Logout()
        SetStatusText("Logging out...")
        Try
            RemoveExistingFile()
        Catch ex As Exception
            ' Not interested in delete errors here
        End Try
    End Sub

    ''' <summary>
    ''' Overloads hides Form.Close by signature, so only calls through a SplashScreen reference
    ''' marshal here. Calls from another thread skip a disposed form and ignore
    ''' InvalidOperationException from Invoke.
    ''' </summary>
    Public Overloads Sub Close()
        If InvokeRequired Then
            If Not IsDisposed Then
                Try
                    Invoke(New MethodInvoker(AddressOf MyBase.Close))
                Catch ex As InvalidOperationException
                    'Ignore
                End Try
            End If
        Else
            MyBase.Close()
        End If
    End Sub

    ''' <summary>
    ''' Same marshalling for Hide, without the disposed check.
    ''' </summary>
    Public Overloads Sub Hide()
        If InvokeRequired Then
            Invoke(New Action(AddressOf MyBase.Hide))
        Else
            MyBase.Hide()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Adds a space before a capital that follows a lowercase letter. With preserveAcronyms, it
    ''' also adds one before the last capital of a run that is followed by lowercase. "NotFound"
    ''' becomes "Not Found", and "ABCDef" becomes "ABC Def".
    ''' </summary>
    Private Function AddSpacesToSentence(text As String, preserveAcronyms As Boolean) As String
        If String.IsNullOrWhiteSpace(text) Then Return String.Empty
        Dim sb As New Text.StringBuilder(text.Length * 2)
        sb.Append(text(0))
        For i As Integer = 1 To text.Length - 1
            If Char.IsUpper(text(i)) Then
                ' The i < text.Length - 1 check keeps text(i + 1) in range, so a trailing capital
                ' after a capital never gets a space.
                If (text(i - 1) <> " "C AndAlso Not Char.IsUpper(text(i - 1))) OrElse
                    (preserveAcronyms AndAlso Char.IsUpper(text(i - 1)) AndAlso
                     i < text.Length - 1 AndAlso
                     Not Char.IsUpper(text(i + 1))) Then
                    sb.Append(" "C)
                End If
            End If
            sb.Append(text(i))
        Next

        Return sb.ToString()
    End Function
End Class
