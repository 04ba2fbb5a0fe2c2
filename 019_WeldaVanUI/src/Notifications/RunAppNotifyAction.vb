' An action that starts a program, with optional arguments, when executed. The path and arguments
' are data members, so they survive serialization to the notification service. COM callers can
' only use the parameterless constructor, so SetExecutable and SetArguments let them fill the
' action in step by step.
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization

Namespace Notifications
    <ComClass("808461d7-5366-444d-af4a-6ffca1d1c979", "d615e28b-ea53-41a4-a6a2-695db9fa6a43", "da2ecad8-8cb7-4500-aec8-d8bc12d360f0")>
    <ComVisible(True)>
    <DataContract>
    Public Class RunAppNotifyAction
        Inherits NotifyAction

        <DataMember>
        Public Property Executable As String

        <DataMember>
        Public Property Arguments As String

        Public Sub New()

        End Sub

        Public Sub New(exe As String, Optional args As String = Nothing)
            Executable = exe
            Arguments = args
        End Sub

        Public Overrides Sub Execute(isChecked As Boolean)
            ' isChecked is ignored, and Arguments is Nothing when only the executable was given.
            Process.Start(Executable, Arguments)
        End Sub

        Public Sub SetExecutable(path As String)
            Executable = path
        End Sub

        Public Sub SetArguments(args As String)
            Arguments = args
        End Sub
    End Class
End Namespace
