' Supplies the tabs and retrieval arguments for a product detail that is driven by SetArgs.
' GetNewTabItems adds eight built-in tabs and appends the rows from dba.system_usertabs. It then
' sorts everything by Sequence and drops tabs marked invisible in dba.reqd_fields. Both database
' lists are read once, using the dictionary of the current user, and kept in shared fields for
' every later instance. The nested tab classes all drop the first character of the first argument
' to get the product reference, and two of them also keep that character as the opco code.
Namespace CRM.Detail
Public Class ProditemForSearchDetail
    Inherits BaseDetail

    Sub New()
        MyBase.New("proditemforsearch")
    End Sub
    ''' <summary>
    ''' These overrides do nothing or return Nothing, so loading for this detail depends on the
    ''' arguments given to SetArgs.
    ''' </summary>
    Protected Overrides Sub SetParentRecordIds(ByVal parentAncestorDataStore As XmlApi.Ancestor)
    End Sub
    Protected Overrides Sub SetPrimaryKeys()
    End Sub
    Protected Overrides Function GetDependantSections() As IEnumerable(Of String)
        Return Nothing
    End Function
    Protected Overrides Function GetNewDetailObject() As DetailObject
        Return Nothing
    End Function

    Private _args() As Object
    ''' <summary>
    ''' Sets the arguments for retrieval (call when this detail is mainly used for retrieving data)
    ''' </summary>
    Public Sub SetArgs(ParamArray args() As Object)
        ' The arguments are stored before OnObjectIdChanged is raised, so handlers that call
        ' GetArgs already see the new values.
        _args = args
        'Raises the onobjectid changed which will change the tabs and alert the controls.
        OnObjectIdChanged()
    End Sub
    Public Overrides Function GetArgs() As Object()
        Return _args
    End Function

#Region " Detail Tab Items "

    ''' <summary>
    ''' Contains a row in dba.system_usertabs
    ''' </summary>
    Private Class UserDefinedTab
        Public Property Name As String
        Public Property Report As String
        Public Property Sequence As Double
    End Class

    ''' <summary>
    ''' Both caches are shared by all instances and stay Nothing until first use. After that, later
    ''' instances reuse rows that were read with the dictionary of whichever user was current at the
    ''' first load.
    ''' </summary>
    Private Shared _userDefinedTabs As List(Of UserDefinedTab)
    Private Shared _hideTabs As Dictionary(Of String, Boolean)

    Protected Overrides Function GetNewTabItems() As System.Collections.Generic.List(Of BaseDetailTabItem)
        Dim result As List(Of BaseDetailTabItem) = MyBase.GetNewTabItems
        'Add all tabs
        result.Add(New AvailableStockTabItem With {.Sequence = 1})
        result.Add(New HistoryTabItem("Quote History", "d_list_quotehistory_quoteline", "tabpage_quotehistory") With {.Sequence = 2})
        result.Add(New HistoryTabItem("Sales", "d_list_salestran_proditemforquote", "tabpage_saleshistory") With {.Sequence = 3})
        result.Add(New ProductTabItem("Stock Levels", "d_list_proditem_warehouse_offline", "tabpage_stocklevels_offline") With {.Sequence = 4})
        result.Add(New ProductTabItem("Product Catalog", "d_detail_proditem_catalog", "tabpage_catalog") With {.IsReadOnly = True, .Sequence = 5})
        result.Add(New ProductTextFieldTabItem("Extended Description", "memo", "tabpage_extendeddesc") With {.Sequence = 6})
        result.Add(New ProductTextFieldTabItem("Internal Notes", "privatememo", "tabpage_privatememo") With {.Sequence = 7})
        ' OrderBy is stable and the built-in tabs come first in the concatenation. A user tab with
        ' tabposition 3 therefore lands after the built-in Sales tab, and one at 2.5 sits between
        ' Quote History and Sales.
        result.Add(New ProductsSpecialPricingTabItem With {.Sequence = 8})
        'Add user defined tabs
        Return ApplyCustomisations(result.Concat(GetNewUserDefinedTabItems).OrderBy(Function(t) t.Sequence)).ToList
    End Function

    Private Function ApplyCustomisations(ByVal items As IEnumerable(Of BaseDetailTabItem)) As IEnumerable(Of BaseDetailTabItem)
        Dim result As IEnumerable(Of BaseDetailTabItem)
        'Process _hideTabs on first retrieval.
        If _hideTabs Is Nothing Then
            ' The dictionary is created before the query runs, so it is still kept when no field
            ' is hidden and the query is not repeated.
            _hideTabs = New Dictionary(Of String, Boolean)
            ' Per field, rank puts the user's dictionary row before the 'default' row, and r = 1
            ' keeps that one. The field is hidden when that row has visible = 0.
            Using ir As System.Data.IDataReader = AppObject.GetConnectionFactory.GetConnectionManager().ExecuteReader(
                    "
                select field from
                (
                    select field, visible, rank() over (partition by datawindow, field order by (if dictionary = 'default' then 1 else 0 endif), dictionary) r
                    from dba.reqd_fields
                    where (dictionary = ? or dictionary = 'default')
                    and datawindow = ?
                    and obsolete = 0
                    and objecttype = 'windowobject'
                ) T
                where r = 1 and visible = 0;", AppObject.GetCurrentUser().GetItem(1, "user_dictionary"), "w_response_select_proditem_forquote")
                While ir.Read()
                    ' Each key is the window name plus the field name. For example, a field
                    ' tabpage_catalog with visible = 0 removes any tab whose PbName is
                    ' tabpage_catalog.
                    _hideTabs.Add("w_response_select_proditem_forquote." & ir("field").ToString, True)
                End While
            End Using
        End If
        ' Where is deferred, and it runs when GetNewTabItems calls ToList, after _hideTabs has
        ' been filled above.
        result = items.Where(Function(t) Not _hideTabs.ContainsKey("w_response_select_proditem_forquote." & t.PbName))
        Return result
    End Function

    Private Function GetNewUserDefinedTabItems() As IEnumerable(Of BaseDetailTabItem)
        'Value from db
        Dim result As IEnumerable(Of BaseDetailTabItem)
        If _userDefinedTabs Is Nothing Then
            _userDefinedTabs = New List(Of UserDefinedTab)
            'only read the db once.
            'Retrieve list of tabs and report names from DB.
            Using ir As System.Data.IDataReader = AppObject.GetConnectionFactory.GetConnectionManager().ExecuteReader(
                    "
                    SELECT tabname, tabposition, reportid FROM
                    (
                    SELECT tabname, tabposition, reportid,
                    rank() over (partition by reportid order by (if dictionary = 'default' then 1 else 0 endif)) r
                    FROM dba.system_usertabs
                    WHERE windowname = ? 
                    AND obsolete = 0 
                    AND (dictionary = ? OR dictionary = 'default')
                    ) T
                    WHERE r = 1", "proditem_forquote_xtra", AppObject.GetCurrentUser().GetItem(1, "user_dictionary"))
                ' Within each reportid, rank puts the user's dictionary rows before 'default'
                ' ones. As a result, r = 1 keeps the default row only when the user has no row of
                ' their own for that report.
                Dim i As UserDefinedTab
                While ir.Read()
                    i = New UserDefinedTab With {
                        .Name = ir("tabname"),
                        .Report = ir("reportid"),
                        .Sequence = ir("tabposition")
                    }
                    _userDefinedTabs.Add(i)
                End While
            End Using
        End If
        ' Select is lazy and creates fresh UserDefinedTabItem objects on every enumeration, so
        ' each call builds its own tab items from the cached rows.
        result = _userDefinedTabs.Select(Function(t) New UserDefinedTabItem(t.Name, t.Report) With {.Sequence = t.Sequence})

        Return result
    End Function


    Private Class AvailableStockTabItem
        Inherits ReportDetailTabItem
        Public Sub New()
            MyBase.New("Available Stock", "d_list_availablestock_prodquotesearch", "tabpage_availablestock")
        End Sub
        ''' <summary>
        ''' Returns the first argument without its first character, followed by the second argument.
        ''' For example, {"A12345", 7} gives {"12345", 7}, and at least two arguments are needed.
        ''' </summary>
        Public Overrides Function GetArgs() As Object()
            Dim params() As Object = MyBase.GetArgs
            Dim opco As String = params(0).Substring(1)
            Return New Object() {opco, params(1)}
        End Function
    End Class
    Private Class UserDefinedTabItem
        Inherits ReportDetailTabItem
        Public Sub New(ByVal tabName As String, ByVal reportName As String)
            MyBase.New(tabName, reportName, "tabpage_" & reportName)
        End Sub
        ''' <summary>
        ''' Uses the same argument order as HistoryTabItem.
        ''' </summary>
        Public Overrides Function GetArgs() As Object()
            Dim params() As Object = MyBase.GetArgs
            Return New Object() {params(1), CStr(params(0).Substring(1))}
        End Function
    End Class
    ''' <summary>
    ''' A history tab requires the opco codes.
    ''' </summary>
    Private Class HistoryTabItem
        Inherits ReportDetailTabItem
        Public Sub New(ByVal tabName As String, ByVal reportName As String, ByVal pbName As String)
            MyBase.New(tabName, reportName, pbName)
        End Sub
        ''' <summary>
        ''' Puts the second argument first, then the first argument without its leading character,
        ''' so {"A12345", 7} becomes {7, "12345"}.
        ''' </summary>
        Public Overrides Function GetArgs() As Object()
            Dim params() As Object = MyBase.GetArgs
            Return New Object() {params(1), CStr(params(0).Substring(1))}
        End Function
    End Class
    Private Class ProductTabItem
        Inherits ReportDetailTabItem
        Public Sub New(ByVal text As String, ByVal reportName As String, ByVal pbName As String)
            MyBase.New(text, reportName, pbName)
        End Sub
        ''' <summary>
        ''' Needs only the first argument: "A12345" splits into opco code "A" and prodref "12345".
        ''' </summary>
        Public Overrides Function GetArgs() As Object()
            Dim params() As Object = MyBase.GetArgs
            Dim opcoCode As String = params(0).Substring(0, 1)
            Dim prodRef As String = params(0).Substring(1)
            Return New Object() {opcoCode, prodRef}
        End Function
    End Class

    ''' <summary>
    ''' Retrieves it contents from the proditem table and sets to read only text only.
    ''' </summary>
    Private Class ProductTextFieldTabItem
        Inherits TextDetailTabItem
        Private _field As String
        Public Sub New(ByVal text As String, ByVal field As String, ByVal pbName As String)
            MyBase.New(text, pbName)
            _field = field
            Me.IsReadOnly = True
        End Sub
        Public Overrides Function GetTextContent() As String
            ' The column name is joined into the SQL text, while the opco code and prodref go in
            ' as parameters. _field is set only by the constructor, and GetNewTabItems passes it
            ' memo or privatememo.
            Dim sqlText As String = "select " & _field & " from dba.proditem where opco_code = ? and prodref = ?"
            Dim params() As Object = GetArgs()
            Dim opcoCode As String = params(0).Substring(0, 1)
            Dim prodRef As String = params(0).Substring(1)
            Dim result As Object = AppObject.GetConnectionFactory.GetConnectionManager.ExecuteScalar(sqlText, opcoCode, prodRef)
            ' A NULL column gives an empty string instead of DBNull.
            If IsDBNull(result) Then Return ""
            Return result
        End Function
    End Class

#End Region


End Class
End Namespace
