' Builds the source rows for purchase payment status. It walks Exchequer transactions by OurRef
' from a PCR/PIN start reference up to the To reference and records a paid flag for each purchase
' invoice or credit. Source and target share one DataStore definition and are both keyed on
' "invoiceno". The import is fixed to iSync and runs as a merge item without catalogue priority
' checks. The walk checks that OurRef values keep ascending, and when they do not it warns and
' repositions just past the last record.
Option Strict On
Option Explicit On

Imports Enterprise04
Imports WeldaVan.Database
Imports WeldaVan.DataWindow

#Region "PurchasePaymentsImportItem"

Public Class PurchasePaymentsImportItem
    Inherits ExchequerImportItem

#Region "Constructors"

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        ' Both sides are keyed on the transaction's OurRef, which is stored in "invoiceno".
        MyBase.SetSourcePrimaryKeys("invoiceno")
        MyBase.SetTargetPrimaryKeys("invoiceno")
        'This has to be iSync as there is no FullSync method for this
        MyBase.ImportType = WeldaVan.Import.ImportType.iSync
        MyBase.ImportProperties = WeldaVan.Import.ImportProperties.IsMergeImportItem
        MyBase.PerformCataloguePriorityChecks = False
    End Sub

#End Region

#Region "Overrides"

#Region "Overrides Methods"

    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_exch_purchase_payment", GetLibraryLocation(), MyBase.AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Return New DataStore("d_accimp_exch_purchase_payment", GetLibraryLocation(), MyBase.AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Purchase Payments"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New ExchFromToImportItemSettings(MyBase.AppObject)
    End Function

    Public Shadows Function GetIntegrationItemSettings() As ExchFromToImportItemSettings
        Return DirectCast(MyBase.GetIntegrationItemSettings(), ExchFromToImportItemSettings)
    End Function

    Protected Overrides Function GetConnectionModule() As ConnectionModule
        Return ConnectionModule.SybaseCTree
    End Function

    Protected Overrides Function LoadSourceFromExchequer() As Long
        Dim ll_retval As Long
        Dim ls_invoiceno As String
        Dim ll_rtn As Integer
        Dim ls_temp As String
        Dim ll_row As Integer
        Dim ll_row_item As Integer = 0
        Dim lo_trans As ITransaction5 = Nothing

        Try

            lo_trans = DirectCast(DirectCast(ExchequerToolkit, Enterprise04.IToolkit3).Transaction, ITransaction5)
            ' A From value starting with PCR or PIN, in any case, is used as the start key;
            ' anything else starts at "PCR". For example, "pin000100" starts there, while
            ' "SIN000001" starts at "PCR".
            If Left(GetIntegrationItemSettings.From, 3).ToUpper = "PCR" Or Left(GetIntegrationItemSettings.From, 3).ToUpper = "PIN" Then
                ls_temp = GetIntegrationItemSettings.From
            Else
                ls_temp = "PCR"
            End If
            lo_trans.Index = TTransactionIndex.thIdxOurRef
            ' Positions at the first OurRef greater than or equal to the start key; a nonzero
            ' return goes to the error branch.
            ll_rtn = lo_trans.GetGreaterThanOrEqual(lo_trans.BuildOurRefIndex(ls_temp))

            MyBase.SourceReport.Reset()

            If ll_rtn = 0 Then
                ' The walk ends at the first OurRef above To. Because "PCR" sorts before "PIN",
                ' starting at "PCR" covers both prefixes, and any other references in between are
                ' dropped by the document-type test.
                Do While ll_rtn = 0 And lo_trans.thOurRef <= GetIntegrationItemSettings.To
                    If (ScheduleItem IsNot Nothing) AndAlso ScheduleItem.StopRequested Then
                        ll_retval = 1
                        Return ll_retval
                    End If
                    ' Only PIN and PCR transactions produce rows; every transaction visited still
                    ' counts toward the progress number.
                    If lo_trans.thDocType = TDocTypes.dtPIN Or lo_trans.thDocType = TDocTypes.dtPCR Then
                        ll_row = MyBase.SourceReport.InsertRow()
                        If ll_row < 1 Then Throw New System.ApplicationException("Error while inserting rows.")
                        ls_invoiceno = lo_trans.thOurRef

                        MyBase.SourceReport.SetItem(ll_row, "invoiceno", ls_invoiceno)
                        ' The flag is "P" when the settlement discount taken total is exactly zero
                        ' and "0" otherwise.
                        If lo_trans.thTotals(TTransTotalsType.thSettleDiscTaken) = 0 Then
                            MyBase.SourceReport.SetItem(ll_row, "inv_paidflag", "P")
                        Else
                            MyBase.SourceReport.SetItem(ll_row, "inv_paidflag", "0")
                        End If

                    End If
                    ' Unlike the supplier import, a collection is forced on every transaction
                    ' visited.
                    System.GC.Collect()
                    ll_row_item += 1
                    OnSourceRetrieved("Loading " & ll_row_item)
                    Dim lsLastrecord As String = lo_trans.thOurRef
                    ll_rtn = lo_trans.GetNext()
                    If ll_rtn = 0 Then
                        ' If the next OurRef sorts below the previous one, the index order is
                        ' broken; without repositioning, the walk could revisit earlier records.
                        If lo_trans.thOurRef < lsLastrecord Then
                            ' Bug in Exchequer - notify user and reset pointer.
                            Dim errorMessage As String = "There is an error in the Exchequer Index - contact your reseller about running a 'Special Function 1' routine to fix this problem." + vbNewLine + vbNewLine _
                                + "The import encountered the error after return code " & ll_rtn & ". It will resume from the next record." & vbNewLine _
                                + "Last record in loop " & lsLastrecord & vbNewLine _
                                + "Current record after error " & lo_trans.thOurRef & vbNewLine _
                                + "Current doctype after error " & CInt(lo_trans.thDocType)
                            OnMessage(errorMessage)
                            lo_trans.Index = TTransactionIndex.thIdxOurRef
                            ' Restarts strictly after the last record; if this fails, the nonzero
                            ' return ends the loop.
                            ll_rtn = lo_trans.GetGreaterThan(lo_trans.BuildOurRefIndex(lsLastrecord))
                        End If
                    End If
                Loop
                MyBase.SourceReport.ResetUpdateStatus()

                ' Returns 1 however many rows were added, and a stop request also returns 1, so
                ' the two cases cannot be told apart from the result.
                ll_retval = 1

            Else
                ls_invoiceno = DirectCast(ExchequerToolkit, Enterprise04.IToolkit3).LastErrorString
                ' Unlike the supplier import, this match is case-sensitive: any other error text
                ' is thrown, and "end of file reached" gives a message and -1.
                If ls_invoiceno.Contains("end of file reached") Then
                    Me.OnMessage("No purchase payments currently available in the Exchequer data.")
                Else
                    Throw New System.ApplicationException(ls_invoiceno)
                End If
                ll_retval = -1

            End If
        Finally
            ' Runs on every exit, including the stop-request return and thrown errors, so the
            ' transaction COM object is always released.
            If lo_trans IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lo_trans)
                lo_trans = Nothing
            End If
            System.GC.Collect()
        End Try
        Return ll_retval
    End Function

#End Region

#End Region

End Class

#End Region
