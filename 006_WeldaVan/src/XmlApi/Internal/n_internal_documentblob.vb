' Stores, fetches and opens the file attached to one document number. The bytes are kept in
' dba.documentblob and the name, extension and storage type in dba.document. Load must run first
' to set the document number, the storage type and whether a blob row exists, because the other
' methods read those fields. GetDocumentBlob falls back to downloading through a link from the
' hosted management service when the local row is missing, and both it and SetDocumentBlob skip
' compression for storage type 21. ImportFromFile picks the storage type from the file before
' saving and then rewrites the document row; ExportToTempFile and ViewDocument write the bytes
' under %TEMP% and open them.
Imports System.IO
Imports WeldaVan.BraberexHostedManagementService
Imports WeldaVan.Utilities

Namespace XmlApi.Internal
    Friend Class n_internal_documentblob : Inherits BaseObject

        Const LOG_SECTION As String = "n_internal_documentblob"

        ''' <summary>
        ''' Set by Load. GetCompressedFileSize and ImportFromFile refuse to run while it is below 1.
        ''' </summary>
        Dim _documentId As Integer
        ''' <summary>
        ''' Selects compression: with 21 the bytes are stored as they are, and any other value
        ''' compresses them. ImportFromFile rewrites it to 4 or 5 for non-image uploads.
        ''' </summary>
        Dim _storageType As Integer
        ''' <summary>
        ''' Chooses between update and insert in SetDocumentBlob. Load sets it from whether a
        ''' documentblob row joins, and every save sets it True.
        ''' </summary>
        Dim _blobExists As Boolean

        Public Sub New(appObject As App)
            MyBase.New(appObject)
        End Sub
        Protected Overrides Function GetNewInternalObject() As Object
            Return Nothing
        End Function

        ''' <summary>
        ''' Only an exact 1 from GetDocumentBlob counts as success. Any other code is returned and
        ''' nothing is written.
        ''' </summary>
        Public Function ExportToFile(targetFile As String) As Integer
            Dim blobData As Byte() = Nothing
            Dim loadResult As Integer
            loadResult = Me.GetDocumentBlob(blobData)
            If loadResult <> 1 Then
                Return loadResult
            Else
                IO.File.WriteAllBytes(targetFile, blobData)
                Return 1
            End If
        End Function

        ''' <summary>
        ''' Gets a link for the document from the hosted management service, using the app's access
        ''' token, and downloads it. A malformed link throws InvalidOperationException. A web error
        ''' whose message contains "404" is caught and gives -1. Other web errors propagate.
        ''' </summary>
        Private Function DownloadBlobFromAzureStorage(ByRef blobData As Byte()) As Integer

            '
            ' Attempts to download a document from Azure Storage if it cannot
            ' be loaded from the local database.
            '

            Dim managementService As IProfiles
            managementService = Database.Utility.CreateHostedManagementService()

            Dim documentUrl As String = managementService.GetDocumentLink(Me.AppObject.AccessToken, _documentId)
            ' The service channel is closed as soon as the link is obtained, before the download
            ' begins.
            DirectCast(managementService, ServiceModel.ICommunicationObject).Close()

            ' An empty or relative link fails this check and throws instead of returning a code,
            ' so callers of GetDocumentBlob see an exception.
            If Uri.IsWellFormedUriString(documentUrl, UriKind.Absolute) Then
                Using client As New Net.WebClient
                    Try
                        blobData = client.DownloadData(documentUrl)
                    Catch ex As Net.WebException When ex.Message.Contains("404")
                        Return -1
                    End Try
                End Using
            Else
                Throw New InvalidOperationException("The URI is invalid: " + documentUrl)
            End If

            Return 1

        End Function


        ''' <summary>
        ''' Returns 1 with blobData filled. When the local row is missing and the download fails, it
        ''' returns the download's code (-1 for a 404); it returns -2 on decompression failure and
        ''' -3 on an empty decompressed result. Downloaded bytes follow the same storage-type branch
        ''' as local ones, so they are decompressed unless the type is 21.
        ''' </summary>
        Public Function GetDocumentBlob(ByRef blobData As Byte()) As Integer
            Dim sqlCommand As String = "select documentblob from dba.documentblob where documentno = ?"
            Dim dataResult() As Byte = Nothing
            Dim decompressed As Byte() = Nothing
            Dim decompressResult As Integer

            Dim result As Object = Me.AppObject.GetConnectionFactory() _
                                       .GetConnectionManager() _
                                       .ExecuteScalar(sqlCommand, Me._documentId)
            If result Is DBNull.Value OrElse result Is Nothing Then
                'Blob was not found in the local database. Check the BraberexHostedCloud storage.

                decompressResult = DownloadBlobFromAzureStorage(dataResult)

                ' decompressResult briefly holds the download's result here; only 1 lets the
                ' method continue.
                If decompressResult < 1 Then Return decompressResult

            Else
                dataResult = DirectCast(result, Byte())
            End If

            If Me._storageType = 21 Then
                blobData = dataResult
            Else
                Using tempZip As New Utilities.Compression(Me.AppObject)
                    decompressResult = tempZip.Uncompress("", dataResult, decompressed)
                    If decompressResult < 1 Then
                        Return -2   'failed to uncompress blob
                    Else
                        If decompressed Is Nothing OrElse decompressed.Length = 0 Then
                            Return -3   'no blob data. something wrong
                        End If
                    End If
                End Using
                blobData = decompressed
            End If

            'return success
            Return 1
        End Function

        ''' <summary>
        ''' For type 21 the caller's array is stored as it is; otherwise it is compressed, and -2 is
        ''' returned on failure. _storageType alone picks the branch, so it must be set before
        ''' calling, as ImportFromFile does.
        ''' </summary>
        Public Function SetDocumentBlob(ByRef blobData As Byte()) As Integer
            Dim compressed As Byte() = Nothing
            Dim compressedResult As Integer, sqlCommand As String, result As Object

            If _storageType = 21 Then
                compressed = blobData
            Else
                Using tempObject As New Utilities.Compression(Me.AppObject)
                    compressedResult = tempObject.Compress("", blobData, compressed)
                    If compressedResult < 1 Then
                        Return -2   'failed to compress document blob
                    End If
                    If compressed Is Nothing OrElse compressed.Length < 1 Then
                        Return -2   'failed to compress document blob
                    End If
                End Using
            End If


            If Me._blobExists Then
                sqlCommand = "update dba.documentblob set documentblob = ? where documentno = ?"
            Else
                sqlCommand = "insert into dba.documentblob(documentblob, documentno) values (?, ?)"
            End If
            result = Me.AppObject.GetConnectionFactory() _
                                 .GetConnectionManager() _
                                 .ExecuteScalar(sqlCommand, compressed, Me._documentId)
            ' Kept True after an update too, so later saves on this object update the same row.
            Me._blobExists = True

            'return success
            Return 1
        End Function

        ''' <summary>
        ''' Returns the written file's full path or an error code as text. That is "-1" when the
        ''' document row is missing, "-10" when no name results, or a blob code from the retry.
        ''' </summary>
        Public Function ExportToTempFile() As String
            Dim sqlCommand As String = "select filename, fileext from dba.document where documentno = ?"
            Dim result() As Object = Nothing
            Dim filename As String, fileext As String, exportResult As Integer, cnt As Integer = 0
            Dim targetFile As String
            Using dr As IDataReader = Me.AppObject.GetConnectionFactory() _
                                      .GetConnectionManager() _
                                      .ExecuteReader(sqlCommand, Me._documentId)
            If dr.Read Then
                ' Null name or extension columns become empty strings, so the checks below never
                ' see DBNull.
                filename = CStr(IIf(TypeOf (dr(0)) Is DBNull, "", dr(0)))
                fileext = CStr(IIf(TypeOf (dr(1)) Is DBNull, "", dr(1)))
            Else
                Return -1
            End If
            End Using

            ' GetFileName keeps only the final path part, so a stored C:\docs\plan.pdf becomes
            ' plan.pdf. With no name, the extension builds one: for document 42 with extension pdf
            ' it is "Document 42.pdf", and with neither it is "Document 42.ole".
            filename = Path.GetFileName(filename)
            If Trim(filename) > "" Then
            ElseIf Trim(fileext) > "" Then
                filename = "Document " & Me._documentId & "." & fileext
            Else
                filename = "Document " & Me._documentId & ".ole"
            End If
            filename = Path.GetFileName(filename)

            Dim targetDir = Me.GetDocTempDir()
            If filename > "" Then
                targetFile = targetDir + "\" + filename
                cnt += 1
                Try
                    exportResult = Me.ExportToFile(targetFile)
                Catch ex As Exception
                    Me.AppObject.GetLogger().WriteLine(ex.ToString(), LOG_SECTION)
                    exportResult = -1
                End Try

                ' A negative result retries once under a numbered name. plan.pdf splits into plan
                ' and .pdf, and the loop tries plan2.pdf, plan3.pdf and so on until no file of
                ' that name exists. A name without a dot gets no extension on the retry.
                If exportResult < 0 Then
                    Dim i As Integer = filename.LastIndexOf(".")
                    If i < 0 Then
                        fileext = ""
                    Else
                        fileext = filename.Substring(i)
                        filename = filename.Substring(0, i)
                    End If
                    Do
                        cnt += 1
                        targetFile = Path.Combine(targetDir, filename & cnt & fileext)
                    Loop While IO.File.Exists(targetFile)

                    'export to the new file name
                    exportResult = Me.ExportToFile(targetFile)
                    ' A blob error repeats here and its code is returned. An exception on this
                    ' second attempt is not caught.
                    If exportResult < 1 Then
                        Return exportResult
                    End If
                End If

                Return targetFile   'full file path of exported file
            Else
                Return -10
            End If


        End Function

        ''' <summary>
        ''' Compresses the file in memory only to measure it. Returns the compressed length, -10
        ''' without a loaded document, -2 unless compression returns exactly 1, or 0 for an empty
        ''' result.
        ''' </summary>
        Public Function GetCompressedFileSize(sourceFileName As String) As Integer
            If Me._documentId < 1 Then
                Return -10
            End If

            Dim fileData As Byte() = System.IO.File.ReadAllBytes(sourceFileName)
            Dim compressed As Byte() = Nothing
            Dim compressResult As Integer

            Using tempZip As New Utilities.Compression(Me.AppObject)
                compressResult = tempZip.Compress("", fileData, compressed)
                If compressResult <> 1 Then
                    Return -2
                End If
            End Using

            If compressed Is Nothing OrElse compressed.Length = 0 Then
                Return 0
            End If

            Return compressed.Length

        End Function

        ''' <summary>
        ''' Results of 0 and below pass through. Larger byte counts are divided by 1024 and rounded
        ''' to the nearest kilobyte, halves to even, so 3000 bytes gives 3 and 2560 gives 2.
        ''' </summary>
        Public Function GetCompressedFileSizeKB(sourceFileName As String) As Integer
            Dim size As Long = GetCompressedFileSize(sourceFileName)
            Dim kSize As Long, result As Integer
            If size < 1 Then
                result = CInt(size)
            Else
                kSize = size / 1024
                result = CInt(kSize)
            End If
            Return result
        End Function

        Public Function GetDocTempDir() As String

            Return Environment.ExpandEnvironmentVariables("%TEMP%")

        End Function

        ''' <summary>
        ''' Imports a document from the user's local file system.
        ''' </summary>
        Public Function ImportFromFile(sourceFile As String,
                                       setfilenameField As Boolean,
                                       setfilepathfield As Boolean,
                                       setfileextfield As Boolean) As Integer
            If Me._documentId < 1 Then
                Return -1   'document id not set
            End If

            Dim blobSetResult As Integer
            Dim fileData As Byte() = System.IO.File.ReadAllBytes(sourceFile)
            If fileData.Length < 1 Then
                Return -1
            End If

            Dim fInfo As New System.IO.FileInfo(sourceFile)
            Dim filename As String = fInfo.Name

            ' Compressed size in rounded kilobytes: 150000 bytes gives 146. Both size limits below
            ' compare against this value.
            Dim actualSize As Long = Me.GetCompressedFileSize(sourceFile) / 1024
            ' Storage types 6, 7 and 8 accept only .jpg or .gif, ignoring case, and return -4
            ' otherwise. They allow at most 100 KB, keep their storage type, and skip the
            ' document-row update.
            If Me._storageType = 6 Or Me._storageType = 7 Or Me._storageType = 8 Then
                If LCase(fInfo.Extension) <> ".jpg" And LCase(fInfo.Extension) <> ".gif" Then
                    Return -4   'failed due to file extension must be .jpg or .gif
                End If

                If actualSize > 100 Then
                    Return -3   'failed due to file size
                Else
                    Return Me.SetDocumentBlob(fileData)
                End If
            Else
                ' Other types use the "maximum document size" option. A non-numeric value rejects
                ' every upload with -3.
                Dim filesizeopt As String = Me.AppObject.GetPsSystem().GetSystemOption("maximum document size")
                Dim filesize As Long
                If IsNumeric(filesizeopt) Then
                    filesize = CInt(filesizeopt)
                Else
                    Return -3   'failed due to file size
                End If

                If actualSize > filesize Then
                    Return -3   'failed due to file size
                End If

                'determine the correct storage type for the uploaded document
                Dim previousStorageType As Integer = Me._storageType
                If LCase(fInfo.Extension) = ".msg" Then
                    Me._storageType = 4
                Else
                    Me._storageType = 5
                End If

                blobSetResult = Me.SetDocumentBlob(fileData)
                If blobSetResult < 1 Then
                    Me._storageType = previousStorageType
                    Return blobSetResult
                End If

                ' Placeholders are appended in the same order as Params. With the name and
                ' extension flags set, C:\in\Report.PDF runs "update dba.document set storagetype
                ' = ?, filename = ?, fileext = ? WHERE documentno = ?" with 5, "Report.PDF", "pdf"
                ' and the id.
                Dim sqlCommand As String = "update dba.document set storagetype = ?"
                Dim Params As New List(Of Object)
                Params.Add(Me._storageType)

                If setfilenameField Then
                    sqlCommand &= ", filename = ?"
                    Params.Add(filename)
                End If

                If setfileextfield Then
                    sqlCommand &= ", fileext = ?"
                    Params.Add(Replace(LCase(fInfo.Extension), ".", ""))
                End If
                If setfilepathfield Then
                    sqlCommand &= ", Originalfilefullpath = ?"
                    Params.Add(sourceFile)
                End If
                sqlCommand += " WHERE documentno = ?"
                Params.Add(Me._documentId)

                Me.AppObject.GetConnectionFactory() _
                            .GetConnectionManager() _
                            .ExecuteNonQuery(sqlCommand, Params.ToArray())

                Return 1
            End If
        End Function

        ''' <summary>
        ''' Returns 1 after setting the id, the storage type and the blob flag. It returns 0 when no
        ''' document row matches, leaving the fields unchanged. The third column is the blob row's
        ''' documentno, which is null exactly when no blob row exists, and that decides between
        ''' insert and update on save.
        ''' </summary>
        Public Function Load(documentId As Integer) As Integer
            Dim sqlCommand As String = "SELECT document.documentno, storagetype, documentblob.documentno FROM dba.document LEFT OUTER JOIN dba.documentblob on document.documentno = documentblob.documentno WHERE document.documentno = ?"

            Using reader As IDataReader = Me.AppObject.GetConnectionFactory() _
                                              .GetConnectionManager() _
                                              .ExecuteReader(sqlCommand, documentId)
            If Not reader.Read() Then
                Return 0
            End If

            Dim result As Object = reader(0)
            If TypeOf (result) Is DBNull Then
                Return 0
            Else
                Me._documentId = CInt(result)
            End If

            result = reader(1)
            If TypeOf (result) Is DBNull Then
                ' A null storage type is read as 0, so the blob is treated as compressed.
                result = "0"
            End If
            Me._storageType = CInt(result)

            result = reader(2)
            If TypeOf (result) Is DBNull Then
                Me._blobExists = False
            Else
                Me._blobExists = True
            End If

            Return 1
            End Using
        End Function

        Public Function OpenDocumentFile(filename As String) As Integer
            ' No process or exit status is checked; 1 is returned whenever Start does not throw.
            Diagnostics.Process.Start(filename)
            Return 1
        End Function

        ''' <summary>
        ''' Error codes from ExportToTempFile arrive as text such as "-1". Instead of parsing them,
        ''' the method checks whether the result names an existing file and returns -1 if not, so
        ''' the specific code is not passed on.
        ''' </summary>
        Public Function ViewDocument(openreadonly As Boolean) As Integer
            Dim exportedFile As String
            exportedFile = Me.ExportToTempFile()

            Dim finfo As New System.IO.FileInfo(exportedFile)
            If finfo.Exists = True Then
                finfo.IsReadOnly = openreadonly
                Return Me.OpenDocumentFile(exportedFile)
            Else
                Return -1
            End If

        End Function

    End Class
End Namespace
