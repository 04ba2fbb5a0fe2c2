' Builds the VAT rate source report from Exchequer system setup. One row is added for each
' combination of four country types, two transaction types and 25 VAT code characters, giving 200
' rows. Code and description come from each code's VAT rate entry, and the percentage rate is kept
' or zeroed depending on the country and transaction type. The system-setup COM object is released
' in `Finally` whether the loop finishes, stops early or throws.
Imports WeldaVan.Database
Imports Enterprise04
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class VATRateImportItem
    Inherits ExchequerImportItem

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)

        MyBase.PerformCataloguePriorityChecks = False
    End Sub

    Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides ReadOnly Property SourceRetrievalMethod() As WeldaVan.Import.RetrievalMethod
        Get
            Return WeldaVan.Import.RetrievalMethod.LoadByStaticList
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetRetrievalMethod() As WeldaVan.Import.RetrievalMethod
        Get
            Return WeldaVan.Import.RetrievalMethod.LoadByStaticList
        End Get
    End Property

    Public Overrides Function GetNewSourceReport() As DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_vatrate", ExchequerImportItem.GetLibraryLocation(), AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_vatrate", ExchequerImportItem.GetLibraryLocation(), AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Vat Rate"
    End Function

    Protected Overrides Function GetConnectionModule() As ConnectionModule
        Return ConnectionModule.Financials
    End Function

    Protected Overrides Function LoadSourceFromExchequer() As Long
        'Populates SourceReport (DataStore) with records to be imported
        'from the Exchequer database. 
        '
        'Must Override in the Import Item

        'Method should return the number of rows populated.

        Dim li_row, li_tmpRow As Integer,
            as_tmp As String,
            arr_vatcode() As Char = {"S", "E", "Z", "1", "2", "3", "4", "5", "6", "7", "8", "9", _
                "T", "X", "A", "B", "C", "D", "F", "G", "R", "W", "Y", "I", "M"},
            arr_country_type() As Char = {"H", "U", "R", "N"},
            arr_taxtype() As Char = {"S", "U"},
            lo_ss As Enterprise04.ISystemSetup

        Dim li_index As Integer

        Try
            'VAT Codes
            lo_ss = Me.ExchequerToolkit.SystemSetup
            lo_ss.Refresh()

            li_row = 0

            SourceReport.Reset()

            For Each [cchar] In arr_country_type
                For Each tchar In arr_taxtype
                    For li_index = 1 To 25
                        If Not Me.ScheduleItem Is Nothing AndAlso Me.ScheduleItem.StopRequested Then
                            Return 1
                        End If

                        li_tmpRow = SourceReport.InsertRow()

                        ' An `InsertRow` result below 1 is treated as failure, and the `Finally`
                        ' block still releases the setup object.
                        If li_tmpRow < 1 Then
                            Throw New ApplicationException("Error while inserting rows.")
                        End If

                        SourceReport.SetItem(li_tmpRow, "countrytype", [cchar])
                        SourceReport.SetItem(li_tmpRow, "transactiontype", tchar)

                        as_tmp = lo_ss.ssVATRates(arr_vatcode(li_index - 1)).svCode()

                        If arr_vatcode(li_index - 1) = "A" Or arr_vatcode(li_index - 1) = "D" Or _
                                arr_vatcode(li_index - 1) = "I" Or arr_vatcode(li_index - 1) = "M" Then
                            SourceReport.SetItem(li_tmpRow, "taxcode", arr_vatcode(li_index - 1))
                        Else
                            SourceReport.SetItem(li_tmpRow, "taxcode", as_tmp)
                        End If

                        as_tmp = lo_ss.ssVATRates(arr_vatcode(li_index - 1)).svDesc()
                        SourceReport.SetItem(li_tmpRow, "description", as_tmp)

                        ' Any row whose tax code is "I" in any case gets a zero rate, whatever its
                        ' country and transaction type.
                        If SourceReport.GetItem(li_tmpRow, "taxcode").ToUpper = "I" Then
                            SourceReport.SetItem(li_tmpRow, "rate1", 0.ToString)
                        Else
                            ' Transaction type S keeps the rate only for country types H and R,
                            ' and zeroes it for N and U. Transaction type U keeps it for H, R and
                            ' U, and zeroes it only for N.
                            If tchar = "S" Then 'standard ie standard rates
                                If [cchar] = "H" Or [cchar] = "R" Then 'home or rest of EU, both treated the same way
                                    ' `svRate` is held as a fraction. For example, 0.175 × 100
                                    ' gives "17.5", rounded to two decimals with midpoints away
                                    ' from zero.
                                    SourceReport.SetItem(li_tmpRow, "rate1", Math.Round(lo_ss.ssVATRates(arr_vatcode(li_index - 1)).svRate * 100, 2, MidpointRounding.AwayFromZero).ToString)
                                ElseIf [cchar] = "N" Or [cchar] = "U" Then
                                    SourceReport.SetItem(li_tmpRow, "rate1", 0.ToString)
                                End If
                            ElseIf tchar = "U" Then
                                If [cchar] = "H" Or [cchar] = "R" Or [cchar] = "U" Then
                                    SourceReport.SetItem(li_tmpRow, "rate1", Math.Round(lo_ss.ssVATRates(arr_vatcode(li_index - 1)).svRate * 100, 2, MidpointRounding.AwayFromZero).ToString)
                                ElseIf [cchar] = "N" Then
                                    SourceReport.SetItem(li_tmpRow, "rate1", 0.ToString)
                                End If
                            End If
                        End If
                        GC.Collect()
                        li_row = li_row + 1

                    Next li_index
                Next tchar
            Next [cchar]

            SourceReport.ResetUpdateStatus()
            ' Returns the last inserted row number, which is 200 after a full run, or 1 if a stop
            ' was requested.
            Return li_tmpRow
        Finally
            If Not lo_ss Is Nothing Then
                ' `lo_ss` is a COM object from the toolkit, so it is fully released here rather
                ' than left for the garbage collector alone.
                Runtime.InteropServices.Marshal.FinalReleaseComObject(lo_ss)
                lo_ss = Nothing
            End If
            GC.Collect()
        End Try

    End Function
End Class
