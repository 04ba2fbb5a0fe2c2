' Looks up the accounts connection for an operating company and module, and pulls the user,
' password and data path out of its connection string. It then returns a late-bound COM object
' that is already connected to that data. Along the way, any configured licence key option is
' written to several registry locations before the connection is tried. Callers must use the
' returned Object late-bound. A parse or connect failure throws an exception rather than returning
' Nothing.
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports WeldaVan

Public Module InitConnection
    Public Function InitialiseSageConnection(ByVal opco As String, ByVal moduleConnection As WeldaVan.Database.ConnectionModule, appObject As WeldaVan.App)
        ' Each match captures exactly one key: the three alternatives are lowercase and
        ' case-sensitive, and a value runs until the next semicolon or single quote, so
        ' "uid=manager;pwd=x;datapath=C:\Data" yields three matches.
        Const m_regExpPattern As String = "(?:(?:uid=(?<UserId>[^;']+))|(?:pwd=(?<Password>[^;']+))|(?:datapath=(?<DataPath>[^;']+)))"
        Dim r_regex As Regex = New Regex(m_regExpPattern)

        'Get Sage definition
        Dim m_connectionName As String = appObject.GetPsSystem.GetConnectionName(opco, moduleConnection)
        Dim m_connectionString As String = appObject.GetPsSystem.GetConnectionParameters(m_connectionName)

        Dim r_connectionDefinitionMatches As MatchCollection = r_regex.Matches(m_connectionString)
        ' Only the match count is checked here; a repeated key such as two uid entries still gives
        ' three matches, which is why the Nothing check further down is also needed.
        If r_connectionDefinitionMatches.Count <> 3 Then Throw New FormatException("Unable to parse Sage connection string.")
        Dim m_sageUsername As String = Nothing
        Dim m_sagePassword As String = Nothing
        Dim m_sageDataPath As String = Nothing
        ' Each match has only one successful named group, so the ElseIf chain assigns exactly one
        ' variable per match; a later duplicate overwrites an earlier value.
        For i = 0 To r_connectionDefinitionMatches.Count - 1
            If r_connectionDefinitionMatches.Item(i).Groups.Item("UserId").Success Then
                m_sageUsername = r_connectionDefinitionMatches.Item(i).Groups.Item("UserId").Value
            ElseIf r_connectionDefinitionMatches.Item(i).Groups.Item("Password").Success Then
                m_sagePassword = r_connectionDefinitionMatches.Item(i).Groups.Item("Password").Value
            ElseIf r_connectionDefinitionMatches.Item(i).Groups.Item("DataPath").Success Then
                m_sageDataPath = r_connectionDefinitionMatches.Item(i).Groups.Item("DataPath").Value
            End If
        Next

        Dim m_sage50LicenceKey As String = appObject.ODataHelper.GetSystemOption("sage 50 license key", opco, "")
        ' A blank or missing option skips all six writes; otherwise the same value is stored under
        ' two value names across the current-user, 32-bit machine and default-user hives, and
        ' Registry.SetValue creates any missing key.
        If Not String.IsNullOrWhiteSpace(m_sage50LicenceKey) Then
            Registry.SetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Adept Computer Support Ltd\AcsSop", "LicenceKey", m_sage50LicenceKey)
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Adept Computer Support Ltd\AcsSop", "LicenceKey", m_sage50LicenceKey)
            Registry.SetValue("HKEY_USERS\.DEFAULT\Software\VB and VBA Program Settings\Adept Computer Support Ltd\AcsSop", "LicenceKey", m_sage50LicenceKey)
            Registry.SetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Adept Computer Support Ltd\GlobalSettings", "ConnectorKY", m_sage50LicenceKey)
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Adept Computer Support Ltd\GlobalSettings", "ConnectorKY", m_sage50LicenceKey)
            Registry.SetValue("HKEY_USERS\.DEFAULT\Software\VB and VBA Program Settings\Adept Computer Support Ltd\GlobalSettings", "ConnectorKY", m_sage50LicenceKey)
        End If


        ' This runs after the registry writes, so a string with a repeated key can still update
        ' the licence entries before this exception is raised.
        If m_sageUsername Is Nothing OrElse m_sagePassword Is Nothing OrElse m_sageDataPath Is Nothing Then Throw New FormatException("Unable to parse Sage connection string.")

        ' Connect to Sage
        Dim m_vbSageObject As Object = CreateObject("AcsSop.L50Sop")
        ' Late-bound call whose result is tested with Not, so any falsy return counts as a failed
        ' connection and the object's ErrorMessage is reported together with the data path.
        Dim m_connectedToData = m_vbSageObject.ConnectToData(m_sageDataPath, m_sageUsername, m_sagePassword)
        If Not m_connectedToData Then
            Throw New ApplicationException("Unable to connect to Sage data (" & m_sageDataPath & "): " & m_vbSageObject.ErrorMessage)
        Else
            Return m_vbSageObject
        End If
    End Function
End Module
