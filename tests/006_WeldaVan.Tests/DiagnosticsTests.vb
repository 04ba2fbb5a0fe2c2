' Checks two things. The first is that the file logger writes a line only for a section that is
' switched on, and only until the logging expiry. The second is that ErrorObject turns database
' errors into a friendly or a critical result. The logger test changes process-wide state, namely
' the expiry key and the section flags. It saves the blank section's flag first and puts both back
' in Finally, so other tests in the process see the state they expect.
Imports Sybase.DataWindow
Imports WeldaVan.Configuration
Imports WeldaVan.ErrorHandler
Imports Xunit

''' <summary>
''' Logging (FileLogger with LogSection) and error formatting (ErrorObject). Runs alone: the logger's sections and
''' expiry are process-wide, and a logger made in another test rebuilds the sections.
''' </summary>
<LogSection("weldavantests")>
<Collection("Runs alone")>
Public Class DiagnosticsTests

    <Fact>
    Public Sub FileLogger_WritesOnlyTheEnabledSectionsOfTheCallingClass()
        ' GetLogSectionClass works out the section from the calling class, so the LogSection
        ' attribute on this class is what makes it return "weldavantests".
        Dim section As String = FileLogger.GetLogSectionClass()
        Assert.Equal("weldavantests", section)

        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".log")
        ' The blank section's flag is read now so that Finally can restore it, because section
        ' flags are shared by the whole process.
        Dim wasEnabled As Boolean = FileLogger.SectionEnabled("")
        ' Logging is only on until the expiry an administrator sets (here: an hour from now).
        FileLogger.SetLoggingExpiryKey(DateTime.Now.AddHours(1))
        Try
            Dim logger As New FileLogger(False)
            logger.SetLogFile(path)
            logger.SetLogEnabled(True)
            FileLogger.SectionEnabled(section) = True

            logger.WriteLine("written", section)
            ' Switching on "weldavantests" does not switch on a longer name built from it, so this
            ' line must stay out of the file.
            logger.WriteLine("not written", "weldavantests.other")

            Dim text As String = IO.File.ReadAllText(path)
            Assert.Contains(": written", text)
            Assert.DoesNotContain("not written", text)
            ' Past the expiry nothing more is written.
            FileLogger.SetLoggingExpiryKey(DateTime.Now.AddHours(-1))
            ' The logger only picks up the past expiry after RefreshExpiry, so without this call
            ' the next line could still be written.
            logger.RefreshExpiry()
            logger.WriteLine("after expiry", section)
            Assert.DoesNotContain("after expiry", IO.File.ReadAllText(path))
        Finally
            ' Resets the expiry to DateTime.MinValue so no later test inherits the hour-long
            ' logging window set above.
            FileLogger.SetLoggingExpiryKey(DateTime.MinValue)
            FileLogger.SectionEnabled("") = wasEnabled
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub ErrorObject_TurnsKnownDatabaseErrorsIntoFriendlyMessages()
        ' The row argument 2 comes back as the text "2" under the "Row Number" detail key.
        Dim duplicate As New ErrorObject(New DbErrorException("duplicate", -193, "duplicate key", "insert ...", 2, DataBuffer.Primary))
        duplicate.EvaluateException()
        Assert.Equal(ErrorObject.ErrorType.Friendly, duplicate.Type)
        Assert.Equal("Unable to save because the primary key is not unique.", duplicate.DetailedErrorMessage)
        Assert.Equal("2", duplicate.ExceptionDetails("Row Number"))

        ' The column name is taken from the message after its bracketed prefixes and quoted in the
        ' friendly text.
        Dim required As New ErrorObject(New DbErrorException("null", -195, "[a][b][c]Column 'opco_code' cannot be NULL", "insert ...", 1, DataBuffer.Primary))
        required.EvaluateException()
        Assert.Equal("Unable to save.  Field ""opco_code"" is a required field.", required.DetailedErrorMessage)

        ' A code that matches no known error, here -1, makes the error critical and leaves the
        ' detailed message empty.
        Dim other As New ErrorObject(New DbErrorException("other", -1, "syntax", "select", 0, DataBuffer.Primary))
        other.EvaluateException()
        Assert.Equal(ErrorObject.ErrorType.Critical, other.Type)
        Assert.Equal("", other.DetailedErrorMessage)
    End Sub
End Class
