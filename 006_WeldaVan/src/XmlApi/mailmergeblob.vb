' Exposes a mail-merge document store to COM clients by forwarding each call to an internal object
' of type n_internal_mailmergeblob, which GetNewInternalObject builds after a minimum version
' check on the App. Every public method calls GetInternalObject and relays its result late-bound,
' and numeric results are converted with CInt. OpenDocumentFile and ViewDocument also write any
' exception to the logger under the mailmergeblob section before rethrowing it. When the
' compatibility flag is set, ImportFromFile reaches the internal method through reflection
' instead.
Imports System.Runtime.InteropServices
Imports WeldaVan.XmlApi.Internal

Namespace XmlApi

''' <summary>
''' The three GUIDs give COM the class, interface and events identities; they must stay equal to
''' ClassId, InterfaceId and EventsId below, and changing any of them breaks clients already
''' registered against them.
''' </summary>
<ComClass("957795c9-6903-49a1-a5ea-1ff8bff7f257", "686390c5-31d1-4113-b284-3f5c8c089e49", "102e4220-0b5d-4fea-9cc8-c97514d3d63c")>
Public Class MailMergeBlob
    Inherits BaseObject

    Public Const ClassId As String = "957795c9-6903-49a1-a5ea-1ff8bff7f257"
    Public Const InterfaceId As String = "686390c5-31d1-4113-b284-3f5c8c089e49"
    Public Const EventsId As String = "102e4220-0b5d-4fea-9cc8-c97514d3d63c"
    ''' <summary>
    ''' When true, ImportFromFile looks the internal method up by reflection instead of calling it
    ''' late-bound.
    ''' </summary>
    Private _compatibility As Boolean

    Private Const LOG_SECTION As String = "mailmergeblob"

    ''' <summary>
    ''' COM creation needs a public parameterless constructor; this one binds the wrapper to the
    ''' shared App instance.
    ''' </summary>
    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        ' The check runs before the log line and the construction, so nothing is built unless
        ' VerifyMinimumVersion returns normally.
        AppObject.VerifyMinimumVersion("699415000")

        AppObject.GetLogger().WriteLine("Loading .Net version of n_internal_mailmergeblob", LOG_SECTION)
        Return New WeldaVan.XmlApi.Internal.n_internal_mailmergeblob(AppObject)
    End Function

    ''' <summary>
    ''' DispId values fix the dispatch numbers that COM clients bind to, so they must stay stable
    ''' when members are added or reordered.
    ''' </summary>
    <DispId(1)>
    Public Function Load(documentId As Integer) As Integer
        Return CInt(GetInternalObject().Load(documentId))
    End Function

    <DispId(2)>
    Public Overloads Function GetCompressedFileSize(ByVal sourceFileName As String) As Integer
        Return CInt(GetInternalObject().getcompressedfilesize(sourceFileName))
    End Function

    <DispId(3)>
    Public Overloads Function GetCompressedFileSizeKB(ByVal sourceFileName As String) As Integer
        Return CInt(GetInternalObject().getcompressedfilesizekb(sourceFileName))
    End Function

    <DispId(4)>
    Public Overloads Function GetDocTempDir() As String
        Return GetInternalObject().getdoctempdir()
    End Function

    <DispId(5)>
    Public Function OpenDocumentFile(ByVal filename As String) As Integer
        ' Throw without an argument keeps the original stack trace, and the exception is still
        ' recorded in the mailmergeblob log section first.
        Try
            Return GetInternalObject().OpenDocumentFile(filename)
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString(), LOG_SECTION)
            Throw
        End Try
    End Function

    <DispId(6)>
    Public Overloads Function ImportFromFile(ByVal sourceFile As String, ByVal setfilenameField As Boolean, ByVal setfilepathfield As Boolean, ByVal setfileextfield As Boolean) As Integer
        If _compatibility Then
            Dim o As Object = GetInternalObject()
            Dim x As Type = o.GetType()
            ' IgnoreCase lets the lookup match whatever casing the internal method uses. If no
            ' public instance method of that name exists, m is Nothing and the Invoke fails. More
            ' than one overload makes GetMethod throw.
            Dim m As System.Reflection.MethodInfo = x.GetMethod("ImportFromFile", System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.IgnoreCase)

            ' Arguments are boxed into an array in the order of the internal signature; Invoke
            ' wraps any exception raised inside in a TargetInvocationException.
            Return CInt(m.Invoke(o, New Object() {sourceFile, setfilenameField, setfilepathfield, setfileextfield}))
        End If
        Return CInt(GetInternalObject().importfromfile(sourceFile, setfilenameField, setfilepathfield, setfileextfield))
    End Function

    <DispId(7)>
    Public Function ExportToFile(ByVal targetFile As String) As Integer
        Return CInt(GetInternalObject().ExportToFile(targetFile))
    End Function

    <DispId(8)>
    Public Overloads Function ExportToTempFile() As String
        Return GetInternalObject().exporttotempfile()
    End Function

    <DispId(9)>
    Public Overloads Function ViewDocument(ByVal openreadonly As Boolean) As Integer
        Try
            Return GetInternalObject().viewdocument(openreadonly)
        Catch ex As Exception
            AppObject.GetLogger().WriteLine(ex.ToString(), LOG_SECTION)
            Throw
        End Try
    End Function

    <DispId(10)>
    Public Overloads Function GetDocumentBlob(ByRef blobData() As Byte) As Integer
        Return CInt(GetInternalObject().GetDocumentBlob(blobData))
    End Function

    <DispId(11)>
    Public Overloads Function SetDocumentBlob(ByRef blobData() As Byte) As Integer
        Return CInt(GetInternalObject().SetDocumentBlob(blobData))
    End Function

    ''' <summary>
    ''' Hidden from COM. Overloads hides the base Dispose by signature, and this version only defers
    ''' to it.
    ''' </summary>
    <ComVisible(False)>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

End Class

End Namespace
