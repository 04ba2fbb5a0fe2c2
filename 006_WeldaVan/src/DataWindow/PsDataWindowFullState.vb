' Copies a DataWindow's update characteristics, full-state bytes, increment and auto-populate
' field pairs, sort settings and original syntax into plain properties. It saves them to a .psdwfs
' file with BinaryFormatter and loads them back. SetDw must be called first, because it fills
' every property from the supplied source.
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports Sybase.DataWindow

Namespace DataWindow
<Serializable()> _
Public Class PsDataWindowFullState

    ''' <summary>
    ''' Left out of serialisation, so a saved file holds only the copied values and a loaded
    ''' instance has no source attached.
    ''' </summary>
    <NonSerialized>
    Private _dw As IPsDataWindowFullStateable
    Friend Sub SetDw(ByVal dw As IPsDataWindowFullStateable)
        _dw = dw
        InitialiseFullState()
    End Sub

    Private Sub InitialiseFullState()
        Me.UpdateCharacteristics = _dw.GetUpdateCharacteristics
        Me.SybaseFullState = _dw.GetFullState.ToByteArray
        Me.IncrementFields = _dw.GetIncrementFields
        Me.AutoPopulateFields = _dw.GetAutoPopulateFields
        Me.Sort = _dw.GetSort
        Me.OriginalSortString = _dw.GetOriginalSortString
        Me.OriginalSyntax = _dw.GetSyntax(True)
    End Sub

    Public Sub SaveToDisk(ByVal fileName As String)
        ' The check trims and lowercases the name, so "State.PSDWFS" is accepted. Any other
        ' extension is rejected before a stream is opened.
        If Not Trim(LCase(fileName)).EndsWith(".psdwfs") Then
            Throw New ArgumentException("The filename must be in the format *.psdwfs")
        End If
        Using fs As New FileStream(fileName, FileMode.OpenOrCreate)
            Dim serialiser As New BinaryFormatter
            serialiser.Serialize(fs, Me)
            fs.Close()
        End Using
    End Sub

    Public Shared Function LoadFromDisk(ByVal fileName As String) As PsDataWindowFullState
        If Not Trim(LCase(fileName)).EndsWith(".psdwfs") Then
            Throw New ArgumentException("The filename must be in the format *.psdwfs")
        End If
        Using fs = New FileStream(fileName, FileMode.Open)
            Dim serialiser As New BinaryFormatter
            ' Deserialize returns Object. The assignment converts it, so a file holding a
            ' different root type throws an InvalidCastException.
            Dim state As PsDataWindowFullState = serialiser.Deserialize(fs)
            fs.Close()
            Return state
        End Using

    End Function

    Public Property UpdateCharacteristics As List(Of UpdateCharacteristics)

    Public Property SybaseFullState As Byte()

    Public Property IncrementFields As List(Of KeyValuePair(Of String, String))

    Public Property AutoPopulateFields As List(Of KeyValuePair(Of String, String))

    Public Property Sort As List(Of DWSort)
    Public Property OriginalSortString As String
    Public Property OriginalSyntax As String

End Class
End Namespace
