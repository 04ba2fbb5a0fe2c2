Imports System.Runtime.InteropServices
Imports Sybase.DataWindow

''' <summary>
''' abstract class representing a DataWindow Data Object
''' </summary>
<ComVisible(False)>
Public MustInherit Class DataObject
    Inherits BaseObject
    Implements DataWindow.IDataWindow

    Private _controls As String()
    Private _controlObjects As New Dictionary(Of String, Object)

    Friend Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub

    Public Sub New(ByVal appObject As WeldaVan.App, ByVal loadInternal As Boolean)
        MyBase.New(appObject, loadInternal)
    End Sub

#Region " Properties "

    Private _table As DataWindow.Table

    ''' <summary>
    ''' Created on first access and then reused, so every caller shares one Table for this object.
    ''' </summary>
    Public ReadOnly Property Table() As DataWindow.Table Implements DataWindow.IDataWindow.Table
        Get
            If _table Is Nothing Then
                _table = New DataWindow.Table(Me)
            End If
            Return _table
        End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Clear all data from this DataWindow
    ''' </summary>
    ''' <returns>1 if successful or -1 if the function failed</returns>
    Public Overridable Function ClearData() As Integer
        Return GetInternalObject().cleardata()
    End Function

    ''' <summary>
    ''' Returns the value of a column in a specific row in the DataWindow
    ''' </summary>
    ''' <param name="row">row number in the DataWindow</param>
    ''' <param name="column">name of the column who's value to return</param>
    ''' <returns>Value of column in DataWindow</returns>
    Public Overridable Function GetItem(ByVal row As Integer, ByVal column As String) As String Implements DataWindow.IDataWindow.GetItem
        ' Row numbers are 1-based, as for the other GetItem methods.
        Return GetInternalObject().getitem(row, column)
    End Function

    ''' <summary>
    ''' Returns the Date or DateTime value of a column in a specific row in the DataWindow
    ''' </summary>
    ''' <param name="row">row number in the DataWindow. Valid values for row are 1 to N, where N is the number of rows in the DataWindow.</param>
    ''' <param name="column">name of the column who's value to return</param>
    ''' <returns>DateTime if the column contains a date-time value or a Date if the column contains a date-only value.</returns>
    Public Overridable Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As DateTime
        Return GetInternalObject().getitemdatetime(row, column)
    End Function

    ''' <summary>
    ''' Returns the value of a column in the DataWindow, formatted according to the edit style of the column
    ''' </summary>
    ''' <param name="row">row number in the DataWindow</param>
    ''' <param name="column">name of the column who's value to return</param>
    ''' <returns>Formatted value of column in the DataWindow</returns>
    Public Overridable Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return GetInternalObject().getitemformatted(row, column)
    End Function

    ''' <summary>
    ''' Returns the numeric value of a column in the DataWindow
    ''' </summary>
    ''' <param name="row">row number in the DataWindow</param>
    ''' <param name="column">name of the column who's value to return</param>
    ''' <returns>Numeric value of column in the DataWindow</returns>
    Public Overridable Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return GetInternalObject().getitemnumber(row, column)
    End Function

    ''' <summary>
    ''' Gets the string value of the item at the specified row and column in the DataWindow.
    ''' Any characters invalid for a URL are encoded as %xx hexadecimal strings suitable to appear in a URL.
    ''' </summary>
    ''' <param name="row">row number in the DataWindow</param>
    ''' <param name="column">name of the column who's value to return</param>
    ''' <returns>String value of the item in the row in the DataWindow in URL encoded format</returns>
    Public Overridable Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
        Return GetInternalObject().getitemurlenc(row, column)
    End Function

    ''' <summary>
    ''' Returns whether a specified column in a row is set to its database null value
    ''' </summary>
    ''' <param name="row">row number in the DataWindow</param>
    ''' <param name="column">name of the column to check</param>
    ''' <returns>If a specified column in a row has a null value (True) or not (False)</returns>
    Public Overridable Function IsItemNull(ByVal row As Integer, ByVal column As String) As Boolean
        Return GetInternalObject().isitemnull(row, column)
    End Function

    ''' <summary>
    ''' Gets the DataWindow in xml format
    ''' </summary>
    ''' <returns>DataWindow in xml format</returns>
    Public Overridable Function GetXml() As String
        Return GetInternalObject().getxml()
    End Function

    ''' <summary>
    ''' Gets the DataWindow xml in xml document type definition format
    ''' </summary>
    ''' <returns>DataWindow xml in xml document type definition format</returns>
    Public Overridable Function GetXmlDtd() As String
        Return GetInternalObject().getxmldtd()
    End Function

    ''' <summary>
    ''' Gets the number of rows in the internal DataWindow
    ''' </summary>
    ''' <returns>The number of rows</returns>
    Public Overridable Function RowCount() As Integer
        ' This gives the upper bound for the 1-based row arguments of the GetItem methods.
        Return GetInternalObject().rowcount()
    End Function

    ''' <summary>
    ''' Sets the value of the source of the DataWindow
    ''' </summary>
    ''' <param name="xml">The source of the DataWindow in XML format. It must have a root element for a DataWindow object</param>
    ''' <returns>1 if successful or -1 an error occurred</returns>
    Public Overridable Function SetSourceXml(ByVal xml As String) As Integer
        Return GetInternalObject().setsourcexml(xml)
    End Function

    ''' <summary>
    ''' savetype is passed straight through to the internal object without any check.
    ''' </summary>
    Public Overridable Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return GetInternalObject().saveas(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Returns descriptive information about a DataWindow object
    ''' </summary>
    ''' <param name="syntax">A string containing a syntax expression</param>
    ''' <returns>A string containing the information</returns>
    Overridable Function Describe(ByVal syntax As String) As String Implements DataWindow.IDataWindow.Describe
        Return GetInternalObject().DescribeDw(syntax)
    End Function

    ''' <summary>
    ''' Returns the name of the data object dataobject is based on
    ''' </summary>
    ''' <returns>A String containing the name of the data object</returns>
    Overridable Function GetDataWindowObjectName() As String
        Return GetInternalObject().getdatawindowobjectname()
    End Function

    ''' <summary>
    ''' Gets the state of the DataWindow
    ''' </summary>
    ''' <returns>The state of the DataWindow as a Sybase.DataWindow.DataWindowFullState object</returns>
    Overridable Function GetFullState() As DataWindowFullState
        ' The raw state bytes are wrapped in a DataWindowFullState. SetFullState takes the raw
        ' byte array instead.
        Dim data As Byte() = GetInternalObject().getfullstate()
        Return DataWindowFullState.FromByteArray(data)
    End Function

    ''' <summary>
    ''' Reapply the state of a DataWindow object
    ''' </summary>
    ''' <param name="data">The DataWindow state as byte array</param>
    Overridable Function SetFullState(ByVal data As Byte()) As Object
        Return GetInternalObject().SetFullState(data)
    End Function

    ''' <summary>
    ''' Throws only when the returned error text holds something other than blanks, so a
    ''' whitespace-only reply counts as success.
    ''' </summary>
    Sub Modify(ByVal syntax As String) Implements DataWindow.IDataWindow.Modify
        Dim errortext As String
        errortext = GetInternalObject().ModifyDw(syntax)
        If (Trim(errortext) <> "") Then
            Throw New System.InvalidOperationException("An error was thrown performing a modify:" & vbCrLf & errortext)
        End If
    End Sub

#End Region

#Region "Implementation of IDataWindow"

    ''' <summary>
    ''' The controls are loaded only while the cache is empty, so a layout with no controls is
    ''' described again on every call. A name that is not in the cache throws KeyNotFoundException.
    ''' </summary>
    Public Function GetControlObject(Of T)(objectName As String) As T Implements DataWindow.IDataWindow.GetControlObject
        If _controlObjects Is Nothing OrElse _controlObjects.Count = 0 Then
            LoadControls()
        End If

        Return _controlObjects(objectName)
    End Function

    Public Function GetChildControls() As Dictionary(Of String, Object) Implements DataWindow.IDataWindow.GetChildControls
        If _controlObjects Is Nothing OrElse _controlObjects.Count = 0 Then
            LoadControls()
        End If

        Return _controlObjects
    End Function

    ''' <summary>
    ''' Returns a new dictionary on each call, so callers may change it without touching the cache.
    ''' </summary>
    Public Function GetControlObjects([flag] As WeldaVan.DataWindow.ControlType) As Dictionary(Of String, DataWindow.BaseDataWindowChild) Implements DataWindow.IDataWindow.GetControlObjects
        Dim controlObjects As New Dictionary(Of String, DataWindow.BaseDataWindowChild)

        If _controlObjects Is Nothing OrElse _controlObjects.Count = 0 Then
            LoadControls()
        End If

        ' Loops over a ToList() snapshot of the cache. The cast cannot fail, because LoadControls
        ' only stores BaseDataWindowChild values.
        For Each kvp As KeyValuePair(Of String, Object) In _controlObjects.ToList()
            Dim ctrl As DataWindow.BaseDataWindowChild = CType(kvp.Value, DataWindow.BaseDataWindowChild)
            ' Each Case masks flag down to one control type and compares the result with this
            ' control's type. Combining several types in flag therefore selects every one of them.
            ' The Case Else branch drops a control whose type is not selected.
            Select Case (ctrl.GetControlType())
                Case flag And DataWindow.ControlType.Bitmap
                    controlObjects.Add(kvp.Key, CType(kvp.Value, DataWindow.BaseDataWindowChild))
                Case flag And DataWindow.ControlType.Button
                    controlObjects.Add(kvp.Key, CType(kvp.Value, DataWindow.BaseDataWindowChild))
                Case flag And DataWindow.ControlType.Column
                    controlObjects.Add(kvp.Key, CType(kvp.Value, DataWindow.BaseDataWindowChild))
                Case flag And DataWindow.ControlType.Compute
                    controlObjects.Add(kvp.Key, CType(kvp.Value, DataWindow.BaseDataWindowChild))
                Case flag And DataWindow.ControlType.Datawindow
                    controlObjects.Add(kvp.Key, CType(kvp.Value, DataWindow.BaseDataWindowChild))
                Case flag And DataWindow.ControlType.Ellipse
                    controlObjects.Add(kvp.Key, CType(kvp.Value, DataWindow.BaseDataWindowChild))
                Case flag And DataWindow.ControlType.Graph
                    controlObjects.Add(kvp.Key, CType(kvp.Value, DataWindow.BaseDataWindowChild))
                Case flag And DataWindow.ControlType.Groupbox
                    controlObjects.Add(kvp.Key, CType(kvp.Value, DataWindow.BaseDataWindowChild))
                Case flag And DataWindow.ControlType.Line
                    controlObjects.Add(kvp.Key, CType(kvp.Value, DataWindow.BaseDataWindowChild))
                Case flag And DataWindow.ControlType.Rectangle
                    controlObjects.Add(kvp.Key, CType(kvp.Value, DataWindow.BaseDataWindowChild))
                Case flag And DataWindow.ControlType.Report
                    controlObjects.Add(kvp.Key, CType(kvp.Value, DataWindow.BaseDataWindowChild))
                Case flag And DataWindow.ControlType.RoundRectangle
                    controlObjects.Add(kvp.Key, CType(kvp.Value, DataWindow.BaseDataWindowChild))
                Case flag And DataWindow.ControlType.TableBlob
                    controlObjects.Add(kvp.Key, CType(kvp.Value, DataWindow.BaseDataWindowChild))
                Case flag And DataWindow.ControlType.Text
                    controlObjects.Add(kvp.Key, CType(kvp.Value, DataWindow.BaseDataWindowChild))
                Case Else
            End Select
        Next

        Return controlObjects
    End Function

    ''' <summary>
    ''' Rebuilds the cache from GetControls. Entries the factory returns as Nothing are skipped.
    ''' When two entries share a name, the first one is kept.
    ''' </summary>
    Private Sub LoadControls()
        _controlObjects.Clear()

        _controls = GetControls()
        ' The loop runs from 1 to Length and reads index i - 1, so it covers the whole zero-based
        ' array.
        For i As Integer = 1 To _controls.Length
            Dim ctrl As DataWindow.BaseDataWindowChild = DataWindow.DWControlFactory.InitialiseControl(Me, _controls(i - 1))
            If (ctrl IsNot Nothing AndAlso (Not _controlObjects.ContainsKey(ctrl.Name))) Then
                _controlObjects.Add(ctrl.Name, ctrl)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The list is cached. Describe runs again only when nothing is cached or the cache holds a
    ''' single empty entry, which is what Split returns for an empty result. For example, "a" &amp;
    ''' vbTab &amp; "b" becomes {"a", "b"}.
    ''' </summary>
    Public Function GetControls() As String() Implements DataWindow.IDataWindow.GetControls
        If (_controls Is Nothing OrElse (_controls.Length = 1 AndAlso _controls(0) = "")) Then
            _controls = Split(Describe("DataWindow.Objects"), vbTab)
        End If
        Return _controls
    End Function

    ''' <summary>
    ''' Data objects always reject sorting through this interface member.
    ''' </summary>
    Public Sub SetSortString(sortString As String) Implements DataWindow.IDataWindow.SetSortString
        Throw New NotImplementedException("This feature is not currently available on Data Objects")
    End Sub

    ''' <summary>
    ''' This replaces the name list but leaves already-loaded control objects in place. It affects
    ''' lookups only if it is called before the first load.
    ''' </summary>
    Public Sub SetControls(controls() As String) Implements DataWindow.IDataWindow.SetControls
        _controls = controls
    End Sub

    ''' <summary>
    ''' The Describe result is lowercased before matching, so the case of the type name does not
    ''' matter. Any string not listed here, including an error reply, maps to Unknown.
    ''' </summary>
    Public Function GetControlType(columnName As String) As DataWindow.ControlType Implements DataWindow.IDataWindow.GetControlType
        Dim ctrlType As String = LCase(Describe(columnName & ".Type"))
        Select Case ctrlType
            Case "datawindow"
                Return WeldaVan.DataWindow.ControlType.Datawindow
            Case "bitmap"
                Return WeldaVan.DataWindow.ControlType.Bitmap
            Case "button"
                Return WeldaVan.DataWindow.ControlType.Button
            Case "column"
                Return WeldaVan.DataWindow.ControlType.Column
            Case "compute"
                Return WeldaVan.DataWindow.ControlType.Compute
            Case "graph"
                Return WeldaVan.DataWindow.ControlType.Graph
            Case "groupbox"
                Return WeldaVan.DataWindow.ControlType.Groupbox
            Case "line"
                Return WeldaVan.DataWindow.ControlType.Line
            Case "ellipse"
                Return WeldaVan.DataWindow.ControlType.Ellipse
            Case "rectangle"
                Return WeldaVan.DataWindow.ControlType.Rectangle
            Case "report"
                Return WeldaVan.DataWindow.ControlType.Report
            Case "roundrectangle"
                Return WeldaVan.DataWindow.ControlType.RoundRectangle
            Case "tableblob"
                Return WeldaVan.DataWindow.ControlType.TableBlob
            Case "text"
                Return WeldaVan.DataWindow.ControlType.Text
            Case Else
                Return WeldaVan.DataWindow.ControlType.Unknown
        End Select
    End Function

#End Region

End Class
