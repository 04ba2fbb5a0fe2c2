' Gives code the project's settings as My.Settings: HideModuleName lets callers leave out the
' module name, and each read returns MySettings.Default.
Namespace My

    ''' <summary>
    ''' My.Settings: the designer's module that hands out the settings instance.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.WeldaVan.Integration.AccessDimensions.My.MySettings
            Get
                ' Every caller gets the same shared instance, so a value one caller changes is
                ' what the others then read.
                Return Global.WeldaVan.Integration.AccessDimensions.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
