''' <summary>
''' Gathers file version strings for components found through the App Paths registry key, the
''' subfolders of the 32-bit GAC, or a fixed extensions folder. Every lookup ends in FromPath, which
''' records each path in the shared DLLs set and returns Nothing for a path already seen, so a path
''' is reported once until ResetDLLs clears the set. Failures come back as strings starting with
''' "Error:" instead of exceptions.
''' </summary>
Public NotInheritable Class VersionInfo

    ''' <summary>
    ''' Shared across the process and compared case-sensitively, so one file spelled with different
    ''' casing counts as two paths.
    ''' </summary>
    Public Shared DLLs As New HashSet(Of String)

    Private Sub New()
    End Sub

    Public Shared Sub ResetDLLs()
        DLLs.Clear()
    End Sub

    Public Shared Function FromAppPaths(ByVal as_component As String) As String
        ' Read registry to get version information 
        Dim ls_value As String
        Dim ls_path As String
        ' If the key is missing GetValue gives Nothing and If falls back to as_component; if the
        ' key lacks a default value GetValue returns as_component itself, so either way the bare
        ' name is then used as a path.
        ls_value = If(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" & as_component, "", as_component), as_component).ToString()

        ls_path = ls_value.Trim(Chr(34))

        Return FromPath(ls_path)
    End Function

    Public Shared Function FromPath(ByVal as_path As String) As String

        Try

            ' The path is recorded before its version is read, so a path that failed once returns
            ' Nothing on later calls rather than its error again.
            If DLLs.Contains(as_path) Then
                ' We've already retrieved this path so return nothing. Our caller will skip over empty strings.
                Return Nothing
            Else
                DLLs.Add(as_path)
            End If

            Dim lfileVersion As System.Diagnostics.FileVersionInfo
            lfileVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(as_path)

            Return lfileVersion.FileVersion
        Catch fe As System.IO.FileNotFoundException
            Return "Error: File not found (" & as_path & ")"
        Catch ex As Exception
            Return "Error:" & ex.Message()
        End Try

    End Function

    Public Shared Function FromSubDirectories(ByVal as_component As String, ByVal as_path As String) As List(Of String)
        Dim subs() As String
        Dim [each] As String
        Dim ls_filepath As String
        Dim ll_result As New List(Of String)

        Try

            subs = System.IO.Directory.GetDirectories(as_path)

            For Each [each] In subs
                ls_filepath = IO.Path.Combine([each], as_component)
                If System.IO.File.Exists(ls_filepath) Then
                    ll_result.Add(FromPath(ls_filepath))
                End If
            Next
        Catch ex As Exception
            ll_result.Add("Error:" & ex.Message)
        End Try

        Return ll_result

    End Function

    Public Shared Function FromGAC32(ByVal as_component As String) As List(Of String)
        Dim ls_filepath As String

        ls_filepath = "C:\Windows\Microsoft.NET\assembly\GAC_32\" & IO.Path.GetFileNameWithoutExtension(as_component) ' Remove Dll extension

        Return FromSubDirectories(as_component, ls_filepath)
    End Function

    Public Shared Function FromExtension(ByVal as_extension As String) As List(Of String)
        Dim ls_filepath As String
        Dim ll_result As List(Of String)

        If as_extension.Contains("Version=") AndAlso as_extension.Contains("PublicKeyToken=") Then
            Return FromGAC32(as_extension.Substring(0, as_extension.IndexOf(" "c) - 1) & ".dll")
        Else
            ll_result = New List(Of String)
            ls_filepath = "C:\Program Files (x86)\Common Files\WeldaVan Shared\XML API\Extensions\" & as_extension.Substring(0, as_extension.LastIndexOf(".")) & ".dll"
            ll_result.Add(FromPath(ls_filepath))

            Return ll_result
        End If

    End Function

End Class
