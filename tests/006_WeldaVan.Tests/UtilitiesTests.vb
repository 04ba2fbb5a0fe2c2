' Tests the Utilities helpers: case-insensitive late-bound calls that copy ByRef arguments back,
' the layout of version strings, blob compression, and INIFile. RuntimeObject gives InvokeMethod a
' target with lower-case method names and one ByRef parameter.
Imports Xunit

''' <summary>
''' The helpers the API's jobs rest on: late-bound calls into the version-specific objects, version
''' text, blob compression and the profile INI file.
''' </summary>
Public Class UtilitiesTests

    ''' <summary>Stands for a version-specific runtime object (lower-case PowerBuilder names).</summary>
    Public Class RuntimeObject
        Public Function setuserid(userId As String) As Integer
            ' Returns -2 for Nothing, so the test can see that a Nothing argument reaches the
            ' method unchanged.
            Return If(userId Is Nothing, -2, 1)
        End Function
        Public Function exporttoreportlibrary(libraryList As String, ByRef errors As String) As Integer
            ' Writes to the ByRef parameter, so the caller can only see the text if InvokeMethod
            ' copies it back.
            errors = "no library " & libraryList
            Return -1
        End Function
    End Class

    <Fact>
    Public Sub InvokeMethod_MatchesNamesWithoutCaseAndCopiesByRefArgumentsBack()
        Dim obj As New RuntimeObject()
        ' "SetUserId" still finds setuserid, because names are matched without regard to case.
        Assert.Equal(1, Utilities.InvokeMethod(obj, "SetUserId", "dba"))
        ' The type argument gives the parameter type, which is needed when the only argument is
        ' Nothing.
        Assert.Equal(-2, Utilities.InvokeMethod(Of String)(obj, "setuserid", Nothing))

        Dim errors As String = ""
        ' The second type argument is for the ByRef string; after the call, errors holds what the
        ' method wrote.
        Assert.Equal(-1, Utilities.InvokeMethod(Of String, String)(obj, "exporttoreportlibrary", "a.pbl", errors))
        Assert.Equal("no library a.pbl", errors)
    End Sub

    <Fact>
    Public Sub FormatVersionNumber_SplitsTheAppVersionLayout()
        Assert.Equal("7.2.15.3", Utilities.FormatVersionNumber("702015003"))
        Assert.Equal("6.99.416.0", Utilities.FormatVersionNumber("699416000"))
        ' A value that is already dotted is returned unchanged.
        Assert.Equal("7.2", Utilities.FormatVersionNumber("7.2"))
    End Sub

    <Fact>
    Public Sub Compression_RoundTripsAndRejectsForeignData()
        Dim data As Byte() = Text.Encoding.UTF8.GetBytes(New String("x"c, 5000))
        Dim packed As Byte() = Nothing, unpacked As Byte() = Nothing
        Using c As New Utilities.Compression(Nothing)
            ' Compress returns 1 on success; 5000 repeated bytes must come out shorter.
            Assert.Equal(1, c.Compress("", data, packed))
            Assert.True(packed.Length < data.Length)
            Assert.Equal(1, c.Uncompress("", packed, unpacked))
            Assert.Equal(data, unpacked)
            ' Bytes that were never compressed are rejected with -1 and no exception.
            Assert.Equal(-1, c.Uncompress("", data, unpacked))
        End Using
    End Sub

    <Fact>
    Public Sub INIFile_ReadsAndWritesSectionsIgnoringCase()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
        ' The file mixes case, a comment line and spaces around "=", so the reads below test each
        ' of these.
        IO.File.WriteAllLines(path, {"[Profile Tele2 User Data]", "DbParm=ConnectString='DSN=CRM'", "; comment", "[Other]", "a = 1"})
        Try
            Dim ini As New INIFile(path)
            Assert.Equal("ConnectString='DSN=CRM'", ini.Read("profile tele2 user data", "DBPARM"))
            Assert.Equal("", ini.Read("Other", "missing"))
            ' With both arguments Nothing, Read returns the section names in file order, joined by
            ' NUL characters.
            Assert.Equal("Profile Tele2 User Data" & ControlChars.NullChar & "Other", ini.Read(Nothing, Nothing))

            ini.Write("Other", "b", 2)
            ini.Write("New", "c", True)
            Dim again As New INIFile(path)
            ' With only the key Nothing, Read returns the whole section as key=value pairs joined
            ' by NUL; "a = 1" comes back without the spaces.
            Assert.Equal("a=1" & ControlChars.NullChar & "b=2", again.Read("Other", Nothing))
            ' True is written as -1.
            Assert.Equal("-1", again.Read("New", "c"))
        Finally
            IO.File.Delete(path)
        End Try
    End Sub
End Class
