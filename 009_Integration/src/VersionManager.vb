Public Class VersionManager

    Private Const gs_current_version As String = "2.1.0.0"

    ''' <summary>
    ''' An entry that is not there reads as "", so any version with no recorded value counts as not
    ''' applied.
    ''' </summary>
    Private Function HasVersionUpdateBeenApplied(ByVal as_version As String) As Boolean

        Return GetSetting(My.Application.Info.AssemblyName, "Settings\VersionPath", _
                   as_version, "") = "1"

    End Function

    Private Sub SetVersionUpdatedApplied(ByVal as_version As String)

        SaveSetting(My.Application.Info.AssemblyName, "Settings\VersionPath", _
                    as_version, "1")

    End Sub

    Public Sub PerformVersionChecks()

        'Changes for version 2.1
        '--------------------------------------------------------------------------------
        If Not HasVersionUpdateBeenApplied(gs_current_version) Then
            ' The upgrade runs before its marker is saved, so an upgrade that throws is tried
            ' again on the next run.
            VersionUpgrade_2_1_0_0()
            SetVersionUpdatedApplied(gs_current_version)
        End If


    End Sub

    Private Sub VersionUpgrade_2_1_0_0()

    End Sub

End Class
