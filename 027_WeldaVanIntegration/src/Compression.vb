Imports System.IO
Imports System.IO.Packaging
Imports System.Threading

''' <summary>
''' Reads and writes named entries in zip files through System.IO.Packaging. The package format
''' adds its own content-types entry to any archive it writes.
''' </summary>
Public Class Compression
    Inherits BaseObject

    ''' <summary>
    ''' Shared, so all instances in the process serialise on it. Other processes are not
    ''' covered; a file held elsewhere shows up as an exception that the retry loops absorb.
    ''' </summary>
    Private Shared _syncLock As New Object

    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub


    Public Sub AddFileToZip(ByVal as_zipFileName As String, ByVal as_fileName As String, ByVal ao_stream As Stream)
        SyncLock _syncLock
            Using lo_fs As FileStream = GetFileStream(as_zipFileName, FileMode.OpenOrCreate)
                Using lo_archive As Package = Package.Open(lo_fs, FileMode.OpenOrCreate)
                    Dim ls_zipUri = ".\" & as_fileName
                    Dim lo_partUri = PackUriHelper.CreatePartUri(New Uri(ls_zipUri, UriKind.Relative))
                    ' An existing entry with the same name is deleted first, so a write always
                    ' replaces it in full.
                    If lo_archive.PartExists(lo_partUri) Then
                        lo_archive.DeletePart(lo_partUri)
                    End If

                    Dim lo_part As PackagePart = lo_archive.CreatePart(lo_partUri, "", CompressionOption.Normal)

                    Using lo_outputStream As Stream = lo_part.GetStream()
                        ' CopyStream rewinds ao_stream, so the whole stream is stored whatever
                        ' its current position. The stream must therefore be seekable.
                        CopyStream(ao_stream, lo_outputStream)
                    End Using
                End Using
            End Using
        End SyncLock
    End Sub


    ''' <summary>
    ''' Retries on any exception, not only sharing conflicts, so a bad path also costs about 50
    ''' seconds (1000 sleeps of 50 ms) before it is rethrown.
    ''' </summary>
    Private Function GetFileStream(ByVal as_path As String, ByVal ao_filemode As FileMode) As FileStream
        Dim lo_fileStream As FileStream = Nothing
        Dim ll_aquireLockAttempts As Long = 0

        Do While lo_fileStream Is Nothing
            Try
                lo_fileStream = New FileStream(as_path, ao_filemode)
            Catch ex As Exception
                ll_aquireLockAttempts += 1
                'Give up after 50 seconds
                If ll_aquireLockAttempts > 1000 Then
                    AppObject.GetLogger.WriteLine("Failed to get lock on " & as_path, "compression")
                    Throw 'rethrow
                End If
                'Just ignore and try again. Probably the file is still being accessed by another thread
                GC.Collect() 'Required to make sure object is disposed correctly and release the lock
                Thread.Sleep(50)
            End Try
        Loop
        Return lo_fileStream
    End Function

    ''' <summary>
    ''' Rewinds the source first, so the source must support Seek. The last pass writes zero
    ''' bytes, which ends the loop.
    ''' </summary>
    Private Sub CopyStream(ByVal source As Stream, ByVal target As Stream)
        Dim bufSize As Integer = 2048
        Dim buf(bufSize - 1) As Byte
        Dim bytesRead As Integer = 0
        source.Seek(0, SeekOrigin.Begin)
        Do
            bytesRead = source.Read(buf, 0, bufSize)
            target.Write(buf, 0, bytesRead)
        Loop While bytesRead > 0
    End Sub

    ''' <summary>
    ''' Retrieve a file from a zip file as a byte array
    ''' </summary>
    ''' <param name="as_zipFileName">Zip filename (full path)</param>
    ''' <param name="as_fileName">Name of file in zip</param>
    ''' <returns></returns>
    Public Function GetFileFromZipAsBytes(ByVal as_zipFileName As String, ByVal as_fileName As String) As Byte()
        Try
            SyncLock _syncLock
                Using lo_archive As Package = Package.Open(as_zipFileName, FileMode.Open, FileAccess.Read)
                    Dim lo_part As PackagePart = lo_archive.GetPart(PackUriHelper.CreatePartUri(New Uri(".\" & as_fileName, UriKind.Relative)))
                    Using lo_stream = lo_part.GetStream()
                        ' The part is read into an array sized from Length,
                        ' so the length must fit in an Integer. There is no retry here: a
                        ' missing part or a locked file fails at once and is logged and
                        ' rethrown.
                        Dim lr_bytes(CInt(lo_stream.Length) - 1) As Byte
                        Dim li_total As Integer = 0
                        Dim li_read As Integer
                        Do While li_total < lr_bytes.Length
                            li_read = lo_stream.Read(lr_bytes, li_total, lr_bytes.Length - li_total)
                            If li_read = 0 Then Exit Do
                            li_total += li_read
                        Loop
                        Return lr_bytes
                    End Using
                End Using
            End SyncLock
        Catch ex As Exception
            AppObject.GetLogger.WriteLine("Failed to get lock on " & as_zipFileName & "\" & as_fileName, "compression")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Retrieve a file from a zip file into a memory stream
    ''' </summary>
    ''' <param name="as_zipFileName">Zip filename (full path)</param>
    ''' <param name="as_fileName">Name of file in zip</param>
    ''' <returns></returns>
    Public Function GetFileFromZip(ByVal as_zipFileName As String, ByVal as_fileName As String) As MemoryStream
        Dim lo_archive As Package = Nothing
        Dim lo_recieptPart As PackagePart
        Dim lo_responseStream As MemoryStream = Nothing
        Dim ll_aquireLockAttempts As Long = 0

        ' Up to 1001 failed attempts, 50 ms apart, about 50 seconds in all, before the error
        ' is rethrown. The shared lock is held during each sleep, so every other Compression
        ' call in the process waits too.
        While ll_aquireLockAttempts <= 1001
            SyncLock _syncLock
                Try
                    lo_archive = Package.Open(as_zipFileName, FileMode.Open, FileAccess.Read)

                    lo_recieptPart = lo_archive.GetPart(PackUriHelper.CreatePartUri(New Uri(".\" & as_fileName, UriKind.Relative)))

                    'Copy off the part to a memory stream. This stops the zip file loosing it's lock on the file which would prevent another thread from reading it.
                    lo_responseStream = New MemoryStream()
                    Using lo_filestream As Stream = lo_recieptPart.GetStream(FileMode.Open, FileAccess.Read)
                        CopyStream(lo_filestream, lo_responseStream)
                    End Using
                    lo_responseStream.Seek(0, SeekOrigin.Begin)
                    ' The Finally below still runs after this Return and closes the archive.
                    ' The caller owns the returned stream, which is positioned at 0.
                    Return lo_responseStream
                Catch ex As Exception
                    'Just ignore and try again. Probably the file is still being accessed by another thread
                    ll_aquireLockAttempts += 1

                    'Give up after 50 seconds
                    If ll_aquireLockAttempts > 1000 Then
                        AppObject.GetLogger.WriteLine("Failed to get lock on " & as_zipFileName & "\" & as_fileName, "compression")
                        Throw 'rethrow
                    End If
                    'Tidy up what we started before the exception occured.
                    If lo_responseStream IsNot Nothing Then
                        lo_responseStream.Dispose()
                    End If
                    GC.Collect() 'Required to make sure object is disposed correctly and release the lock
                    Thread.Sleep(50)
                Finally
                    'Close the zip file
                    If lo_archive IsNot Nothing Then
                        lo_archive.Close()
                    End If
                End Try
            End SyncLock
        End While

        Return Nothing
    End Function

#Region " INTERNAL OBJECT STUFF "

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

#End Region

End Class
