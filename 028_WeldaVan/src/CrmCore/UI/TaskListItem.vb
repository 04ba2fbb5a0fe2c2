' A single task row that shows an icon, a coloured highlight strip, a description, contact text
' and a due date. Most display properties read and write straight through to child controls.
' DueDate keeps its own backing field, and Due combines it with the optional DueTime. ShowTime
' re-lays out the date and contact labels when it is toggled. A click selects the row: it paints
' the theme highlight and raises Selected. Nothing in this class calls Deselect, so clearing
' another row falls to whoever handles Selected.
Namespace CrmCore.UI
Public Class TaskListItem

    Public Event Selected As EventHandler


    ''' <summary>
    ''' The colour is stored only as the strip panel's BackColor, so reading it returns whatever
    ''' that panel currently shows.
    ''' </summary>
    Public Property Highlight As Color
        Get
            Return pnlHighlight.BackColor
        End Get
        Set(ByVal value As Color)
            pnlHighlight.BackColor = value
        End Set
    End Property

    Public Property Image As Image
        Get
            Return pbIcon.Image
        End Get
        Set(ByVal value As Image)
            pbIcon.Image = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return lblDescription.Text
        End Get
        Set(ByVal value As String)
            lblDescription.Text = value
        End Set
    End Property

    Public Property ContactInfo As String
        Get
            Return lblContact.Text
        End Get
        Set(ByVal value As String)
            lblContact.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field kept apart from the label text, because ShowTime rebuilds the label from this
    ''' value rather than from the text.
    ''' </summary>
    Private _dueDate As Date
    Public Property DueDate As Date
        Get
            Return _dueDate
        End Get
        Set(ByVal value As Date)
            _dueDate = value
            ' The label gets the Date through VB's implicit conversion to text, so any time part
            ' the value carries can appear too.
            lblDate.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Only the time of day of DueTime is used. A DueDate at midnight plus a DueTime whose time is
    ''' 14:30 gives that day at 14:30, whatever date DueTime holds. If DueDate already carries a
    ''' time, the two times add.
    ''' </summary>
    Public ReadOnly Property Due As Date
        Get
            If Me.DueTime.HasValue Then
                Return Me.DueDate.Add(Me.DueTime.Value.TimeOfDay)
            Else
                Return Me.DueDate
            End If
        End Get
    End Property

    Public Property ObjectType As String
    Public Property ObjectId As String
    Public Property RowNumber As Integer
    Public Property DivisionName As String

    Public Property Forename As String
    Public Property Surname As String
    Public Property DueTime As Date?

    Private _showTime As Boolean = False
    Public Property ShowTime As Boolean
        Get
            Return _showTime
        End Get
        Set(value As Boolean)
            ' Acting only on a real change stops a repeated True from widening the labels by
            ' another 30 px each time.
            If value <> _showTime Then
                _showTime = value
                ' With no DueTime the flag is stored but neither text nor layout changes, and
                ' setting DueTime later does not re-run this layout.
                If Not Me.DueTime Is Nothing Then

                    If value Then 'Now increasing the width of the due date label to contain the time
                        Me.lblDate.Text = _dueDate.ToShortDateString() & " " & If(Me.DueTime IsNot Nothing, Me.DueTime.Value.ToShortTimeString(), "")
                        ' The date label takes 30 px from the contact label's left side, so the
                        ' contact label's right edge stays where it was.
                        Me.lblDate.Width += 30
                        Me.lblContact.Left += 30
                        Me.lblContact.Width -= 30

                    Else
                        Me.lblDate.Text = _dueDate.ToShortDateString()
                        ' The contact label is first snapped to the date label's right edge, then
                        ' both labels give back the 30 px.
                        Me.lblContact.Left = Me.lblDate.Right
                        Me.lblDate.Width -= 30
                        Me.lblContact.Left -= 30
                        Me.lblContact.Width += 30

                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Selection paints the background only after base focus handling, then notifies listeners;
    ''' Deselect below only restores transparency.
    ''' </summary>
    Public Overloads Sub [Select]()

        MyBase.Select()
        Me.BackColor = WeldaVan.UI.Config.ActiveTheme.ItemHighlightBackgroundColour
        RaiseEvent Selected(Me, EventArgs.Empty)
    End Sub

    Public Sub Deselect()

        Me.BackColor = Color.Transparent
    End Sub

    ''' <summary>
    ''' Only clicks on the item's own surface arrive here; in WinForms, clicks on child labels or
    ''' the picture box raise those controls' Click instead.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)

        MyBase.OnClick(e)
        Me.Select()
    End Sub

    ''' <summary>
    ''' Subtitle colours are read from the active theme once, at construction.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.lblDate.ForeColor = WeldaVan.UI.Config.ActiveTheme.SubtitleForegroundColour
        Me.lblContact.ForeColor = WeldaVan.UI.Config.ActiveTheme.SubtitleForegroundColour
    End Sub

End Class
End Namespace
