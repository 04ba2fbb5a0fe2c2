' Works out which record a data window row points to and opens that record in WeldaVan CRM when
' the user drills down on the row. SetDataWindowControl keeps the control and chooses a field
' definition once, either from a subclass override or from a fixed priority list of column names.
' GetDrillDownValue then reads the row's values through that definition. DoDrillDown raises the
' DrillDown event so handlers can change or cancel the value, and then passes the type and id to
' WindowAction. SetDataWindowControl must run first, because _dataWindow and DrillDownFields are
' set only there.
Imports WeldaVan.UI.Internal

Namespace DataWindow

    Public Class DrillDownService

        ''' <summary>
        ''' Marker object type. When a definition carries this value, GetDrillDownValue reads the
        ''' real type from the row's "objecttype" column, so one data window can mix several record
        ''' types.
        ''' </summary>
        Private Const OBJECTTYPE_SEARCHFIELD As String = "objecttype"
        ''' <summary>
        ''' Raised once for each drilled row before anything opens. A handler can replace e.Value or
        ''' set e.Cancel.
        ''' </summary>
        Public Event DrillDown As EventHandler(Of DrillDownEventArgs)

        Protected Overridable Sub OnDrillDown(e As DrillDownEventArgs)
            RaiseEvent DrillDown(Me, e)
        End Sub

        ''' <summary>
        ''' Resolved definition for the current control. It is Nothing when no known column was
        ''' found, and GetDrillDownValue then returns Nothing.
        ''' </summary>
        Public Property DrillDownFields As DrillDownFieldDefinition
        Protected _dataWindow As DataWindowControl
        ''' <summary>
        ''' Stores the control and recomputes DrillDownFields from its columns. Call it again
        ''' whenever the control changes, because the definition is cached here and is not rebuilt
        ''' on each drill-down.
        ''' </summary>
        Public Sub SetDataWindowControl(dataWindow As DataWindowControl)
            Me._dataWindow = dataWindow
            DrillDownFields = GetDrillDownFields(Me._dataWindow)
        End Sub

        ''' <summary>
        ''' One row's resolved target: the type to open, the combined id string, and each source
        ''' column mapped to the value read from it.
        ''' </summary>
        Public Class DrillDownValue

            Public ObjectType As String
            Public ObjectId As String
            Public ObjectDescription As String
            Public ObjectIds As Dictionary(Of String, String) = New Dictionary(Of String, String)
            Public Overrides Function ToString() As String
                ' Two lines: the type, then the id.
                Return String.Concat(ObjectType, vbCrLf, ObjectId)
            End Function

        End Class

        ''' <summary>
        ''' Says which columns identify a record. When UseOpco is set, ObjectIdField holds the
        ''' operating-company column first and the key column second, and ValueFormatString joins
        ''' them into one id with {column} placeholders.
        ''' </summary>
        Public Class DrillDownFieldDefinition

            Public ObjectType As String
            Public ObjectIdField() As String
            Public UseOpco As Boolean
            Public ValueFormatString As String = ""
            Public Overrides Function ToString() As String
                ' Shows only the first id column. For opco definitions that first column is the
                ' opco column, not the key.
                Return "ObjectType: " & ObjectType & vbCrLf & "ObjectId: " & ObjectIdField(0) & vbCrLf & "UseOpco: " & UseOpco & vbCrLf & "ValueFormatString: " & ValueFormatString
            End Function
        End Class

        ''' <summary>
        ''' Cancel comes from CancelEventArgs. Setting it stops the load for this row and, in the
        ''' multi-row overload, for all rows after it.
        ''' </summary>
        Public Class DrillDownEventArgs
            Inherits System.ComponentModel.CancelEventArgs

            Public Property Value As DrillDownValue
            Public Property Row As Integer

        End Class
        ''' <summary>
        ''' Finds the column that holds the operating company, or Nothing. Each later match
        ''' overwrites an earlier one, so any suffixed match beats an exact name. Example: for
        ''' {"opco", "cust_opcode"} the first loop picks "opco", and the second loop then replaces
        ''' it with "cust_opcode".
        ''' </summary>
        Public Function GetOperatingCompanyField(ByVal controls As List(Of String)) As String

            Dim opfld As String = Nothing
            Dim opcoFields As String() = {"opco", "opco_code", "opcompany", "opcode", "op_code"}

            ' Exact names. The last candidate in array order that is present wins.
            For Each s As String In opcoFields
                If controls.Contains(s) Then
                    opfld = s
                End If
            Next

            ' Columns prefixed by a table or alias, as in "x_opco". Within one suffix, the first
            ' such column in list order is taken.
            For Each s As String In opcoFields
                If controls.Any(Function(x) x.EndsWith("_" & s)) Then
                    opfld = controls.First(Function(x) x.EndsWith("_" & s))
                End If
            Next

            Return opfld

        End Function

        Protected Overridable Function GetDrillDownFields() As DrillDownFieldDefinition
            Return Nothing
        End Function

        ''' <summary>
        ''' Priority order matters. The first branch that matches wins. Exact names are checked
        ''' before "_suffix" names, and "objectid" comes before everything else. So a window with
        ''' both "jobid" and "quoteno" opens jobs, and a window with "jobid" and "x_documentno" also
        ''' opens jobs.
        ''' </summary>
        Private Function GetDrillDownFields(dataWindow As DataWindowControl) As DrillDownFieldDefinition
            'First call the overridable method to check for any custom drilldown fields.
            Dim drillDownFieldDefinition As DrillDownFieldDefinition = GetDrillDownFields()
            ' A subclass that returns a definition skips all column matching.
            If drillDownFieldDefinition IsNot Nothing Then
                Return drillDownFieldDefinition
            End If

            Dim dataWindowFieldList As New List(Of String)
            Dim opcoField As String = Nothing

            ' The names come from the control as they are, and Contains and EndsWith compare them
            ' case-sensitively.
            dataWindowFieldList.AddRange(dataWindow.GetControls())

            ' Computed up front, though only the product, category and ledger branches use it. It
            ' may be Nothing when no opco column exists.
            opcoField = GetOperatingCompanyField(dataWindowFieldList)

            If dataWindowFieldList.Contains("objectid") Then
                ' The record type is not fixed here. It is read from each row's "objecttype"
                ' column later.
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = OBJECTTYPE_SEARCHFIELD,
                            .ObjectIdField = {"objectid"}
                        }
            ElseIf dataWindowFieldList.Contains("quotelne_lineid") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "quoteline",
                            .ObjectIdField = {"quotelne_lineid"}
                        }
            ElseIf dataWindowFieldList.Contains("documentno") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "document",
                            .ObjectIdField = {"documentno"}
                        }
            ElseIf dataWindowFieldList.Contains("jobid") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "job",
                            .ObjectIdField = {"jobid"}
                        }
            ElseIf dataWindowFieldList.Contains("quoteno") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "quote",
                            .ObjectIdField = {"quoteno"}
                        }
            ElseIf dataWindowFieldList.Contains("probno") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "problem",
                            .ObjectIdField = {"probno"}
                        }
            ElseIf dataWindowFieldList.Contains("inventoryid") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "inventory",
                            .ObjectIdField = {"inventoryid"}
                        }
            ElseIf dataWindowFieldList.Contains("scheduleid") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "contractschedule",
                            .ObjectIdField = {"scheduleid"}
                        }
            ElseIf dataWindowFieldList.Contains("contractid") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "contract",
                            .ObjectIdField = {"contractid"}
                        }
            ElseIf dataWindowFieldList.Contains("leadno") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "lead",
                            .ObjectIdField = {"leadno"}
                        }
            ElseIf dataWindowFieldList.Contains("contno") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "contact",
                            .ObjectIdField = {"contno"}
                        }
            ElseIf dataWindowFieldList.Contains("divno") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "division",
                            .ObjectIdField = {"divno"}
                        }
            ElseIf dataWindowFieldList.Contains("compno") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "company",
                            .ObjectIdField = {"compno"}
                        }
            ElseIf dataWindowFieldList.Contains("prodref") Then
                ' Product references are unique only within an operating company, so the id joins
                ' the opco value and the key. For example, with opco "01" and prodref "ABC",
                ' "{opco}{prodref}" becomes "01ABC".
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "proditem",
                            .ObjectIdField = {opcoField, "prodref"},
                            .UseOpco = True,
                            .ValueFormatString = "{" & opcoField & "}{prodref}"
                        }
            ElseIf dataWindowFieldList.Contains("prodcatg") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "prodcatg",
                            .ObjectIdField = {opcoField, "prodcatg"},
                            .UseOpco = True,
                            .ValueFormatString = "{" & opcoField & "}{prodcatg}"
                        }
            ElseIf dataWindowFieldList.Contains("prodcateg") Then
                ' Alternative spelling of the category column. It maps to the same "prodcatg"
                ' object type as the branch above.
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "prodcatg",
                            .ObjectIdField = {opcoField, "prodcateg"},
                            .UseOpco = True,
                            .ValueFormatString = "{" & opcoField & "}{prodcateg}"
                        }
            ElseIf dataWindowFieldList.Contains("sledgerid") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "sledger",
                            .ObjectIdField = {opcoField, "sledgerid"},
                            .UseOpco = True,
                            .ValueFormatString = "{" & opcoField & "}{sledgerid}"
                        }
            ElseIf dataWindowFieldList.Contains("pledgerid") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "pledger",
                            .ObjectIdField = {opcoField, "pledgerid"},
                            .UseOpco = True,
                            .ValueFormatString = "{" & opcoField & "}{pledgerid}"
                        }
            ElseIf dataWindowFieldList.Contains("mailmergeid") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "mailmerge",
                            .ObjectIdField = {"mailmergeid"}
                        }
            ElseIf dataWindowFieldList.Contains("campaignactivityid") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "campaignactivity",
                            .ObjectIdField = {"campaignactivityid"}
                        }
            ElseIf dataWindowFieldList.Contains("campaignid") Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "campaign",
                            .ObjectIdField = {"campaignid"}
                        }

                'Joints
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_documentno")) Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "document",
                            .ObjectIdField = {dataWindowFieldList.First(Function(x) x.EndsWith("_documentno"))}
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_jobid")) Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "job",
                            .ObjectIdField = {dataWindowFieldList.First(Function(x) x.EndsWith("_jobid"))}
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_quoteno")) Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "quote",
                            .ObjectIdField = {dataWindowFieldList.First(Function(x) x.EndsWith("_quoteno"))}
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_probno")) Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "problem",
                            .ObjectIdField = {dataWindowFieldList.First(Function(x) x.EndsWith("_probno"))}
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_inventoryid")) Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "inventory",
                            .ObjectIdField = {dataWindowFieldList.First(Function(x) x.EndsWith("_inventoryid"))}
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_scheduleid")) Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "contractschedule",
                            .ObjectIdField = {dataWindowFieldList.First(Function(x) x.EndsWith("_scheduleid"))}
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_contractid")) Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "contract",
                            .ObjectIdField = {dataWindowFieldList.First(Function(x) x.EndsWith("_contractid"))}
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_leadno")) Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "lead",
                            .ObjectIdField = {dataWindowFieldList.First(Function(x) x.EndsWith("_leadno"))}
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_contno")) Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "contact",
                            .ObjectIdField = {dataWindowFieldList.First(Function(x) x.EndsWith("_contno"))}
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_divno")) Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "division",
                            .ObjectIdField = {dataWindowFieldList.First(Function(x) x.EndsWith("_divno"))}
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_compno")) Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "company",
                            .ObjectIdField = {dataWindowFieldList.First(Function(x) x.EndsWith("_compno"))}
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_prodref")) Then
                ' The prefixed column name goes into the placeholder, so GetDrillDownValue
                ' substitutes it by its full name, for example "{opco}{p_prodref}".
                Dim fld As String = dataWindowFieldList.First(Function(x) x.EndsWith("_prodref"))
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "proditem",
                            .ObjectIdField = {opcoField, dataWindowFieldList.First(Function(x) x.EndsWith("_prodref"))},
                            .UseOpco = True,
                            .ValueFormatString = "{" & opcoField & "}{" & fld & "}"
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_prodcatg")) Then
                Dim fld As String = dataWindowFieldList.First(Function(x) x.EndsWith("_prodcatg"))
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "prodcatg",
                            .ObjectIdField = {opcoField, dataWindowFieldList.First(Function(x) x.EndsWith("_prodcatg"))},
                            .UseOpco = True,
                            .ValueFormatString = "{" & opcoField & "}{" & fld & "}"
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_prodcateg")) Then
                Dim fld As String = dataWindowFieldList.First(Function(x) x.EndsWith("_prodcateg"))
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "prodcatg",
                            .ObjectIdField = {opcoField, dataWindowFieldList.First(Function(x) x.EndsWith("_prodcateg"))},
                            .UseOpco = True,
                            .ValueFormatString = "{" & opcoField & "}{" & fld & "}"
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_sledgerid")) Then
                Dim fld As String = dataWindowFieldList.First(Function(x) x.EndsWith("_sledgerid"))
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "sledger",
                            .ObjectIdField = {opcoField, dataWindowFieldList.First(Function(x) x.EndsWith("_sledgerid"))},
                            .UseOpco = True,
                            .ValueFormatString = "{" & opcoField & "}{" & fld & "}"
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_pledgerid")) Then
                ' Same shape as the other opco branches. Here the found name is reused directly as
                ' the second id field.
                Dim fld As String = dataWindowFieldList.First(Function(x) x.EndsWith("_pledgerid"))
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "pledger",
                            .ObjectIdField = {opcoField, fld},
                            .UseOpco = True,
                            .ValueFormatString = "{" & opcoField & "}{" & fld & "}"
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_mailmergeid")) Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "mailmerge",
                            .ObjectIdField = {dataWindowFieldList.First(Function(x) x.EndsWith("_mailmergeid"))}
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_campaignactivityid")) Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "campaignactivity",
                            .ObjectIdField = {dataWindowFieldList.First(Function(x) x.EndsWith("_campaignactivityid"))}
                        }
            ElseIf dataWindowFieldList.Any(Function(x) x.EndsWith("_campaignid")) Then
                Return New DrillDownFieldDefinition() With {
                            .ObjectType = "campaign",
                            .ObjectIdField = {dataWindowFieldList.First(Function(x) x.EndsWith("_campaignid"))}
                        }
            End If
            ' No recognised column. DrillDownFields stays Nothing and drill-down produces no
            ' value.
            Return Nothing
        End Function

        ''' <summary>
        ''' Single-row drill-down: it builds the value, lets handlers change or veto it, then opens
        ''' the record. A Nothing value, from no definition or set by a handler, opens nothing.
        ''' </summary>
        Public Overridable Sub DoDrillDown(row As Integer)


            Dim drillDownEventArgs As New DrillDownEventArgs()
            drillDownEventArgs.Value = GetDrillDownValue(row)
            drillDownEventArgs.Row = row
            ' Handlers run before the load, so a value they replace is the one opened.
            OnDrillDown(drillDownEventArgs)

            If drillDownEventArgs.Cancel Then
                Return
            End If

            If drillDownEventArgs.Value IsNot Nothing Then
                ' Besides the type and id, the control's full state and current row are passed,
                ' not the row argument.
                WindowAction.LoadRecordInWeldaVanCRM(drillDownEventArgs.Value.ObjectType, drillDownEventArgs.Value.ObjectId, _dataWindow.GetFullState, _dataWindow.CurrentRow, Nothing)
            End If

        End Sub

        ''' <summary>
        ''' Same steps for each row in array order. A cancel on any row returns at once, so later
        ''' rows are neither raised nor opened. Rows handled before the cancel have already been
        ''' opened.
        ''' </summary>
        Public Overridable Sub DoDrillDown(rows() As Integer)

            For Count As Integer = 0 To rows.Length - 1
                Dim drillDownEventArgs As New DrillDownEventArgs()
                drillDownEventArgs.Value = GetDrillDownValue(rows(Count))
                drillDownEventArgs.Row = rows(Count)
                OnDrillDown(drillDownEventArgs)

                If drillDownEventArgs.Cancel Then
                    Return
                End If

                If drillDownEventArgs.Value IsNot Nothing Then
                    WindowAction.LoadRecordInWeldaVanCRM(drillDownEventArgs.Value.ObjectType, drillDownEventArgs.Value.ObjectId, _dataWindow.GetFullState, _dataWindow.CurrentRow, Nothing)
                End If
            Next


        End Sub

        ''' <summary>
        ''' Reads the identifying values for one row from the data window. A one-column definition
        ''' uses the raw cell as the id. A multi-column definition fills ValueFormatString from each
        ''' column.
        ''' </summary>
        Public Overridable Function GetDrillDownValue(row As Integer) As DrillDownValue

            If DrillDownFields IsNot Nothing Then
                Dim drillDownValue As New DrillDownValue()
                ' Count here is the LINQ count of the array, which equals its length.
                If DrillDownFields.ObjectIdField.Count = 1 Then
                    drillDownValue.ObjectId = Me._dataWindow.GetItem(row, DrillDownFields.ObjectIdField(0))

                    drillDownValue.ObjectIds.Add(DrillDownFields.ObjectIdField(0), drillDownValue.ObjectId)
                Else
                    ' Starts from the format string, then replaces each "{column}" placeholder
                    ' with that column's value in turn.
                    drillDownValue.ObjectId = Me.DrillDownFields.ValueFormatString

                    For Each str As String In Me.DrillDownFields.ObjectIdField
                        Dim value As String
                        ' A Nothing or empty column name compares as not greater than "", so it is
                        ' not read. This happens when no opco column was found. Example: the
                        ' format "{}{prodref}" has its "{}" replaced by "", leaving just the
                        ' prodref value, stored under key "".
                        If str > "" Then
                            value = Me._dataWindow.GetItem(row, str)
                        Else
                            str = ""
                            value = ""
                        End If
                        ' Dictionary.Add throws if the same column name appears twice in
                        ' ObjectIdField.
                        drillDownValue.ObjectIds.Add(str, value)
                        drillDownValue.ObjectId = Replace(drillDownValue.ObjectId, "{" & str & "}", value)
                    Next

                End If

                ' Marker type: the type is taken per row from the "objecttype" column instead of
                ' from the definition.
                If Me.DrillDownFields.ObjectType = OBJECTTYPE_SEARCHFIELD Then
                    drillDownValue.ObjectType = Me._dataWindow.GetItem(row, Me.DrillDownFields.ObjectType)
                Else
                    drillDownValue.ObjectType = Me.DrillDownFields.ObjectType
                End If

                ' Always read, whatever the definition, from a column named "objectdescription".
                drillDownValue.ObjectDescription = Me._dataWindow.GetItem(row, "objectdescription")

                Return drillDownValue
            End If

            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the constant 1. Nothing in this class reads or changes a menu.
        ''' </summary>
        Public Function LoadContextMenu() As Long
            Return 1
        End Function

    End Class

End Namespace
