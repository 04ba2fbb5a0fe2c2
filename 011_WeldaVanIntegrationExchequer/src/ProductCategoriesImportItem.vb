' Imports Exchequer stock records of group type as WeldaVan product categories, using the
' customsort column, derived from the upper-cased category code, as the key that pairs source and
' target rows. LoadSourceFromExchequer walks the stock file in code order and fills the source
' report with code, description and parent code. It adds one fallback category row when the
' configured unassigned code is not an Exchequer group but WeldaVan products in this operating
' company already use it. Once the import finishes, OnFinished copies category keys into
' prodcatg_xtra, and CanDeleteRow marks unmatched categories obsolete instead of deleting them.
Option Strict On

Imports System.Runtime.InteropServices
Imports WeldaVan.Database
Imports WeldaVan.XmlApi
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

''' <summary>
''' Product Category item class for Exchequer Integration.
''' </summary>
Public Class ProductCategoriesImportItem
    Inherits ExchequerImportItem

    ''' <summary>
    ''' Making customsort the only target key means rows whose codes differ only in letter case meet
    ''' the same key, because the code is upper-cased before HashString.
    ''' </summary>
    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)

        ' this reset works as import instance is reused.
        SetTargetPrimaryKeys(New String() {"customsort"})

    End Sub


    ''' <summary>
    ''' The target is reported as already sorted, while source sorting is left to the base class
    ''' default; StockByWarehouseImportItem, by contrast, overrides both.
    ''' </summary>
    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property SourceRetrievalMethod() As Import.RetrievalMethod
        Get
            Return Import.RetrievalMethod.ClipperIntegration
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetRetrievalMethod() As Import.RetrievalMethod
        Get
            Return Import.RetrievalMethod.ClipperIntegration
        End Get
    End Property

    ''' <summary>
    ''' Source and target use the same DataWindow object, so both reports have identical columns for
    ''' comparison.
    ''' </summary>
    Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
        Return New DataStore("d_accimp_exch_prodcatg", GetLibraryLocation(), AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
        Return New DataStore("d_accimp_exch_prodcatg", GetLibraryLocation(), AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Product Categories"
    End Function

    Protected Overrides Function GetConnectionModule() As ConnectionModule
        Return Database.ConnectionModule.Exchequer
    End Function

#Region "Loading LoadSourceFromExchequer"
    ''' <summary>
    ''' Returns the row number of the last inserted row, or 0 when nothing was inserted. It returns
    ''' 1 on a stop request and -1 when the stock file is empty; any other toolkit error is thrown.
    ''' A stop result of 1 cannot be told apart from a single inserted row.
    ''' </summary>
    Protected Overrides Function LoadSourceFromExchequer() As Long
        Dim ls_desc, ls_errorstring As String
        Dim ll_rowsprocessed, ll_firstrecpos, ll_insertedrow As Integer
        Dim ls_categ As String
        Dim lb_defaultExists As Boolean
        ' Starts as Nothing so the Finally block can tell whether there is a COM reference to
        ' release.
        Dim io_exchstock5 As Enterprise04.IStock5 = Nothing
        Dim ls_defaultProductCode, ls_exchItemCode, ls_customSort1 As String


        Try
            io_exchstock5 = CType(Me.ExchequerToolkit.Stock, Enterprise04.IStock5)
            ll_rowsprocessed = 0
            ' When it is empty, the fallback name is used both for matching groups in the loop
            ' and for the extra row added after the loop.
            ls_defaultProductCode = AppObject.GetPsSystem.GetSystemOption("unassigned product category code", OperatingCompany)
            If ls_defaultProductCode Is Nothing OrElse Trim(ls_defaultProductCode) = "" Then
                ls_defaultProductCode = "UNASSIGNED CATEGORY"
            End If

            ' Indexing by code makes GetFirst and GetNext walk records in ascending stock code
            ' order.
            io_exchstock5.Index = Enterprise04.TStockIndex.stIdxCode
            ' A result of 0 means a record was read; any other value is treated as a failure and
            ' explained through LastErrorString in the Else branch.
            ll_firstrecpos = io_exchstock5.GetFirst()

            ' The report is cleared before the result is checked, so the empty-file and error
            ' paths also leave it without rows.
            SourceReport.Reset()
            If ll_firstrecpos = 0 Then ' OK. An exchstock was found
                Do While ll_firstrecpos = 0
                    ' The stop check runs before each record; returning here skips
                    ' ResetUpdateStatus but still runs the Finally release.
                    If ScheduleItem IsNot Nothing AndAlso ScheduleItem.StopRequested Then
                        Return 1
                    End If

                    ' Only group records become categories; other stock types are still counted
                    ' and advanced past.
                    If io_exchstock5.stType = Enterprise04.TStockType.stGroup Then

                        ll_insertedRow = SourceReport.InsertRow()
                        ls_exchItemCode = io_exchstock5.stCode.Trim()
                        If ll_insertedRow < 1 Then
                            Throw New ApplicationException("Error while inserting rows.")
                        End If

                            ' Set prodcateg to the table.
                            SourceReport.SetItem(ll_insertedRow, "prodcateg", ls_exchItemCode)

                            'sets a customsorting value from the product code used to sort the product code ascending.
                            ls_customSort1 = Import.ImportItem.HashString(UCase(ls_exchItemCode))
                            SourceReport.SetItem(ll_insertedRow, "customsort", ls_customSort1)

                            ' Once a group matches the default code, later groups are no longer
                            ' compared.
                            If lb_defaultExists = False Then
                                ' A case-insensitive comparison against the trimmed code.
                                If UCase(Trim(SourceReport.GetItem(ll_insertedRow, "prodcateg"))) = UCase(ls_defaultProductCode) Then
                                    lb_defaultExists = True
                                End If
                            End If

                            ls_desc = io_exchstock5.stDesc(1)
                            ' A blank description falls back to the raw stCode, which is not
                            ' trimmed, unlike the prodcateg value.
                            If ls_desc Is Nothing OrElse Trim(ls_desc) = "" Then 'must have descr1
                                SourceReport.SetItem(ll_insertedRow, "categdesc", io_exchstock5.stCode)
                            Else
                                ' Set categdesc to the table.
                                SourceReport.SetItem(ll_insertedRow, "categdesc", ls_desc)
                            End If

                            ' The parent code is stored exactly as the toolkit returns it, without
                            ' trimming.
                            ls_categ = io_exchstock5.stParentCode
                            ' Set mpparentcateg to the table.
                            SourceReport.SetItem(ll_insertedRow, "parentcateg", ls_categ)
                    End If

                    ' The check runs before the increment, so collection happens at counts 0,
                    ' 2000, 4000 and so on; every stock record counts, not only groups.
                    If ll_rowsprocessed Mod 2000 = 0 Then GC.Collect()

                    ll_rowsprocessed += 1
                    ll_firstrecpos = io_exchstock5.GetNext
                    ' Progress is reported after every record, whether or not it produced a row.
                    OnSourceRetrieved("Loading " & ll_rowsprocessed)

                Loop

                ' Example: with the default "UNASSIGNED CATEGORY", no such Exchequer group, and at
                ' least one WeldaVan product in this company using it, one row is added with
                ' description "Unassigned Products" and a null parent.
                If Not lb_defaultExists Then

                    Dim ls_operatingCompany As String = OperatingCompany

                    Using il_products As New XmlApi.ProductItemList
                        ' Single quotes in both values are doubled so they stay inside the SQL
                        ' string literals.
                        il_products.AddSelectCriteriaSql("proditem.prodcateg = '" & Replace(ls_defaultProductCode, "'", "''") & "' and proditem.opco_code = '" & Replace(ls_operatingCompany, "'", "''") & "'")
                        If il_products.Retrieve > 0 Then
                            ll_insertedRow = SourceReport.InsertRow()
                            SourceReport.SetItem(ll_insertedRow, "prodcateg", ls_defaultProductCode)
                            ls_customSort1 = Import.ImportItem.HashString(UCase(ls_defaultProductCode))
                            SourceReport.SetItem(ll_insertedRow, "customsort", ls_customSort1)
                            SourceReport.SetItem(ll_insertedRow, "categdesc", "Unassigned Products")
                            SourceReport.SetItemNull(ll_insertedRow, "parentcateg")
                            ll_rowsprocessed = ll_rowsprocessed + 1
                        End If
                    End Using
                End If
                ' Clears the row status flags after loading; the stop path above returns before
                ' this line.
                SourceReport.ResetUpdateStatus()
                OnSourceRetrieved("Loading " & ll_rowsprocessed)
                Return ll_insertedRow
            Else
                ls_errorstring = Me.ExchequerToolkit.LastErrorString
                ' An "end of file reached" error means the stock file has no records, which is
                ' reported as a message rather than thrown.
                If LCase(ls_errorstring).Contains("end of file reached") Then
                    OnMessage("No product categories currently setup in the Exchequer data.")
                Else
                    Throw New ApplicationException(ls_errorstring)
                End If
                Return -1
            End If
        Finally
            ' FinalReleaseComObject drops the wrapper's references to the toolkit object at once
            ' instead of waiting for finalisation.
            If io_exchstock5 IsNot Nothing Then
                Marshal.FinalReleaseComObject(io_exchstock5)
                io_exchstock5 = Nothing
            End If
            System.GC.Collect()
        End Try
    End Function
#End Region



    ''' <summary>
    ''' The base handling runs first; afterwards every opco_code and prodcateg pair in dba.prodcatg,
    ''' across all operating companies, is inserted into dba.prodcatg_xtra. ON EXISTING SKIP leaves
    ''' rows whose keys already exist untouched.
    ''' </summary>
    Protected Overrides Sub OnFinished(ByVal e As System.EventArgs)
        MyBase.OnFinished(e)

        ' Insert the category into the prodcatg_xtra table aswell
        Dim li_processedrows As Integer = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("BEGIN INSERT INTO dba.prodcatg_xtra ON EXISTING SKIP " &
                                                                  "WITH AUTO NAME " &
                                                                  "SELECT opco_code, prodcateg " &
                                                                  "FROM dba.prodcatg; " &
                                                                  "COMMIT; " &
                                                                  "END;", New Object() {})
        OnMessage(String.Format("Processed: {0} rows in {1}.", li_processedrows.ToString(), "prodcatg_xtra"))
    End Sub

#Region "Deleting target rows"

    ''' <summary>
    ''' Always returns False, so the base import never physically deletes a category. When the base
    ''' would allow deletion and the row is not yet obsolete, the row's category in this operating
    ''' company is marked obsolete with a parameterised update. Rows already marked obsolete cause
    ''' no further update.
    ''' </summary>
    Protected Overrides Function CanDeleteRow(ByVal ai_targetRow As Integer) As Boolean
        If MyBase.CanDeleteRow(ai_targetRow) Then
            If TargetReport.GetItem(ai_targetRow, "obsolete") <> "1" Then
                Dim ls_prodcode As String = TargetReport.GetItem(ai_targetRow, "prodcateg")
                Dim ls_updatestring As String = "update dba.prodcatg set obsolete = 1 where opco_code = ? and prodcateg = ?"
                AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(ls_updatestring, New Object() {OperatingCompany, ls_prodcode})
            End If
        End If
        Return False
    End Function

#End Region

End Class
