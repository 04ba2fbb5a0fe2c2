' Abstract base for import items that read from an accounts source. Construction records the
' source connection module, and Initialise runs the base initialisation before registering an ODBC
' data source in the 32-bit registry view. The DSN name, data path, user and password come from
' the operating company's connection string. Subclasses read source columns through
' GetPBSourceValue, which turns non-numeric values into "0". The shared GetLibraryLocation gives a
' fixed library file path under Common Program Files.
Imports WeldaVan
Imports Microsoft.Win32

Public MustInherit Class SageImportItem
    Inherits WeldaVan.Import.ImportItem

#Region "Public Methods - Initialise"
    Public Sub New(ByVal ao_moduleConnection As WeldaVan.Database.ConnectionModule, ByVal app As WeldaVan.App)
        MyBase.New(app)
        MyBase.SourceConnectionModule = ao_moduleConnection
    End Sub
    Public Overrides Sub Initialise()
        MyBase.Initialise()
        ' Reads MyBase.OperatingCompany and the source module recorded by the constructor, and
        ' runs only after the base initialisation has finished.
        ConfigureSageDSN(MyBase.SourceConnectionModule, Me.AppObject)
    End Sub
#End Region

#Region "Private Methods"
    Protected Sub ConfigureSageDSN(ByVal moduleConnection As WeldaVan.Database.ConnectionModule, app As WeldaVan.App)
        Dim as_dsn As String = ""
        Dim as_dat As String = ""
        Dim as_uid As String = ""
        Dim as_pwd As String = ""

        Dim m_connectionName As String = Me.AppObject.GetPsSystem.GetConnectionName(MyBase.OperatingCompany, moduleConnection)
        Dim m_connectionString As String = Me.AppObject.GetPsSystem.GetConnectionParameters(m_connectionName)
        m_connectionString = m_connectionString.Substring(15)

        Dim l_string() As String
        Dim l_array() As String
        l_array = Split(m_connectionString, ";")
        For Each l_Element As String In l_array
            l_string = Split(l_Element, "=")
            If l_string.Count < 2 Then Continue For
            ' Keys are matched on their first three characters, lower-cased, so "DSN",
            ' "DataPathname" and "UID" all match; pairs without an equals sign were skipped above
            ' and unknown keys are ignored.
            Select Case l_string(0).Substring(0, 3).ToLower()
                Case "dsn"
                    as_dsn = l_string(1)
                Case "dat"
                    as_dat = l_string(1)
                Case "uid"
                    as_uid = l_string(1)
                Case "pwd"
                    as_pwd = l_string(1)
            End Select
        Next l_Element

        'Set registry for Sage
        Const m_registryPath As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\ODBC\ODBC.INI\"
        Registry.SetValue(m_registryPath & as_dsn, "DataPathname", as_dat)
        ' The driver file name is built from the DSN's last two characters: a DSN "ABC12" gives
        ' "S12DBC32.DLL" in the 32-bit system folder, and the data source list entry written next
        ' ends in "v12".
        Registry.SetValue(m_registryPath & as_dsn, "Driver", Environment.GetFolderPath(Environment.SpecialFolder.SystemX86) & "\S" & as_dsn.Substring(as_dsn.Length - 2, 2) & "DBC32.DLL")
        Registry.SetValue(m_registryPath & as_dsn, "UseDataPath", "No")
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\ODBC\ODBC.INI\ODBC Data Sources", as_dsn, "Sage Line 50 v" & Right(as_dsn, 2))
    End Sub
    ''' <summary>
    ''' Returns the text unchanged when IsNumeric accepts it; any other value, including an empty
    ''' string, returns the integer 0, which the String return type turns into "0".
    ''' </summary>
    Protected Function PBCast(ByVal as_value As String) As String
        If Not IsNumeric(as_value) Then
            Return 0
        Else
            Return as_value
        End If
    End Function

#End Region

#Region "Protected Methods"
    Protected Function GetPBSourceValue(ByVal ai_sourceRow As Integer, ByVal as_column As String) As String
        Return PBCast(GetSourceColumnValue(ai_sourceRow, as_column))
    End Function
#End Region

#Region "Shared Methods"
    Public Shared Function GetLibraryLocation() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles) + "\WeldaVan Shared\Automation\Accounts Import\sage50.pbd"
    End Function
#End Region
End Class
