' Nests inside ReportViewer an interface that widens the shared DataWindow contract with the
' members the UI calls on a displayed report. It declares members only, so an implementer supplies
' every overload listed here.
Imports Sybase.DataWindow
Imports WeldaVan.DataWindow
Imports WeldaVan.Database

Namespace DataWindow
    Partial Public Class ReportViewer
    ''' <summary>
    ''' A DataWindow shown on screen (the DataWindowControl and the ReportViewer around it): the
    ''' describe/modify surface of WeldaVan.DataWindow.IDataWindow plus the rows, retrieval and
    ''' drill-down members the UI calls. It is ReportViewer's own, so that elsewhere in this
    ''' namespace IDataWindow stays WeldaVan.DataWindow.IDataWindow (which DataStores implement too).
    ''' </summary>
    Public Interface IDataWindow
        Inherits WeldaVan.DataWindow.IDataWindow

        ''' <summary>
        ''' SetItem takes the new value as a String whatever the column's type and returns a Long
        ''' status.
        ''' </summary>
        Function SetItem(ai_row As Integer, as_columnName As String, as_value As String) As Long
        ''' <summary>
        ''' Each typed getter comes in two overloads: one names the column by a Short number and one
        ''' by its name.
        ''' </summary>
        Function GetItemDate(ai_row As Integer, ash_column As Short) As Date
        Function GetItemDate(ai_row As Integer, as_column As String) As Date
        Function GetItemDecimal(ai_row As Integer, ash_column As Short) As Decimal
        Function GetItemDecimal(ai_row As Integer, as_column As String) As Decimal
        Function GetItemDateTime(ai_row As Integer, ash_column As Short) As DateTime
        Function GetItemDateTime(ai_row As Integer, as_column As String) As DateTime
        ''' <summary>
        ''' GetItemTime returns a DateTime, not a TimeSpan, in both overloads.
        ''' </summary>
        Function GetItemTime(ai_row As Integer, ash_column As Short) As DateTime
        Function GetItemTime(ai_row As Integer, as_column As String) As DateTime
        ''' <summary>
        ''' The select criteria can be given as a column, value and match type, as raw where-clause
        ''' text, or as a WhereClause object.
        ''' </summary>
        Function AddSelectCriteria(as_column As String, as_value As String, ao_searchType As CriteriaMatchType) As Long
        Function AddSelectCriteria(as_whereClause As String) As Long
        Function AddSelectCriteria(ao_whereClause As WhereClause) As Long
        Function ResetOriginalSqlSelectCriteria() As Long
        ''' <summary>
        ''' The ByArray forms take one Object() argument, while SetRetrievalArgs and Retrieve take a
        ''' ParamArray list.
        ''' </summary>
        Sub SetRetrievalArgs(ParamArray ao_retArgs() As Object)
        Sub SetRetrievalArgsByArray(ao_retArgs() As Object)
        Function GetRetrievalArgs() As Object()
        Function RetrieveArgsByArray(ao_retArgs() As Object) As Integer
        Function Retrieve(ParamArray values() As Object) As Integer
        ReadOnly Property Syntax As String
        Function Create(syntax As String) As Integer
        Function DeleteRow(rowNumber As Integer) As Integer
        ReadOnly Property DataWindowControl As DataWindowControl
        Function InsertRow(ai_rowNumber As Integer) As Integer
        Sub SetRedrawOff()
        Sub SetRedrawOn()
        Function IsItemNull(ai_row As Integer, as_columnName As String) As Boolean
        ''' <summary>
        ''' SetDataStore takes the DataStore together with a flag saying whether its data is shared.
        ''' </summary>
        Function GetDataStore() As WeldaVan.DataWindow.DataStore
        Sub SetDataStore(ao_report As WeldaVan.DataWindow.DataStore, shareData As Boolean)
        ReadOnly Property CurrentRow As Integer
        Sub SelectRow(ai_rowNumber As Integer, ab_select As Boolean)
        Sub AcceptText()
        Property DrillDownEnabled As Boolean
        Function GetReadonly() As Boolean
        Sub SetReadOnly(value As Boolean)
        Function ShowEditColumns() As Long
        Function HideEditColumns() As Long
        Property AllowFullRowSelect As Boolean
        ''' <summary>
        ''' OnDrillDown has a parameterless form and a form that takes one Object argument.
        ''' </summary>
        Function OnDrillDown() As Long
        Function OnDrillDown(ib_raiseDataWindowEvent As Object) As Long
    End Interface
    End Class
End Namespace
