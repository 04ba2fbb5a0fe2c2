' Wraps one DataWindow column so that its layout, appearance, data and edit properties can be read
' and changed as typed .NET values. Each getter sends a "name.Property" query through
' Describeable.Describe and turns the returned text into a Boolean, number, enum, colour or array,
' falling back to a fixed default where the code catches a parse failure. Each setter builds a
' "name.Property=value" string and passes it to Describeable.Modify. Initialise must run before
' any member is used, because it binds the name and creates the font and background helpers that
' point back at this column. Subclasses supply Required and Style, and the two ApplyDetail methods
' branch on Required to restyle the column for editable or read-only detail views.
Imports Sybase.DataWindow

Namespace DataWindow

''' <summary>
''' Abstract base for columns; each subclass must implement Required and Style for its own edit
''' style.
''' </summary>
<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Public MustInherit Class DWColumn
    Inherits BaseDataWindowChild

    ''' <summary>
    ''' Font and background helpers are created in Initialise with a reference back to this column;
    ''' their property setters can replace them.
    ''' </summary>
    Private _font As DWColumnFont
    Private _background As DWColumnBackground
    ''' <summary>
    ''' Stays Nothing until Criteria is first read.
    ''' </summary>
    Private _criteria As DWCriteria
    ''' <summary>
    ''' SlideLeft as it stood when Initialise ran, before either ApplyDetail method can switch it
    ''' off.
    ''' </summary>
    Private _originalSlideLeft As Boolean
    ''' <summary>
    ''' Background colour text captured by the ApplyDetail methods for required columns, just before
    ''' they overwrite it.
    ''' </summary>
    Private _originalColour As String
    Private _orignalSlideLeft As Boolean

    ''' <summary>
    ''' ApplyDetailEditableStyle and ApplyDetailReadOnlyStyle choose between a highlighted
    ''' background and the plain style based on this.
    ''' </summary>
    Public MustOverride Property Required() As Boolean

    Public MustOverride ReadOnly Property Style() As EditStyle

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' The base call must come first: it binds Describeable and Name, which the helpers and the
    ''' SlideLeft read depend on.
    ''' </summary>
    Friend Overrides Sub Initialise(ByVal describeable As IDataWindow, ByVal name As String)
        MyBase.Initialise(describeable, name)
        _font = New DWColumnFont(Me)
        _background = New DWColumnBackground(Me)
        _originalSlideLeft = Me.SlideLeft
    End Sub

    ''' <summary>
    ''' Shared so that a style can be found for any named control, not only one wrapped by this
    ''' class. A control that is not a column, or a style text outside the list, yields -1 cast to
    ''' EditStyle, so callers can test for that value.
    ''' </summary>
    Friend Shared Function GetEditStyle(ByVal ao_dataWindowBase As IDataWindow, ByVal as_control As String) As EditStyle

        If ao_dataWindowBase.GetControlType(as_control) = ControlType.Column Then
            ' The text is lowercased before matching, so "DDDW" and "dddw" both map to
            ' DropDownDataWindow. A reply of "?" is treated as a plain Edit style.
            Dim ls_style As String = LCase(ao_dataWindowBase.Describe(as_control + ".Edit.Style"))

            Select Case ls_style
                Case "edit", "?" : Return EditStyle.Edit
                Case "checkbox" : Return EditStyle.CheckBox
                Case "dddw" : Return EditStyle.DropDownDataWindow
                Case "ddlb" : Return EditStyle.DropDownListBox
                Case "editmask" : Return EditStyle.EditMask
                Case "radiobuttons" : Return EditStyle.RadioButton
                Case "inkedit" : Return EditStyle.InkEdit
                Case Else : Return -1
            End Select
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Delegates to the shared overload with this column's own data window and name.
    ''' </summary>
    Public Function GetEditStyle() As EditStyle
        Return GetEditStyle(Describeable, Name)
    End Function

    Public ReadOnly Property AccessibleDescription() As String
        Get
            Return Describeable.Describe(Name + ".AccessibleDescription")
        End Get
    End Property
    Public Sub SetAccessibleDescription(ByVal ab_isExpression As Boolean, ByVal description As String)
    End Sub
    Public Sub SetAccessibleDescription(ByVal description As String)
        ' For a column named col and the text Total, this sends col.AccessibleDescription='Total'.
        Describeable.Modify(Name + ".AccessibleDescription='" + description + "'")
    End Sub

    Public ReadOnly Property AccessibleName() As String
        Get
            Return Describeable.Describe(Name + ".AccessibleName")
        End Get
    End Property

    Public Sub SetAccessibleName(ByVal ab_isExpression As Boolean, ByVal description As String)
    End Sub
    Public Sub SetAccessibleName(ByVal description As String)
        Describeable.Modify(Name + ".AccessibleName='" + description + "'")
    End Sub

    Public ReadOnly Property AccessibleRole() As String
        Get
            Return Describeable.Describe(Name + ".AccessibleRole")
        End Get
    End Property

    Public Property AutoSizeHeight() As Boolean
        Get
            ' Only the exact reply "yes" counts as True; any other text, including "?", reads as
            ' False.
            If Describeable.Describe(Name + ".Height.AutoSize") = "yes" Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Describeable.Modify(Name + ".Height.AutoSize='yes'")
            Else
                Describeable.Modify(Name + ".Height.AutoSize='no'")
            End If
        End Set
    End Property

    Public Property Background() As DWColumnBackground
        Get
            Return _background
        End Get
        Set(ByVal value As DWColumnBackground)
            _background = value
        End Set
    End Property


    Public ReadOnly Property Band() As String
        Get
            Return Describeable.Describe(Name + ".Band")

        End Get
    End Property


    Public ReadOnly Property Border() As BorderStyle
        Get
            Try
                ' The reply is converted to an integer and cast to BorderStyle. Text that will not
                ' convert raises an exception, which is caught and reported as
                ' BorderStyle.Unknown.
                Return CInt(Describeable.Describe(Name + ".Border"))
            Catch ex As Exception
                Return BorderStyle.Unknown
            End Try
        End Get
    End Property
    Public Sub SetBorder(ByVal ab_isExpression As Boolean, ByVal expression As String)
    End Sub
    Public Sub SetBorder(ByVal ao_borderStyle As BorderStyle)
        ' The enum's integer value is written in quotes. For example, an enum value of 5 gives
        ' col.Border='5'.
        Describeable.Modify(Name + ".Border='" & CInt(ao_borderStyle) & "'")
    End Sub

    Public Property Criteria() As DWCriteria
        Get
            ' Created on first access so that columns which never use criteria do not allocate
            ' one; later reads return the same instance.
            If _criteria Is Nothing Then _criteria = New DWCriteria(Me)
            Return _criteria
        End Get
        Set(ByVal value As DWCriteria)
            _criteria = value
        End Set
    End Property

    Public ReadOnly Property DataType() As DataType
        Get
            ' Column types can carry a size, so after the exact matches, prefixes are checked. For
            ' example, "decimal(2)" has the first seven characters "decimal" and maps to Decimal,
            ' and "char(20)" maps to Char. Both "int" and "long" map to Long.
            Dim ls_colType As String = LCase(Describeable.Describe(Name + ".ColType"))
            Select Case ls_colType
                Case "date" : Return DataType.Date
                Case "datetime" : Return DataType.DateTime
                Case "int" : Return DataType.Long
                Case "long" : Return DataType.Long
                Case "number" : Return DataType.Decimal
                Case "real" : Return DataType.Real
                Case "time" : Return DataType.Time
                Case "timestamp" : Return DataType.Timestamp
                Case "ulong" : Return Sybase.DataWindow.DataType.ULong
                Case Else
                    If Left(ls_colType, 7) = "decimal" Then Return Sybase.DataWindow.DataType.Decimal
                    If Left(ls_colType, 4) = "char" Then Return Sybase.DataWindow.DataType.Char
                    Return Sybase.DataWindow.DataType.Unknown
            End Select
        End Get
    End Property

    Public ReadOnly Property DBAlias() As String
        Get
            Return Describeable.Describe(Name + ".dbAlias")
        End Get
    End Property

    Public Property DBName() As String
        Get
            Return Describeable.Describe(Name + ".dbName")
        End Get
        Set(ByVal value As String)
            Describeable.Modify(Name + ".dbName='" + value + "'")
        End Set
    End Property

    Public Property Font() As DWColumnFont
        Get
            Return _font
        End Get
        Set(ByVal value As DWColumnFont)
            _font = value
        End Set
    End Property

    Public ReadOnly Property HideSnaked() As Boolean
        Get
            ' HideSnaked, Moveable, Protect and Resizable report flags as "1", while Key,
            ' SlideLeft and Update use "yes".
            If Describeable.Describe(Name + ".HideSnaked") = "1" Then Return True Else Return False
        End Get
    End Property
    Public Sub SetHideSnaked(ByVal hideSnaked As Boolean)
    End Sub
    Public Sub SetHideSnaked(ByVal isExpression As Boolean, ByVal expression As String)
    End Sub

    Public ReadOnly Property ID() As String
        Get
            Return Describeable.Describe(Name + ".ID")

        End Get
    End Property

    Public Property Identity() As Boolean
        Get
            ' Always reports False, and the setter discards its value.
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property


    Public Sub SetInitial(ByVal specialValues As InitialValues)
    End Sub

    Public Property Key() As Boolean
        Get
            ' The setter writes the same 'yes'/'no' words that the getter tests for.
            If Describeable.Describe(Name + ".Key") = "yes" Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value = True Then Describeable.Modify(Name + ".Key='yes'") Else Describeable.Modify(Name + ".Key='no'")
        End Set
    End Property

    Public Overrides Property Location() As System.Drawing.Point
        Get
            ' Both coordinates are parsed in one Try block. If either reply is not numeric, the
            ' result is the origin (0, 0).
            Try
                Dim ll_x As Integer = CInt(Describeable.Describe(Name + ".X"))
                Dim ll_y As Integer = CInt(Describeable.Describe(Name + ".Y"))
                Return New System.Drawing.Size(ll_x, ll_y)
            Catch ex As Exception
                Return New System.Drawing.Size(0, 0)
            End Try
        End Get
        Set(ByVal value As System.Drawing.Point)
            ' Sends two separate Modify calls, X first and then Y.
            Describeable.Modify(Name + ".X='" & value.X & "'")
            Describeable.Modify(Name + ".Y='" & value.Y & "'")
        End Set
    End Property

    Public Sub SetXLocation(ByVal ab_isExpression As Boolean, ByVal expression As String)
    End Sub
    Public Sub SetXLocation(ByVal ai_x As Integer)
        Describeable.Modify(Name + ".X='" & ai_x & "'")
    End Sub

    Public Sub SetYLocation(ByVal ab_isExpression As Boolean, ByVal expression As String)
        Describeable.Modify(Name + ".Y='" + expression + "'")
    End Sub
    Public Sub SetYLocation(ByVal ai_y As Integer)
        Describeable.Modify(Name + ".Y='" & ai_y & "'")
    End Sub

    Public ReadOnly Property Moveable() As Boolean
        Get
            If Describeable.Describe(Name + ".Moveable") = "1" Then Return True Else Return False
        End Get
    End Property
    Public Sub SetMoveable(ByVal ab_isExpression As Boolean, ByVal expression As String)
    End Sub
    Public Sub SetMoveable(ByVal ab_moveable As Boolean)
        ' The flag is written as an unquoted 1 or 0, which matches the "1" the getter tests for.
        If ab_moveable Then Describeable.Modify(Name + ".Moveable=1") Else Describeable.Modify(Name + ".Moveable=0")
    End Sub

    Public ReadOnly Property Pointer() As String
        Get
            Return Describeable.Describe(Name + ".Pointer")
        End Get
    End Property

    Public Sub SetPointer(ByVal ab_isExpression As Boolean, ByVal expression As String)
        Describeable.Modify(Name + ".Pointer='" & expression & "'")
    End Sub


    Private Function GetPointer(ByVal ai_pointer As SybasePointers) As String
        ' Turns an enum member into the name the data window expects: the member's name followed
        ' by "!".
        Return ai_pointer.ToString + "!"
    End Function
    Public Sub SetPointer(ByVal ai_pointer As SybasePointers)
        Dim ls_pointer As String

        ls_pointer = GetPointer(ai_pointer)
        If ls_pointer = "" Then Exit Sub
        Describeable.Modify(Name + ".Pointer='" + ls_pointer + "'")
    End Sub
    Public Sub SetPointer(ByVal path As String)
        Describeable.Modify(Name + ".Pointer='" + path + "'")
    End Sub

    Public ReadOnly Property Protect() As Boolean
        Get
            ' Only the reply "1" means protected, so a missing or unknown value reads as
            ' unprotected.
            Return (Describeable.Describe(Name + ".Protect") = "1")
        End Get
    End Property

    Public Sub SetProtect(ByVal ab_protect As Boolean)
        If ab_protect Then
            Describeable.Modify(Name + ".Protect=1")
        Else
            Describeable.Modify(Name + ".Protect=0")
        End If
    End Sub

    Public Sub SetProtect(ByVal ab_isExpression As Boolean, ByVal expression As String)
    End Sub

    Public Property Resizable() As Boolean
        Get
            ' The data window property is spelled "Resizeable", unlike this property's name.
            If Describeable.Describe(Name + ".Resizeable") = "1" Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value = True Then Describeable.Modify(Name + ".Resizeable=1") Else Describeable.Modify(Name + ".Resizeable=0")
        End Set
    End Property

    Public ReadOnly Property ShortcutKey() As Char
        Get
            ' Reads the Accelerator property and returns the reply converted to a Char.
            Return Describeable.Describe(Name + ".Accelerator")
        End Get
    End Property
    Public Sub SetShortcutKey(ByVal ab_key As Char)
        Describeable.Modify(Name + ".Accelerator='" + ab_key + "'")
    End Sub

    Public Sub SetShortcutKey(ByVal ab_isExpression As Boolean, ByVal expression As String)
    End Sub


    Public ReadOnly Property Size() As System.Drawing.Size
        Get
            Dim ll_height As Integer
            Dim ll_width As Integer
            ' Width and Height are parsed together. If either fails, the result is (0, 0);
            ' otherwise the result is built width-first to match the Size constructor.
            Try
                ll_height = CInt(Describeable.Describe(Name + ".Height"))
                ll_width = CInt(Describeable.Describe(Name + ".Width"))
            Catch ex As Exception
                Return New System.Drawing.Size(0, 0)
            End Try
            Return New System.Drawing.Size(ll_width, ll_height)
        End Get
    End Property
    Public Sub SetHeight(ByVal ab_isExpression As Boolean, ByVal expression As String)
    End Sub
    Public Sub SetHeight(ByVal ai_height As Integer)
        Describeable.Modify(Name + ".Height='" & ai_height & "'")
    End Sub
    Public Sub SetWidth(ByVal ab_isExpression As Boolean, ByVal expression As String)
        Describeable.Modify(Name + ".Width='" + expression + "'")
    End Sub
    Public Sub SetWidth(ByVal ai_width As Integer)
        Describeable.Modify(Name + ".Width=" & ai_width)
    End Sub

    Public ReadOnly Property SlideLeft() As Boolean
        Get
            ' Both ApplyDetail methods read this and turn SlideLeft off when it is set.
            If Describeable.Describe(Name + ".SlideLeft") = "yes" Then Return True Else Return False

        End Get
    End Property

    Public Sub SetSlideLeft(ByVal ab_slideLeft As Boolean)
        If ab_slideLeft Then
            Describeable.Modify(Name + ".SlideLeft='yes'")
        Else
            Describeable.Modify(Name + ".SlideLeft='no'")
        End If
    End Sub
    Public Sub SetSlideLeft(ByVal ab_isExpression As Boolean, ByVal expression As String)
    End Sub

    Public ReadOnly Property SlideUp() As SlideUpStyle
        Get
            ' Matching is exact and case-sensitive; any other reply becomes -1 cast to
            ' SlideUpStyle.
            Select Case Describeable.Describe(Name + ".SlideUp")
                Case "No" : Return SlideUpStyle.No
                Case "AllAbove" : Return SlideUpStyle.AllAbove
                Case "DirectlyAbove" : Return SlideUpStyle.DirectlyAbove
                Case Else
                    Return -1
            End Select
        End Get
    End Property
    Public Sub SetSlideUp(ByVal ab_isExpression As Boolean, ByVal expression As String)
    End Sub
    Public Sub SetSlideUp(ByVal ai_slideUp As SlideUpStyle)
        ' A value outside the three listed members matches no case, and nothing is sent.
        Select Case ai_slideUp
            Case SlideUpStyle.No : Describeable.Modify(Name + ".SlideUp='No'")
            Case SlideUpStyle.AllAbove : Describeable.Modify(Name + ".SlideUp='AllAbove'")
            Case SlideUpStyle.DirectlyAbove : Describeable.Modify(Name + ".SlideUp='DirectlyAbove'")
        End Select
    End Sub

    Public Property TabSequence() As Integer
        Get
            Dim value As Integer
            ' A hidden column, or one whose reply does not parse, reports 0. The ApplyDetail
            ' methods treat only values above 0 as tab-reachable columns. For example, a visible
            ' column replying "10" returns 10.
            If Visible Then
                If Integer.TryParse(Describeable.Describe(Name + ".TabSequence"), value) Then
                    Return value
                End If
            End If
            Return 0
        End Get
        Set(ByVal value As Integer)
            Describeable.Modify(Name + ".TabSequence='" + CStr(value) + "'")
        End Set
    End Property

    Public ReadOnly Property Tag() As String
        Get
            Return Describeable.Describe(Name + ".Tag")
        End Get
    End Property
    Public Sub SetTag(ByVal ab_isExpression As Boolean, ByVal expression As String)
    End Sub
    Public Sub SetTag(ByVal tag As String)
        Describeable.Modify(Name + ".Tag='" + tag + "'")
    End Sub

    Public ReadOnly Property TextAlignment() As AlignmentStyle
        Get
            Return CInt(Describeable.Describe(Name + ".Alignment"))
        End Get
    End Property
    Public Sub SetTextAlignment(ByVal ab_isExpression As Boolean, ByVal expression As String)
    End Sub
    Public Sub SetTextAlignment(ByVal ao_textAlignment As AlignmentStyle)
        Describeable.Modify(Name + ".Alignment='" & CInt(ao_textAlignment) & "'")
    End Sub

    Public ReadOnly Property TextColor() As System.Drawing.Color
        Get
            ' The reply is an OLE colour integer. A reply that will not convert falls back to
            ' Black.
            Try
                Dim ll_color As Integer
                ll_color = CInt(Describeable.Describe(Name + ".Color"))
                Return System.Drawing.ColorTranslator.FromOle(ll_color)
            Catch e As Exception
                Return System.Drawing.Color.Black

            End Try
        End Get

    End Property
    Public Sub SetTextColor(ByVal ab_isExpression As Boolean, ByVal expression As String)
    End Sub
    Public Sub SetTextColor(ByVal textColor As System.Drawing.Color)
        Describeable.Modify(Name + ".Color='" & GetRGB(textColor) & "'")
    End Sub

    Public Property Updateable() As Boolean
        Get
            If Describeable.Describe(Name + ".Update") = "yes" Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value = True Then Describeable.Modify(Name + ".Update='yes'") Else Describeable.Modify(Name + ".Update='no'")
        End Set
    End Property

    Public ReadOnly Property Validation() As String
        Get
            Return Describeable.Describe(Name + ".Validation")
        End Get
    End Property
    Public Sub SetValidation(ByVal validationExpression As String)
        Describeable.Modify(Name + ".Validation='" + validationExpression + "'")
    End Sub

    Public ReadOnly Property ValidationMessage() As String
        Get
            Return Describeable.Describe(Name + ".ValidationMsg")
        End Get
    End Property
    Public Sub SetValidationMessage(ByVal ab_isExpression As Boolean, ByVal expression As String)
    End Sub
    Public Sub SetValidationMessage(ByVal validationMessage As String)
        Describeable.Modify(Name + ".ValidationMsg='" + validationMessage + "'")
    End Sub

    Public ReadOnly Property Values() As String()
        Get
            ' The value list is kept as one slash-separated string; for example, "A/B/C" gives
            ' three entries. An empty reply gives a single empty entry.
            Return Split(Describeable.Describe(Name + ".Values"), "/")
        End Get

    End Property
    Public Sub SetValues(ByVal ab_isExpression As Boolean, ByVal expression As String)
    End Sub
    Public Sub SetValues(ByVal values() As String)
        Dim ls_list As String = ""
        ' Joins the entries with "/" but adds none after the last, so {"A", "B"} is written as
        ' Values='A/B'. An empty array writes Values=''.
        For wk As Integer = 0 To values.Count - 1
            ls_list += values(wk)
            If wk <> values.Count - 1 Then ls_list += "/"
        Next
        Describeable.Modify(Name + ".Values='" + ls_list + "'")
    End Sub

    ''' <summary>
    ''' Every column wrapper reports Column whatever its edit style.
    ''' </summary>
    Public Overrides Function GetControlType() As ControlType
        Return ControlType.Column
    End Function

    Public Overrides Sub ApplyDetailEditableStyle()
        ' Only columns that have a positive tab order are restyled. Columns that are hidden or
        ' have tab order 0 keep their current look.
        If TabSequence > 0 Then
            If Required Then
                Background.Transparent = False
                ' The current colour is read before SetColor runs, so _originalColour holds the
                ' earlier value rather than the new one.
                _originalColour = Describeable.Describe(Name & ".Background.Color")
                Background.SetColor(System.Drawing.ColorTranslator.FromWin32(16775410))
            Else
                Describeable.Modify(Name & ".Background.Mode=0")
                ' Non-required columns are made opaque and get a fixed colour expression instead
                ' of the required-column colour.
                Describeable.Modify(Name & ".Background.Color='0~trgb(254,254,254)'")
            End If
            ' Both branches end with a lowered 3D border and SlideLeft off.
            SetBorder(BorderStyle.Lowered_3D)
            If SlideLeft Then
                SetSlideLeft(False)
            End If
        End If
    End Sub


    Public Overrides Sub ApplyDetailReadOnlyStyle()
        ' A required, tab-reachable column keeps its distinct background while losing its border.
        ' Every other column only loses its border.
        If TabSequence > 0 Then
            If Required Then
                Background.Transparent = True
                SetBorder(BorderStyle.None)
                ' Saved before the overwrite, as in the editable style. SetColor clears
                ' transparency again, so the column ends up opaque with the fixed colour even
                ' though Transparent was set to True just above.
                _originalColour = Describeable.Describe(Name & ".Background.Color")
                Background.SetColor(System.Drawing.ColorTranslator.FromWin32(16775410))
            Else
                SetBorder(BorderStyle.None)
            End If

            If SlideLeft Then
                SetSlideLeft(False)
            End If
        Else
            ' Columns with tab order 0, or hidden ones (reported as 0), also lose their border.
            SetBorder(BorderStyle.None)
        End If
    End Sub

End Class


End Namespace
