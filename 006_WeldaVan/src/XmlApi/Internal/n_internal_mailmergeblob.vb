Namespace XmlApi.Internal
''' <summary>
''' This class stores one mail merge document in dba.mailmergeblob, keyed by mailmergeid and
''' compressed. Load must succeed first, because every other member works from the id that Load
''' sets.
''' </summary>
Public Class n_internal_mailmergeblob
        Inherits BaseObject
        Const LOG_SECTION As String = "n_internal_mailmergeblob"
        ''' <summary>
        ''' This stays 0 until Load finds a row. GetCompressedFileSize and ImportFromFile stop early
        ''' while it is below 1.
        ''' </summary>
        Private _mailmergeId As Integer
        ''' <summary>
        ''' This is set by Load and by SetDocumentBlob after a save, and SetDocumentBlob reads it
        ''' to choose between update and insert.
        ''' </summary>
        Private _blobExists As Boolean

        ''' <summary>
        ''' Initializes a new instance of the <see cref="n_internal_mailmergeblob" /> class.
        ''' </summary>
        ''' <param name="appObject">The application object.</param>
        Public Sub New(ByVal appObject As App)
            MyBase.New(appObject)

        End Sub

        Protected Overrides Function GetNewInternalObject() As Object
            ' There is no backing object. Every member here goes to the database or the file
            ' system directly.
            Return Nothing

        End Function

        ''' <summary>
        ''' Gets the document blob data from client.
        ''' </summary>
        ''' <param name="blobData">The document blob data as byte array.</param>
        ''' <returns>1 if successful; otherwise negative number:
        ''' -1 no document blob found.
        ''' -2 document data could not be decompressed.
        ''' -3 document blob was empty.
        ''' </returns>
        Public Function GetDocumentBlob(ByRef blobData As Byte()) As Integer
            Dim sql As String = "select documentblob from dba.mailmergeblob where mailmergeid = ?"
            Dim documentBlobFromDb As Byte() = Nothing
            Dim uncompressedBlobData As Byte() = Nothing
            Dim result As Integer
			Dim dbResult As Object = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(sql, _mailmergeId)
			' A null documentblob column or a missing row is reported as -1, before any decompression is tried.
			If dbResult Is Nothing OrElse TypeOf dbResult Is System.DBNull Then
                Return -1
            End If
            documentBlobFromDb = CType(dbResult, Byte())

			' The Using block disposes the compressor on every exit, including the -2 and -3
			' returns inside it.
			Using compressor As Utilities.Compression = New Utilities.Compression(AppObject)
				result = compressor.Uncompress("", documentBlobFromDb, uncompressedBlobData)
				' Any result below 1 counts as a failed decompression.
				If result < 1 Then
					Return -2
				End If

				If uncompressedBlobData Is Nothing OrElse uncompressedBlobData.Length = 0 Then
					Return -3
				End If
			End Using

            ' blobData is assigned only on success. On any negative return, the caller's array is
            ' left as it was.
            blobData = uncompressedBlobData
            Return 1

        End Function

        ''' <summary>
        ''' Sets the document blob.
        ''' </summary>
        ''' <param name="blobData">The BLOB data.</param>
        ''' <returns>1 if successful; otherwise negative number:
        ''' -2 error during compression.
        ''' </returns>
        Public Function SetDocumentBlob(ByRef blobData As Byte()) As Integer
            Dim compressedBlobData As Byte() = Nothing
            Dim result As Integer
            Dim sql As String
            Dim blobdbResult As Object

			' Compression happens before the database is touched, so a -2 return never writes
			' anything.
			Using compressor As Utilities.Compression = New Utilities.Compression(AppObject)
				result = compressor.Compress("", blobData, compressedBlobData)
				If result < 1 Then
					Return -2
				End If

				If compressedBlobData Is Nothing OrElse compressedBlobData.Length < 1 Then
					Return -2
				End If
			End Using

            ' This choice follows what Load found or an earlier save stored. A missing row gets an
            ' insert, and an existing one gets an update.
            If _blobExists Then
                sql = "update dba.mailmergeblob set documentblob = ? where mailmergeid = ?"
            Else

                sql = "insert into dba.mailmergeblob(documentblob, mailmergeid) values (?, ?)"
            End If

			' Both statements take the blob first and the id second, so this argument order must
			' match the placeholders in either one.
			blobdbResult = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(sql, compressedBlobData, _mailmergeId)
			_blobExists = True

			Return 1

        End Function

        ''' <summary>
        ''' Exports this document to a file, overwriting if exists.
        ''' </summary>
        ''' <param name="targetFile">The target file.</param>
        ''' <returns>Returns 1 if successful, otherwise
        ''' see GetDocumentBlob return value</returns>
        Public Function ExportToFile(ByVal targetFile As String) As Integer
            Dim byteData As Byte() = Nothing
            ' The file receives the decompressed bytes. Error codes from GetDocumentBlob are
            ' returned unchanged.
            Dim result As Integer = GetDocumentBlob(byteData)
            If result <> 1 Then
                Return result
            End If

            ' WriteAllBytes replaces an existing file at this path.
            System.IO.File.WriteAllBytes(targetFile, byteData)
            Return 1

        End Function

        ''' <summary>
        ''' Exports this documents data to the temp directory from the client machine's TEMP environment variable.
        ''' </summary>
        ''' <returns>The full path that the file was exported to if successful; otherwise
        ''' -10 = no document name.
        ''' </returns>
        Public Function ExportToTempFile() As String
            Dim uniqueCount As Integer = 0
            Dim extension As String = "ole"
            Dim result As Integer
            Dim targetFilePath As String
            ' The name is always "Document " plus the id plus ".ole", for example "Document
            ' 42.ole" for id 42.
            Dim documentName As String = "Document " & _mailmergeId & ".ole"

            Dim tempDirectory As String = GetDocTempDir()
            If documentName > "" Then
                targetFilePath = tempDirectory & "\" & documentName
                uniqueCount = uniqueCount + 1

                Try
                    result = ExportToFile(targetFilePath)
                Catch ex As Exception
                    AppObject.GetLogger().WriteLine(ex.ToString(), LOG_SECTION)
                    result = -1
                End Try

                ' A failed first export, for example on a locked or read-only file, switches to a
                ' numbered name. The counter is already 1, so the first candidate uses 2, and
                ' "Document 42.ole" becomes "Document 422.ole".
                If result < 0 Then
                    Dim pos As Integer = documentName.LastIndexOf(".")
                    If pos < 0 Then
                        ' just use .ole?
                    Else
                        extension = documentName.Substring(pos)
                        documentName = documentName.Substring(0, pos)
                    End If

                    ' The number is appended with no separator. The loop runs until it finds a
                    ' name that does not exist yet.
                    Do
                        uniqueCount += 1
                        targetFilePath = System.IO.Path.Combine(tempDirectory, (documentName & uniqueCount) & extension)
                    Loop While System.IO.File.Exists(targetFilePath)

                    result = ExportToFile(targetFilePath)
                End If

                ' The path is returned only when an export succeeded; otherwise the error code is.
                If result < 0 Then
                    Return CStr(result)
                End If
                Return targetFilePath
            Else
                Return -10
            End If

        End Function

        ''' <summary>
        ''' Gets the compressed file size in bytes.
        ''' </summary>
        ''' <param name="sourceFileName">The source file name.</param>
        ''' <returns>A positive value which is the size of file in bytes when successful; otherwise, a negative number:
        ''' -2 = compression failed
        ''' -10 = no document imported
        ''' </returns>
        Public Function GetCompressedFileSize(ByVal sourceFileName As String) As Integer
            Dim compressedBlob As Byte() = Nothing
            Dim uncompressedBlob As Byte() = Nothing
            Dim result As Integer

            If _mailmergeId < 1 Then
                Return -10
            End If

            ' ReadAllBytes throws when the file is missing or unreadable, and the exception is not
            ' caught here.
            uncompressedBlob = System.IO.File.ReadAllBytes(sourceFileName)
			Using compressor As Utilities.Compression = New Utilities.Compression(AppObject)
				result = compressor.Compress("", uncompressedBlob, compressedBlob)
				' Only exactly 1 counts as success here, while the other members accept any result
				' of 1 or more.
				If result <> 1 Then
					' error
					Return -2
				End If
			End Using

            ' An empty compressed result gives 0, not a negative code, so callers testing for
            ' values below 0 will treat it as a size.
            If compressedBlob Is Nothing OrElse compressedBlob.Length = 0 Then
                Return 0
            End If

            Return compressedBlob.Length

        End Function

        ''' <summary>
        ''' Gets the compressed file size in kilobytes.
        ''' </summary>
        ''' <param name="sourceFileName">The source file name.</param>
        ''' <returns>A positive value which is the size in kilobytes, otherwise:
        ''' See via result of GetCompressedFileSize
        ''' </returns>
        Public Function GetCompressedFileSizeKB(ByVal sourceFileName As String) As Integer
            Dim compressedFileSize As Long
            Dim kbytes As Long
            compressedFileSize = GetCompressedFileSize(sourceFileName)
            ' Negative codes and 0 pass through unchanged as the result.
            If compressedFileSize < 1 Then
                Return compressedFileSize
            End If
            ' The / operator divides as Double, and assigning to Long rounds to the nearest even
            ' number. For example, 1536 bytes becomes 2 KB, and 2560 bytes also becomes 2 KB.
            kbytes = compressedFileSize / 1024
            Return kbytes

        End Function

        ''' <summary>
        ''' Gets the temporary directory where document files will be internally processed for the client session.
        ''' </summary>
        ''' <returns>The full file path of temp directory.</returns>
        Public Function GetDocTempDir() As String
            ' If TEMP is not defined, ExpandEnvironmentVariables leaves the text "%TEMP%"
            ' unchanged and it is returned as the directory.
            Return Environment.ExpandEnvironmentVariables("%TEMP%")

        End Function

        ''' <summary>
        ''' Imports the file to document blob.
        ''' </summary>
        ''' <param name="sourceFile">The source file.</param>
        ''' <param name="setfilenameField">if set to <c>true</c> [set filename field].</param>
        ''' <param name="setfilepathfield">if set to <c>true</c> [set filepathfield].</param>
        ''' <param name="setfileextfield">if set to <c>true</c> [set fileextfield].</param>
        ''' <returns>Returns 1 if successful, otherwise negative value:
        ''' -1 = file empty or does not exist.
        ''' -2 = compresed file not created.
        ''' -3 = file size too large.
        ''' </returns>
        Public Function ImportFromFile(ByVal sourceFile As String, ByVal setfilenameField As Boolean, ByVal setfilepathfield As Boolean, ByVal setfileextfield As Boolean) As Integer
            Dim uncompressedData As Byte()
            Dim fileInfo As System.IO.FileInfo
            Dim fileName As String
            Dim fileSize As Long
            Dim maximumSize As String
            Dim maximumSizeKb As Long
            If _mailmergeId < 1 Then
                Return -1
            End If

            ' A missing file raises from ReadAllBytes here. The -1 below covers only an empty
            ' file.
            uncompressedData = System.IO.File.ReadAllBytes(sourceFile)
            If uncompressedData.Length < 1 Then
                Return -1
            End If

            fileInfo = New System.IO.FileInfo(sourceFile)
            fileName = fileInfo.Name

            ' The file is read and compressed a second time just to measure it. The size in KB
            ' uses the same rounding as GetCompressedFileSizeKB.
            fileSize = GetCompressedFileSize(sourceFile) / 1024
            ' The option must hold a whole number of KB. A missing or non numeric value rejects
            ' every import with -3, and a value beyond Integer range makes CInt throw.
            maximumSize = AppObject.GetPsSystem().GetSystemOption("maximum document size")
            If IsNumeric(maximumSize) Then
                maximumSizeKb = CInt(maximumSize)
            Else
                Return -3
            End If

            ' The limit is compared with the rounded size. With a limit of 5000, a file that
            ' compresses to 5000.4 KB rounds to 5000 and passes.
            If fileSize > maximumSizeKb Then
                Return -3
            End If

            ' The uncompressed bytes are passed on, and SetDocumentBlob compresses them again
            ' before storing.
            Return SetDocumentBlob(uncompressedData)

        End Function

        ''' <summary>
        ''' Loads the mail merge specified.
        ''' </summary>
        ''' <param name="mailmergeId">The mail merge id.</param>
        ''' <returns>Returns 1 if successful, otherwise
        ''' 0 = no mail merge found
        ''' </returns>
        Public Function Load(ByVal mailmergeId As String) As Integer
            ' The left join always returns the mailmerge id when the mail merge exists. The second
            ' column is null when it has no blob row yet.
            Dim sql As String = "select mailmerge.mailmergeid, mailmergeblob.mailmergeid from dba.mailmerge left outer join dba.mailmergeblob on mailmerge.mailmergeid = mailmergeblob.mailmergeid where mailmerge.mailmergeid = ?"
            Dim reader As IDataReader
            Dim dbResult As Object
            reader = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(sql, mailmergeId)
            Using reader

			' When no row is found, 0 is returned and both fields keep their previous values.
			If reader.Read() Then
                dbResult = reader(0)
                If TypeOf dbResult Is System.DBNull Then
                    Return 0
                End If
                _mailmergeId = CInt(dbResult)
                dbResult = reader(1)
                If TypeOf dbResult Is System.DBNull Then
                    _blobExists = False
                Else
                    _blobExists = True
                End If
                Return 1
            Else
                Return 0
            End If
            End Using

        End Function

        ''' <summary>
        ''' Opens the specified filename supplied in a windows application.
        ''' </summary>
        ''' <param name="filename">The specified filename.</param>
        Public Function OpenDocumentFile(ByVal filename As String) As Integer
            ' Process.Start opens the file with the program registered for its type. 1 is returned
            ' whenever Start does not throw.
            System.Diagnostics.Process.Start(filename)
			Return 1

        End Function

        ''' <summary>
        ''' Views the document data as an OLE activation (i.e. as spreadsheet (tm) or other program).
        ''' </summary>
        ''' <param name="openreadonly">if set to <c>true</c> [open readonly].</param>
        ''' <returns>The result of opening the exported document.</returns>
        Public Function ViewDocument(ByVal openreadonly As Boolean) As Integer
            Dim tempfileName As String = ExportToTempFile()
            If IsNumeric(tempfileName) Then
                Return CInt(tempfileName)
            End If
            Dim fileInfo As System.IO.FileInfo = New System.IO.FileInfo(tempfileName)
            ' The read-only flag stays on the temp file after it is opened. The next export to the
            ' same name then fails, which sends ExportToTempFile to a numbered name.
            fileInfo.IsReadOnly = openreadonly
            Return OpenDocumentFile(tempfileName)

        End Function

    End Class
End Namespace
