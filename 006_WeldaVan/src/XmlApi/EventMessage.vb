' Wraps a COM-visible event message that plugin code uses to read and write one event's id and its
' list of name/value data items. All state is held in Shared fields, so every EventMessage
' instance reads and changes the same event id and data list. Names are lowercased on both write
' and lookup, so "Contact" and "contact" address one item. Items keep insertion order and are
' numbered from 1 for callers, while lookups by name scan the list in order. Each lookup by name
' also writes a line to the app's file logger.
Imports System.Runtime.InteropServices

Namespace XmlApi
''' <summary>
''' The three constants supply the class, interface and events GUIDs that ComClass uses to register
''' the COM identity.
''' </summary>
<Microsoft.VisualBasic.ComClass(EventMessage.ClassId, EventMessage.InterfaceId, EventMessage.EventsId)> _
Public Class EventMessage
    Const LOG_SECTION As String = "weldavan.xmlapi.eventmessage"
    Public Const ClassId As String = "ded8f043-3be0-4c4e-9176-d471069e16b2"
    Public Const InterfaceId As String = "a125843f-7774-4a8e-9409-330edbe987d1"
    Public Const EventsId As String = "8fc64048-08b7-4ee9-9970-a0a6a6e20f02"

    'deliberately overlook standard vb6 naming conventions to maintain compatibility with existing plugin code

    Private Shared is_eventid As String
    Private Shared ib_cancelevent As Boolean
    Private Shared ib_refreshdisplay As Boolean
    ''' <summary>
    ''' Read once, when the type is first initialised, so every instance logs through that single
    ''' App.
    ''' </summary>
    Private Shared _appObject As Object = App.SharedInstance
    Private Shared in_eventdata As New List(Of KeyValuePair(Of String, String))

#Region "Public functions - exposed to COM for backwards compatibility"
    ''' <summary>
    ''' Empties the shared list, so every other instance sees no data afterwards; it always returns
    ''' 1.
    ''' </summary>
    <DispId(6)> Public Function ClearData() As Integer
        in_eventdata.Clear()

        Return 1
    End Function

    <DispId(2)> Public Function GetDataCount() As Integer
        Return in_eventdata.Count
    End Function

    ''' <summary>
    ''' The index is 1-based: dataitemid 1 reads in_eventdata(0), and a value outside
    ''' 1..GetDataCount() throws ArgumentOutOfRangeException.
    ''' </summary>
    <DispId(3)> Public Function GetDataName(ByVal dataitemid As Integer) As String
        Return in_eventdata(dataitemid - 1).Key
    End Function

    <DispId(4)> Public Function GetDataValueString(ByVal name As String) As String
        Dim ls_value As String

        ' A missing name yields a default KeyValuePair whose Value is Nothing, which the next line
        ' turns into "".
        ls_value = GetItemByName(LCase(name)).Value
        If ls_value Is Nothing Then Return ""

        Return ls_value
    End Function

    <DispId(7)> Public Function GetEventID() As String
        Return is_eventid
    End Function

    <DispId(5)> Public Function SetDataString(ByVal name As String, ByVal value As String) As Integer
        Dim ls_name As String

        ls_name = LCase(name)

        ' An existing name is replaced in place, so it keeps its position; a new name is appended
        ' at the end.
        If Contains(ls_name) Then
            in_eventdata(GetItemIndexByName(ls_name)) = New KeyValuePair(Of String, String)(ls_name, value)
        Else
            in_eventdata.Add(New KeyValuePair(Of String, String)(ls_name, value))
        End If

        Return 1
    End Function

    <DispId(1)> Public Sub SetEventID(ByVal eventid As String)
        is_eventid = eventid
    End Sub
#End Region

    ''' <summary>
    ''' Returns the first match; Nothing here becomes a default pair with Key and Value both
    ''' Nothing.
    ''' </summary>
    Private Function GetItemByName(ByVal name As String) As KeyValuePair(Of String, String)
        Dim ls_name As String = LCase(name)

        For Each item As KeyValuePair(Of String, String) In in_eventdata
            If item.Key = ls_name Then
                AppObject.GetLogger.WriteLine("GetDataValueString: " & ls_name & ", value=" & item.Value, LOG_SECTION)
                Return item
            End If
        Next

        AppObject.GetLogger.WriteLine("GetDataValueString: " & ls_name & ", not found", LOG_SECTION)
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a 0-based list index, or -1 when no key matches.
    ''' </summary>
    Private Function GetItemIndexByName(ByVal name As String) As Integer
        Dim ls_name As String = LCase(name)

        For ind As Integer = 0 To in_eventdata.Count - 1
            If in_eventdata(ind).Key = ls_name Then
                Return ind
            End If
        Next

        Return -1
    End Function

    Private Function Contains(ByVal name As String) As Boolean
        Dim ls_name As String
        ls_name = LCase(name)

        For Each item As KeyValuePair(Of String, String) In in_eventdata
            If item.Key = ls_name Then
                Return True
            End If
        Next

        Return False
    End Function

    Protected ReadOnly Property AppObject As App
        Get
            Return CType(_appObject, App)
        End Get
    End Property
End Class
End Namespace
