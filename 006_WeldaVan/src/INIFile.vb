#Region "Imports"

#End Region

''' <summary>
''' Each instance is bound to the one INI path given at construction, and all reads and writes go
''' through the profile functions (the Windows profile API's behaviour, in managed code).
''' </summary>
Partial Public Class INIFile

#Region " Private Instance Fields "

    Private cs_filename As String

#End Region

#Region "Constants"
    Const BUFFER_SIZE As Integer = 2048
#End Region

#Region " Private APIs Calls "

    ' The profile functions are managed (INIFile.Profile.vb): Mono has no kernel32.

#End Region

#Region " Constructor: INIFile "

    ''' <summary>
    ''' Initializes a new INIFile object.
    ''' </summary>
    ''' <param name="as_filename">Path to the INI file.</param>
    Public Sub New(ByVal as_filename As String)
        '======================================
        cs_filename = as_filename
    End Sub

#End Region

#Region " Instance Methods - Read "

    ''' <summary>
    ''' Reads a value from the INI file.
    ''' </summary>
    ''' <param name="as_appname">Section name. Pass a Null reference to get the section names.</param>
    ''' <param name="as_keyname">Key name. Pass a Null reference to get all keys in a section.</param>
    Public Function Read(ByVal as_appname As String, ByVal as_keyname As String) As String
        '=============================================================================
        Dim value As String
        Dim li_ret As Integer = 0

        ' The API fills this pre-sized buffer, so results longer than BUFFER_SIZE characters are
        ' cut off.
        value = New String(ControlChars.NullChar, BUFFER_SIZE)

        ' An empty section name is treated like Nothing and lists all section names.
        If String.IsNullOrEmpty(as_appname) Then
            li_ret = GetPrivateProfileSectionNames(value, BUFFER_SIZE, cs_filename)
        ElseIf String.IsNullOrEmpty(as_keyname) Then
            li_ret = GetPrivateProfileSection(as_appname, value, BUFFER_SIZE, cs_filename)
        Else
            Dim retVal As String = ""
            ' An empty default means a missing key reads back as an empty string.
            li_ret = GetPrivateProfileString(as_appname, as_keyname, retVal, value, BUFFER_SIZE, cs_filename)
        End If

        ' Section names and section entries come back as NUL-separated items. Trim removes only
        ' the unused padding at the ends, so inner NULs still separate the items.
        Return value.Trim(ControlChars.NullChar)
    End Function

#End Region

#Region " Instance Methods - Write "

    ''' <summary>
    ''' Writes a string value to the INI file.
    ''' </summary>
    ''' <param name="as_section">Section name.</param>
    ''' <param name="as_key">Key name.</param>
    ''' <param name="as_value">String value to write.</param>
    Public Overloads Sub Write(ByVal as_section As String, ByVal as_key As String, ByVal as_value As String)
        '=============================================================================================
        WritePrivateProfileString(as_section, as_key, as_value, cs_filename)
        Flush()
    End Sub

    ''' <summary>
    ''' Writes an integer value to the INI file.
    ''' </summary>
    ''' <param name="as_section">Section name.</param>
    ''' <param name="as_key">Key name.</param>
    ''' <param name="ai_value">Integer value to write.</param>
    Public Overloads Sub Write(ByVal as_section As String, ByVal as_key As String, ByVal ai_value As Integer)
        '=============================================================================================
        Write(as_section, as_key, CStr(ai_value))
        Flush()
    End Sub

    ''' <summary>
    ''' Writes a boolean value to the INI file.
    ''' </summary>
    ''' <param name="as_section">Section name.</param>
    ''' <param name="as_key">Key name.</param>
    ''' <param name="ab_value">Boolean value to write.</param>
    Public Overloads Sub Write(ByVal as_section As String, ByVal as_key As String, ByVal ab_value As Boolean)
        '===============================================================================================
        Write(as_section, as_key, CStr(CInt(ab_value)))
        ' CInt(True) is -1 in Visual Basic, so True is stored as "-1" and False as "0".
        Flush()
    End Sub

#End Region

#Region " Instance Methods - Flush "

    Private Sub Flush()
        ' Passing null for section, key and value makes Windows write its cached copy of this file
        ' to disk, so each change is stored at once.
        FlushPrivateProfileString(0, 0, 0, cs_filename)
    End Sub

#End Region

End Class
