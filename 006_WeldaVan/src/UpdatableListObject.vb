' Adds row editing to ListObject: DeleteRow, InsertRow, the SetItem family and Save each call the
' internal object by name and return its integer result unchanged. Every other member here is an
' override that only calls MyBase, so reads, query building, Retrieve and the version check in
' BuildQuickSearchSql all behave as in ListObject. RetrieveQuickSearch, SetSort, SetRetrieveLimit,
' SetSqlSort and SetRetrieveMethod are inherited without being redeclared.
Imports System.Runtime.InteropServices

Public MustInherit Class UpdatableListObject
    Inherits ListObject

    ''' <summary>
    ''' Passes the app object up through ListObject to DataObject, which supplies GetInternalObject
    ''' and AppObject.
    ''' </summary>
    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' These overrides only call MyBase and change no behaviour; they give subclasses a point to
    ''' override at this level.
    ''' </summary>
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
        Return MyBase.GetItemDateTime(row, column)
    End Function

    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    Public Overrides Function SetSourceXml(xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    Public Overrides Function AddSelectCriteria(field As String, value As String, matchtype As Integer) As Integer
        Return MyBase.AddSelectCriteria(field, value, matchtype)
    End Function

    Public Overrides Function AddSelectCriteriaSql(sql As String) As Integer
        Return MyBase.AddSelectCriteriaSql(sql)
    End Function

    Public Overrides Function ClearSelectCriteria() As Integer
        Return MyBase.ClearSelectCriteria()
    End Function

    Public Overrides Function GetSqlSelect() As String
        Return MyBase.GetSqlSelect()
    End Function

    ''' <summary>
    ''' Still reaches Utilities.InvokeMethod through ListObject.Retrieve.
    ''' </summary>
    Public Overrides Function Retrieve() As Integer
        Return MyBase.Retrieve()
    End Function

    Public Overrides Function GetFilter() As String
        Return MyBase.GetFilter()
    End Function

    Public Overrides Function SetFilter(filter As String) As Integer
        Return MyBase.SetFilter(filter)
    End Function

    Public Overrides Function SetSqlSelect(sql As String) As Integer
        Return MyBase.SetSqlSelect(sql)
    End Function

    ''' <summary>
    ''' Keeps ListObject's version check, so on newer versions this still returns an empty string.
    ''' </summary>
    Public Overrides Function BuildQuickSearchSql(searchterm As String) As String
        Return MyBase.BuildQuickSearchSql(searchterm)
    End Function

    ''' <summary>
    ''' The row number is passed unchanged, so its numbering base is whatever the internal object
    ''' uses.
    ''' </summary>
    Public Overridable Function DeleteRow(row As Integer) As Integer
        Return GetInternalObject.deleterow(row)
    End Function

    Public Overridable Function InsertRow(position As Integer) As Integer
        Return GetInternalObject.insertrow(position)
    End Function

    ''' <summary>
    ''' Writes a string value; the DateTime and Number variants below pass Date and Double values on
    ''' without any string conversion here.
    ''' </summary>
    Public Overridable Function SetItem(row As Integer, column As String, value As String) As Integer
        Return GetInternalObject.setitem(row, column, value)
    End Function

    Public Overridable Function SetItemDateTime(row As Integer, column As String, value As Date) As Integer
        Return GetInternalObject.setitemdatetime(row, column, value)
    End Function

    Public Overridable Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
        Return GetInternalObject.setitemnumber(row, column, value)
    End Function

    <ComVisible(False)>
    Public Overridable Function SetItemNull(
            row As Integer,
            column As String
       ) As Integer
        ' Needed because SetItem takes a string and has no way to express a null value.
        Return GetInternalObject.setitemnull(row, column)
    End Function

    <ComVisible(False)>
    Public Function Save(
            autocommit As Boolean
       ) As Integer
        ' The autocommit flag and the integer result pass through untouched; this call is hidden
        ' from COM clients.
        Return GetInternalObject.save(autocommit)
    End Function

End Class
