Partial Public Class ClearDataDialog

    ''' <summary>
    ''' Pairs each checkbox with the installation's function that deletes that cached data, for
    ''' the current profile where the data is per profile.
    ''' </summary>
    Private Sub Init()
        _installation = App.SharedInstance.GetInstallation()
        _appProfile = New AppProfile(App.SharedInstance)

        _actions.Add(chkReportPbd, Function() _installation.DeleteReportPbd(_appProfile))
        _actions.Add(chkLoginAuth, Function() _installation.DeleteLoginCache())
        _actions.Add(chkReportFS, Function() _installation.DeleteReportFullStates(_appProfile))
        _actions.Add(chkDbPing, Function() _installation.DeleteDatabasePings())
        _actions.Add(chkProfilesXml, Function() _installation.DeleteProfileXml())
        _actions.Add(chkXmlVer, Function() _installation.DeleteCachedApiVersion(App.SharedInstance.GetProfile()))
        _actions.Add(chkSearchPref, Function() _installation.DeleteSearchPreferences())
        _actions.Add(chkIE, Function() _installation.DeleteIEData())
        _actions.Add(chkLogs, Function() _installation.DeleteLogs())
        _actions.Add(chkAppData, Function() _installation.DeleteApplicationPreferences())
    End Sub

End Class
