' Reads and writes the stored document for one document type code, whose settings row in
' dba.doctype may join one blob row in dba.doctypeblob. Load must run first: it fills the code,
' the email and text-template flags, the mail header fields and BlobExists, and the other methods
' read those values. GetDocumentBlob decompresses the stored bytes unless the type is a text
' template, and SetDocumentBlob compresses them and then updates or inserts depending on
' BlobExists. ImportFromFile checks the compressed size in kilobytes against a system option
' before saving, while ExportToTempFile and ViewDocument write the blob under %TEMP% and open it.
Namespace XmlApi.Internal
''' <summary>
''' The read-only properties get their values through their backing fields (_DocTypeCd and the
''' rest), which are written in Load and, for _BlobExists, in SetDocumentBlob.
''' </summary>
Public Class n_internal_doctypeblob
    Inherits BaseObject

    Const LOG_SECTION As String = "n_internal_doctypeblob"
    'Property
    Public ReadOnly Property DocTypeCd As String
    Public ReadOnly Property TextTemplate As Boolean
    Public ReadOnly Property Email As Boolean
    Public ReadOnly Property BlobExists As Boolean
    Public ReadOnly Property FromName As String
    Public ReadOnly Property FromAddress As String
    Public ReadOnly Property CcAddress As String
    Public ReadOnly Property BccAddress As String
    Public ReadOnly Property ToAddress As String
    Public ReadOnly Property Subject As String

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub
    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns 1 with blobData filled. It returns -1 when no row or a null blob exists for
    ''' DocTypeCd, -2 when decompression reports failure, and -3 when decompression succeeds but
    ''' yields no bytes. blobData is left untouched on every failure path.
    ''' </summary>
    Public Function GetDocumentBlob(ByRef blobData As Byte()) As Integer
        Dim sqlCommand As String = "select documentblob from dba.doctypeblob where doctypecd = ?"
        Dim dataResult() As Byte
        Dim decompressed As Byte() = Nothing
        Dim decompressResult As Integer

        Dim result As Object = Me.AppObject.GetConnectionFactory() _
                                   .GetConnectionManager() _
                                   .ExecuteScalar(sqlCommand, Me.DocTypeCd)
        If result Is Nothing OrElse TypeOf (result) Is System.DBNull Then
            Return -1
        Else
            dataResult = DirectCast(result, Byte())
        End If

        ' Text templates come back exactly as stored. Every other type goes through the
        ' Compression utility, and a result below 1 from it is taken as failure.
        If Me.TextTemplate Then 'don't need to uncompress the blob if it's a text template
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
    ''' Compresses blobData before storing it and returns -2 if compression fails or produces
    ''' nothing. Otherwise the update or insert runs, any database exception propagates, and 1 is
    ''' returned without looking at the statement's scalar result.
    ''' </summary>
    Public Function SetDocumentBlob(ByRef blobData As Byte()) As Integer
        Dim compressed As Byte() = Nothing
        Dim compressedResult As Integer, sqlCommand As String, result As Object

        Using tempObject As New Utilities.Compression(Me.AppObject)
            compressedResult = tempObject.Compress("", blobData, compressed)
            If compressedResult < 1 Then
                Return -2   'failed to compress document blob
            End If
            If compressed Is Nothing OrElse compressed.Length < 1 Then
                Return -2   'failed to compress document blob
            End If
        End Using

        ' BlobExists is set by Load, and by a successful insert here, and tells whether a
        ' doctypeblob row already exists for this code.
        If Me.BlobExists Then
            sqlCommand = "update dba.doctypeblob set documentblob = ? where doctypecd = ?"
        Else
            sqlCommand = "insert into dba.doctypeblob(documentblob, doctypecd) values (?, ?)"
        End If
        result = Me.AppObject.GetConnectionFactory() _
                             .GetConnectionManager() _
                             .ExecuteScalar(sqlCommand, compressed, Me.DocTypeCd)
        ' The flag is set after an update as well as an insert, so repeated saves on this object
        ' keep updating the same row.
        _BlobExists = True

        'return success
        Return 1
    End Function

    ''' <summary>
    ''' Any code below 1 from GetDocumentBlob is passed back unchanged and no file is written. On
    ''' success WriteAllBytes creates or overwrites targetFile.
    ''' </summary>
    Public Function ExportToFile(targetFile As String) As Integer
        Dim blobData As Byte() = Nothing
        Dim loadResult As Integer
        loadResult = Me.GetDocumentBlob(blobData)
        If loadResult < 1 Then
            Return loadResult
        Else
            IO.File.WriteAllBytes(targetFile, blobData)
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Returns the full path of the written file, or an error code converted to text such as "-10"
    ''' or "-2". ViewDocument tells these apart with IsNumeric.
    ''' </summary>
    Public Function ExportToTempFile() As String
        Dim filename As String, fileext As String, result As Integer, cnt As Integer = 0
        Dim targetFile As String
        fileext = "ole"
        ' GetFileName keeps only the text after the last path separator. For code ABC the name is
        ' "Document ABC.ole", and a code that contains separators is cut down to its final part.
        filename = System.IO.Path.GetFileName("Document " + Me.DocTypeCd + ".ole")

        Dim targetDir = Me.GetDocTempDir()
        If filename > "" Then
            targetFile = targetDir + "\" + filename
            cnt += 1
            Try
                result = Me.ExportToFile(targetFile)
            Catch ex As Exception
                Me.AppObject.GetLogger().WriteLine(ex.ToString(), LOG_SECTION)
                result = -1
            End Try

            ' A negative result, from a logged exception or from a blob error code, triggers one
            ' retry under a numbered name. "Document ABC.ole" splits into "Document ABC" and
            ' ".ole", and the loop tries "Document ABC2.ole", then "Document ABC3.ole", until it
            ' finds a name not already on disk.
            If result < 0 Then
                Dim i As Integer = filename.LastIndexOf(".")
                If i < 0 Then
                Else
                    fileext = filename.Substring(i)
                    filename = filename.Substring(0, i)
                End If
                Do
                    cnt += 1
                    targetFile = System.IO.Path.Combine(targetDir, filename & cnt & fileext)
                Loop While System.IO.File.Exists(targetFile)

                'export to the new file name
                result = Me.ExportToFile(targetFile)
                ' A blob error repeats on the retry and its code is returned here. An exception on
                ' this second attempt is not caught.
                If result < 1 Then
                    Return result
                End If
            End If

            Return targetFile   'full file path of exported file
        Else
            Return -10
        End If
    End Function

    ''' <summary>
    ''' Compresses the whole file in memory only to measure it; nothing is stored. Returns the
    ''' compressed byte count, -10 when no code is loaded, -2 unless compression returns exactly 1,
    ''' or 0 for an empty result. An unreadable file throws from ReadAllBytes.
    ''' </summary>
    Public Function GetCompressedFileSize(sourceFileName As String) As Integer
        If String.IsNullOrEmpty(Me.DocTypeCd) Then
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
    ''' Results of 0 and below pass through as they are. Larger sizes are divided with
    ''' floating-point / and rounded to the nearest kilobyte on assignment to Long, with halves
    ''' going to the even value: 3000 bytes gives 2.93 and is stored as 3, while 2560 bytes gives
    ''' 2.5 and is stored as 2.
    ''' </summary>
    Public Function GetCompressedFileSizeKB(sourceFileName As String) As Integer
        Dim size As Long = GetCompressedFileSize(sourceFileName)
        Dim kSize As Long
        If size < 1 Then
            Return size
        Else
            kSize = size / 1024
            Return kSize
        End If
    End Function

    ''' <summary>
    ''' If TEMP is undefined, ExpandEnvironmentVariables returns the literal text %TEMP% unchanged.
    ''' </summary>
    Public Function GetDocTempDir() As String
        Return Environment.ExpandEnvironmentVariables("%TEMP%")
    End Function

    ''' <summary>
    ''' Returns -1 when no code is loaded or the file is empty, and -3 when the size option is not
    ''' numeric or the limit is exceeded. Otherwise it returns SetDocumentBlob's result.
    ''' </summary>
    Public Function ImportFromFile(sourceFile As String,
                                   setfilenameField As Boolean,
                                   setfilepathfield As Boolean,
                                   setfileextfield As Boolean) As Integer
        If String.IsNullOrEmpty(Me.DocTypeCd) Then
            Return -1   'document type code not set
        End If

        Dim fileData As Byte() = System.IO.File.ReadAllBytes(sourceFile)

        If fileData.Length < 1 Then
            Return -1
        End If

        Dim fInfo As New System.IO.FileInfo(sourceFile)
        Dim filename As String = fInfo.Name

        ' Rounded to whole kilobytes in the same way as GetCompressedFileSizeKB: 150000 compressed
        ' bytes gives 146.48 and is stored as 146. That value is compared with the "maximum
        ' document size" option.
        Dim actualSize As Long = Me.GetCompressedFileSize(sourceFile) / 1024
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

        Return SetDocumentBlob(fileData)

    End Function

    ''' <summary>
    ''' Returns 1 after filling every property, or 0 when no row matches or its code is null; in
    ''' that case the properties are left unchanged. The left join keeps a type that has no blob
    ''' row: docblob is then null and BlobExists becomes False, so a later SetDocumentBlob inserts.
    ''' </summary>
    Public Function Load(doctypecd As String) As Integer
        Dim sqlCommand As String = "select doctype.doctypecd as doctype, doctypeblob.documentblob as docblob, doctype.email, doctype.texttemplate, fromname, fromaddress, ccaddress,bccaddress, toaddress, subject from dba.doctype left outer join dba.doctypeblob on doctype.doctypecd = doctypeblob.doctypecd where doctype.doctypecd = ?"

        Using reader As IDataReader = Me.AppObject.GetConnectionFactory() _
                                          .GetConnectionManager() _
                                          .ExecuteReader(sqlCommand, doctypecd)
        If Not reader.Read() Then
            Return 0
        End If

        Dim result As Object = reader("doctype")
        If TypeOf (result) Is DBNull Then
            Return 0
        Else
            _DocTypeCd = CStr(result)
        End If

        result = reader("docblob")
        If TypeOf (result) Is DBNull Then
            _BlobExists = False
        Else
            _BlobExists = True
        End If
        result = reader("email")
        ' A flag is True only when the column's text is exactly "1". Null, "0" or any other value
        ' gives False.
        If TypeOf (result) IsNot DBNull AndAlso result IsNot Nothing Then
            If result.ToString() = "1" Then
                _Email = True
            Else
                _Email = False
            End If
        Else
            _Email = False
        End If
        result = reader("texttemplate")
        If TypeOf (result) IsNot DBNull AndAlso result IsNot Nothing Then
            If result.ToString() = "1" Then
                _TextTemplate = True
            Else
                _TextTemplate = False
            End If
        Else
            _TextTemplate = False
        End If

        ' Null mail fields become Nothing rather than an empty string.
        result = reader("fromname")
        If TypeOf (result) Is DBNull OrElse result Is Nothing Then
            _FromName = Nothing
        Else
            _FromName = result.ToString
        End If
        result = reader("fromaddress")
        If TypeOf (result) Is DBNull OrElse result Is Nothing Then
            _FromAddress = Nothing
        Else
            _FromAddress = result.ToString
        End If
        result = reader("ccaddress")
        If TypeOf (result) Is DBNull OrElse result Is Nothing Then
            _CcAddress = Nothing
        Else
            _CcAddress = result.ToString
        End If
        result = reader("bccaddress")
        If TypeOf (result) Is DBNull OrElse result Is Nothing Then
            _BccAddress = Nothing
        Else
            _BccAddress = result.ToString
        End If
        result = reader("toaddress")
        If TypeOf (result) Is DBNull OrElse result Is Nothing Then
            _ToAddress = Nothing
        Else
            _ToAddress = result.ToString
        End If
        result = reader("subject")
        If TypeOf (result) Is DBNull OrElse result Is Nothing Then
            _Subject = Nothing
        Else
            _Subject = result.ToString
        End If
        End Using

        Return 1
    End Function

    Public Function OpenDocumentFile(filename As String) As Integer
        ' The path goes straight to Process.Start. No process or exit status is checked, so 1 is
        ' returned whenever Start does not throw.
        Diagnostics.Process.Start(filename)
        Return 1
    End Function

    ''' <summary>
    ''' A numeric string from ExportToTempFile means no file was written, and that code is returned.
    ''' Otherwise the read-only attribute is set, or cleared when openreadonly is False, before the
    ''' file is opened.
    ''' </summary>
    Public Function ViewDocument(openreadonly As Boolean) As Integer
        Dim exportedFile As String
        exportedFile = Me.ExportToTempFile()
        If IsNumeric(exportedFile) Then
            Return CInt(exportedFile)
        End If

        Dim finfo As New System.IO.FileInfo(exportedFile)
        finfo.IsReadOnly = openreadonly

        Return Me.OpenDocumentFile(exportedFile)
    End Function
End Class
End Namespace
