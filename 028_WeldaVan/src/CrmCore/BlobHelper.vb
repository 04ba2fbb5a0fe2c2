' Reads and writes stored byte content for three kinds of record through COM: documents and mail
' merges keyed by an integer id, and document types keyed by a code. Each getter builds an XmlApi
' blob object, calls Load, and copies the bytes out through GetDocumentBlob. Each setter calls
' Load and then hands the bytes to SetDocumentBlob. Every exception is passed to
' ExceptionManager.HandleError. After an exception, getters return an empty array and setters
' return -1.
Imports WeldaVan.Core

Namespace CrmCore
<ComClass(BlobHelper.ClassId, BlobHelper.InterfaceId, BlobHelper.EventsId)> _
Public Class BlobHelper

    ''' <summary>
    ''' These three GUIDs are the COM class, interface and events identities used by the ComClass
    ''' attribute, so changing them breaks COM registrations that clients already depend on.
    ''' </summary>
    Public Const ClassId As String = "c34de94f-6212-4071-84dc-b06e586b14da"
    Public Const InterfaceId As String = "0f879936-bb7e-40f8-bfbb-d2b63e75475d"
    Public Const EventsId As String = "a777d98d-034c-43d4-bf53-b9ef93393524"

    ''' <summary>
    ''' COM clients can only create the class through a public parameterless constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Function GetDocumentBlob(ByVal documentId As Integer) As Byte()
        Try

            Dim documentBlob As XmlApi.DocumentBlob = New XmlApi.DocumentBlob(SharedInstance)
            Dim retval As Integer = documentBlob.Load(documentId)

            ' Any Load result other than 1 returns Nothing, not an empty array, so callers can
            ' tell a failed load apart from a record that has no content.
            If retval <> 1 Then
                Return Nothing
            End If

            Dim blob As Byte()

            documentBlob.GetDocumentBlob(blob)

            ' If GetDocumentBlob leaves the variable unset, the caller gets an empty array rather
            ' than Nothing, which keeps Nothing meaning only a failed load.
            If blob Is Nothing Then
                blob = New Byte() {}
            End If

            Return blob

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return New Byte() {}
        End Try
    End Function

    Public Function GetMailmergeBlob(ByVal mailMergeid As Integer) As Byte()
        Try

            ' Unlike DocumentBlob, this object is built without SharedInstance.
            Dim mailMergeBlob As XmlApi.MailMergeBlob = New XmlApi.MailMergeBlob()
            Dim retval As Integer = mailMergeBlob.Load(mailMergeid)

            If retval <> 1 Then
                Return Nothing
            End If

            Dim blob As Byte()

            mailMergeBlob.GetDocumentBlob(blob)

            If blob Is Nothing Then
                blob = New Byte() {}
            End If

            Return blob

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return New Byte() {}
        End Try
    End Function

    Public Function GetDocTypeBlob(ByVal docTypeCode As String) As Byte()
        Try

            Dim blob As XmlApi.DocTypeBlob = New XmlApi.DocTypeBlob()
            Dim retval As Integer = blob.Load(docTypeCode)

            If retval <> 1 Then
                Return Nothing
            End If

            Dim document As Byte()

            blob.GetDocumentBlob(document)

            If document Is Nothing Then
                document = New Byte() {}
            End If

            Return document

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return New Byte() {}
        End Try
    End Function

    Public Function SetDocumentBlob(ByVal documentId As Integer, ByVal document As Byte()) As Integer
        Try

            Dim blob As XmlApi.DocumentBlob = New XmlApi.DocumentBlob(SharedInstance)
            Dim retval As Integer = blob.Load(documentId)
            ' Passes on the status that SetDocumentBlob returns unchanged; -1 here comes from the
            ' Catch below.
            Return blob.SetDocumentBlob(document)

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return -1
        End Try
    End Function

    Public Function SetMailmergeBlob(ByVal mailMergeid As Integer, ByVal document As Byte()) As Integer
        Try

            Dim blob As XmlApi.MailMergeBlob = New XmlApi.MailMergeBlob()
            Dim retval As Integer = blob.Load(mailMergeid)
            Return blob.SetDocumentBlob(document)

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Works like SetDocumentBlob but looks the record up by document type code instead of an
    ''' integer id.
    ''' </summary>
    Public Function SetDocTypeBlob(ByVal docTypeCode As String, ByVal document As Byte()) As Integer
        Try

            Dim blob As XmlApi.DocTypeBlob = New XmlApi.DocTypeBlob()
            Dim retval As Integer = blob.Load(docTypeCode)
            Return blob.SetDocumentBlob(document)

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return -1
        End Try
    End Function
End Class
End Namespace
