' Exposes a stored document to COM callers, with members for loading it by id, importing from and
' exporting to files, viewing it and moving its raw bytes. GetNewInternalObject chooses between a
' .NET implementation and one built by the App's object factory, depending on whether the App
' passes a minimum-version check. The _compatibility flag records which one was chosen, and
' ImportFromFile reads it to decide how to call through. The other wrappers call members on the
' returned Object by late binding, and OpenDocumentFile and ViewDocument log any exception before
' rethrowing it.
Imports System.Runtime.InteropServices

Namespace XmlApi
<ComClass("2b7e5dfd-b1aa-490b-9733-783bb69d5690", "21bdf7a7-c623-4d2c-ae4a-200e35be1d8e", "0e1f3548-be19-408b-a476-2ff48888f097")> _
Public Class DocumentBlob
    Inherits BaseObject


    ''' <summary>
    ''' False until GetNewInternalObject takes the fallback path, and never reset afterwards.
    ''' </summary>
    Private _compatibility As Boolean
    Private Const LOG_SECTION As String = "documentblob"

#Region " ComClass Constants "

    ' These constants are required by the ComClass attribute. They define the Interface ID, Class ID, and the Events ID.
    Public Const ClassId As String = "2b7e5dfd-b1aa-490b-9733-783bb69d5690"
    Public Const InterfaceId As String = "21bdf7a7-c623-4d2c-ae4a-200e35be1d8e"
    Public Const EventsId As String = "0e1f3548-be19-408b-a476-2ff48888f097"

#End Region

#Region " Constructors "

    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

#End Region

    ''' <summary>
    ''' Only NotSupportedInVersionException triggers the fallback; any other failure in the version
    ''' check or the constructor propagates to the caller.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Try
            AppObject.VerifyMinimumVersion("699412000")

            AppObject.GetLogger().WriteLine("Loading .Net version of n_internal_documentblob", LOG_SECTION)
            Return New Internal.n_internal_documentblob(AppObject)

        Catch ex As ErrorHandler.NotSupportedInVersionException
            AppObject.GetLogger().WriteLine("Loading PB version of n_internal_documentblob", LOG_SECTION)
            ' Set before the factory object is returned so that ImportFromFile switches to its
            ' reflection path for this instance.
            Me._compatibility = True
            Return AppObject.ObjectFactory.getdocumentblob()
        End Try
    End Function

#Region " PB Wrappers "

    ''' <summary>
    ''' The internal object is Object, so members such as Load are resolved at run time,
    ''' case-insensitively; a missing or misspelled member fails only when it is called.
    ''' </summary>
    <DispId(1)> Public Overloads Function Load(ByVal documentId As Integer) As Integer
        Return GetInternalObject().Load(documentId)
    End Function

    <DispId(2)> Public Function GetCompressedFileSize(ByVal sourceFileName As String) As Integer
        Return GetInternalObject().getcompressedfilesize(sourceFileName)
    End Function

    <DispId(3)> Public Function GetCompressedFileSizeKB(ByVal sourceFileName As String) As Integer
        Return GetInternalObject().getcompressedfilesizekb(sourceFileName)
    End Function

    <DispId(4)> Public Function GetDocTempDir() As String
        Return GetInternalObject().getdoctempdir()
    End Function

    <DispId(5)> Public Function OpenDocumentFile(filename As String) As Integer
        ' Writes the full exception text under the documentblob log section, then uses a bare
        ' Throw so the caller gets the original exception and stack trace.
        Try
            Return GetInternalObject().OpenDocumentFile(filename)

        Catch ex As System.Exception
            AppObject.GetLogger().WriteLine(ex.ToString(), LOG_SECTION)
            Throw
        End Try
    End Function

    <DispId(6)> Public Overloads Function ImportFromFile(ByVal sourceFile As String, ByVal setfilenameField As Boolean, ByVal setfilepathfield As Boolean, ByVal setfileextfield As Boolean) As Integer
        ' On the factory object, the method is looked up by reflection as a public instance method
        ' named ImportFromFile in any casing and invoked with the four arguments in declaration
        ' order; the Object result is converted to Integer on return.
        If _compatibility Then
            Dim ObjectInternal As Object = GetInternalObject()
            Dim ObjectType As Type = ObjectInternal.[GetType]()
            Dim Method As System.Reflection.MethodInfo = ObjectType.GetMethod("ImportFromFile", System.Reflection.BindingFlags.IgnoreCase Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)
            Return Method.Invoke(ObjectInternal, New Object() {sourceFile, setfilenameField, setfilepathfield, setfileextfield})
        Else
            Return GetInternalObject().importfromfile(sourceFile, setfilenameField, setfilepathfield, setfileextfield)
        End If
    End Function

    <DispId(7)> Public Function ExportToFile(ByVal targetFile As String) As Integer
        Return GetInternalObject().ExportToFile(targetFile)
    End Function

    <DispId(8)> Public Function ExportToTempFile() As String
        Return GetInternalObject().exporttotempfile()
    End Function

    <DispId(9)> Public Function ViewDocument(ByVal openreadonly As Boolean) As Integer
        ' Same log-then-rethrow pattern as OpenDocumentFile.
        Try
            Return GetInternalObject().viewdocument(openreadonly)

        Catch ex As System.Exception
            AppObject.GetLogger().WriteLine(ex.ToString(), LOG_SECTION)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' blobData is ByRef so the internal object can hand back an array through the argument.
    ''' </summary>
    <DispId(10)> Public Function GetDocumentBlob(ByRef blobData As Byte()) As Integer
        Return GetInternalObject().GetDocumentBlob(blobData)
    End Function

    <DispId(11)> Public Function SetDocumentBlob(ByRef blobData As Byte()) As Integer
        Return GetInternalObject().SetDocumentBlob(blobData)
    End Function


#End Region

#Region " Overrides "

    ''' <summary>
    ''' Disposes all resources of the object.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        ' Hidden from COM; forwards to the base Dispose.
        MyBase.Dispose()
    End Sub

#End Region

End Class
End Namespace
