#Region "Imports"

Imports System.Collections.Generic
Imports System.Net
Imports WeldaVan.Database
Imports WeldaVan.DataWindow

#End Region

Namespace XmlApi
''' <summary>
''' Datawindow Proxy Object For CAB Services
''' </summary>
<Microsoft.VisualBasic.ComClass("58206001-f414-4775-9b11-f43b86d80352", "099a1fb8-a8d6-476d-b971-69d8427d9648", "7fd74cb7-054d-462b-bc97-8442e7798f1e")> _
Public Class Report
    Inherits UpdatableListObject

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "58206001-f414-4775-9b11-f43b86d80352"
    Public Const InterfaceId As String = "099a1fb8-a8d6-476d-b971-69d8427d9648"
    Public Const EventsId As String = "7fd74cb7-054d-462b-bc97-8442e7798f1e"
#End Region


    ' A creatable COM class must have a 
    ' Public Sub New() with no parameters, 
    ' otherwise, the class will not be 
    ' registered in the COM registry and 
    ' cannot be created via the CreateObject 
    ' function.
    '''  <summary>
    ''' PowerBuilder Unmanaged Object Constructor
    ''' </summary>
    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Every internal object this class creates is a DataStore. DirectCast throws
    ''' InvalidCastException for anything else.
    ''' </summary>
    Private Function GetInternalObject() As DataStore
        Return DirectCast(MyBase.GetInternalObject(), DataStore)
    End Function

    ''' <summary>
    ''' Get new internal object...    
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        ' The default DataStore starts without a report definition. SetReportSyntax builds a
        ' definition into whichever DataStore is current, while SetReport swaps in a new
        ' DataStore.
        Return New DataStore(AppObject)
    End Function

#Region "Compatibility Interface"

    ''' <summary>
    ''' Describe Method
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function Describe(ByVal syntax As String) As String
        Try
            Return Me.GetInternalObject().Describe(syntax)
        Catch ex As Exception
            ' Any exception is turned into "!", so COM callers get a string back instead of an
            ' error.
            Return "!"
        End Try
    End Function


    ''' <summary>
    ''' Used to set the report name, as a way of initializing the object
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(6)> _
    Public Function SetReport(ByVal report As String, ByVal reportLibrary As String) As Integer
        ' Loading from the report library is tried first. Only DataWindowLoadFailedException
        ' triggers the fallback below; any other error reaches the caller.
        Try
            'create a new datawindow
            Me.SetInternalObject(New DataStore(report, reportLibrary, AppObject))
        Catch ex As Sybase.DataWindow.DataWindowLoadFailedException
            Using factory As New DataStoreFactory(AppObject)
                ' Fallback: the report syntax is read from the database by report name, and a
                ' fresh DataStore is created from it. The factory is disposed when the Using block
                ' ends, after the new DataStore has been handed over. A failure here is thrown,
                ' not returned as a code.
                Dim createClause As String = factory.GetReportSyntaxFromDb(report)
                Dim dw As DataStore = New DataStore(AppObject)
                dw.Create(createClause)

                'set the internal object
                Me.SetInternalObject(dw)

                Return 1
            End Using
        End Try

        ' Both paths return 1, so a failure only shows up as an exception.
        Return 1
    End Function

    ''' <summary>
    ''' Creates a datawindow based on the syntax passed in.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(7)> _
    Public Function SetReportSyntax(ByVal reportSyntax As String) As Integer
        ' Unlike SetReport, this redefines the current DataStore rather than replacing it.
        GetInternalObject().Create(reportSyntax)
        Return 1
    End Function


    ''' <summary>
    ''' Sets retrieval criteria
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Function SetRetrievalCriteria(ByVal ParamArray criteriaList() As String) As Integer
        GetInternalObject().SetRetrievalArgs(criteriaList)
        ' Returns the number of arguments set, not a status code: two arguments return 2, and none
        ' return 0.
        Return criteriaList.Length
    End Function

    ''' <summary>
    ''' Set retrieval criteria
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(8)> _
    Public Function SetRetrievalCriteria(ByVal criteriaList As Object) As Integer
        Dim args() As String
        ' A Nothing argument fails here, because GetType cannot be called on Nothing.
        Dim criteriaType As Type = criteriaList.[GetType]()

        If criteriaType.IsArray Then
            ' Arrays of any other element type are converted element by element with CStr, so {5,
            ' "A"} becomes {"5", "A"}.
            If criteriaType.GetElementType() IsNot GetType(String) Then
                Dim objects As Array = CType(criteriaList, Array)

                ' ReDim takes the upper bound, so Length - 1 gives Length slots. An empty array
                ' gives ReDim args(-1), which is a zero-length array.
                ReDim args(objects.Length - 1)

                For i As Integer = 0 To objects.Length - 1
                    args(i) = CStr(objects.GetValue(i))
                Next i
            Else
                args = CType(criteriaList, String())
            End If
        Else
            ' A single value that is not an array becomes a one-element argument list.
            args = New String() {CStr(criteriaList)}
        End If

        ' args is a String(), so overload resolution picks the ParamArray String() version rather
        ' than calling this Object version again.
        Return SetRetrievalCriteria(args)
    End Function

#End Region

#Region "DataWindow Methods"

    ''' <summary>
    ''' Clear internal data buffers
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(22)> _
    Public Overrides Function ClearData() As Integer
        ' DispIds in this class follow their own numbering, separate from QuoteXtra and
        ' Relationship. Late-bound clients depend on each value staying where it is.
        Me.GetInternalObject().Reset()
        Return 1
    End Function

    ''' <summary>
    ''' Get data based on row and column
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(20)> _
    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return Me.GetInternalObject().GetItem(row, column)
    End Function

    ''' <summary>
    ''' Get item as a datetime
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(24)> _
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
        Return Me.GetInternalObject().GetItemDateTime(row, column)
    End Function

    ''' <summary>
    ''' Get item as formatted text
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(25)> _
    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return Me.GetInternalObject().GetItemFormatted(row, column)
    End Function

    ''' <summary>
    ''' Get item as a number
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(23)> _
    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        ' Numbers are read and written as Double through GetItemDouble and SetItemDouble.
        Return Me.GetInternalObject().GetItemDouble(row, column)
    End Function

    ''' <summary>
    ''' Gets item as a url encoded string
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(27)> _
    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
        ' The raw value is encoded, not the formatted one. WebUtility.UrlEncode turns "a b&c" into
        ' "a+b%26c".
        Return WebUtility.UrlEncode(Me.GetInternalObject().GetItem(row, column))
    End Function

    ''' <summary>
    ''' Get XML from the datawindow
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(17)> _
    Public Overrides Function GetXml() As String
        Return Me.GetInternalObject().XML
    End Function

    ''' <summary>
    ''' Get XML DTD from the data window
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(18)> _
    Public Overrides Function GetXmlDtd() As String
        Return Me.GetInternalObject().XMLDefinition
    End Function

    ''' <summary>
    ''' Get the row count of the datawindow buffer
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(19)> _
    Public Overrides Function RowCount() As Integer
        Return Me.GetInternalObject().RowCount
    End Function

    ''' <summary>
    ''' Import XML
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(21)> _
    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        ' Reset the DW buffers (data only).
        Me.GetInternalObject().Reset()

        ' Put the data into the datawindow
        Me.GetInternalObject().ImportString(xml, Sybase.DataWindow.FileSaveAsType.XMLWithSchema)

        ' The import's own result is not passed on, so callers always get 1.
        Return 1
    End Function

#End Region

#Region "Query Mode Methods"

    ''' <summary>
    ''' Adds a select criteria to the list
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(10)> _
    Public Overrides Function AddSelectCriteria(ByVal field As String, ByVal value As String, ByVal matchtype As Integer) As Integer
        ' The integer is cast to CriteriaMatchType without a range check, so any number passes
        ' through unchanged.
        Return Me.GetInternalObject().AddSelectCriteria(field, value, CType(matchtype, CriteriaMatchType))
    End Function

    ''' <summary>
    ''' Adds a select criteria to the list from SQL
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(11)> _
    Public Overrides Function AddSelectCriteriaSql(ByVal sql As String) As Integer
        Return Me.GetInternalObject().AddSelectCriteria(sql)
    End Function

    ''' <summary>
    ''' Clears the criteria for the object
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(12)> _
    Public Overrides Function ClearSelectCriteria() As Integer
        Return Me.GetInternalObject().ResetOriginalSqlSelectCriteria()
    End Function

    ''' <summary>
    ''' Gets the SQL that is in the dw
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(13)> _
    Public Overrides Function GetSqlSelect() As String
        Return Me.GetInternalObject().GetSqlSelect()
    End Function


    ''' <summary>
    ''' Retrieve data
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(9)> _
    Public Overrides Function Retrieve() As Integer
        Return Me.GetInternalObject().Retrieve()
    End Function

    ''' <summary>
    ''' Get the filter for the datastore
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(15)> _
    Public Overrides Function GetFilter() As String
        Try
            ' A failed Describe yields an empty string, which is the same value as having no
            ' filter.
            Return Me.GetInternalObject().Describe("datawindow.table.filter")
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Sets the filter for the datastore
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(16)> _
    Public Overrides Function SetFilter(ByVal filter As String) As Integer
        Me.GetInternalObject().SetFilter(filter)
        Return 1
    End Function

    ''' <summary>
    ''' Sets the sql
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(14)> _
    Public Overrides Function SetSqlSelect(ByVal sql As String) As Integer
        Me.GetInternalObject().SetSqlSelect(sql)
        Return 1
    End Function


#End Region

#Region "Quick search"

    ''' <summary>
    ''' Build the sql for the quick search
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function BuildQuickSearchSql(ByVal searchterm As String) As String
        ' Reports have no quick search. This call always throws, and it is hidden from COM.
        Throw New NotSupportedException("You cannot get quick search SQL for a report")
    End Function

#End Region

#Region "Update Methods"

    ''' <summary>
    ''' Deletes the specified row number
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(1)> _
    Public Overrides Function DeleteRow(ByVal row As Integer) As Integer
        Return Me.GetInternalObject().DeleteRow(row)
    End Function

    ''' <summary>
    ''' Inserts a row at the given position
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(2)> _
    Public Overrides Function InsertRow(ByVal position As Integer) As Integer
        Return Me.GetInternalObject().InsertRow(position)
    End Function


    ''' <summary>
    ''' Sets an IDataStoreValue based on row, column and value
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(3)> _
    Public Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return Me.GetInternalObject().SetItem(row, column, value)
    End Function

    ''' <summary>
    ''' Sets the item at the row/column to be the value being passed in.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(4)> _
    Public Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As Date) As Integer
        ' Always returns 1, as SetItemNumber and SetFilter do. SetItem, DeleteRow and InsertRow
        ' pass back the DataStore's own result instead.
        Me.GetInternalObject().SetItemDateTime(row, column, value)
        Return 1
    End Function

    ''' <summary>
    ''' Sets an IDataStoreValue based on row, column and value
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(5)> _
    Public Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Me.GetInternalObject().SetItemDouble(row, column, value)
        Return 1
    End Function


#End Region

End Class
End Namespace
