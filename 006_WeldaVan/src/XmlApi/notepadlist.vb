' Builds a plain-text history of notes for an object, newest first, by reading the notepad table
' directly through the connection manager. GetFormattedNotepad picks one of three queries from the
' object type and caps the rows with a configurable count. It formats each row as a bracketed
' timestamp and user code, followed by the note text. The factory list object created by
' GetNewInternalObject is not touched by GetFormattedNotepad.
Imports System.Text
Imports WeldaVan.XmlApi.Internal

Namespace XmlApi

Public Class NotepadList
    Inherits ListObject

    Private Const LOG_SECTION As String = "xmlapi.notepadlist"

    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getnotepadlist()
    End Function

    Public Function GetFormattedNotepad(ByVal objecttype As String, ByVal objectid As String) As String

        ' Default of 200 rows, handed to UpdateValueFromOverride under this class's log section
        ' and the notepad_count key so an installation can change it; the number is concatenated
        ' into the SQL text.
        Dim noteCount As Integer = 200
        _AppObject.GetInstallation().UpdateValueFromOverride(LOG_SECTION, "notepad_count", noteCount)
        Dim s As StringBuilder = New StringBuilder()

        Dim uc As String, notetext As String, notedatetime As DateTime, sql As String
        Dim rho As IDataReader
        uc = ""
        notetext = ""
        AppObject.GetLogger().WriteLine("GetNotepad, ObjectType: " + objecttype, LOG_SECTION)
        AppObject.GetLogger().WriteLine("GetNotepad, ObjectId: " + objectid, LOG_SECTION)
        ' Matching is case-insensitive. Division and contact filter notepad by their own key
        ' column, and any other type joins notepad to what system_getchildobjects returns for that
        ' type and id.
        Select Case UCase(objecttype)
            Case "DIVISION"
                sql = "select top(" + noteCount.ToString() + ") notedatetime, usercode, notepad.notetext FROM dba.notepad where divno = ? order by notedatetime desc "
                AppObject.GetLogger().WriteLine("GetNotepad, SQL: " + sql, LOG_SECTION)
                rho = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(sql, objectid)
            Case "CONTACT"
                sql = "select top(" + noteCount.ToString() + ") notedatetime, usercode, notepad.notetext FROM dba.notepad where contno = ? order by notedatetime desc "
                AppObject.GetLogger().WriteLine("GetNotepad, SQL: " + sql, LOG_SECTION)
                rho = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(sql, objectid)
            Case Else
                ' Two parameters are bound here, type then id, matching the order of the
                ' placeholders.
                sql = "select top(" + noteCount.ToString() + ") notedatetime, usercode, notepad.notetext from dba.system_getchildobjects(?,?,0) co join dba.notepad on co.objecttype = notepad.objecttype and co.objectid = notepad.objectid order by notedatetime desc"
                AppObject.GetLogger().WriteLine("GetNotepad, SQL: " + sql, LOG_SECTION)
                rho = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(sql, objecttype, objectid)
        End Select
        AppObject.GetLogger().WriteLine("GetNotepad, Finished loading reader.", LOG_SECTION)
        ' Finally disposes the reader even when a read or a cast throws.
        Try
        While rho.Read()
            ' Rows without a timestamp are skipped entirely, so they never appear in the output.
            If rho.IsDBNull(0) Then
                Continue While
            End If
            notedatetime = CType(rho(0), DateTime)
            If rho.IsDBNull(1) Then
                uc = "UNKNOWN"
            Else
                uc = CType(rho(1), String)
            End If
            If rho.IsDBNull(2) Then
                notetext = ""
            Else
                notetext = CType(rho(2), String)
            End If
            ' The header holds day, abbreviated month, two-digit year and 24-hour time, then the
            ' user code, in brackets; month names follow the current culture. Each note then gets
            ' its text line and a blank line, and no rows give an empty string.
            s.Append("[" + notedatetime.ToString("dd MMM yy HH:mm") + " " + uc + "] ")
            s.AppendLine(notetext)
            s.AppendLine()
        End While
        Finally
            rho.Dispose()
        End Try
        AppObject.GetLogger().WriteLine("GetNotepad, Finished building string.", LOG_SECTION)
        GetFormattedNotepad = s.ToString()

    End Function
End Class

End Namespace
