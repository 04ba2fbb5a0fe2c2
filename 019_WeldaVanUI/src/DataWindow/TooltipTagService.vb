' Reads semicolon-separated key=value settings from the Tag of objects in a bound DataWindow
' control and turns clicks and cell edits into actions: opening web addresses, running lookups,
' firing XML events, showing HTML or text editors, opening CRM records and reports, and reloading
' child dropdowns. The private handlers on the WithEvents field forward to the overridable Click
' and ItemChanged methods. Click filters the object type, parses the tag once, then passes the
' same dictionary through each check in a fixed order. Several of these checks can be switched off
' machine-wide by a registry value of "0", and the search lookup shares the UrlTag switch with the
' URL opener.
Imports System.Diagnostics.CodeAnalysis
Imports Sybase.DataWindow
Imports WeldaVan.UI.CRM.Search
Imports WeldaVan.DataWindow
Imports System.ComponentModel
Imports WeldaVan.UI.BackwardsCompatibleWindow
Imports WeldaVan.UI.CRM.General
Imports WeldaVan.UI.Forms
Imports Microsoft.Win32
Imports System.Windows.Forms

Namespace DataWindow
    ''' <summary>
    ''' Holds no state except the bound DataWindow; tags are parsed again through Describe on every
    ''' event, so a Tag changed at run time takes effect on the next click.
    ''' </summary>
    Public Class TooltipTagService
        ''' <summary>
        ''' Per-feature switches live under this machine-wide key and are read on every event. Only
        ''' the exact text "0" turns a feature off: a missing value yields the "1" default, and a
        ''' missing key yields Nothing, which VB compares as an empty string.
        ''' </summary>
        Protected Const REGISTRYLOCATION As String = "HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVanFramework\DataWindow\TooltipTags"

        ''' <summary>
        ''' Assigning the WithEvents field also moves the Click and ItemChanged handlers to the new
        ''' control; the effect is the same as the DataWindow property setter, but the scope is
        ''' limited to the assembly.
        ''' </summary>
        Friend Sub SetDataWindow(ByVal ao_dataWindow As WeldaVan.UI.DataWindow.DataWindowControl)
            _dataWindow = ao_dataWindow
        End Sub

        ''' <summary>
        ''' Declared WithEvents so the Handles clauses below attach to whichever control is
        ''' assigned; assigning Nothing detaches them.
        ''' </summary>
        Private WithEvents _dataWindow As DataWindowControl
        ''' <summary>
        ''' The DataWindow to associate the Tooltip tagging service with.
        ''' </summary>
        Public Property DataWindow() As DataWindowControl
            Get
                Return _dataWindow
            End Get
            Set(ByVal value As DataWindowControl)
                _dataWindow = value
            End Set
        End Property

        ''' <summary>
        ''' Objects that are not listed by GetControls, or that are not found by GetControlObject,
        ''' end quietly. Every check then runs in this order against the same dictionary and returns
        ''' early when its own keys are absent, so one Tag can start several actions in a single
        ''' click.
        ''' </summary>
        Public Overridable Sub Click(ByVal ai_row As Integer, ByVal as_column As String)
            If Not DataWindow.GetControls.Contains(as_column) Then Return

            Dim lo_dwObject As BaseDataWindowChild

            Try
                ' Get control object from dataWindow.
                lo_dwObject = DataWindow.GetControlObject(Of BaseDataWindowChild)(as_column)
            Catch ex As KeyNotFoundException
                Return
            End Try

            ' Get tooltip tags set on the object.
            If CanPickupTag(lo_dwObject) = False Then Return


            ' Keys are trimmed and lowercased; values are kept exactly as written, including
            ' spaces.
            Dim tags = GetTags(lo_dwObject)


            CheckTagForUrl(ai_row, lo_dwObject, tags)
            CheckTagForSearch(ai_row, lo_dwObject, tags)
            CheckTagForXmlEvent(ai_row, lo_dwObject, tags)
            CheckTagForHtml(ai_row, lo_dwObject, tags)
            CheckTagForTextEditor(ai_row, lo_dwObject, tags)
            CheckTagForRecordLink(ai_row, lo_dwObject, tags)
            CheckTagForLoadReport(ai_row, lo_dwObject, tags)
        End Sub

        ''' <summary>
        ''' For data rows, fires the registered event named by XMLEventName. Unless the event sets
        ''' cancel to "1", a non-empty return string is written into XMLTargetColumn. Errors go to
        ''' the shared exception manager rather than to the caller.
        ''' </summary>
        Protected Overridable Sub CheckTagForXmlEvent(ByVal ai_row As Integer, ByVal ao_dwObject As BaseDataWindowChild, ByVal tags As System.Collections.Generic.Dictionary(Of String, String))
            Dim ls_value As String, ls_eventName As String, ls_targetColumn As String

            ' DataWindow rows are numbered from 1, so a value of 0 or less means no data row was
            ' under the pointer; each row-based check below has the same guard.
            If ai_row <= 0 Then Return

            ls_eventName = GetTagValue(tags, "XMLEventName")
            ' Whitespace-only values are normalised to empty, so the single check below covers
            ' Nothing, "" and blanks.
            If String.IsNullOrWhiteSpace(ls_eventName) Then ls_eventName = ""

            ls_targetColumn = GetTagValue(tags, "XMLTargetColumn")
            If String.IsNullOrWhiteSpace(ls_targetColumn) Then ls_targetColumn = ""

            If ls_eventName = "" Then Return
            Try
                Dim context = DataWindow.GetContext
                ' Example: context "orders" and XMLEventName "price" give the handler
                ' "orders.xmlevent.price"; an unregistered handler ends the method here with no
                ' message.
                Dim handler = context & ".xmlevent." & ls_eventName

                If Config.GetCrmEventManager.IsRegisteredEvent(handler) = False Then Return


                Dim loEventMsg As New XmlApi.EventMessage

                ' The target cell's current value is seeded as returnstring and cancel starts at
                ' "0"; both keys carry the same context prefix as the handler.
                loEventMsg.ClearData()
                loEventMsg.SetDataString(context & ".returnstring", Me.DataWindow.GetItem(ai_row, ls_targetColumn))
                loEventMsg.SetDataString(context & ".cancel", "0")

                Config.GetCrmEventManager.GetCrmEventManager.ProcessEvent(handler)

                ' A handler that sets cancel to "1" leaves the DataWindow untouched.
                If loEventMsg.GetDataValueString(context & ".cancel") = "1" Then Return

                ' The function should have set the returnstring quantity so read it and set into the dw.
                ls_value = loEventMsg.GetDataValueString(context & ".returnstring")
                ' Only set value if it is greater than zero, otherwise leave dw value.
                If ls_value > "" And ls_targetColumn > "" Then Me.DataWindow.SetItem(ai_row, ls_targetColumn, ls_value)
            Catch ex As Exception
                ErrorHandler.ExceptionManager.HandleError(ex)
                Return
            End Try
        End Sub

        ''' <summary>
        ''' Opens the report named by ReportId through an "openreport" WindowAction. Args supplies
        ''' the arguments and Title the caption, and either may reference columns of the clicked row
        ''' in braces.
        ''' </summary>
        Protected Overridable Sub CheckTagForLoadReport(ByVal ai_row As Integer, ByVal ao_dwObject As BaseDataWindowChild, tags As Generic.Dictionary(Of String, String))
            Dim ls_tagExpression As String, li_len As Integer, ls_value As String, ls_colName As String, lo_loadReportAction As WindowAction

            If ai_row <= 0 Then Return


            Dim reportDef = GetTagValue(tags, "ReportId")
            If String.IsNullOrWhiteSpace(reportDef) Then Return

            Dim args = GetTagValue(tags, "Args")
            If String.IsNullOrWhiteSpace(args) Then args = ""

            Dim title = GetTagValue(tags, "Title")
            ' The title falls back to the report id, so the title loop below always has text to
            ' work on.
            If String.IsNullOrWhiteSpace(title) Or Trim(title) = "" Then title = reportDef

            Try
                Dim argValueList = New List(Of String)

                ' AcceptText commits any pending edit, so GetItem below sees what the user has
                ' just typed.
                Me.DataWindow.AcceptText()
                li_len = Len(args)
                If li_len > 0 Then
                    ' Args is split on commas; an item wrapped in braces is replaced by that
                    ' column's value in the clicked row, and any other item passes through.
                    ' Example: "{cust_id},A" with cust_id 17 gives "17,A". Items are not trimmed,
                    ' so " {x}" stays literal.
                    Dim ls_args = args.Split(","c)
                    For i As Integer = 0 To ls_args.Length - 1
                        ls_tagExpression = ls_args(i)
                        If Left(ls_tagExpression, 1) = "{" And Right(ls_tagExpression, 1) = "}" Then
                            argValueList.Add(Me.DataWindow.GetItem(ai_row, Mid(ls_tagExpression, 2, Len(ls_tagExpression) - 2)))
                        Else
                            argValueList.Add(ls_tagExpression)
                        End If
                    Next

                End If

                li_len = Len(title)
                If li_len > 0 Then
                    ' Each "{" starts a piece whose text up to the first "}" is a column name;
                    ' that column's value replaces it and the rest of the piece is kept. Example:
                    ' "Order {ord_no} for {cust}" with ord_no 5 and cust "A1" gives "Order 5 for
                    ' A1". A piece with no "}" gives Mid a negative length, which raises an error
                    ' handled by the Catch.
                    Dim ls_titleParams = title.Split("{"c)
                    title = ls_titleParams(0)
                    For i As Integer = 1 To ls_titleParams.Length - 1
                        ls_colName = Mid(ls_titleParams(i), 1, InStr(ls_titleParams(i), "}") - 1)
                        ls_value = Me.DataWindow.GetItem(ai_row, ls_colName)
                        title = title + ls_value + Mid(ls_titleParams(i), (InStr(ls_titleParams(i), "}") + 1))
                    Next
                End If

                lo_loadReportAction = New WindowAction
                lo_loadReportAction.SetWindowHandle(0)
                lo_loadReportAction.SetAction("openreport")
                lo_loadReportAction.SetParameter("reportid", reportDef)
                ' Resolved arguments are joined again with commas in their original order.
                lo_loadReportAction.SetParameter("args", String.Join(",", argValueList))
                lo_loadReportAction.SetParameter("title", title)
                lo_loadReportAction.DoAction()
            Catch ex As Exception
                ErrorHandler.ExceptionManager.HandleError(ex)
                Return
            End Try
        End Sub

        ''' <summary>
        ''' Runs after a cell edit; only pickable control types reach the dropdown reload. Unlike
        ''' Click, a failed GetControlObject is not caught here but falls to the handler in
        ''' _dataWindow_ItemChanged.
        ''' </summary>
        Public Overridable Sub ItemChanged(ByVal ai_row As Integer, ByVal as_column As String)
            ' Wait until DataWindow is bound and initialized.
            If Not DataWindow.GetControls.Contains(as_column) Then Return

            Dim lo_dwObject As BaseDataWindowChild

            lo_dwObject = DataWindow.GetControlObject(Of BaseDataWindowChild)(as_column)

            If CanPickupTag(lo_dwObject) Then
                CheckDwForPassingArgs(ai_row, lo_dwObject)
            End If

        End Sub

        ''' <summary>
        ''' Lowercases the requested name to match the keys written by GetTagsForDataWindow, so
        ''' callers can pass mixed case such as "XMLEventName". A missing key returns "" rather than
        ''' Nothing.
        ''' </summary>
        Public Shared Function GetTagValue(ByVal ao_tags As Generic.Dictionary(Of String, String), ByVal as_argName As String) As String
            Dim ls_key As String = LCase(as_argName)

            If ao_tags.ContainsKey(ls_key) Then
                Return ao_tags(ls_key)
            Else
                Return ""
            End If

        End Function

        ''' <summary>
        ''' Only text boxes, check boxes, list boxes and the two dropdown kinds carry actionable
        ''' tags; any other control type returns False, so Click and ItemChanged ignore it.
        ''' </summary>
        Public Function CanPickupTag(ByVal ao_dataWindowObject As BaseDataWindowChild) As Boolean
            Select Case ao_dataWindowObject.GetControlType
                Case ControlType.TextBox, ControlType.CheckBox, ControlType.ListBox, ControlType.DropDownListBox, ControlType.DropDownDataWindow
                    Return True
            End Select
            Return False
        End Function

        Public Function GetTags(ByVal ao_object As BaseDataWindowChild) As Generic.Dictionary(Of String, String)

            Return GetTagsForDataWindow(Me.DataWindow, ao_object)
        End Function

        Public Shared Function GetTagsForDataWindow(ByVal dw As IDataWindow, ByVal ao_object As BaseDataWindowChild) As Generic.Dictionary(Of String, String)
            Dim ls_allTagDefs() As String = Split(dw.Describe(ao_object.Name & ".Tag"), ";")
            Dim ls_tagDef() As String
            Dim tags As New Generic.Dictionary(Of String, String)

            For Each ls_tagDefText As String In ls_allTagDefs
                ls_tagDef = Split(ls_tagDefText, "=", 2)

                If ls_tagDef.Count > 1 Then
                    If tags.ContainsKey(Trim(LCase(ls_tagDef(0)))) Then
                        tags(Trim(LCase(ls_tagDef(0)))) = ls_tagDef(1)
                    Else
                        tags.Add(Trim(LCase(ls_tagDef(0))), ls_tagDef(1))
                    End If
                End If
            Next

            Return tags
        End Function

        ''' <summary>
        ''' After an edit, reloads the child dropdown of ArgTargetColumn using the edited cell's new
        ''' value as its one retrieval argument. Example: editing country to "FR" with
        ''' ArgTargetColumn=region retrieves region's list with "FR". When ArgClearTargetColumn is
        ''' "1", the target cell is then set to null.
        ''' </summary>
        Protected Overridable Sub CheckDwForPassingArgs(ByVal ai_row As Integer, ByVal ao_dwObject As BaseDataWindowChild)
            Dim ls_passingArgs As String = Registry.GetValue(REGISTRYLOCATION, "PassingArgs", "1")
            If ls_passingArgs = "0" Then Return

            Dim ls_value As String

            Dim lo_childdw As DataWindowChild
            Dim tags = GetTags(ao_dwObject)

            If ai_row <= 0 Then Return

            Dim ls_targetColumn = GetTagValue(tags, "ArgTargetColumn")
            Dim ls_clearTargetColumn = GetTagValue(tags, "ArgClearTargetColumn")
            Dim ls_colName = ao_dwObject.Name

            ' A whitespace-only target means the control has no dependent dropdown.
            If Trim(ls_targetColumn) = "" Then Return
            Try
                DataWindow.AcceptText()

                ls_value = DataWindow.GetItem(ai_row, ls_colName)
                lo_childdw = DataWindow.GetChild(ls_targetColumn)
                ' A target without a child DataWindow ends here, so the clear step is skipped as
                ' well.
                If lo_childdw IsNot Nothing Then

                    ' The connection manager marks this transaction in use. After binding and
                    ' retrieval it is handed back by clearing InUse. Any error is
                    ' swallowed, so the ArgClearTargetColumn step still runs.
                    Dim ao_trans = DataWindow.GetConnectionManager.GetAvailableTransactionAndSetInUse
                    Try
                        lo_childdw.SetTransaction(ao_trans)
                        lo_childdw.Retrieve(ls_value)
                    Catch ex As Exception
                    Finally
                        If ao_trans IsNot Nothing Then ao_trans.InUse = False
                    End Try
                Else
                    Return
                End If

                ' Compared exactly with "1"; values are not trimmed, so "ArgClearTargetColumn= 1"
                ' does not clear.
                If ls_clearTargetColumn = "1" Then
                    DataWindow.SetItemNull(ai_row, ls_targetColumn)
                End If
            Catch ex As Exception
                ' Failures here are shown to the user directly, naming the target column, instead
                ' of going through the exception manager.
                System.Windows.Forms.MessageBox.Show("Error retriving drop down list using tag element." + ls_targetColumn + "." + vbCrLf + vbCrLf + ex.Message)
                Return
            End Try
        End Sub

        ''' <summary>
        ''' Opens a CRM record identified by RecordObjectType and RecordObjectId, each of which may
        ''' be a {column} reference. RecordOpco is uppercased and put in front of the id, so opco
        ''' "uk" and id "1001" pass "UK1001". Nothing opens unless both the type and the id are
        ''' non-blank after resolution.
        ''' </summary>
        Protected Overridable Sub CheckTagForRecordLink(ByVal ai_row As Integer, ByVal ao_dwObject As BaseDataWindowChild, tags As Generic.Dictionary(Of String, String))
            Dim ls_recordLink As String = Registry.GetValue(REGISTRYLOCATION, "RecordLink", "1")
            If ls_recordLink = "0" Then Return

            Dim ls_recordObjectType As String, ls_recordObjectId As String, ls_tagOpco As String

            ' The presence test uses the lowercase key directly because it does not go through
            ' GetTagValue.
            If ai_row > 0 And tags.ContainsKey("recordobjecttype") Then

                ls_recordObjectType = GetTagValue(tags, "RecordObjectType")
                ls_recordObjectId = GetTagValue(tags, "RecordObjectId")
                ls_tagOpco = GetTagValue(tags, "RecordOpco")

                If Left(ls_recordObjectType, 1) = "{" And Right(ls_recordObjectType, 1) = "}" Then
                    ls_recordObjectType = DataWindow.GetItem(ai_row, Mid(ls_recordObjectType, 2, Len(ls_recordObjectType) - 2))
                End If
                If Left(ls_recordObjectId, 1) = "{" And Right(ls_recordObjectId, 1) = "}" Then
                    ls_recordObjectId = DataWindow.GetItem(ai_row, Mid(ls_recordObjectId, 2, Len(ls_recordObjectId) - 2))
                End If
                If Left(ls_tagOpco, 1) = "{" And Right(ls_tagOpco, 1) = "}" Then
                    ls_tagOpco = DataWindow.GetItem(ai_row, Mid(ls_tagOpco, 2, Len(ls_tagOpco) - 2))
                End If

                If Trim(ls_recordObjectType) <> "" And Trim(ls_recordObjectId) <> "" Then

                    If ls_tagOpco <> "" Then ls_tagOpco = UCase(ls_tagOpco)

                    ' Trim runs on the combined text and removes only outer spaces; an empty opco
                    ' leaves just the id.
                    WindowAction.LoadRecordInWeldaVanCRM(ls_recordObjectType, Trim(ls_tagOpco & ls_recordObjectId), Nothing)

                End If
            End If

        End Sub

        ''' <summary>
        ''' Opens a web address taken from the clicked cell ("auto"), from a named column ("{col}")
        ''' or from the tag text itself. Values read from a column must be absolute http or https
        ''' addresses, while literal tag text is passed on as written.
        ''' </summary>
        Protected Overridable Sub CheckTagForUrl(ByVal ai_row As Integer, ByVal ao_dwObject As BaseDataWindowChild, tags As Generic.Dictionary(Of String, String))
            Dim ls_urlTag As String = Registry.GetValue(REGISTRYLOCATION, "UrlTag", "1")
            If ls_urlTag = "0" Then Return

            Dim ls_url As String = ""

            If ai_row > 0 AndAlso tags.ContainsKey("url") Then
            Else
                Return
            End If

            If tags.ContainsKey("url") = False Then Return

            ' A {column} name is looked up in lowercase.
            Dim value As String = GetTagValue(tags, "url")

            ' The "auto" keyword is matched regardless of case.
            If LCase(value) = "auto" Then
                ' Automatic use of value in associated dw column(table.column).  
                ' Used when the tooltip table.column is not written to by the dw
                ' and the column should be directly associated with the tooltip text value.
                ls_url = DataWindow.GetItemString(ai_row, ao_dwObject.Name)
                ' A cell value that is not a web link is dropped silently rather than reported.
                If Not IsWebLink(ls_url) Then ls_url = ""
            ElseIf Left(value, 1) = "{" And Right(value, 1) = "}" Then
                ' Get the column name by trimming off {}.
                Dim ls_urlColumn As String = Mid(LCase(value), 2, Len(value) - 2)

                Try
                    ' Get the value of the dw column.
                    ls_url = DataWindow.GetItemString(ai_row, ls_urlColumn)
                    If Not IsWebLink(ls_url) Then ls_url = ""
                Catch
                    ls_url = ""
                End Try
            Else
                If Len(value) > 0 And ai_row >= 0 Then
                    ' just use what is in the tag
                    ls_url = value
                End If
            End If

            If ls_url <> "" Then
                Try
                    ' Process.Start hands the string to the system's default handler; failures are
                    ' ignored, so nothing is shown when it cannot open.
                    System.Diagnostics.Process.Start(ls_url)
                Catch

                End Try
            End If

        End Sub

        Private Shared Function IsWebLink(ByVal as_value As String) As Boolean
            If String.IsNullOrWhiteSpace(as_value) Then Return False
            Dim lo_uri As Uri = Nothing
            If Not Uri.TryCreate(as_value.Trim(), UriKind.Absolute, lo_uri) Then Return False
            Return lo_uri.Scheme = Uri.UriSchemeHttp OrElse lo_uri.Scheme = Uri.UriSchemeHttps
        End Function

        ''' <summary>
        ''' Runs a lookup chosen by the tags and writes the chosen ids into LookupTargetIdColumn.
        ''' LookupObjectType "file" shows a file picker, any other type opens a search form for that
        ''' object type, and otherwise LookupReport opens a report-based search. Optional tags
        ''' control multi-select, appending, an operating-company filter, a column that receives the
        ''' returned type, and a code table of descriptions.
        ''' </summary>
        Protected Overridable Sub CheckTagForSearch(ByVal row As Integer, ByVal dwObject As BaseDataWindowChild, tags As Generic.Dictionary(Of String, String))
            Dim urlTag As String = Registry.GetValue(REGISTRYLOCATION, "UrlTag", "1")
            If urlTag = "0" Then Return

            If row <= 0 OrElse tags Is Nothing OrElse tags.Count <= 0 Then Return

            Dim lookupType = GetTagValue(tags, "LookupObjectType")

            Dim lookupTarget = GetTagValue(tags, "LookupTargetIdColumn")
            If Trim(lookupTarget) = "" Then Return

            Dim lookupTargetType = GetTagValue(tags, "LookupTargetTypeColumn")

            Dim ls_opcoFilter = GetTagValue(tags, "LookupOpcoFilter")

            Dim lookupReport = GetTagValue(tags, "LookupReport")
            Dim reportTitle = GetTagValue(tags, "ReportTitle")
            Dim setDescriptions = GetTagValue(tags, "SetDescriptions")

            If Trim(reportTitle) = "" Then reportTitle = lookupReport

            Dim format = GetTagValue(tags, "Format")

            Dim opCo As String = Nothing
            Dim suppliedOpCo As String
            Dim multiFlagText As String = GetTagValue(tags, "LookupMultiSelect")
            ' Each flag is true only for "true" after trimming and lowercasing. SetDescriptions is
            ' compared as written, so it must be exactly lowercase "true".
            If Trim(multiFlagText) = "" Then multiFlagText = "false"
            multiFlagText = LCase(Trim(multiFlagText))
            Dim multiFlag As Boolean = multiFlagText = "true"
            Dim setDwDescriptions As Boolean = setDescriptions = "true"
            Dim appendFlagText As String = GetTagValue(tags, "LookupMultiSelectAppend")
            If Trim(appendFlagText) = "" Then appendFlagText = "false"
            appendFlagText = LCase(Trim(appendFlagText))
            Dim appendFlag As Boolean = appendFlagText = "true"


            Try
                ' LookupOpcoFilter is either a {column} reference, whose name is kept in opCo so
                ' the value can be written back later, or a literal code.
                If Left(ls_opcoFilter, 1) = "{" AndAlso Right(ls_opcoFilter, 1) = "}" Then
                    opCo = Mid(ls_opcoFilter, 2, Len(ls_opcoFilter) - 2)
                    suppliedOpCo = DataWindow.GetItem(row, opCo)
                ElseIf ls_opcoFilter <> "" Then
                    suppliedOpCo = ls_opcoFilter
                Else
                    suppliedOpCo = ""
                End If
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(Config.ParentForm, "Unable to show search window: Error getting the Operating Company code." + ControlChars.NewLine + ControlChars.NewLine + ex.Message)
                Return
            End Try

            ' The file branch is matched case-sensitively, writes the chosen path and returns
            ' before any of the post-processing below.
            If lookupType = "file" AndAlso lookupTarget <> "" Then
                Dim fileOpenDialog As OpenFileDialog = New OpenFileDialog
                Dim sInitialDirectory As String
                Dim fileName As String
                fileOpenDialog.Title = My.Application.Info.ProductName
                fileOpenDialog.InitialDirectory = sInitialDirectory
                fileOpenDialog.FileName = fileName
                If fileOpenDialog.ShowDialog = DialogResult.OK Then
                    DataWindow.SetItem(row, lookupTarget, fileOpenDialog.FileName)
                End If
                Return
            Else
                Dim searchForm As SearchForm = Nothing
                Dim drillDownType = ""
                Dim drillDownValueText = ""
                Dim valuesList = ""
                ' An object-type search takes precedence when both LookupObjectType and
                ' LookupReport are set.
                If lookupType <> "" AndAlso lookupTarget <> "" Then
                    Try
                        drillDownType = lookupType
                        searchForm = New SearchForm()

                        searchForm.GetSearchControl().SetOperatingCompany(suppliedOpCo)

                        searchForm.SetSearch(SearchFactory.GetSearchConfig(lookupType, Nothing, Nothing))
                        searchForm.GetSearchControl.MultiSelect = multiFlag

                    Catch ex As Exception
                        System.Windows.Forms.MessageBox.Show(Config.ParentForm, "Error creating or returning search window for object type " & lookupType & "." & vbCrLf & vbCrLf & ex.Message)
                        Return
                    End Try

                ElseIf lookupReport <> "" AndAlso lookupTarget <> "" Then
                    searchForm = New SearchForm()

                    searchForm.GetSearchControl().SetOperatingCompany(suppliedOpCo)

                    Dim searchConfig = SearchFactory.GetSearchConfig("report", lookupReport, Nothing)
                    searchConfig.SetTitle(reportTitle)
                    searchForm.SetSearch(searchConfig)
                    searchForm.GetSearchControl.MultiSelect = multiFlag

                End If


                ' When no search form was built, the steps below still run with an empty values
                ' list.
                If searchForm IsNot Nothing Then
                    ' Any result other than OK disposes the form and leaves the row unchanged.
                    Select Case searchForm.ShowDialog(Config.ParentForm)
                        Case DialogResult.OK
                            ' In multi-select, the ids and the descriptions are each joined with
                            ' commas; single-select takes the first id, or "" when there is none.
                            If multiFlag Then
                                Dim selectedItems = searchForm.GetDrillDownValues()
                                valuesList = String.Join(",", searchForm.GetDrillDownIds)
                                drillDownValueText = String.Join(",", selectedItems.Select(Function(item) item.ObjectDescription))
                            Else
                                valuesList = searchForm.GetDrillDownIds.FirstOrDefault
                                drillDownValueText = searchForm.GetDrillDownValue.ObjectDescription
                                If valuesList Is Nothing Then
                                    valuesList = ""
                                End If
                            End If

                            ' The type actually returned replaces the tag's type, so
                            ' ExtractFieldsFromSysKey and LookupTargetTypeColumn see it; for
                            ' report searches it starts out empty.
                            drillDownType = searchForm.GetDrillDownType

                        Case Else
                            searchForm.Dispose()
                            Return
                    End Select
                    searchForm.Dispose()
                End If

                ' Append mode puts the cell's current text in front: existing "7,8" plus new "9"
                ' gives "7,8,9". Unless Format is "1", the existing part also passes through
                ' ExtractFieldsFromSysKey.
                If appendFlag AndAlso Trim(DataWindow.GetItem(row, lookupTarget)) <> "" Then
                    valuesList = DataWindow.GetItem(row, lookupTarget) & "," & valuesList
                End If
                ' Format "1" stores the ids exactly as returned; any other value strips the
                ' operating-company prefix from each id.
                If format = "1" Then
                    DataWindow.SetItem(row, lookupTarget, valuesList)
                Else
                    If valuesList <> "" Then valuesList = ExtractFieldsFromSysKey(valuesList, drillDownType, suppliedOpCo)
                    DataWindow.SetItem(row, lookupTarget, valuesList)
                End If

                ' The resolved opco is written back to its source column only when it came from a
                ' {column} reference.
                If opCo <> "" AndAlso suppliedOpCo > "" Then DataWindow.SetItem(row, opCo, suppliedOpCo)
                If lookupTargetType > "" Then DataWindow.SetItem(row, lookupTargetType, drillDownType)
                If setDwDescriptions Then
                    If Trim(drillDownValueText) = "" Then
                        ' With descriptions on, the target column becomes a code table with a
                        ' single entry that displays the description text and stores the values
                        ' list; DataWindow syntax escapes "~" and "'" with a tilde. Example:
                        ' description "North depot" and value "42" give Values='North
                        ' depot<tab>42/'.
                        DataWindow.Modify(lookupTarget & ".Edit.CodeTable='no'")
                    Else
                        DataWindow.Modify(lookupTarget & ".Edit.CodeTable='yes'")

                        Dim valuesText As String = drillDownValueText & vbTab & valuesList & "/"
                        DataWindow.Modify(lookupTarget & ".Values='" & valuesText.Replace("~", "~~").Replace("'", "~'") & "'")
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Edits TextTargetColumn's current text in a modal dialog, which is read-only when the
        ''' ReadOnly tag is "true" in any case. The column is written back only when OK returns
        ''' changed text.
        ''' </summary>
        Protected Overridable Sub CheckTagForTextEditor(ByVal row As Integer, ByVal dwObject As BaseDataWindowChild, tags As Generic.Dictionary(Of String, String))
            Dim urlTag As String = Registry.GetValue(REGISTRYLOCATION, "TextEditor", "1")
            If urlTag = "0" Then Return

            If row <= 0 Then Return

            Dim text As String
            Dim ls_textTargetColumn As String
            Dim t As TextEditDialog

            ls_textTargetColumn = GetTagValue(tags, "TextTargetColumn")
            Dim [readOnly] = GetTagValue(tags, "ReadOnly")
            If [readOnly] = "" Then [readOnly] = "False"

            If ls_textTargetColumn <> "" Then
                Me.DataWindow.AcceptText()
                text = Me.DataWindow.GetItem(row, ls_textTargetColumn)

                t = New TextEditDialog

                ' Using disposes the dialog on every path, including the early Return statements
                ' inside the block.
                Using t
                    t.Notepad = text

                    t.SetReadOnly(LCase([readOnly]) = "true")

                    If t.ShowDialog(Config.ParentForm) = DialogResult.OK Then
                        Dim ls_value As String = t.Notepad
                        If text = ls_value Then Return
                        Me.DataWindow.SetItem(row, ls_textTargetColumn, ls_value)
                    Else
                        Return 'cancelled, do nothing
                    End If
                End Using
            Else
                Return    'no dataColumn set up
            End If
        End Sub

        ''' <summary>
        ''' Follows the same flow as the text editor for HTMLTargetColumn, without a read-only
        ''' option; because it is Private, subclasses cannot replace it as they can the other
        ''' checks.
        ''' </summary>
        Private Sub CheckTagForHtml(ByVal row As Integer, ByVal dwObject As BaseDataWindowChild, tags As Generic.Dictionary(Of String, String))
            Dim urlTag As String = Registry.GetValue(REGISTRYLOCATION, "HTMLEditor", "1")
            If urlTag = "0" Then Return

            Dim text As String
            Dim ls_HTMLTargetColumn As String
            Dim t As HtmlEditor

            If row <= 0 Then Return

            ls_HTMLTargetColumn = GetTagValue(tags, "HTMLTargetColumn")

            If ls_HTMLTargetColumn <> "" Then
                Me.DataWindow.AcceptText()
                text = Me.DataWindow.GetItem(row, ls_HTMLTargetColumn)

                t = New HtmlEditor

                Using t
                    t.Html = text

                    If t.ShowDialog(Config.ParentForm) = DialogResult.OK Then
                        Dim ls_value As String = t.Html
                        If text = ls_value Then Return
                        Me.DataWindow.SetItem(row, ls_HTMLTargetColumn, ls_value)
                    Else
                        Return 'cancelled, do nothing
                    End If
                End Using
            Else
                Return    'no dataColumn set up
            End If
        End Sub

        ''' <summary>
        ''' The ids a lookup returns for records kept per operating company carry the company code in
        ''' front ("UK" and "1001" give "UK1001"); the column takes the record's own key, so the company
        ''' is taken off each comma-separated id.
        ''' </summary>
        Private Shared Function ExtractFieldsFromSysKey(values As String, objectType As String, opco As String) As String
            ' An empty opco leaves the list unchanged. The prefix match ignores case, and ids that
            ' do not start with the prefix pass through: opco "uk" with "UK1001,UK1002,X5" gives
            ' "1001,1002,X5".
            If String.IsNullOrEmpty(opco) Then Return values
            Return String.Join(",", Split(values, ",").Select(Function(v) If(v.StartsWith(opco, StringComparison.OrdinalIgnoreCase), v.Substring(opco.Length), v)))
        End Function

        ''' <summary>
        ''' Reads the row and the object name under the mouse pointer at click time; any error is
        ''' routed to the exception manager instead of escaping the control's event.
        ''' </summary>
        Private Sub _dataWindow_Click(sender As Object, e As EventArgs) Handles _dataWindow.Click
            Try
                Click(DataWindow.ObjectAtPointer.RowNumber, DataWindow.ObjectAtPointer.Gob.Name)
            Catch ex As Exception
                ErrorHandler.ExceptionManager.HandleError(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Passes the control's CurrentRow, not a row from the event arguments, together with the
        ''' edited column name.
        ''' </summary>
        Private Sub _dataWindow_ItemChanged(ByVal sender As System.Object, e As Sybase.DataWindow.ItemChangedEventArgs) Handles _dataWindow.ItemChanged
            Try
                ItemChanged(DataWindow.CurrentRow, e.ColumnName)
            Catch ex As Exception
                ErrorHandler.ExceptionManager.HandleError(ex)
            End Try
        End Sub


    End Class
End Namespace
