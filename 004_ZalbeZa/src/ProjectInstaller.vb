' Sets the installed service's name from a per-user program setting, defaulting to empty when
' unset.
Imports System.ComponentModel
Imports System.Configuration.Install

<RunInstaller(True)> Public Class ProjectInstaller

    Sub New()
        InitializeComponent()

        Dim as_serviceName As String

        as_serviceName = GetSetting("PS Integration", "Install", "ServiceName", "")

        ' Must follow InitializeComponent, which creates ServiceInstaller1.
        ServiceInstaller1.ServiceName = as_serviceName

    End Sub

End Class
