Imports PB = Sybase.PowerBuilder
Imports System.Runtime.InteropServices
Imports System.Reflection

Namespace XmlApi
	''' <summary>
	''' Class of object which contains meta data and document data for a doctype. This object is the .Net version of n_doctype.
	''' </summary>
	<ComClass(DocTypeBlob.ClassId, DocTypeBlob.InterfaceId, DocTypeBlob.EventsId)>
	Public Class DocTypeBlob
		Inherits BaseObject

#Region "COM GUIDs"
		''' <summary>
		''' COM Class Id for <see cref="DocTypeBlob"/>.
		''' </summary>
		Public Const ClassId As String = "b7fe3026-b1ae-4ca3-8741-d973af6487b3"
		''' <summary>
		''' COM Interface Id for <see cref="DocTypeBlob"/>.
		''' </summary>
		Public Const InterfaceId As String = "d89b1464-e399-4101-ac19-3b5bdfcecdae"
		''' <summary>
		''' COM Events Id for <see cref="DocTypeBlob"/>.
		''' </summary>
		Public Const EventsId As String = "196dc0dc-7442-42a2-8a25-a7800f4dfc55"

#End Region
		''' <summary>
		''' This section name tags every log line this class writes, including the exceptions logged
		''' by OpenDocumentFile and ViewDocument.
		''' </summary>
		Const LOG_SECTION As String = "doctypeblob"
		''' <summary>
		''' When this is True, ImportFromFile reaches the internal object through reflection instead
		''' of a direct call.
		''' </summary>
		Private _compatibility As Boolean

#Region "Constructors"
		''' <summary>
		''' Initializes a new instance of the <see cref="DocTypeBlob"/> class.
		''' </summary>
		Public Sub New()
			' The parameterless constructor is the one COM clients use, and it binds the object to
			' App.SharedInstance.
			MyClass.New(App.SharedInstance)

		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="DocTypeBlob"/> class.
		''' </summary>
		''' <param name="appObject">The application object.</param>
		Public Sub New(ByVal appObject As App)
			MyBase.New(appObject)

		End Sub
#End Region
		''' <summary>
		''' Gets the typed internal object.
		''' </summary>
		''' <returns>The typed internal object.</returns>
		Private Function GetInternalObject() As Internal.n_internal_doctypeblob
			' This cast holds because GetNewInternalObject always returns an
			' n_internal_doctypeblob. If the base ever returned another type, CType would throw
			' InvalidCastException.
			Return CType(MyBase.GetInternalObject(), Internal.n_internal_doctypeblob)

		End Function

		''' <summary>
		''' Gets the document type Cd.
		''' </summary>
		''' <value>
		''' The document type Cd.
		''' </value>
		Public ReadOnly Property DocTypeCd() As String
			Get
				Return GetInternalObject().DocTypeCd
			End Get

		End Property

		''' <summary>
		''' Gets whether the doctype is a text template.
		''' </summary>
		''' <value>
		''' true if is text template; false if not.
		''' </value>
		Public ReadOnly Property TextTemplate() As Boolean
			Get
				Return GetInternalObject().TextTemplate
			End Get

		End Property

		''' <summary>
		''' Gets whether the doctype is an email document.
		''' </summary>
		''' <value>
		''' true if is email document; false if not.
		''' </value>
		Public ReadOnly Property [Email]() As Boolean
			Get
				Return GetInternalObject().Email
			End Get

		End Property

		''' <summary>
		''' Gets whether doctype has document blob data.
		''' </summary>
		''' <value>
		''' true if has blob; false if not.
		''' </value>
        Public ReadOnly Property BlobExists() As Boolean
            Get
                Return GetInternalObject().BlobExists
            End Get
        End Property

		''' <summary>
		''' Gets the from name.
		''' </summary>
		''' <value>
		''' The from name.
		''' </value>
		Public ReadOnly Property FromName() As String
			Get
				Return GetInternalObject().FromName
			End Get

		End Property

		''' <summary>
		''' Gets the from address.
		''' </summary>
		''' <value>
		''' The from address.
		''' </value>
		Public ReadOnly Property FromAddress() As String
			Get
				Return GetInternalObject().FromAddress
			End Get

		End Property

		''' <summary>
		''' Gets the cc address.
		''' </summary>
		''' <value>
		''' The cc address.
		''' </value>
		Public ReadOnly Property CcAddress() As String
			Get
				Return GetInternalObject().CcAddress
			End Get

		End Property

		''' <summary>
		''' Gets the BCC address.
		''' </summary>
		''' <value>
		''' The BCC address.
		''' </value>
		Public ReadOnly Property BccAddress() As String
			Get
				Return GetInternalObject().BccAddress
			End Get

		End Property

		''' <summary>
		''' Gets to address.
		''' </summary>
		''' <value>
		''' To address.
		''' </value>
		Public ReadOnly Property ToAddress() As String
			Get
				Return GetInternalObject().ToAddress
			End Get

		End Property

		''' <summary>
		''' Gets the subject.
		''' </summary>
		''' <value>
		''' The subject.
		''' </value>
		Public ReadOnly Property [Subject]() As String
			Get
				Return GetInternalObject().Subject
			End Get

		End Property

		''' <summary>
		''' Gets the new version of the internal object.
		''' </summary>
		''' <returns>The new version of the internal object.</returns>
		Protected Overrides Function GetNewInternalObject() As Object
			' The version check runs before the log line and before the object is built, so
			' nothing is created when it fails.
			AppObject.VerifyMinimumVersion("699415000")
			AppObject.GetLogger().WriteLine("Loading .Net version of n_internal_doctypeblob", LOG_SECTION)
			Return New Internal.n_internal_doctypeblob(AppObject)

		End Function

		''' <summary>
		''' Exports this document to a file, overwriting if exists.
		''' </summary>
		''' <param name="targetFile">The target file.</param>
		''' <returns>Returns 1 if successful, otherwise negative value:
		''' &lt; 0 = file could not be written or created
		''' </returns>
		<DispId(7)> _
		Public Function ExportToFile(ByVal targetFile As String) As Integer
			' The DispId values on these methods are the COM dispatch ids that clients bind to.
			' Renumbering or reusing one breaks compiled late bound callers.
			Return GetInternalObject().ExportToFile(targetFile)

		End Function

		''' <summary>
		''' Exports this documents data to the temp directory from the client machine's TEMP environment variable.
		''' </summary>
		''' <returns>The full path that the file was exported to if successful; otherwise, a negative number:
		''' -1 = no DocumentName specified,
		''' -2 = document data could not be decompressed,
		''' -3 = no data in document blob found.
		''' </returns>
		<DispId(8)> _
		Public Function ExportToTempFile() As String
			' Errors come back as numeric text in the same String, for example "-1". Callers must
			' rule these out before using the result as a path.
			Return GetInternalObject().ExportToTempFile()

		End Function

		''' <summary>
		''' Gets the compressed file size in bytes.
		''' </summary>
		''' <param name="sourceFileName">The source file name.</param>
		''' <returns>A positive value which is the size of file in bytes when successful, -2 if compression failed
		''' -10 = no document imported</returns>
		<DispId(2)> _
		Public Function GetCompressedFileSize(ByVal sourceFileName As String) As Integer
			Return GetInternalObject().GetCompressedFileSize(sourceFileName)

		End Function

		''' <summary>
		''' Gets the compressed file size in kilobytes.
		''' </summary>
		''' <param name="sourceFileName">The source file name.</param>
		''' <returns>A positive value which is the size in kilobytes, otherwise:
		''' -10 = no document imported
		''' </returns>
		<DispId(3)> _
		Public Function GetCompressedFileSizeKB(ByVal sourceFileName As String) As Integer
			Return GetInternalObject().GetCompressedFileSizeKB(sourceFileName)

		End Function

        ''' <summary>
        ''' Gets the temporary directory where document files will be internally processed for the client session.
        ''' </summary>
        ''' <returns>The full file path of temp directory.</returns>
        <DispId(4)> _
        Public Function GetDocTempDir() As String
            Return GetInternalObject().GetDocTempDir()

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
		<DispId(6)> _
		Public Function ImportFromFile(ByVal sourceFile As String, ByVal setfilenameField As Boolean, ByVal setfilepathfield As Boolean, ByVal setfileextfield As Boolean) As Integer
            If _compatibility Then
                Dim internalObject As Internal.n_internal_doctypeblob = GetInternalObject()
                Dim objectType As Type = internalObject.GetType()
                ' The lookup covers public instance methods only and ignores case. If no method
                ' matches, GetMethod returns Nothing and the Invoke below throws. If more than one
                ' overload matches the name, GetMethod throws.
                Dim exportToFileInfo As MethodInfo = objectType.GetMethod("ImportFromFile", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.IgnoreCase)
                ' On this path, exceptions raised inside ImportFromFile arrive wrapped in
                ' TargetInvocationException, unlike the direct call below. The boxed result is
                ' converted with CInt.
                Return CInt(exportToFileInfo.Invoke(internalObject, New Object() {sourceFile, setfilenameField, setfilepathfield, setfileextfield}))
            End If

            ' This is the direct call used whenever _compatibility is False.
            Return GetInternalObject().ImportFromFile(sourceFile, setfilenameField, setfilepathfield, setfileextfield)

		End Function

		''' <summary>
		''' Loads the document DocTypeCd specified.
		''' </summary>
		''' <param name="docTypeCode">The doctype code.</param>
		''' <returns>Returns 1 if successful, otherwise negative value:
		''' &lt; 0 = error / No blob
		''' </returns>
		<DispId(1)> _
		Public Function Load(ByVal docTypeCode As String) As Integer
			Return GetInternalObject().Load(docTypeCode)

		End Function

		''' <summary>
		''' Opens the specified filename supplied in a windows application.
		''' </summary>
		''' <param name="filename">The specified filename.</param>
		<DispId(5)> _
		Public Function OpenDocumentFile(ByVal filename As String) As Integer
			Try
				Return GetInternalObject().OpenDocumentFile(filename)
			Catch ex As Exception
				' The exception is logged under this class's section first. The bare Throw then
				' rethrows it with its original stack trace, so the COM caller still sees the
				' failure.
				AppObject.GetLogger().WriteLine(ex.ToString(), LOG_SECTION)
				Throw
			End Try

		End Function

		''' <summary>
		''' Views the document data as an OLE activation (i.e. as spreadsheet (tm) or other program).
		''' </summary>
		''' <param name="openreadonly">if set to <c>true</c> [open readonly].</param>
		''' <returns>Number of document's data exported to files in temp directory.</returns>
		<DispId(9)> _
		Public Function ViewDocument(ByVal openreadonly As Boolean) As Integer
			Try
				Return GetInternalObject().ViewDocument(openreadonly)
			Catch ex As Exception
				' This logs and rethrows in the same way as OpenDocumentFile, keeping the original
				' stack trace.
				AppObject.GetLogger().WriteLine(ex.ToString(), LOG_SECTION)
				Throw
			End Try

		End Function

		''' <summary>
		''' Gets the document blob data from client.
		''' </summary>
		''' <param name="blobData">The document blob data as byte array.</param>
		''' <returns>1 if successful; otherwise negative number:
		''' -1 famous other error.
		''' -2 no rows found.
		''' -3 document blob was empty.
		''' </returns>
		<DispId(10)> _
		Public Function GetDocumentBlob(ByRef blobData As Byte()) As Integer
			' The array is returned through the ByRef parameter, so COM clients get the data that
			' way. The Integer only reports the outcome.
			Return GetInternalObject().GetDocumentBlob(blobData)

		End Function

		''' <summary>
		''' Sets the document blob.
		''' </summary>
		''' <param name="blobData">The BLOB data.</param>
		''' <returns>1 if successful; otherwise negative number:
		''' -1 famous other error.
		''' -2 error during compression.
		''' </returns>
		<DispId(11)> _
		Public Function SetDocumentBlob(ByRef blobData As Byte()) As Integer
			Return GetInternalObject().SetDocumentBlob(blobData)

		End Function

		''' <summary>
		''' Frees memory used by list.
		''' </summary>
		<ComVisible(False)>
		Public Sub Dispose()
			' ComVisible(False) keeps Dispose off the COM interface, so it has no DispId. Only
			' .Net callers can reach it.
			MyBase.Dispose()

		End Sub

	End Class
End Namespace
