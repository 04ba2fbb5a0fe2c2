''' <summary>A file location on the local disk, as a transfer's protocol gives one.</summary>
Public Class LocalFileProtocol
    Inherits File.FileTransferProtocol

    Public Sub New(path As String, fileName As String)
        ' Passes the platform's directory separator to the base along with folder and file name.
        MyBase.New(path, fileName, IO.Path.DirectorySeparatorChar)
    End Sub

    Public Overrides Function GetNewFileStream() As IO.Stream
        ' The caller owns the returned stream and must dispose it.
        Return IO.File.OpenRead(GetFullPath())
    End Function

    Public Overrides Sub SaveFile(ao_stream As IO.Stream)
        ' Create overwrites an existing file, and the Using closes it so its content is written
        ' before the test reads it.
        Using target = IO.File.Create(GetFullPath())
            ao_stream.CopyTo(target)
        End Using
    End Sub

    Public Overrides Function GetFileTimestamp() As Date
        Return IO.File.GetLastWriteTime(GetFullPath())
    End Function

    Public Overrides Function DoesFileExist() As Boolean
        Return IO.File.Exists(GetFullPath())
    End Function

    Public Overrides Function GetNewVisualComponent() As File.FileTransferProtocolControl
        ' A local test protocol needs no settings control, so none is given.
        Return Nothing
    End Function
End Class

Public Class FileTransferTests
    <Fact>
    Public Sub Start_CopiesTheFileToItsDestination()
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())
        IO.Directory.CreateDirectory(folder)
        Try
            IO.File.WriteAllText(IO.Path.Combine(folder, "in.csv"), "Code,Name")
            ' Source and destination share one temp folder and differ only by file name.
            Dim transfer As New File.FileTransfer(New LocalFileProtocol(folder, "in.csv"), New LocalFileProtocol(folder, "out.csv"))

            transfer.Start()

            Assert.Equal("Code,Name", IO.File.ReadAllText(IO.Path.Combine(folder, "out.csv")))
        Finally
            ' The recursive delete in Finally clears the folder even when the copy or assertion
            ' fails.
            IO.Directory.Delete(folder, True)
        End Try
    End Sub
End Class
