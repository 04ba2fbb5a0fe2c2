''' <summary>
''' Gives case-insensitive read and write access to one automation schedule's settings, addressed as
''' "Section/Name" or just "Name". The constructor loads all of the schedule's setting rows once
''' through the OData helper into a cached list. The indexer reads only from that list. Writing adds
''' or updates the cached row and posts it back to the service when its value changes. Setting is a
''' named alias that forwards to the same indexer.
''' </summary>
Public Class SettingsProfile
    Inherits BaseObject

    Private _scheduleId As Integer
    Public Sub New(appObject As App, scheduleId As Integer)
        MyBase.New(appObject)

        _scheduleId = scheduleId
        LoadSettings()
    End Sub

    Private Sub LoadSettings()
        Dim uri As String
        ' Requests only the four columns the indexer uses and filters them to this schedule, so
        ' the cache holds no other schedule's rows.
        uri = $"AutomationScheduleSettings?$Select=ScheduleId,Section,Name,Value&$Filter=ScheduleId eq {_scheduleId}"

        _settings = _appObject.ODataHelper.GetRequest(Of Models.AutomationScheduleSetting)(uri).Value.ToList

    End Sub


    Private io_properties As New Dictionary(Of String, String)

    <System.Runtime.CompilerServices.IndexerName("Setting")>
    Default Public Property GetIniString(as_name As String) As String
        Get

            Dim ls_section As String = ""
            Dim ls_group As String = ""

            'Split path into Section and Group
            Dim ls_segments() As String = as_name.Split("/"c)
            ' For example, "Export/Path" gives section "Export" and name "Path", while "Path"
            ' alone gives an empty section; a name with three or more segments matches no case and
            ' leaves both empty.
            Select Case ls_segments.Length
                Case 2
                    ls_section = ls_segments(0)
                    ls_group = ls_segments(1)
                Case 1
                    ls_group = ls_segments(0)
                Case 0
                    ls_group = as_name 'this should never happen?
            End Select

            ' Both sides are upper-cased, so "export/path" finds the same row as "Export/Path".
            Dim setting = _settings.FirstOrDefault(Function(x) x.Name.ToUpper = ls_group.ToUpper And x.Section.ToUpper = ls_section.ToUpper)


            ' A missing setting reads as an empty string.
            If setting Is Nothing Then Return ""

            Return setting.Value
        End Get
        Set(value As String)
            Dim ls_section As String = ""
            Dim ls_group As String = ""

            'Split path into Section and Group
            Dim ls_segments() As String = as_name.Split("/"c)
            Select Case ls_segments.Length
                Case 2
                    ls_section = ls_segments(0)
                    ls_group = ls_segments(1)
                Case 1
                    ls_group = ls_segments(0)
                Case 0
                    ls_group = as_name 'this should never happen?
            End Select

            Dim changed As Boolean = False

            Dim setting = _settings.FirstOrDefault(Function(x) x.Name.ToUpper = ls_group.ToUpper And x.Section.ToUpper = ls_section.ToUpper)

            ' An unknown key creates a new row under this schedule and counts as a change, so the
            ' first write of a key always posts.
            If setting Is Nothing Then
                setting = New Models.AutomationScheduleSetting With {
                .ScheduleId = _scheduleId,
                .Name = ls_group,
                .Section = ls_section,
                .Value = value
                }
                _settings.Add(setting)

                changed = True
            Else
                ' Writing the value that is already cached sends no request.
                If setting.Value <> value Then
                    setting.Value = value
                    changed = True
                End If
            End If

            If changed Then _appObject.ODataHelper.PostRequest(Of Models.AutomationScheduleSetting)("AutomationScheduleSettings", setting)
        End Set
    End Property

    ''' <summary>
    ''' The default property under the name its IndexerName gives it, which Visual Basic callers (015's FileTransfer) use.
    ''' </summary>
    Public Property Setting(as_name As String) As String
        Get
            Return GetIniString(as_name)
        End Get
        Set(value As String)
            GetIniString(as_name) = value
        End Set
    End Property

    Private disposedValue As Boolean ' To detect redundant calls

    Private _settings As List(Of Models.AutomationScheduleSetting)
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        If Not Me.disposedValue Then
            If disposing Then
            End If

            io_properties = Nothing
        End If
        Me.disposedValue = True
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function
End Class
