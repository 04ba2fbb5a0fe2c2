' Reads Exchequer transactions of the SIN, SCR, SJI and SJC document types and loads each one's
' reference, due date and paid flag into a source data store that has the same layout as the
' target store. Both sides are keyed on invoiceno, and the item is configured for updates only.
' LoadSourceFromExchequer walks the transaction file in our-reference order, starting from a key
' taken from the From setting and going up to the To setting. It releases the toolkit's COM object
' however the walk ends.
Imports WeldaVan.Integration.Exchequer.Extensions
Imports Enterprise04

Public Class PaymentsImportItem
    Inherits ExchequerImportItem


    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        SetTargetPrimaryKeys("invoiceno")
        SetSourcePrimaryKeys("invoiceno")
        ImportType = Import.ImportType.Update
        ImportProperties = Import.ImportProperties.Update
        PerformCataloguePriorityChecks = False
    End Sub

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_salespayments", GetLibraryLocation, AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_salespayments", GetLibraryLocation, AppObject)
    End Function


    Public Overrides Function GetTitle() As String
        Return "Payments"
    End Function


    ''' <summary>
    ''' Casts the base settings to ExchFromToImportItemSettings so the From and To bounds can be
    ''' read; the CType throws if the settings are of any other type.
    ''' </summary>
    Public Overloads Function GetIntegrationItemSettings() As ExchFromToImportItemSettings
        Return CType(MyBase.GetIntegrationItemSettings, ExchFromToImportItemSettings)
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New ExchFromToImportItemSettings(AppObject)
    End Function

    Protected Overrides Function GetConnectionModule() As Database.ConnectionModule
        Return Database.ConnectionModule.Payments
    End Function

    Protected Overrides Function LoadSourceFromExchequer() As Long

        Dim FirstRef As String
        Dim LastRef As String

        Dim TempS As String
        Dim ThisRow As Integer = 0

        Dim ErrString As String
        Dim newRow As Long
        Dim idx As Long
        Dim ptObj As Enterprise04.ITransaction5 = Nothing


        Try

            ptObj = CType(ExchequerToolkit.Transaction, Enterprise04.ITransaction5)

            ' The first three characters of From pick the start point. A From shorter than
            ' three characters falls back to the default start.
            LastRef = Strings.Left(GetIntegrationItemSettings.From, 3).ToUpper

            ' Example: From "SIN000120" starts at that reference, while From "PIN000004" starts at
            ' "SCR", the start key used whenever the prefix is not one of these four.
            If LastRef = "SCR" Or LastRef = "SIN" Or LastRef = "SJI" Or LastRef = "SJC" Then
                FirstRef = GetIntegrationItemSettings.From
            Else
                FirstRef = "SCR"
            End If

            ptObj.Index = TTransactionIndex.thIdxOurRef

            ' Seeks the first our-reference at or after FirstRef; a return of 0 means a record was
            ' found, and anything else goes to the error branch below.
            idx = ptObj.GetGreaterThanOrEqual(ptObj.BuildOurRefIndex(FirstRef))

            'Look for customer invoices or credits
            If idx = 0 Then
                ' The walk ends at the first reference that sorts after To, or when GetNext
                ' returns a non-zero code; a stop request returns -1, and the Finally block still
                ' runs.
                Do While idx = 0 And ptObj.thOurRef <= GetIntegrationItemSettings.To

                    'do checks
                    If ScheduleItem IsNot Nothing AndAlso ScheduleItem.StopRequested Then
                        Return -1
                    End If

                    ' Other document types in the range get no row but still add to the progress
                    ' count.
                    If (ptObj.thDocType = TDocTypes.dtSIN _
                        Or ptObj.thDocType = TDocTypes.dtSCR _
                        Or ptObj.thDocType = TDocTypes.dtSJI _
                        Or ptObj.thDocType = TDocTypes.dtSJC) Then

                        newRow = SourceReport.InsertRow

                        ' A failed insert is reported through OnError, and the walk carries on
                        ' with the next transaction.
                        If newRow < 1 Then
                            OnError(New InvalidOperationException("Error while inserting rows."))
                        Else
                            TempS = ptObj.thOurRef
                            SourceReport.SetItem(newRow, "invoiceno", TempS)

                            'Payments - test for invoices in the payment range
                            TempS = ExchequerToolkit.Functions.entFormatDate(ptObj.thDueDate, "yyyy-mm-dd")
                            SourceReport.SetItem(newRow, "paydue", CDate(TempS))
                            ' A zero outstanding total marks the transaction as paid with "P"; any
                            ' other amount stores "0".
                            If ptObj.thTotals(TTransTotalsType.thTotLeft) = 0 Then
                                SourceReport.SetItem(newRow, "inv_paidflag", "P")
                            Else
                                SourceReport.SetItem(newRow, "inv_paidflag", "0")
                            End If
                        End If

                    End If

                    'update screen counter to reassure user
                    GC.Collect()

                    ThisRow = ThisRow + 1
                    OnSourceRetrieved("Loading " & ThisRow)
                    Dim lastKey As String = ptObj.thOurRef

                    idx = ptObj.GetNext

                    ' A reference sorting below the one just read means the index returned records
                    ' out of order. The error is reported and the walk resumes strictly after
                    ' lastKey, so records are not read twice.
                    If idx = 0 AndAlso ptObj.thOurRef < lastKey Then
                        Dim message As String = "There is an error in the Exchequer Index - contact your reseller about running a 'Special Function 1' routine to fix this problem." & vbNewLine & vbNewLine &
                            "The Import encountered the error after return code " & idx & ". It will resume from the next record." & vbNewLine &
                            "Last record in loop " & lastKey & vbNewLine &
                            "Current record after error " & ptObj.thOurRef & vbNewLine &
                            "Current doctype after error " & ptObj.thDocType


                        OnError(New InvalidOperationException(message))


                        ptObj.Index = TTransactionIndex.thIdxOurRef
                        idx = ptObj.GetGreaterThan(ptObj.BuildOurRefIndex(lastKey))
                        ptObj.Index = TTransactionIndex.thIdxOurRef

                    End If

                Loop

                Return 1
            Else
                ' Only a failed first seek reaches here. End-of-file text is shown as a message
                ' and any other text as an error; both return -1.
                ErrString = ExchequerToolkit.LastErrorString
                If ErrString.Contains("end of file reached") Then
                    OnMessage("No payments currently available in the Exchequer data.")
                Else
                    OnError(New InvalidOperationException(ErrString))
                End If
                Return -1

            End If

        Finally
            If ptObj IsNot Nothing Then
                ' The release and the GC.Collect after it run whether the load finished, stopped
                ' or threw.
                Runtime.InteropServices.Marshal.FinalReleaseComObject(ptObj)
                ptObj = Nothing
            End If
            GC.Collect()
        End Try

    End Function

End Class
