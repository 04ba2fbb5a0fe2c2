' Parses an INI-style text file into named sections of key/value pairs and answers lookups from
' them. Read must run before any lookup, because it builds the Sections dictionary that GetValue
' and TryGetValue index, and each call to Read discards earlier results. Section and key names are
' stored in lower case, but the lookups do not lower-case their arguments, so callers must pass
' lower-case names.
Option Explicit On 

Imports System.IO

Public Class ConfigReader
    Private _filePath As String
    Private _sections As Dictionary(Of String, Dictionary(Of String, String))

    Public ReadOnly Property FilePath As String
        Get
            Return _filePath
        End Get
    End Property

    Public ReadOnly Property Sections As Dictionary(Of String, Dictionary(Of String, String))
        Get
            Return _sections
        End Get
    End Property

    Public Sub New(as_filePath As String)
        _filePath = as_filePath
    End Sub

    Public Sub Read()
        _sections = New Dictionary(Of String, Dictionary(Of String, String))

        Using reader As New StreamReader(_filePath)
            ' Pairs that appear before any [header] go into a section named "settings".
            Dim sectionName = "settings"
            Dim currentSection As Dictionary(Of String, String) = Nothing

            While reader.Peek > -1
                Dim ls_line = reader.ReadLine

                ' Only a line whose very first character is # counts as a comment; an indented #
                ' line is parsed like any other line.
                If ls_line.StartsWith("#") OrElse ls_line.Trim.Length = 0 Then
                    'Ignore comments and blank lines
                ElseIf ls_line.Trim.StartsWith("[") AndAlso ls_line.Trim.EndsWith("]") Then 'Section
                    ' Stores the pairs gathered under the previous header before switching to the
                    ' new one.
                    If currentSection IsNot Nothing Then _sections(sectionName) = currentSection

                    sectionName = ls_line.Trim.Substring(1, ls_line.Trim.Length - 2).ToLower
                    ' Reusing an existing dictionary means a header that appears twice merges both
                    ' blocks, with later keys overwriting earlier ones.
                    If Not _sections.TryGetValue(sectionName, currentSection) Then currentSection = New Dictionary(Of String, String)
                Else
                    'Parse key/value pair
                    If currentSection Is Nothing Then currentSection = New Dictionary(Of String, String)
                    ' Splitting at the first = only keeps any further = signs in the value, so
                    ' "conn = a=b" yields key "conn" and value "a=b".
                    Dim ls_tokens = ls_line.Split(New Char() {"="c}, 2)

                    If ls_tokens.Length = 2 Then
                        currentSection(ls_tokens(0).Trim.ToLower) = ls_tokens(1).Trim
                    Else
                        ' A line without = is kept untrimmed under a key equal to the section's
                        ' current entry count, so the first such line in an empty section gets the
                        ' key "0".
                        currentSection.Add(currentSection.Count.ToString, ls_tokens(0))
                    End If
                End If
            End While

            ' Stores the last section; an empty file leaves Sections empty, with not even a
            ' settings entry.
            If currentSection IsNot Nothing Then _sections(sectionName) = currentSection
        End Using
    End Sub

    ''' <summary>
    ''' Any lookup failure, including Read not having run yet, surfaces as a KeyNotFoundException
    ''' naming section.key.
    ''' </summary>
    Public Function GetValue(ByVal as_section As String, ByVal as_key As String)
        Try
            Return Sections(as_section)(as_key)
        Catch ex As Exception
            Throw New KeyNotFoundException("Key not found: " & as_section & "." & as_key)
        End Try
    End Function

    Public Function GetValue(ByVal as_section As String, ByVal as_key As String, ByVal as_defaultValue As String) As String
        Dim ls_val As String = Nothing

        If TryGetValue(as_section, as_key, ls_val) Then Return ls_val

        Return as_defaultValue
    End Function

    Public Function TryGetValue(ByVal as_section As String, ByVal as_key As String, ByRef as_outvar As String) As Boolean
        If Sections.ContainsKey(as_section) Then
            If Sections(as_section).ContainsKey(as_key) Then
                as_outvar = Sections(as_section)(as_key)
                Return True
            End If
        End If

        Return False
    End Function
End Class
