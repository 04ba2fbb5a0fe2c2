' Lays out a DataWindow report as a detail form and sets up how it saves to several tables.
' Controls with a positive position are placed left to right in fixed-width character blocks and
' wrap to new rows. Each placed control gets uniform fonts, theme colours, tab order, required
' flags and default values, and controls with a negative position are hidden.
' GenerateDetailDataStore drives everything; ApplyStyles only forwards to it. Layout changes are
' batched between the two SetModifyDelay calls, and the multi-table update settings are built
' afterwards from each control's update table, the column's DBName and a primary-key lookup.
Imports WeldaVan.DataWindow
Imports WeldaVan.Resources

Namespace DataWindow.Styles
    Public Class DwDetailStyle
        Inherits DwStyle

        Public Overrides Function ApplyStyles(dw As IDataWindow, dwName As String, context As String) As DataStore
            Return GenerateDetailDataStore(dw, dwName, context)
        End Function

        ''' <summary>
        ''' Builds one update entry per distinct update table named by the layout controls. It fills
        ''' each entry's updateable and key columns, then orders the entries so that a table whose
        ''' columns copy from another table's columns comes after that table. Returns Nothing when
        ''' no control names an update table.
        ''' </summary>
        Private Function GetMultiTableUpdates(report As DataStore, layoutControls As List(Of DwDetailStyleLayoutControl)) As List(Of UpdateCharacteristics)
            Dim detailUpdates As New List(Of UpdateCharacteristics)
            ' Reused as a scratch variable by every loop below; "dba" is the schema assumed when
            ' an update table has no schema prefix.
            Dim detailSchema As String = "dba"
            Dim detailTable As String
            Dim masterTable As String
            Dim column As String
            Dim masterTables As New HashSet(Of String)

            For Each cn As DwDetailStyleLayoutControl In layoutControls
                ' Table names are trimmed and lowercased, so " Dba.Orders " and "dba.orders" fall
                ' into one entry.
                detailTable = Trim(LCase(cn.UpdateTable))
                If Trim(detailTable) = "" Then
                    Continue For
                End If

                ' Only the first two dot-separated parts are used: "s.t.x" becomes schema "s",
                ' table "t".
                If detailTable.Contains(".") = True Then
                    Dim ls(-1) As String
                    ls = Split(detailTable, ".")

                    detailSchema = ls(0)
                    detailTable = ls(1)
                Else
                    detailSchema = "dba"
                End If


                ' Looking up by the full "schema.table" name keeps one entry per table even when
                ' many controls name it.
                Dim multi As UpdateCharacteristics = detailUpdates.FirstOrDefault(Function(x) x.Table = detailSchema & "." & detailTable)

                If multi Is Nothing Then
                    multi = New UpdateCharacteristics
                    multi.Table = detailSchema & "." & detailTable
                    multi.KeyColumns = New List(Of String)
                    multi.UpdateableColumns = New List(Of String)
                    multi.UpdateKeyInPlace = False
                    multi.WhereOption = UpdateType.KeySearchOnly

                    ' Inserting at the front leaves the entries in reverse order of first
                    ' appearance, and tables without dependencies keep that order in the result.
                    detailUpdates.Insert(0, multi)
                End If
            Next

            If detailUpdates.Count = 0 Then
                Return Nothing
            End If

            For Each layoutControl As DwDetailStyleLayoutControl In layoutControls
                ' Only column controls have a DBName, so computed fields and text controls are
                ' skipped here even if they named an update table.
                If report.GetControlType(layoutControl.Name) <> ControlType.ColumnControl Then
                    Continue For
                End If

                Dim desc As String = report.Describe(layoutControl.Name & ".DBName")

                Dim parts(-1) As String
                parts = Split(desc, ".")

                ' A DBName of the form "table.column" is required; anything else is ignored
                ' silently.
                If parts.Count = 2 Then
                    masterTable = parts(0)
                    column = parts(1)

                    ' Columns bound to a table that is not an update table are not saved by this
                    ' service. DBName holds no schema, so the entry is found by its bare table name.
                    Dim multi As UpdateCharacteristics = detailUpdates.FirstOrDefault(Function(x) Split(x.Table, ".")(1) = masterTable)

                    If multi Is Nothing Then
                        Continue For
                    End If
                    ' This is the entry's own list, so adding to it fills the entry in place.
                    Dim ts_keys As List(Of String) = multi.UpdateableColumns
                    ts_keys.Add(layoutControl.Name)

                    If layoutControl.CopyColumn <> "" Then
                        multi.AddCopyColumn(layoutControl.CopyColumn, layoutControl.Name)
                    End If
                Else
                    'Don't want to throw an error here because DW Designer does not give enough information to figure out which column caused the issue
                End If
            Next

            'get foreign key relationships for the update tables.  
            '-Keep adding columns until all columns from the update table have been found.
            '-Do not want to allow the tables in the detail layout to point to each other
            Dim detailMasters As New Dictionary(Of String, HashSet(Of String))

            ' One DataStore is reused for every table's primary-key lookup and is disposed in the
            ' Finally block even if a lookup throws.
            Dim rc_list As New DataStore("d_system_dbcolumn_pkeys", App.SharedInstance)
            Try
                For Each kvp As UpdateCharacteristics In detailUpdates
                    Dim key_columns As List(Of String) = kvp.KeyColumns

                    Dim parts(-1) As String
                    parts = Split(kvp.Table, ".")

                    If parts.Count = 2 Then
                        detailSchema = parts(0)
                        detailTable = parts(1)
                    Else
                        Continue For
                    End If

                    Dim rowCount As Integer = 0

                    rowCount = rc_list.Retrieve(detailSchema, detailTable)

                    ' An empty key lookup skips only this table. It keeps an empty key list and
                    ' no masters.
                    If rc_list.RowCount < 1 Then
                        Continue For
                    End If

                    ' Each updateable column whose DBName column and table match a row of the key
                    ' lookup becomes a key column of the entry.
                    For Each col As String In kvp.UpdateableColumns

                        Dim desc As String = report.Describe(col & ".DBName")

                        Dim ls_parts(-1) As String
                        ls_parts = Split(desc, ".")

                        If ls_parts.Count = 2 Then
                            masterTable = ls_parts(0)
                            column = ls_parts(1)
                        Else
                            Continue For
                        End If

                        'find the column in the system dbcolumn datastore
                        rowCount = rc_list.FindRow("lower(column_name) = '" & LCase(column) & "'" & _
                                                   " AND lower(table_name) = '" & LCase(masterTable) & "'", 1, rc_list.RowCount)
                        ' FindRow returns 0 when no row matches; a negative result is not treated
                        ' as a match either.
                        If rowCount >= 1 Then


                            'master table column.  Add the table to the detail layout structure

                            key_columns.Add(col)
                        End If


                        'find any columns bound to the same master table
                        Dim copyColumnName As String = layoutControls.First(Function(x) x.Name = col).CopyColumn

                        ' Builds detailMasters: for the table a column is bound to, it records the
                        ' table of each copy column's DBName. Example: a column bound to B with a
                        ' copy column bound to A gives detailMasters("B") = {"A"}.
                        For Each layoutControl As DwDetailStyleLayoutControl In layoutControls.Where(Function(x) x.Name = col)
                            copyColumnName = layoutControl.CopyColumn

                            If Trim(copyColumnName) <> "" Then
                                If detailMasters.ContainsKey(masterTable) = False Then
                                    detailMasters.Add(masterTable, New HashSet(Of String))
                                End If

                                Dim desc2 As String = report.Describe(copyColumnName & ".DbName")

                                Dim parts2(-1) As String
                                parts2 = Split(desc2, ".")

                                If parts2.Count = 2 Then
                                    If detailMasters(masterTable).Contains(parts2(0)) = False Then
                                        detailMasters(masterTable).Add(parts2(0))
                                    End If
                                Else
                                    Continue For
                                End If
                            End If
                        Next
                    Next

                Next
            Finally
                If rc_list IsNot Nothing Then
                    rc_list.Dispose()
                End If
            End Try

            ' Entries whose bare table has no copy dependencies are accepted first. The rest are
            ' left for the loop below.
            Dim dataWindowUpdates As New List(Of UpdateCharacteristics)
            For Each kvp As UpdateCharacteristics In detailUpdates
                Dim parts(-1) As String
                parts = Split(kvp.Table, ".")

                If parts.Count = 2 Then
                    detailSchema = parts(0)
                    detailTable = parts(1)
                Else
                    Continue For
                End If

                ' The key is the DBName table as the report describes it, while detailTable is
                ' lowercased, so a match depends on both having the same case.
                If detailMasters.ContainsKey(detailTable) = False Then
                    dataWindowUpdates.Add(kvp)
                End If
            Next

            ' Removes the accepted entries so that only dependent tables stay in detailUpdates.
            detailUpdates.RemoveAll(AddressOf dataWindowUpdates.Contains)

            'remove any reference to the master table in the detail update columns
            'if the master table is in the detail layout and gets deleted from the report, then the custom update will still insist
            'that the reference remain
            Dim loop_count As Integer = 1
            ' Each pass accepts an entry once every table it copies from is already accepted.
            ' Additions made earlier in a pass count for later entries in that pass. Example: B
            ' depends on A, and C depends on B. If C is checked before B in a pass, C waits for
            ' the next pass. Entries that never resolve, such as a table copying from itself or
            ' from a table with no entry, are left out after 50 passes.
            Do
                For Each kvp As UpdateCharacteristics In detailUpdates
                    Dim invalidTable As Boolean = False

                    Dim parts(-1) As String
                    parts = Split(kvp.Table, ".")

                    If parts.Count = 2 Then
                        detailSchema = parts(0)
                        detailTable = parts(1)
                    Else
                        Continue For
                    End If

                    ' Every entry still in detailUpdates reached it because its table is a key of
                    ' detailMasters, so this indexer finds the key.
                    For Each layoutTable As String In detailMasters(detailTable)
                        Dim [single] As UpdateCharacteristics = dataWindowUpdates.FirstOrDefault(Function(x) Split(x.Table, ".")(1) = layoutTable)
                        If [single] Is Nothing Then
                            invalidTable = True
                            Exit For
                        End If
                    Next

                    If invalidTable = False Then
                        dataWindowUpdates.Add(kvp)
                    End If

                Next

                'remove the additions from the detail updates list
                detailUpdates.RemoveAll(Function(x) dataWindowUpdates.Contains(x))

                ' The loop ends as soon as every entry has been accepted; otherwise the pass limit
                ' below ends it.
                If detailUpdates.Count = 0 Then
                    Exit Do
                End If

                loop_count += 1

                If loop_count > 50 Then
                    Exit Do
                End If
            Loop

            ' The result lists dependency-free tables first, then dependent ones in the order they
            ' resolved.
            Return dataWindowUpdates

        End Function

        ''' <summary>
        ''' Collects column, computed-field and text controls, in that order, each wrapped with the
        ''' layout settings read for dwName.
        ''' </summary>
        Private Function GetDetailLayoutControls(ao_report As IDataWindow, dwName As String) As List(Of DwDetailStyleLayoutControl)
            Dim ids As New List(Of DwDetailStyleLayoutControl)

            For Each o As KeyValuePair(Of String, BaseDataWindowChild) In ao_report.GetControlObjects(ControlType.ColumnControl)
                ids.Add(New DwDetailStyleLayoutControl(ao_report, DirectCast(o.Value, DWColumn), dwName))
            Next


            For Each cmp As KeyValuePair(Of String, BaseDataWindowChild) In ao_report.GetControlObjects(ControlType.ComputedFieldControl)
                ids.Add(New DwDetailStyleLayoutControl(ao_report, DirectCast(cmp.Value, DWComputedColumn), dwName))
            Next

            For Each t As KeyValuePair(Of String, BaseDataWindowChild) In ao_report.GetControlObjects(ControlType.TextControl)
                ids.Add(New DwDetailStyleLayoutControl(ao_report, DirectCast(t.Value, DWText), dwName))
            Next

            Return ids
        End Function

        ''' <summary>
        ''' Places a field's label at the field's X and row Y with the field's width, and styles it
        ''' as a subtitle. The label text comes from the control's Title when that is not blank;
        ''' otherwise the label's current text is kept, trimmed.
        ''' </summary>
        Private Sub SetText(ds As DataStore, control As DwDetailStyleLayoutControl, text As DWText, x As Integer, y As Integer, width As Integer)
            ds.Modify(text.Name & ".X='" & x & "'")
            ds.Modify(text.Name & ".Y='" & y & "'")
            ds.Modify(text.Name & ".Width='" & width & "'")
            ds.Modify(text.Name & ".alignment=" & 0)

            ' DataWindow colours are OLE colour integers, so the theme colour is converted first.
            ds.Modify(text.Name & ".color=" & System.Drawing.ColorTranslator.ToOle(Config.ActiveTheme.SubtitleForegroundColour))

            ds.Modify(text.Name & ".height='80'")

            ds.Modify(text.Name & ".font.face='Calibri Light'")
            ds.Modify(text.Name & ".font.height=-12")
            ds.Modify(text.Name & ".font.weight=400")
            ds.Modify(text.Name & ".font.family=2")
            ds.Modify(text.Name & ".font.pitch=2")
            ds.Modify(text.Name & ".font.charset=0")

            Dim ls_title As String
            If control.Title IsNot Nothing AndAlso Trim(control.Title) <> "" Then
                ls_title = control.Title
            Else
                ls_title = Trim(ds.Describe(text.Name & ".text"))
            End If

            SetText(ds, text.Name, ls_title)
        End Sub

        ''' <summary>
        ''' Writes text into a DataWindow text control, dropping one trailing colon so "Name:" shows
        ''' as "Name".
        ''' </summary>
        Private Sub SetText(ds As DataStore, controlName As String, ls_text As String)
            If ls_text.Length > 0 AndAlso ls_text.Last() = ":" Then
                'remove the : for detail headers
                ls_text = ls_text.Substring(0, ls_text.Length - 1)
            End If

            ' Escapes quotes and tabs with the DataWindow tilde syntax so that the quoted Modify
            ' string stays intact.
            ls_text = Replace(ls_text, "'", "~'")
            ls_text = Replace(ls_text, vbTab, "~t")

            ds.Modify(controlName & ".text='" & ls_text & "'")
        End Sub

        Public Function GenerateDetailDataStore(dw As IDataWindow, dwName As String, context As String) As DataStore

            ' A t_layout text control whose tag contains "skip;" (in any case) opts the report
            ' out, and it is returned untouched.
            If dw.GetControls.Contains("t_layout") = True AndAlso LCase(dw.GetControlObject(Of DWText)("t_layout").Tag).Contains("skip;") Then
                Return dw
            End If

            ' Text controls are kept apart: they are never hidden by position, and their titles
            ' are written after the layout.
            Dim includeColumns As Dictionary(Of String, BaseDataWindowChild) = dw.GetControlObjects(ControlType.TextControl)

            Dim rw As DataStore = dw

            'set the layout controls to invisible
            'this is done in two separate loops to make the logic easier to read
            rw.SetModifyDelay(True)

            Dim controlList As New List(Of String)

            ' The layout settings are read for the DataWindow object currently assigned to rw, not
            ' for the dwName argument.
            Dim layoutControls As List(Of DwDetailStyleLayoutControl) = GetDetailLayoutControls(rw, rw.DataWindowObject)

            ' Only controls with a negative position are hidden; controls with position 0 are
            ' neither hidden nor placed.
            For Each layoutControl As DwDetailStyleLayoutControl In layoutControls.Where(Function(x) x.Position < 0 AndAlso Not includeColumns.ContainsKey(x.Name))
                Dim visible_value As String = rw.Describe(layoutControl.Name & ".visible")
                ' A visible value that contains a tab is an expression and is left as it is, as is
                ' a control that is already hidden.
                If visible_value <> "0" And Not visible_value.Contains(vbTab) Then
                    rw.Modify(layoutControl.Name & ".visible='0'")
                    If rw.GetControls().Contains(layoutControl.Name & "_t") Then
                        rw.Modify(layoutControl.Name & "_t.visible='0'")
                    End If
                End If
            Next

            ' All sizes are in report units. One character block is fieldWidth wide.
            Dim widthBlock As Integer = 39 'size for a character block
            Dim fieldWidth As Integer = 90
            Dim fieldSpacing As Integer = 50

            Dim lineHeight As Integer = 172
            Dim textDropOffset As Integer = 88
            Dim lineBaseHeight As Integer = 60

            ' 90*25 + 50*3 + 1 = 2401. The wrap threshold is 2401 + 900 = 3301.
            Dim columnWidth As Integer = fieldWidth * 25 + fieldSpacing * 3 + 1
            Dim columnTriggerWidth As Integer = columnWidth + fieldWidth * 10

            Dim tabSequence As Integer = 0

            Dim columnPosition As Integer = 0
            ' Starting at 1 means a new line before any field has been placed still moves down one
            ' full line height, from Y 30 to 202.
            Dim maxBlockHeight As Integer = 1
            Dim startLinePosition As Integer = 30
            Dim nextFieldPosition As Integer = 0

            ' Controls are placed in ascending Position order.
            For Each layoutControl As DwDetailStyleLayoutControl In layoutControls.Where(Function(x) x.Position > 0).OrderBy(Function(x) x.Position)
                Dim lb_newLine As Boolean = False

                If layoutControl.StartNextBlock = True Then
                    ' Moves to a 900-unit block boundary, adding 100 for each earlier block.
                    ' Example: X 950 with a previous width of 180 gives 950 + 180 + 50 = 1180, div
                    ' 1, so X becomes 1000. A position that falls exactly on a boundary is left
                    ' alone.
                    If (columnPosition + nextFieldPosition + fieldSpacing) Mod (fieldWidth * 10) > 0 Then
                        Dim div As Integer = (columnPosition + nextFieldPosition + fieldSpacing) \ (fieldWidth * 10)

                        columnPosition = div * (fieldWidth * 10) + div * 2 * fieldSpacing

                        lb_newLine = True
                    End If
                End If

                ' Wraps when the field is forced onto a new line or when its right edge would pass
                ' 3301. The new row begins below the tallest block of the previous row.
                If layoutControl.StartNewLine = True Or columnPosition + nextFieldPosition + fieldWidth * layoutControl.BlockWidth > columnTriggerWidth Then
                    columnPosition = fieldSpacing
                    nextFieldPosition = 0
                    startLinePosition = startLinePosition + lineHeight * (maxBlockHeight)
                    maxBlockHeight = 0

                    lb_newLine = True
                End If

                ' Otherwise the field goes after the previous one with a gap of fieldSpacing, so
                ' the first field of the report lands at X 50.
                If Not lb_newLine Then
                    columnPosition = columnPosition + (nextFieldPosition + fieldSpacing)
                End If

                ' The counter rises by 10 for every placed control, even for ones that end up with
                ' tab sequence 0.
                tabSequence = tabSequence + 10

                Dim dw_text As DWText
                Dim t_name As String = layoutControl.Name & "_t"
                If rw.GetControls.Contains(t_name) Then
                    dw_text = rw.GetControlObject(Of DWText)(t_name)
                Else
                    dw_text = Nothing
                End If

                ' Width is 90 per block. Past 10 blocks, 50 is added for each extra ten blocks:
                ' BlockWidth 20 gives 1800 + 50 = 1850, and 15 gives 1350 + 25 = 1375.
                nextFieldPosition = fieldWidth * layoutControl.BlockWidth
                If layoutControl.BlockWidth > 10 Then
                    Console.WriteLine(layoutControl.Name & " extra padding: " & CStr(fieldWidth / 10 * fieldSpacing))
                    nextFieldPosition = nextFieldPosition + (((layoutControl.BlockWidth / 10) - 1) * fieldSpacing)
                End If

                If dw_text IsNot Nothing Then
                    SetText(rw, layoutControl, dw_text, columnPosition, startLinePosition, nextFieldPosition)
                End If

                rw.Modify(layoutControl.Name & ".X='" & columnPosition & "'")
                ' The field sits textDropOffset below its label, which is placed at
                ' startLinePosition.
                rw.Modify(layoutControl.Name & ".Y='" & startLinePosition + textDropOffset & "'")
                rw.Modify(layoutControl.Name & ".Width='" & nextFieldPosition & "'")

                rw.Modify(layoutControl.Name & ".font.face='Calibri'")
                rw.Modify(layoutControl.Name & ".font.height=-10")
                rw.Modify(layoutControl.Name & ".font.weight=400")
                rw.Modify(layoutControl.Name & ".font.family=2")
                rw.Modify(layoutControl.Name & ".font.pitch=2")
                rw.Modify(layoutControl.Name & ".font.charset=0")

                ' The field's height spans its rows: BlockHeight 1 gives 60, and BlockHeight 2
                ' gives 60 + 172 = 232.
                Dim newLineBlockHeight = lineBaseHeight + (layoutControl.BlockHeight - 1) * lineHeight

                If maxBlockHeight < layoutControl.BlockHeight Then
                    maxBlockHeight = layoutControl.BlockHeight
                End If

                rw.Modify(layoutControl.Name & ".height='" & newLineBlockHeight & "'")

                ' Controls that already take focus get a new tab sequence following the layout
                ' order. The others are set to 0, so they never take focus.
                Dim ls_tab As String = rw.Describe(layoutControl.Name & ".TabSequence")
                If IsNumeric(ls_tab) AndAlso CInt(ls_tab) > 0 Then
                    rw.Modify(layoutControl.Name & ".TabSequence=" & tabSequence)
                Else
                    rw.Modify(layoutControl.Name & ".TabSequence=0")
                End If

                rw.Modify(layoutControl.Name & ".alignment=" & 0)

                rw.Modify(layoutControl.Name & ".color=" & System.Drawing.ColorTranslator.ToOle(Config.ActiveTheme.ForegroundColour))

                SetRequired(rw, layoutControl)

                SetDefaultValue(rw, layoutControl)

                If layoutControl.Visible = False Then
                    rw.Modify(layoutControl.Name & ".Visible=0")
                End If
            Next

            ' The detail band ends one row of the tallest block below the last row's top. Example:
            ' last row at Y 30 with maxBlockHeight 1 gives 202.
            rw.Modify("DataWindow.Detail.Height=" & startLinePosition + lineHeight * maxBlockHeight)

            'set all of the text objects
            For Each layoutControl As DwDetailStyleLayoutControl In layoutControls.Where(Function(x) includeColumns.ContainsKey(x.Name))
                If Not String.IsNullOrWhiteSpace(layoutControl.Title) Then
                    SetText(rw, layoutControl.Name, layoutControl.Title)
                End If
            Next

            ' Ends the batch so that the queued changes apply before the updates read DBName and
            ' Type through Describe.
            rw.SetModifyDelay(False)

            Dim updateCharacteristics As List(Of UpdateCharacteristics) = GetMultiTableUpdates(rw, layoutControls)

            ' Multi-table updating is switched on only when at least one table's entry resolved.
            ' Each entry is registered under its "schema.table" name.
            If updateCharacteristics IsNot Nothing AndAlso updateCharacteristics.Count > 0 Then
                rw.Table.PerformMultiTableUpdates = True

                For Each layoutTable As UpdateCharacteristics In updateCharacteristics
                    rw.Table.MultiTableUpdateService.UpdateCharacteristics.Add(layoutTable.Table, layoutTable)
                Next
            End If

            Return rw
        End Function

        ''' <summary>
        ''' Sets the initial value of column controls only. Quotes and tabs are escaped the same way
        ''' as for text.
        ''' </summary>
        Private Sub SetDefaultValue(report As DataStore, control As DwDetailStyleLayoutControl)
            If control.DefaultValue IsNot Nothing And Trim(control.DefaultValue) <> "" Then
                If report.Describe(control.Name & ".Type") = "column" Then
                    Dim defaultValue As String = control.DefaultValue
                    defaultValue = Replace(defaultValue, "'", "~'")
                    defaultValue = Replace(defaultValue, vbTab, "~t")

                    report.Modify(control.Name & ".Initial='" & defaultValue & "'")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Marks a required column as required in whichever edit style it uses. Styles other than
        ''' these four are left unchanged.
        ''' </summary>
        Private Sub SetRequired(report As DataStore, control As DwDetailStyleLayoutControl)
            If control.Required = True AndAlso report.Describe(control.Name & ".Type") = "column" Then
                Dim type As String = report.Describe(control.Name & ".Edit.Style")

                Select Case type
                    Case "edit"
                        report.Modify(control.Name & ".Edit.Required='yes'")
                    Case "dddw"
                        report.Modify(control.Name & ".dddw.Required='yes'")
                    Case "ddlb"
                        report.Modify(control.Name & ".ddlb.Required='yes'")
                    Case "editmask"
                        report.Modify(control.Name & ".EditMask.Required='yes'")
                End Select
            End If
        End Sub
    End Class
End Namespace
