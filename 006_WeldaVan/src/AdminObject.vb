''' <summary>
''' Classes that represent a DataWindow use this abstract class
''' </summary>
Public MustInherit Class AdminObject
    Inherits UpdateObject

#Region " Constructors "

    ' Data Windows Constructor
    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Loads the data from the source of the DataObject into the internal DataWindow
    ''' </summary>
    ''' <param name="arguments">Not used; all rows are retrieved</param>
    ''' <returns>The number of rows (1 to N) if successful or -1 if an error occurred</returns>
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        Return Retrieve()
    End Function
#End Region

#Region " Getting Data "
    Public Overridable Function Retrieve() As Integer
        Return GetInternalObject().retrieve()
    End Function
#End Region

#Region " Ading Data "

    Public Overridable Function NewRecord() As Integer
        Return GetInternalObject().newrecord()
    End Function

#End Region

#Region " Ading Search Criteria "

    ''' <summary>
    ''' field, value and matchtype are passed through unchecked. The result code comes from the
    ''' internal object.
    ''' </summary>
    Public Overridable Function AddSelectCriteria(ByVal field As String, ByVal value As String, ByVal matchtype As Integer) As Integer
        Return GetInternalObject().addselectcriteria(field, value, matchtype)
    End Function

    Public Overridable Function AddSelectCriteriaSql(ByVal sql As String) As Integer
        Return GetInternalObject().addselectcriteriasql(sql)
    End Function

    ''' <summary>
    ''' This clears only the criteria added above. A filter set with SetFilter stays in place.
    ''' </summary>
    Public Overridable Function ClearSelectCriteria() As Integer
        Return GetInternalObject().clearselectcriteria()
    End Function

#End Region

#Region " Ading Filter Criteria "

    Public Overridable Function GetFilter() As String
        Return GetInternalObject().getfilter()
    End Function

    Public Overridable Function SetFilter(ByVal filter As String) As Integer
        Return GetInternalObject().setfilter(filter)
    End Function

#End Region

#Region " Ading the SQL Statement "

    ''' <summary>
    ''' This replaces the select statement that the next Retrieve will use.
    ''' </summary>
    Public Overridable Function SetSqlSelect(ByVal sql As String) As Integer
        Return GetInternalObject().setsqlselect(sql)
    End Function

    Public Overridable Function GetSqlSelect() As String
        Return GetInternalObject().getsqlselect()
    End Function

#End Region

End Class
