Imports System.ComponentModel
Imports System.ServiceProcess
Imports System.Configuration.Install

''' <summary>
''' RunInstaller(True) makes the install tooling pick up this class.
''' </summary>
<RunInstaller(True)> _
Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    Friend WithEvents ServiceProcessInstaller1 As System.ServiceProcess.ServiceProcessInstaller
    Friend WithEvents ServiceInstaller1 As System.ServiceProcess.ServiceInstaller

    ''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' ENSURE: The service name is exactly the same as as the name of the Windows Service defined in "AutomationMonitorService.vb",
    '           i.e. "WeldaVan Automation Monitor"
    Public Const SERVICE_NAME As String = "WeldaVan Automation Monitor"
    ''''''''''''''''''''''''''''''''''''''''''''''''''''

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ServiceProcessInstaller1 = New System.ServiceProcess.ServiceProcessInstaller
        Me.ServiceInstaller1 = New System.ServiceProcess.ServiceInstaller

        'Setup the Service Processes attributes
        Me.ServiceProcessInstaller1.Account = ServiceProcess.ServiceAccount.LocalSystem
        Me.ServiceProcessInstaller1.Password = Nothing
        Me.ServiceProcessInstaller1.Username = Nothing

        '******************************************
        'Setup the Services attributes
        ' ensure this is exactly the same as the name in the service.vb file
        Me.ServiceInstaller1.ServiceName = SERVICE_NAME

        'Automatically start the service on machine boot/reboot.
        Me.ServiceInstaller1.StartType = ServiceProcess.ServiceStartMode.Automatic

        'Add the Services Processor and Service Installers to the collection (Project Installers Implementation)
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.ServiceProcessInstaller1, Me.ServiceInstaller1})

    End Sub

    ''' <summary>
    ''' The service name is set again after InitializeComponent. It must equal the ServiceName set
    ''' in the service class, or the installed entry will not match the running service.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Put the service name into our Service Installer created in the InitializeComponent method
        ' ensure this is exactly the same as the name in the service.vb file
        ServiceInstaller1.ServiceName = SERVICE_NAME

    End Sub

End Class
