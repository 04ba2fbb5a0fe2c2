Imports System.Runtime.InteropServices

Namespace Configuration
<ClassInterface(ClassInterfaceType.None), _
Guid("84e2068d-32af-46e0-a623-bd89c07b9cce")> _
Public Class SystemOptionsManager
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "84e2068d-32af-46e0-a623-bd89c07b9cce"
    Public Const InterfaceId As String = "973ba605-bd37-4a30-95d4-353f8610bda8"
    Public Const EventsId As String = "1db8ca58-2d20-433f-aea2-5f1a57b8fef0"
#End Region

    ''' <summary>
    ''' Returns the value of a system option.
    ''' </summary>
    ''' <param name="appid">The object identifier of the App instance.</param>
    ''' <param name="optionName">The name of the option.</param>
    ''' <returns>The value of the system option in the PSSystem table.</returns>
    Public Function GetSystemOption(appid As String, optionName As String, opco As String) As String

        Dim wh As WeakReference(Of App) = Nothing

        ' Trim treats Nothing as "", so a null or blank id reads from the shared App instance.
        If Trim(appid) = "" Then
            Return App.SharedInstance.GetPsSystem().GetSystemOption(optionName, opco)
        End If

        ' An unknown id, or an App that has already been collected, gives "", so callers cannot
        ' tell it from an option whose value is empty.
        App.AppObjectInstances.TryGetValue(appid, wh)
        If wh IsNot Nothing Then
            Dim psType As App = Nothing

            wh.TryGetTarget(psType)
            If psType IsNot Nothing Then
                Return psType.GetPsSystem().GetSystemOption(optionName, opco)
            End If
        End If
        Return ""

    End Function

End Class
End Namespace
