' Runs a stored function with administrator rights. It runs in-process when already elevated;
' otherwise it relaunches the executable with the runas verb and waits for it. Initialise stores
' the function and, in a relaunched copy, runs it with the forwarded arguments and exits. The
' child reports back through its exit code, plus a temp file that receives any exception text.
Imports System.IO
Imports System.Reflection
Imports System.Security.Principal

Friend Class SplashException
    Inherits Exception
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Friend NotInheritable Class UacHelper
    Private Sub New()

    End Sub

    Private Shared method As Func(Of String(), Integer)
    Private Shared retryPrompt As Boolean

    ''' <summary>
    ''' Passed as the first argument so a process can tell it was started by LaunchUacChild.
    ''' </summary>
    Private Const UAC_RELAUNCH As String = "009f7af4-e420-4bd1-a42f-40325ad09e7f"

    Private Shared Function IsAdmin() As Boolean
        Dim priciple As New WindowsPrincipal(WindowsIdentity.GetCurrent())
        Return priciple.IsInRole(WindowsBuiltInRole.Administrator)
    End Function

    Public Shared Function IsRelaunched() As Boolean
        Dim args As String() = Environment.GetCommandLineArgs()
        Return args.Length > 2 AndAlso args(1) = UAC_RELAUNCH
    End Function

    ''' <summary>
    ''' Must run before Call, which invokes method, and early at startup, because a relaunched
    ''' process ends here.
    ''' </summary>
    Public Shared Sub Initialise(method As Func(Of String(), Integer), retryPrompt As Boolean)
        UacHelper.method = method
        UacHelper.retryPrompt = retryPrompt
        If IsRelaunched() Then
            If IsAdmin() Then
                'lets Initialize our application or call a function
                Dim args As String() = Environment.GetCommandLineArgs()
                Try
                    ' Example: arguments exe, marker, tmp, a, b give method a and b. Its return
                    ' value becomes the exit code the parent reads.
                    Dim result As Integer = method(args.Skip(3).ToArray())
                    Environment.[Exit](result)
                Catch ex As Exception
                    File.WriteAllText(args(2), ex.ToString())
                    Environment.[Exit](-2147483647)
                End Try
            Else
                Environment.[Exit](System.Int32.MinValue)
            End If
        Else
        End If
    End Sub

    Private Shared Function LaunchUacChild(args As String()) As Integer
        Dim tempFile As String = Path.GetTempFileName()
        Dim childProcess As New Process()
        childProcess.StartInfo.FileName = Assembly.GetEntryAssembly().Location
        childProcess.StartInfo.Arguments = UAC_RELAUNCH & " """ & tempFile & """ " & String.Join(" ", args.[Select](Function(a) ("""" & a & """")).ToArray())
        childProcess.StartInfo.Verb = "runas"

        Try
            Try
                childProcess.Start()
            Catch ex As System.ComponentModel.Win32Exception When ex.NativeErrorCode = 1223
                ' On native error 1223 the user may retry, which recurses with a new temp file;
                ' otherwise the Win32Exception is rethrown.
                If retryPrompt AndAlso MessageBox.Show("Elevation Failed" & vbCrLf & "The current operation requires additional access in order to continue.", "WeldaVan 365", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = DialogResult.Retry Then
                    Return LaunchUacChild(args)
                Else
                    Throw
                End If
            End Try

            childProcess.WaitForExit()

            ' An exit code equal to either sentinel is read as a failure, so method must not
            ' return those values as results.
            If childProcess.ExitCode = System.Int32.MinValue Then
                Throw New Exception("Failed to launch child as admin")
            ElseIf childProcess.ExitCode = -2147483647 Then

                Dim err As String = File.ReadAllText(tempFile)
                Throw New Exception(err)
            Else

                Return childProcess.ExitCode
            End If

        Finally
            childProcess.Dispose()
            ' Runs on every path, including rethrows, so each temp file is removed.
            File.Delete(tempFile)
        End Try
    End Function

    Public Shared Function [Call](ParamArray args As String()) As Integer
        If IsAdmin() Then
            Return method.Invoke(args)
        ElseIf IsRelaunched() Then
            Environment.[Exit](System.Int32.MinValue)
            Return System.Int32.MinValue
        Else
            Return LaunchUacChild(args)
        End If
    End Function
End Class
