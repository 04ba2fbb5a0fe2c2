Imports System.IO

''' <summary>
''' The private profile functions INIFile calls, with the behaviour of the Windows profile API
''' (kernel32 is not there on Mono): sections and keys match ignoring case, a missing file or entry
''' reads as the default, lists come back NUL-separated, and every write goes straight to the file.
''' </summary>
Partial Public Class INIFile

    Private Class IniSection
        Public Name As String
        Public Entries As New List(Of KeyValuePair(Of String, String))
    End Class

    Private Shared Function LoadIni(fileName As String) As List(Of IniSection)
        Dim sections As New List(Of IniSection)
        If Not File.Exists(fileName) Then Return sections

        Dim current As IniSection = Nothing
        For Each rawLine As String In File.ReadAllLines(fileName)
            Dim line As String = rawLine.Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                current = New IniSection With {.Name = line.Substring(1, line.Length - 2).Trim()}
                sections.Add(current)
            ElseIf current IsNot Nothing AndAlso line <> "" AndAlso Not line.StartsWith(";") Then
                Dim eq As Integer = line.IndexOf("="c)
                If eq < 0 Then
                    current.Entries.Add(New KeyValuePair(Of String, String)(line, ""))
                Else
                    current.Entries.Add(New KeyValuePair(Of String, String)(line.Substring(0, eq).Trim(), line.Substring(eq + 1).Trim()))
                End If
            End If
        Next
        Return sections
    End Function

    Private Shared Function FindSection(sections As List(Of IniSection), name As String) As IniSection
        Return sections.FirstOrDefault(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Copies text into the caller's buffer, cut to its size less the terminating NUL.</summary>
    Private Shared Function FillBuffer(ByRef buffer As String, text As String, size As Integer) As Integer
        If text.Length > size - 1 Then text = text.Substring(0, Math.Max(size - 1, 0))
        buffer = text
        Return text.Length
    End Function

    Private Shared Function GetPrivateProfileString(appName As String, keyName As String, defaultValue As String, ByRef returnedString As String, size As Integer, fileName As String) As Integer
        Dim section As IniSection = FindSection(LoadIni(fileName), appName)
        Dim value As String = defaultValue
        If section IsNot Nothing Then
            For Each entry In section.Entries
                If String.Equals(entry.Key, keyName, StringComparison.OrdinalIgnoreCase) Then
                    value = entry.Value
                    Exit For
                End If
            Next
        End If
        Return FillBuffer(returnedString, If(value, ""), size)
    End Function

    Private Shared Function GetPrivateProfileSection(appName As String, ByRef returnedString As String, size As Integer, fileName As String) As Integer
        Dim section As IniSection = FindSection(LoadIni(fileName), appName)
        If section Is Nothing Then Return FillBuffer(returnedString, "", size)
        Return FillBuffer(returnedString, String.Join(ControlChars.NullChar, section.Entries.Select(Function(e) e.Key & "=" & e.Value)), size)
    End Function

    Private Shared Function GetPrivateProfileSectionNames(ByRef returnedString As String, size As Integer, fileName As String) As Integer
        Return FillBuffer(returnedString, String.Join(ControlChars.NullChar, LoadIni(fileName).Select(Function(s) s.Name)), size)
    End Function

    ''' <summary>
    ''' Sets a key, adding its section when missing. A Nothing key removes the section and a Nothing
    ''' value removes the key.
    ''' </summary>
    Private Shared Function WritePrivateProfileString(appName As String, keyName As String, value As String, fileName As String) As Integer
        Dim sections As List(Of IniSection) = LoadIni(fileName)
        Dim section As IniSection = FindSection(sections, appName)

        If keyName Is Nothing Then
            If section IsNot Nothing Then sections.Remove(section)
        Else
            If section Is Nothing Then
                section = New IniSection With {.Name = appName}
                sections.Add(section)
            End If
            Dim index As Integer = section.Entries.FindIndex(Function(e) String.Equals(e.Key, keyName, StringComparison.OrdinalIgnoreCase))
            If value Is Nothing Then
                If index >= 0 Then section.Entries.RemoveAt(index)
            ElseIf index >= 0 Then
                section.Entries(index) = New KeyValuePair(Of String, String)(section.Entries(index).Key, value)
            Else
                section.Entries.Add(New KeyValuePair(Of String, String)(keyName, value))
            End If
        End If

        Dim lines As New List(Of String)
        For Each s As IniSection In sections
            lines.Add("[" & s.Name & "]")
            lines.AddRange(s.Entries.Select(Function(e) e.Key & "=" & e.Value))
        Next
        Dim folder As String = Path.GetDirectoryName(fileName)
        If folder <> "" Then Directory.CreateDirectory(folder)
        File.WriteAllLines(fileName, lines)
        Return 1
    End Function

    ''' <summary>Writes go to the file at once, so there is no cached copy to flush.</summary>
    Private Shared Function FlushPrivateProfileString(appName As Integer, keyName As Integer, value As Integer, fileName As String) As Integer
        Return 1
    End Function

End Class
