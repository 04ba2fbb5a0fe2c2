' Exposes the edit-style settings of a DataWindow column as typed .NET properties, with one
' DWColumn subclass per edit style: drop-down DataWindow, drop-down list box, plain edit and edit
' mask. Every accessor builds a property expression from the column's Name, the style prefix
' (dddw, ddlb, Edit or EditMask) and the setting name. It then passes that expression to
' Describeable.Describe to read or Describeable.Modify to write. Booleans travel as the text 'yes'
' and 'no', and case settings as 'Any', 'Upper' and 'Lower'. Nothing is held locally except the
' edit mask's spin range, which is re-read before each use. Each class overrides Required and
' Style and adds an Enabled property that works through the inherited SetProtect and Protect.
Imports Sybase.DataWindow

Namespace DataWindow
''' <summary>
''' Settings under the column's dddw prefix. Most Boolean getters here compare the Describe reply to
''' 'yes' exactly as returned, without lower-casing it.
''' </summary>
Public Class DWColumnDDDW : Inherits DWColumn

    ''' <summary>
    ''' The setter writes the literal 'yes' or 'no', and the getter reads the same expression back.
    ''' For a column named dept_id, setting True sends dept_id.dddw.AllowEdit='yes'. A reply of
    ''' 'yes' reads True; 'Yes' or any other text reads False.
    ''' </summary>
    Public Property AllowEdit() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                Describeable.Modify(Me.Name & ".dddw.AllowEdit='yes'")
            Else
                Describeable.Modify(Me.Name & ".dddw.AllowEdit='no'")
            End If
        End Set
        Get
            Dim ls_setting As String = Describeable.Describe(Me.Name & ".dddw.AllowEdit")
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public Property AutoHScroll() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                Describeable.Modify(Me.Name & ".dddw.AutoHScroll='yes'")
            Else
                Describeable.Modify(Me.Name & ".dddw.AutoHScroll='no'")
            End If
        End Set
        Get
            Dim ls_setting As String = Describeable.Describe(Me.Name & ".dddw.AutoHScroll")
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property AutoRetrieve() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                Describeable.Modify(Me.Name & ".dddw.AutoRetrieve='yes'")
            Else
                Describeable.Modify(Me.Name & ".dddw.AutoRetrieve='no'")
            End If
        End Set
        Get
            Dim ls_setting As String = Describeable.Describe(Me.Name & ".dddw.AutoRetrieve")
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The value is placed between single quotes exactly as given. The getter returns the Describe
    ''' text unparsed.
    ''' </summary>
    Public Property DataColumn() As String
        Set(ByVal Value As String)
            Describeable.Modify(Me.Name & ".dddw.DataColumn='" & Value & "'")
        End Set
        Get
            Return Describeable.Describe(Me.Name & ".dddw.DataColumn")
        End Get
    End Property

    ''' <summary>
    ''' Uses the same quoting on write and the same raw read-back as DataColumn.
    ''' </summary>
    Public Property DisplayColumn() As String
        Set(ByVal Value As String)
            Describeable.Modify(Me.Name & ".dddw.DisplayColumn='" & Value & "'")
        End Set
        Get
            Return Describeable.Describe(Me.Name & ".dddw.DisplayColumn")
        End Get
    End Property

    Public Property HScrollBar() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                Describeable.Modify(Me.Name & ".dddw.HScrollBar='yes'")
            Else
                Describeable.Modify(Me.Name & ".dddw.HScrollBar='no'")
            End If
        End Set
        Get
            Dim ls_setting As String = Describeable.Describe(Me.Name & ".dddw.HScrollBar")
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property HSplitScroll() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                Describeable.Modify(Me.Name & ".dddw.HSplitScroll='yes'")
            Else
                Describeable.Modify(Me.Name & ".dddw.HSplitScroll='no'")
            End If
        End Set
        Get
            Dim ls_setting As String = Describeable.Describe(Me.Name & ".dddw.HSplitScroll")
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The setter puts the Short inside quotes; for example, 40 gives name.dddw.Limit='40'. The
    ''' getter converts the reply with CShort. Text CShort cannot convert, such as a word or a
    ''' number above 32767, makes it throw, and the getter then returns 100.
    ''' </summary>
    Public Property Limit() As Short
        Set(ByVal Value As Short)
            Describeable.Modify(Me.Name & ".dddw.Limit='" & Value & "'")
        End Set
        Get
            Dim li_value As Short
            Try
                li_value = CShort(Describeable.Describe(Me.Name & ".dddw.Limit"))
            Catch e As Exception
                ' A stored 100 and an unconvertible reply produce the same result, so the caller
                ' cannot tell them apart.
                li_value = 100
            End Try
            Return li_value
        End Get
    End Property

    ''' <summary>
    ''' Read, write and the fallback of 100 work exactly as in Limit, but for the Lines setting.
    ''' </summary>
    Public Property Lines() As Short
        Set(ByVal Value As Short)
            Describeable.Modify(Me.Name & ".dddw.Lines='" & Value & "'")
        End Set
        Get
            Dim li_value As Short
            Try
                li_value = CShort(Describeable.Describe(Me.Name & ".dddw.Lines"))
            Catch e As Exception
                li_value = 100
            End Try
            Return li_value
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the dddw.Name setting. This is separate from the column's own Name, which
    ''' prefixes every expression in this class.
    ''' </summary>
    Public Property DddwName() As String
        Set(ByVal Value As String)
            Describeable.Modify(Me.Name & ".dddw.Name='" & Value & "'")
        End Set
        Get
            Return Describeable.Describe(Me.Name & ".dddw.Name")
        End Get
    End Property

    Public Property NilIsNull() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                Describeable.Modify(Me.Name & ".dddw.NilIsNull='yes'")
            Else
                Describeable.Modify(Me.Name & ".dddw.NilIsNull='no'")
            End If
        End Set
        Get
            Dim ls_setting As String = Describeable.Describe(Me.Name & ".dddw.NilIsNull")
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Works like Limit: the value is quoted on write, and the getter returns 100 when CShort
    ''' cannot convert the reply.
    ''' </summary>
    Public Property PercentWidth() As Short
        Set(ByVal Value As Short)
            Describeable.Modify(Me.Name & ".dddw.PercentWidth='" & Value & "'")
        End Set
        Get
            Dim li_value As Short
            Try
                li_value = CShort(Describeable.Describe(Me.Name & ".dddw.PercentWidth"))
            Catch e As Exception
                li_value = 100
            End Try
            Return li_value
        End Get
    End Property

    Public Property ShowList() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                Describeable.Modify(Me.Name & ".dddw.ShowList='yes'")
            Else
                Describeable.Modify(Me.Name & ".dddw.ShowList='no'")
            End If
        End Set
        Get
            Dim ls_setting As String = Describeable.Describe(Me.Name & ".dddw.ShowList")
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property TextCase() As CaseTypes
        Set(ByVal Value As CaseTypes)
            ' Each of the three named CaseTypes members maps to its literal. Any other enum value
            ' matches no Case, and then no Modify is sent at all.
            Select Case Value
                Case CaseTypes.Any
                    Describeable.Modify(Me.Name & ".dddw.Case='Any'")
                Case CaseTypes.Upper
                    Describeable.Modify(Me.Name & ".dddw.Case='Upper'")
                Case CaseTypes.Lower
                    Describeable.Modify(Me.Name & ".dddw.Case='Lower'")
            End Select
        End Set
        Get
            Dim ls_case As String = Describeable.Describe(Me.Name & ".dddw.Case")
            ' The reply is matched exactly and case-sensitively, so 'upper' matches none of the
            ' cases.
            Select Case ls_case
                Case "Any"
                    Return CaseTypes.Any
                Case "Upper"
                    Return CaseTypes.Upper
                Case "Lower"
                    Return CaseTypes.Lower
            End Select
            ' Reached for any reply other than the three exact words; the caller receives -1 cast
            ' to CaseTypes.
            Return CType(-1, CaseTypes)
        End Get
    End Property

    Public Property UseAsBorder() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                Describeable.Modify(Me.Name & ".dddw.UseAsBorder='yes'")
            Else
                Describeable.Modify(Me.Name & ".dddw.UseAsBorder='no'")
            End If
        End Set
        Get
            Dim ls_setting As String = Describeable.Describe(Me.Name & ".dddw.UseAsBorder")
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property VScrollBar() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                Describeable.Modify(Me.Name & ".dddw.VScrollBar='yes'")
            Else
                Describeable.Modify(Me.Name & ".dddw.VScrollBar='no'")
            End If
        End Set
        Get
            Dim ls_setting As String = Describeable.Describe(Me.Name & ".dddw.VScrollBar")
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other Boolean getters in this class, this one lower-cases the reply before
    ''' comparing. So 'YES' or 'Yes' also read as True here.
    ''' </summary>
    Public Overrides Property Required() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_Required As String
            If Value Then
                ls_Required = "yes"
            Else
                ls_Required = "no"
            End If
            Describeable.Modify(Me.Name & ".dddw.Required='" & ls_Required & "'")
        End Set
        Get
            Dim ls_Required As String = LCase(Describeable.Describe(Me.Name & ".dddw.Required"))
            If ls_Required = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns a constant without asking the DataWindow, so it reports the style this wrapper class
    ''' handles, not the style the column actually has.
    ''' </summary>
    Public Overrides ReadOnly Property Style() As EditStyle
        Get
            Return EditStyle.DropDownDataWindow
        End Get
    End Property

    ''' <summary>
    ''' No state is kept here. The setter calls SetProtect with the opposite of the value, and the
    ''' getter inverts the inherited Protect. The result therefore depends only on what Protect
    ''' reports.
    ''' </summary>
    Public Property Enabled() As Boolean
        Set(ByVal value As Boolean)
            If value = True Then
                SetProtect(False)
            Else
                SetProtect(True)
            End If
        End Set

        Get
            Return Not Protect
        End Get
    End Property
End Class

''' <summary>
''' Same scheme as the dddw wrapper but under the ddlb prefix. Each Boolean setter first builds the
''' 'yes' or 'no' text and then sends a single Modify. Each Boolean getter lower-cases the reply
''' before comparing.
''' </summary>
Public Class DWColumnDDLB : Inherits DWColumn
    Public Property AllowEdit() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".ddlb.AllowEdit='" & ls_inyn & "'")
        End Set
        Get
            ' Lower-casing means 'YES', 'Yes' and 'yes' all read True; any other reply reads
            ' False.
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".ddlb.AllowEdit"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public Property AutoHScroll() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".ddlb.AutoHScroll='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".ddlb.AutoHScroll"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Unlike the dddw Limit, the value is sent unquoted; for example, 40 gives name.ddlb.Limit=40.
    ''' The getter returns the Describe string and relies on VB's implicit String-to-Short
    ''' conversion. A non-numeric reply therefore raises a conversion exception instead of giving a
    ''' default.
    ''' </summary>
    Public Property Limit() As Short
        Set(ByVal Value As Short)
            Describeable.Modify(Me.Name & ".ddlb.Limit=" & Value)
        End Set
        Get
            Return Describeable.Describe(Me.Name & ".ddlb.Limit")
        End Get
    End Property
    Public Property NilIsNull() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".ddlb.NilIsNull='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".ddlb.NilIsNull"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public Property ShowList() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".ddlb.ShowList='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".ddlb.ShowList"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public Property Sorted() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".ddlb.Sorted='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".ddlb.Sorted"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Maps values as the dddw TextCase does. The reply is not lower-cased here, unlike the Boolean
    ''' getters in this class, so only the exact capitalised words map to a member. Anything else
    ''' yields -1 cast to CaseTypes.
    ''' </summary>
    Public Property TextCase() As CaseTypes
        Set(ByVal Value As CaseTypes)
            Select Case Value
                Case CaseTypes.Any
                    Describeable.Modify(Me.Name & ".ddlb.Case='Any'")
                Case CaseTypes.Upper
                    Describeable.Modify(Me.Name & ".ddlb.Case='Upper'")
                Case CaseTypes.Lower
                    Describeable.Modify(Me.Name & ".ddlb.Case='Lower'")
            End Select
        End Set
        Get
            Dim ls_case As String = Describeable.Describe(Me.Name & ".ddlb.Case")
            Select Case ls_case
                Case "Any"
                    Return CaseTypes.Any
                Case "Upper"
                    Return CaseTypes.Upper
                Case "Lower"
                    Return CaseTypes.Lower
            End Select
            Return CType(-1, CaseTypes)
        End Get
    End Property
    Public Property UseAsBorder() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".ddlb.UseAsBorder='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".ddlb.UseAsBorder"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public Property VScrollBar() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".ddlb.VScrollBar='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".ddlb.VScrollBar"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public Overrides Property Required() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".ddlb.Required='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".ddlb.Required"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property Style() As EditStyle
        Get
            Return EditStyle.DropDownListBox
        End Get
    End Property

    ''' <summary>
    ''' Does the same as the dddw Enabled in one call: SetProtect receives the negation of value
    ''' directly.
    ''' </summary>
    Public Property Enabled() As Boolean
        Set(ByVal value As Boolean)
            SetProtect(Not value) 'DropDownDataWindow:ddlb.Protect
        End Set

        Get
            Return Not Protect
        End Get
    End Property
End Class

''' <summary>
''' Settings under the Edit prefix for plain edit columns. Boolean getters lower-case the reply
''' before comparing to 'yes', as in the ddlb wrapper.
''' </summary>
Public Class DWColumnEdit : Inherits DWColumn
    Public Property AutoHScroll() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".Edit.AutoHScroll='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".Edit.AutoHScroll"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property AutoSelect() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".Edit.AutoSelect='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".Edit.AutoSelect"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property AutoVScroll() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".Edit.AutoVScroll='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".Edit.AutoVScroll"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property CodeTable() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".Edit.CodeTable='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".Edit.CodeTable"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Enabled below both writes and reads this setting. Changing DisplayOnly directly therefore
    ''' also changes what Enabled reports.
    ''' </summary>
    Public Property DisplayOnly() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".Edit.DisplayOnly='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".Edit.DisplayOnly"))
            Return ls_setting = "yes"
        End Get
    End Property

    Public Property FocusRectangle() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".Edit.FocusRectangle='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".Edit.FocusRectangle"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Read-only. Writing goes through SetFormat(String) below, which quotes the text into
    ''' name.Edit.Format='...'.
    ''' </summary>
    Public ReadOnly Property Format() As String
        Get
            Return Describeable.Describe(Me.Name & ".Edit.Format")
        End Get
    End Property
    Public Sub SetFormat(ByVal ab_isExpression As Boolean, ByVal as_expression As String)

    End Sub
    Public Sub SetFormat(ByVal as_format As String)
        Describeable.Modify(Me.Name & ".Edit.Format='" & as_format & "'")
    End Sub

    Public Property HScrollBar() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".Edit.HScrollBar='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".Edit.HScrollBar"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The property name differs from the setting it maps to: it reads and writes Edit.Password.
    ''' </summary>
    Public Property IsPassword() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".Edit.Password='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".Edit.Password"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The setter sends the value unquoted, as the ddlb Limit does. The getter uses Short.TryParse,
    ''' so a reply that is not a whole number within the Short range yields 0 instead of an
    ''' exception. For example, '25' gives 25 and '70000' gives 0.
    ''' </summary>
    Public Property Limit() As Short
        Set(ByVal Value As Short)
            Describeable.Modify(Me.Name & ".Edit.Limit=" & Value)
        End Set
        Get
            Dim ls_result As String = Describeable.Describe(Me.Name & ".Edit.Limit")
            Dim li_val As Short
            If Short.TryParse(ls_result, li_val) Then Return li_val
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Maps to the Edit.Name setting of the edit style, which is distinct from the column Name used
    ''' to build each expression.
    ''' </summary>
    Public Property EditName() As String
        Get
            Return Describeable.Describe(Me.Name & ".Edit.Name")
        End Get
        Set(ByVal Value As String)
            Describeable.Modify(Me.Name & ".Edit.Name='" & Value & "'")
        End Set
    End Property

    Public Property NilIsNull() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".Edit.NilIsNull='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".Edit.NilIsNull"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same mapping as the other TextCase properties. Values outside the three members send
    ''' nothing, and unknown replies come back as -1 cast to CaseTypes.
    ''' </summary>
    Public Property TextCase() As CaseTypes
        Set(ByVal Value As CaseTypes)
            Select Case Value
                Case CaseTypes.Any
                    Describeable.Modify(Me.Name & ".Edit.Case='Any'")
                Case CaseTypes.Upper
                    Describeable.Modify(Me.Name & ".Edit.Case='Upper'")
                Case CaseTypes.Lower
                    Describeable.Modify(Me.Name & ".Edit.Case='Lower'")
            End Select
        End Set
        Get
            Dim ls_case As String = Describeable.Describe(Me.Name & ".Edit.Case")
            Select Case ls_case
                Case "Any"
                    Return CaseTypes.Any
                Case "Upper"
                    Return CaseTypes.Upper
                Case "Lower"
                    Return CaseTypes.Lower
            End Select
            Return CType(-1, CaseTypes)
        End Get
    End Property

    Public Property ValidateCode() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".Edit.ValidateCode='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".Edit.ValidateCode"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property VScrollBar() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".Edit.VScrollBar='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".Edit.VScrollBar"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Overrides Property Required() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".Edit.Required='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".Edit.Required"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property Style() As EditStyle
        Get
            Return EditStyle.Edit
        End Get
    End Property

    ''' <summary>
    ''' This is the only Enabled setter in the document that sends two changes: DisplayOnly first,
    ''' then the protect setting.
    ''' </summary>
    Public Property Enabled() As Boolean
        Set(ByVal value As Boolean)
            ' DisplayOnly and protect both take the opposite of value here, which keeps the Or in
            ' the getter consistent with what was set.
            DisplayOnly = Not value
            SetProtect(Not value) 'Edit.TabSequence - This attribute is readonly - setting the protect T value does in effect what we want.
        End Set
        Get
            ' True only when neither DisplayOnly nor Protect is set. The setter writes both from the
            ' same value, so this reads back what was last set unless one of them is changed
            ' elsewhere.
            Return Not (DisplayOnly Or Protect)
        End Get
    End Property
End Class

''' <summary>
''' Settings under the EditMask prefix: drop-down calendar options, mask, spin control and spin
''' range. This is the only wrapper in this document that keeps per-instance fields, which hold the
''' two spin bounds.
''' </summary>
Public Class DWColumnEditMask : Inherits DWColumn
    Public Property AutoSkip() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".EditMask.AutoSkip='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".EditMask.AutoSkip"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property CodeTable() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".EditMask.CodeTable='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".EditMask.CodeTable"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property DDCal_AlignRight() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".EditMask.DDCal_AlignRight='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".EditMask.DDCal_AlignRight"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The setter converts the Color with BaseDataWindowChild.GetRGB and quotes the result. The
    ''' getter assigns the Describe string to an Integer through implicit conversion, so a
    ''' non-numeric reply throws. It then passes the number to ColorTranslator.FromOle, where red
    ''' sits in the low byte; for example, 255 becomes pure red.
    ''' </summary>
    Public Property DDCal_BackColor() As System.Drawing.Color
        Set(ByVal Value As System.Drawing.Color)
            Describeable.Modify(Me.Name & ".EditMask.DDCal_BackColor='" & BaseDataWindowChild.GetRGB(Value) & "'")
        End Set
        Get
            Dim li_color As Integer = Describeable.Describe(Me.Name & ".EditMask.DDCal_BackColor")
            Return System.Drawing.ColorTranslator.FromOle(li_color)
        End Get
    End Property

    ''' <summary>
    ''' Converts in both directions exactly as DDCal_BackColor does, but for the calendar text
    ''' color.
    ''' </summary>
    Public Property DDCal_TextColor() As System.Drawing.Color
        Set(ByVal Value As System.Drawing.Color)
            Describeable.Modify(Me.Name & ".EditMask.DDCal_TextColor='" & BaseDataWindowChild.GetRGB(Value) & "'")
        End Set
        Get
            Dim li_color As Integer = Describeable.Describe(Me.Name & ".EditMask.DDCal_TextColor")
            Return System.Drawing.ColorTranslator.FromOle(li_color)
        End Get
    End Property

    Public Property DDCal_TitleTextColor() As System.Drawing.Color
        Set(ByVal Value As System.Drawing.Color)
            Describeable.Modify(Me.Name & ".EditMask.DDCal_TitleTextColor='" & BaseDataWindowChild.GetRGB(Value) & "'")
        End Set
        Get
            Dim li_color As Integer = Describeable.Describe(Me.Name & ".EditMask.DDCal_TitleTextColor")
            Return System.Drawing.ColorTranslator.FromOle(li_color)
        End Get
    End Property

    ''' <summary>
    ''' The same GetRGB and FromOle round trip as the other DDCal color properties.
    ''' </summary>
    Public Property DDCal_TrailingTextColor() As System.Drawing.Color
        Set(ByVal Value As System.Drawing.Color)
            Describeable.Modify(Me.Name & ".EditMask.DDCal_TrailingTextColor='" & BaseDataWindowChild.GetRGB(Value) & "'")
        End Set
        Get
            Dim li_color As Integer = Describeable.Describe(Me.Name & ".EditMask.DDCal_TrailingTextColor")
            Return System.Drawing.ColorTranslator.FromOle(li_color)
        End Get
    End Property

    Public Property DDCalendar() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".EditMask.DDCalendar='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".EditMask.DDCalendar"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property FocusRectangle() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".EditMask.FocusRectangle='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".EditMask.FocusRectangle"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes EditMask.ReadOnly. Enabled in this class touches only the protect setting,
    ''' so the two properties are set independently.
    ''' </summary>
    Public Property IsReadOnly() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".EditMask.ReadOnly='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".EditMask.ReadOnly"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The mask text is quoted as given on write and returned exactly as Describe reports it.
    ''' </summary>
    Public Property Mask() As String
        Set(ByVal Value As String)
            Describeable.Modify(Me.Name & ".EditMask.Mask='" & Value & "'")
        End Set
        Get
            Return Describeable.Describe(Me.Name & ".EditMask.Mask")
        End Get
    End Property

    Public Property Spin() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".EditMask.Spin='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".EditMask.Spin"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Maps to the setting name SpinIncr. The setter sends the Integer unquoted. The getter
    ''' converts the Describe string to Integer implicitly, so a non-numeric reply throws rather
    ''' than returning a default.
    ''' </summary>
    Public Property SpinIncrement() As Integer
        Set(ByVal Value As Integer)
            Describeable.Modify(Me.Name & ".EditMask.SpinIncr=" & Value)
        End Set
        Get
            Return Describeable.Describe(Me.Name & ".EditMask.SpinIncr")
        End Get
    End Property

    ''' <summary>
    ''' Holds the lower bound last parsed from SpinRange by LoadRangeIntoVars. It starts as Nothing
    ''' and keeps its previous value when a later read does not split into two parts.
    ''' </summary>
    Dim cs_minRange As String
    ''' <summary>
    ''' Holds the upper bound last parsed from SpinRange, with the same lifetime as cs_minRange.
    ''' </summary>
    Dim cs_maxRange As String
    ''' <summary>
    ''' Splits the SpinRange reply on the four-tilde separator that SetRange writes; for example,
    ''' '1~~~~10' gives min '1' and max '10'. A reply without the separator gives a single element,
    ''' so both fields stay as they were. Any parts after the second are ignored.
    ''' </summary>
    Private Sub LoadRangeIntoVars()
        Dim listParams As String() = Split(Describeable.Describe(Me.Name & ".EditMask.SpinRange"), "~~~~")
        If listParams.Length > 1 Then
            cs_minRange = listParams(0)
            cs_maxRange = listParams(1)
        End If
    End Sub
    ''' <summary>
    ''' Re-reads the range on every access, so the result follows the DataWindow's current SpinRange
    ''' rather than a value kept from an earlier call.
    ''' </summary>
    Public ReadOnly Property SpinMaxRange() As String
        Get
            LoadRangeIntoVars()
            Return cs_maxRange
        End Get
    End Property
    ''' <summary>
    ''' Re-reads and splits the range on every access, as SpinMaxRange does, and returns the lower
    ''' part.
    ''' </summary>
    Public ReadOnly Property SpinMinRange() As String
        Get
            LoadRangeIntoVars()
            Return cs_minRange
        End Get
    End Property
    ''' <summary>
    ''' Writes both bounds in one Modify, joined by the separator LoadRangeIntoVars splits on. For
    ''' example, SetRange('1', '10') sends name.EditMask.SpinRange='1~~~~10'.
    ''' </summary>
    Public Sub SetRange(ByVal as_min As String, ByVal as_max As String)
        Describeable.Modify(Me.Name & ".EditMask.SpinRange='" & as_min & "~~~~" & as_max & "'")
    End Sub
    ''' <summary>
    ''' Changing one bound requires the other, so the current range is read first to keep the
    ''' existing min, then both are written back. If the read does not split, whatever cs_minRange
    ''' already held is written as the min; that is Nothing if no read ever succeeded.
    ''' </summary>
    Public Sub SetSpinMaxRange(ByVal as_max As String)
        LoadRangeIntoVars()
        SetRange(cs_minRange, as_max)
    End Sub
    ''' <summary>
    ''' Mirrors SetSpinMaxRange: re-reads the range to keep the current max, then writes it back
    ''' with the new min.
    ''' </summary>
    Public Sub SetSpinMinRange(ByVal as_min As String)
        LoadRangeIntoVars()
        SetRange(as_min, cs_maxRange)
    End Sub
    Public Property UseFormat() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value = True Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".EditMask.UseFormat='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".EditMask.UseFormat"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Lower-cases the reply like the other EditMask Boolean getters, so 'Yes' reads True.
    ''' </summary>
    Public Overrides Property Required() As Boolean
        Set(ByVal Value As Boolean)
            Dim ls_inyn As String
            If Value Then
                ls_inyn = "yes"
            Else
                ls_inyn = "no"
            End If
            Describeable.Modify(Me.Name & ".EditMask.Required='" & ls_inyn & "'")
        End Set
        Get
            Dim ls_setting As String = LCase(Describeable.Describe(Me.Name & ".EditMask.Required"))
            If ls_setting = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property Style() As EditStyle
        Get
            Return EditStyle.EditMask
        End Get
    End Property

    ''' <summary>
    ''' Changes only the protect setting. ReadOnly and DDCalendar are left as they are, so
    ''' IsReadOnly and Enabled can disagree.
    ''' </summary>
    Public Property Enabled() As Boolean
        Set(ByVal value As Boolean)
            SetProtect(Not value) 'EditMask:EditMask.TabSequence,EditMask.DDCalendar
        End Set

        Get
            Return Not Protect
        End Get
    End Property
End Class
End Namespace
