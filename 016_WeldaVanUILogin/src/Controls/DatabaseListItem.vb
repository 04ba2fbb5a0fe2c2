' Shows one database as a row in the list owned by DatabaseListBox, with a status blob, a progress
' indicator and a link that toggles failover. Assigning Database fills the title-cased publisher
' name and starts the spinner. A later Result, which may be set from a worker thread, is passed to
' the UI thread and drives State, which recolours the row and decides whether a click raises
' Selected. Confirmations go through the parent's ShowOverlay with a callback, and toggling
' failover updates the database over ODBC and then asks the parent to reload.
Imports System.Data.Odbc
Imports System.Globalization
Imports WeldaVan.UI.Login.Braberex

Namespace Controls
Friend Class DatabaseListItem
    Public Event Pinged As EventHandler
    Public Event Selected As EventHandler

    Public Overloads Property Client As STS.ClientInfo

    Private _parent As DatabaseListBox
    Private _message As String
    Private _result As PingResult
    ''' <summary>
    ''' Starts as Loading to match the spinner that the Database setter starts; no case below
    ''' handles Loading, so the spinner keeps running until another state arrives.
    ''' </summary>
    Private _state As PingStatus = PingStatus.Loading
    Private _database As Braberex.Database

    Public Overloads Property Message As String
        Get
            Return _message
        End Get
        Private Set(ByVal value As String)
            _message = value

            ' The status text is shown only as the tooltip of the status blob.
            ToolTip1.SetToolTip(StatusBlob1, value)
        End Set
    End Property

    Public Overloads Property Result As PingResult
        Get
            Return _result
        End Get
        Set
            _result = Value

            ' Result may be assigned off the UI thread, so State and Message, which touch
            ' controls, are applied through Invoke on the thread that owns them.
            If InvokeRequired Then
                Invoke(Sub()
                           State = _result.Status
                           Message = _result.Message
                       End Sub)
            Else
                State = _result.Status
                Message = _result.Message
            End If
        End Set
    End Property

    Public Property State As PingStatus
        Get
            Return _state
        End Get
        Private Set(ByVal value As PingStatus)
            ' An unavailable database of type "C" gives the parent a chance to reload; if Reload
            ' returns True, this item keeps its previous state, colours and spinner.
            If value = PingStatus.Unavailable AndAlso Database.Type = "C" Then
                If _parent.Reload(Client, False) Then Return
            End If

            ' Any settled state hides and stops the spinner; Loading leaves it as it is.
            If Not value = PingStatus.Loading Then
                ProgressIndicator1.Visible = False
                ProgressIndicator1.Stop()
            End If

            'setting the disabled colors
            Dim disabledColor As Color = Color.FromArgb(177, 177, 177)

            _state = value

            ' Restore the active hover and pressed colours first, since the Unavailable and
            ' Inactive cases below replace them with grey.
            lblDatabase.DownColor = Color.LightSeaGreen
            lblDatabase.HoverColor = Color.Turquoise

            Select Case _state
                Case PingStatus.Unavailable
                    StatusBlob1.ForeColor = Color.Red

                    lblDatabase.ForeColor = disabledColor
                    lblDatabase.HoverColor = disabledColor
                    lblDatabase.DownColor = disabledColor

                    lblDatabase.Cursor = Cursors.Arrow

                Case PingStatus.Slow
                    StatusBlob1.ForeColor = Color.Orange
                    lblDatabase.Cursor = Cursors.Hand
                Case PingStatus.OK
                    StatusBlob1.ForeColor = Color.LawnGreen
                    lblDatabase.Cursor = Cursors.Hand

                    ' Only administrators see the link, and only for type "F"; in the OK state it
                    ' offers Disable.
                    If Client.Licences.Administrator AndAlso Database.Type = "F" Then
                        llblSetActive.Visible = True
                        llblSetActive.Text = "Disable"
                    End If
                Case PingStatus.Inactive
                    StatusBlob1.ForeColor = Color.CadetBlue

                    If Client.Licences.Administrator Then
                        lblDatabase.Cursor = Cursors.Hand
                    Else
                        lblDatabase.Cursor = Cursors.Arrow
                    End If

                    ' Administrators with type "F" get an Enable link and a normal label; everyone
                    ' else sees a greyed row, though administrators still get the hand cursor and
                    ' can connect after confirming.
                    If Client.Licences.Administrator AndAlso Database.Type = "F" Then
                        llblSetActive.Visible = True
                        llblSetActive.Text = "Enable"
                    Else
                        lblDatabase.ForeColor = disabledColor
                        lblDatabase.HoverColor = disabledColor
                        lblDatabase.DownColor = disabledColor
                    End If
            End Select

            StatusBlob1.Visible = True
        End Set
    End Property

    Public Overloads Property Profile As Profile

    Public Overloads Property Database As Braberex.Database
        Get
            Return _database
        End Get
        Set(ByVal value As Braberex.Database)
            _database = value
            Dim textInfo As TextInfo = CultureInfo.CurrentCulture.TextInfo

            ' ToTitleCase uses the current culture, so under English a publisher of "main store"
            ' shows as "Main Store".
            lblDatabase.Text = textInfo.ToTitleCase(_database.Publisher.ToString())

            ProgressIndicator1.Visible = True
            ProgressIndicator1.Start()
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Database is assigned first so its setter fills the label and starts the spinner; State's
    ''' setter later relies on Client and _parent being set here.
    ''' </summary>
    Public Sub New(ByVal ao_database As Braberex.Database, ByVal ao_profile As Profile, ByVal ao_client As STS.ClientInfo, ByVal ao_dbList As DatabaseListBox)
        InitializeComponent()

        Database = ao_database
        Client = ao_client
        Profile = ao_profile

        _parent = ao_dbList
    End Sub

    'Selects the database (connects)
    Private Sub lblDatabase_Click(sender As Object, e As EventArgs) Handles lblDatabase.Click
        ' Unavailable and Loading rows ignore clicks; inactive rows react only for administrators,
        ' and only after they confirm in the overlay.
        If State = PingStatus.Slow OrElse State = PingStatus.OK OrElse (State = PingStatus.Inactive AndAlso Client.Licences.Administrator) Then

            If State = PingStatus.Inactive Then
                _parent.ShowOverlay("Are you sure you want to connect the " & Database.Publisher & " database as it is currently not marked as active",
                        AddressOf NotActive_OverlayClosed)

            Else
                RaiseEvent Selected(Me, EventArgs.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Callback for ShowOverlay; Selected is raised only on a Yes answer.
    ''' </summary>
    Private Sub NotActive_OverlayClosed(result As DialogResult)
        If result = DialogResult.Yes Then
            RaiseEvent Selected(Me, EventArgs.Empty)
        End If
    End Sub

    Private Sub llblSetActive_Click(sender As Object, e As EventArgs) Handles llblSetActive.Click
        Dim message As String

        ' The link reads Disable in the OK state and Enable otherwise, so the confirmation text is
        ' chosen by the same test.
        If _state = PingStatus.OK Then
            message = "Are you sure you want to deactivate this failover database?" & If(_parent.HasFailover, vbCrLf & "This will disable connections to this failover database.", "")
        Else
            message = "Are you sure you want to activate the failover database?" & vbCrLf & "This will disable connections to your online database."
        End If

        _parent.ShowOverlay(message, AddressOf Activate_OverlayClosed)
    End Sub

    Private Sub Activate_OverlayClosed(result As DialogResult)
        If result = DialogResult.Yes Then
            ' Swap the blob for the spinner and hide the link while the update and reload run, so
            ' the link cannot be clicked again meanwhile.
            StatusBlob1.Visible = False
            ProgressIndicator1.Visible = True

            If ProgressIndicator1.IsRunning = False Then
                ProgressIndicator1.Start()
            End If

            llblSetActive.Visible = False

            Dim connectionString As String = ProfileHelper.Client.GetConnectionString(Profile.Id, Database.Publisher, "", "", "odbc")

            Using connection As New OdbcConnection(connectionString)
                connection.Open()

                Dim enableFailover As String

                ' OK writes 0 and any other state writes 1; only these two literals enter the SQL
                ' text, and the publisher is bound to the ? parameter.
                If _state = PingStatus.OK Then
                    enableFailover = "0"
                Else
                    enableFailover = "1"
                End If

                Using command As New OdbcCommand("UPDATE dba.system_database SET enablefailover = " & enableFailover & " WHERE ""publisher"" = ?;", connection)
                    Dim parameter As OdbcParameter = command.CreateParameter()
                    parameter.Value = Database.Publisher
                    command.Parameters.Add(parameter)
                    command.ExecuteScalar()

                End Using

                ' Reload is called with True here, unlike the False passed from the State setter,
                ' so that the list shows the new failover setting.
                _parent.Reload(Client, True)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Safe to call from any thread in the sense that it re-invokes itself on the UI thread, then
    ''' stops the spinner and sets Inactive, which applies the colours and the Enable link.
    ''' </summary>
    Public Sub SetInactive()
        If Me.InvokeRequired Then
            Invoke(New MethodInvoker(AddressOf SetInactive))
        Else
            ProgressIndicator1.Visible = False
            ProgressIndicator1.Stop()

            State = PingStatus.Inactive
        End If
    End Sub
End Class
End Namespace
