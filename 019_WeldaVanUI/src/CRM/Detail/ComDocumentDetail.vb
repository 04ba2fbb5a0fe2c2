' Lets a COM caller save an existing document as a new version with new file content.
' SaveAsNewVersion rebuilds a datastore from a serialized full state and re-inserts its first row
' under a freshly drawn document number. It then writes the supplied bytes to a file under the
' temp folder, loads the new document record and imports that file into it. Any failure inside the
' method is raised as an exception and passed to the shared error handler. The caller gets -1 on
' any failure and 1 on success.
Imports System.IO

Namespace CRM.Detail
''' <summary>
''' The three constants below are used as the COM class, interface and events identifiers, so
''' changing any of them changes the identity that COM clients bind to.
''' </summary>
<Microsoft.VisualBasic.ComClass(ComDocumentDetail.ClassId, ComDocumentDetail.InterfaceId, ComDocumentDetail.EventsId)> _
Public Class ComDocumentDetail
    Inherits BaseObject
    Public Const ClassId As String = "e8dfc732-c202-49e9-b94c-1ba49352dc1a"
    Public Const InterfaceId As String = "36f06e18-5a44-4941-8f05-a50f84ee1c55"
    Public Const EventsId As String = "e1cdb744-0a64-4891-8927-7c614818a463"

    Private _detail As BaseDetail

    ''' <summary>
    ''' The constructor takes no arguments and binds to App.SharedInstance, which lets COM create
    ''' the object directly.
    ''' </summary>
    Sub New()
        MyBase.New(App.SharedInstance)
    End Sub

    Public Sub SetInternalDetail(ByVal detail As BaseDetail)
        _detail = detail
    End Sub

    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function SaveAsNewVersion(ByVal detail() As Byte, ByVal blob() As Byte) As Integer
        Try
            Using dwds As New WeldaVan.DataWindow.DataStore(AppObject)
                ' The detail bytes must be a DataWindow full state, meaning definition plus data,
                ' because the row to copy is restored from it.
                dwds.SetFullState(Sybase.DataWindow.DataWindowFullState.FromByteArray(detail))
                ' Only row 1 is read and saved below, so a state with no rows is rejected before
                ' any key is drawn.
                If dwds.RowCount < 1 Then
                    Throw New ArgumentException("The detail datastore passed it has not been loaded.", "detail")
                End If

                Dim originalDocument As String = dwds.GetItem(1, "document_originaldoc")
                If Not IsNumeric(originalDocument) Then
                    Throw New InvalidOperationException("The original document has not been set.")
                End If

                Dim newDocNo As String = AppObject.GetPsSystem.GetNextPrimary("document")
                If Not IsNumeric(newDocNo) Then
                    Throw New InvalidOperationException("Failed to get a new primary key for the document table.")
                End If

                ' Marking row 1 as NewModified makes Save issue an insert instead of an update, so
                ' the original record is left as it was and the copy is stored under newDocNo.
                dwds.SetRowStatus(1, Sybase.DataWindow.DataBuffer.Primary, Sybase.DataWindow.RowStatus.NewModified)
                dwds.SetItem(1, "document_documentno", newDocNo)
                Dim returnVal As Integer = dwds.Save(True)
                If returnVal < 1 Then
                    Throw New InvalidOperationException("Failed to save the new version of document " & originalDocument)
                End If

                Dim filename As String = dwds.GetItem(1, "filename")

                ' A blank or whitespace-only file name falls back to "document " plus the new
                ' number, for example "document 1234".
                If Trim(filename) = "" Then
                    filename = "document " & newDocNo
                End If

                Dim tempFolder As String = Path.GetFullPath(Environment.ExpandEnvironmentVariables("%TEMP%"))
                ' The root gets exactly one trailing separator, so a sibling folder whose name
                ' merely begins with the temp folder's name does not pass the prefix test.
                Dim tempRoot As String = tempFolder.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
                ' GetFullPath collapses any ".." segments, and a rooted file name replaces
                ' tempFolder in Combine, so a name such as "..\x.doc" resolves outside the temp
                ' folder and fails the check below.
                Dim tmpFile As String = Path.GetFullPath(Path.Combine(tempFolder, filename))
                If Not tmpFile.StartsWith(tempRoot, StringComparison.OrdinalIgnoreCase) Then
                    Throw New ArgumentException("The file name of the document is not valid: " & filename, "detail")
                End If
                ' WriteAllBytes replaces any existing file of the same name in the temp folder.
                File.WriteAllBytes(tmpFile, blob)

                Using documentBlob As New XmlApi.DocumentBlob(AppObject)
                    returnVal = documentBlob.Load(newDocNo)
                    If returnVal < 1 Then
                        Throw New InvalidOperationException("Failed to load the new document with a reference of " & newDocNo)
                    End If

                    returnVal = documentBlob.ImportFromFile(tmpFile, True, True, True)
                    If returnVal < 1 Then
                        Throw New InvalidOperationException("Failed to import from file for document " & newDocNo & ". " & _
                                                            "Please check the file exists here: " & vbCrLf & tmpFile)
                    End If

                    ' Returning from inside both Using blocks still disposes the DocumentBlob and
                    ' the datastore first.
                    Return 1
                End Using
            End Using
        Catch ex As Exception
            ' Every exception, including the ones thrown above, ends here and falls through to the
            ' -1 return.
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

        Return -1
    End Function

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function
End Class
End Namespace
