Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Service
    Inherits System.ServiceProcess.ServiceBase

    Dim _workers As New List(Of ServiceWorker)

    Protected Overrides Sub OnStart(ByVal args() As String)

        ' Add further worker types here; each one is started in list order below.
        _workers.Add(New ProfileServiceWorker)

        For Each worker In _workers
            worker.Enabled = True
        Next

    End Sub

    ''' <summary>
    ''' All workers are told to stop before any is waited on, so they shut down together. Each wait
    ''' ends when the worker finishes cleanup or the 15 second watchdog aborts it.
    ''' </summary>
    Protected Overrides Sub OnStop()

        For Each worker In _workers
            worker.Enabled = False
        Next

        'Now wait for completion on each worker thread
        For Each worker In _workers
            worker.WaitHandle.WaitOne()
        Next

    End Sub

    'Service overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main(args As String())
        ' --console runs the service in this process until Ctrl-C (tests and the suite's start).
        If args.Contains("--console") Then
            Dim service As New Service
            Dim stopRequested As New ManualResetEvent(False)
            AddHandler Console.CancelKeyPress, Sub(sender, e)
                                                   e.Cancel = True
                                                   stopRequested.Set()
                                               End Sub
            service.OnStart(args)
            Console.WriteLine(service.ServiceName & " running; Ctrl-C stops it.")
            stopRequested.WaitOne()
            service.OnStop()
            Return
        End If
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service}
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ' Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'Service
        '
        Me.ServiceName = "Braberex Client Service"

    End Sub

End Class
