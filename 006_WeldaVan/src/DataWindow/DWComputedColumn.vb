' Wraps one computed field of a DataWindow. Each property read becomes a Describe call and each
' setter becomes a Modify call against the shared IDataWindow, keyed by the control's Name plus an
' attribute such as ".Expression" or ".Border". No attribute values are cached here; the only
' objects held are the font and background wrappers, which Initialise creates after the base class
' has stored the data window and name. Readers convert the returned text to .NET types, and
' several fall back to a default when the reply cannot be converted. Initialise must run before
' any other member is used, because every member reads Describeable and Name.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Sybase.DataWindow

Namespace DataWindow

    ''' <summary>
    ''' Hidden from COM, so this child is meant for .NET callers only.
    ''' </summary>
    <ComVisible(False)>
    Public Class DWComputedColumn
        Inherits BaseDataWindowChild
#Region " Private members "
        ''' <summary>
        ''' Font wrapper for this field; created in Initialise and replaceable through the Font
        ''' property.
        ''' </summary>
        Private _font As DWColumnFont
        ''' <summary>
        ''' Background wrapper for this field; created in Initialise and replaceable through the
        ''' Background property.
        ''' </summary>
        Private _background As DWColumnBackground
        Private _criteria As DWCriteria
#End Region

#Region " Constructors "
        ''' <summary>
        ''' DWControlFactory calls this right after construction instead of a constructor. The base
        ''' call comes first so the data window and name are already set on Me when Me is handed to
        ''' the font and background wrappers.
        ''' </summary>
        Friend Overrides Sub Initialise(describeable As IDataWindow, name As String)
            MyBase.Initialise(describeable, name)
            _font = New DWColumnFont(Me)
            _background = New DWColumnBackground(Me)
        End Sub
#End Region

#Region " Overridden members "
        Public Overrides Function GetControlType() As ControlType
            ' DWControlFactory creates this class when the data window reports ControlType.Compute
            ' for a control.
            Return ControlType.Compute
        End Function

        Public Overrides Sub ApplyDetailEditableStyle()

        End Sub

        Public Overrides Sub ApplyDetailReadOnlyStyle()

        End Sub
#End Region

#Region " Properties "
        Public ReadOnly Property AccessibleDescription() As String
            Get
                ' Describe returns the attribute as text; for a field named total the query string
                ' is "total.AccessibleDescription".
                Return Describeable.Describe(Name & ".AccessibleDescription")
            End Get
        End Property

        Public Sub SetAccessibleDescription(ab_isExpression As Boolean, as_description As String)

        End Sub

        Public Sub SetAccessibleDescription(as_description As String)
            Describeable.Modify(Name & ".AccessibleDescription='" & as_description & "'")
        End Sub

        Public ReadOnly Property AccessibleName() As String
            Get
                Return Describeable.Describe(Name & ".AccessibleName")
            End Get
        End Property

        Public Sub SetAccessibleName(ab_isExpression As Boolean, as_description As String)

        End Sub

        Public Sub SetAccessibleName(as_description As String)
            Describeable.Modify(Name & ".AccessibleName='" & as_description & "'")
        End Sub

        Public ReadOnly Property AccessibleRole() As String
            Get
                Return Describeable.Describe(Name & ".AccessibleRole")
            End Get
        End Property

        ''' <summary>
        ''' Each read returns the same wrapper object; assigning replaces the wrapper but sends
        ''' nothing to the data window by itself.
        ''' </summary>
        Public Property Background() As DWColumnBackground
            Get
                Return _background
            End Get
            Set(value As DWColumnBackground)
                _background = value
            End Set
        End Property


        Public ReadOnly Property Band() As String
            Get
                ' Reports the name of the band that holds the field, as text.
                Return Describeable.Describe(Name & ".Band")
            End Get
        End Property


        Public ReadOnly Property Border() As BorderStyle
            Get
                ' The reply is converted with CInt and then to BorderStyle, so a numeric reply
                ' such as "2" maps to the member with that value; a non-numeric reply raises from
                ' CInt to the caller.
                Return CInt(Describeable.Describe(Name & ".Border"))
            End Get
        End Property

        Public Sub SetBorder(ab_isExpression As Boolean, as_expression As String)

        End Sub

        Public Sub SetBorder(ao_borderStyle As BorderStyle)
            ' The enum is concatenated as its numeric value, the same form the Border reader
            ' parses back.
            Describeable.Modify(Name & ".Border='" & ao_borderStyle & "'")
        End Sub

        Public ReadOnly Property DataType() As Sybase.DataWindow.DataType
            Get
                ' Lower-casing makes the match case-insensitive, so "Decimal(2)" and "decimal(2)"
                ' are treated alike.
                Dim ls_colType As String = LCase(Describeable.Describe(Name & ".ColType"))
                Select Case ls_colType
                    Case "date"
                        Return Sybase.DataWindow.DataType.DateType
                    Case "datetime"
                        Return Sybase.DataWindow.DataType.DateTime
                    ' Both integer kinds are reported as Long.
                    Case "int", "long"
                        Return Sybase.DataWindow.DataType.Long
                    Case "number"
                        Return Sybase.DataWindow.DataType.Number
                    Case "real"
                        Return Sybase.DataWindow.DataType.Real
                    Case "time"
                        Return Sybase.DataWindow.DataType.Time
                    Case "timestamp"
                        Return Sybase.DataWindow.DataType.Timestamp
                    Case "ulong"
                        Return Sybase.DataWindow.DataType.ULong
                    Case Else
                        ' Types that carry a size suffix are matched by prefix: "decimal(2)"
                        ' becomes Number and "char(20)" becomes String. Anything still unmatched
                        ' is Other.
                        If Left(ls_colType, 7) = "decimal" Then
                            Return Sybase.DataWindow.DataType.Number
                        ElseIf Left(ls_colType, 4) = "char" Then
                            Return Sybase.DataWindow.DataType.String
                        Else
                            Return Sybase.DataWindow.DataType.Other
                        End If
                End Select
            End Get
        End Property

        Public ReadOnly Property Expression() As String
            Get
                Return Describeable.Describe(Name & ".Expression")
            End Get
        End Property

        Public Sub SetExpression(as_expression As String)
            ' Writes the new expression text into the data window definition for this field.
            Describeable.Modify(Name & ".Expression='" & as_expression & "'")
        End Sub

        ''' <summary>
        ''' Each read returns the same font wrapper; assigning replaces it without sending anything
        ''' to the data window.
        ''' </summary>
        Public Property Font() As DWColumnFont
            Get
                Return _font
            End Get
            Set(value As DWColumnFont)
                _font = value
            End Set
        End Property


        Public ReadOnly Property HideSnaked() As Boolean
            Get
                ' Only the exact reply "1" counts as true; "0" or any error text gives False.
                If Describeable.Describe(Name & ".HideSnaked") = "1" Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public Sub SetHideSnaked(ab_hideSnaked As Boolean)

        End Sub

        Public Sub SetHideSnaked(ab_isExpression As Boolean, as_expression As String)

        End Sub

        Public Overrides Property Location() As Point
            Get
                Try 'If a band isn't visible these may throw exceptions
                    ' Both coordinates are read separately. If either conversion fails, the whole
                    ' location falls back to (0, 0).
                    Dim X As Integer = CInt(Describeable.Describe(Name & ".X"))
                    Dim Y As Integer = CInt(Describeable.Describe(Name & ".Y"))
                    Return New Size(X, Y)
                Catch ex As Exception
                    Return New Size(0, 0)
                End Try
            End Get
            Set(value As Point)
                ' X and Y are sent as two separate Modify calls, X first.
                Describeable.Modify(Name & ".X='" & value.X & "'")
                Describeable.Modify(Name & ".Y='" & value.Y & "'")
            End Set
        End Property

        Public Sub SetXLocation(ab_isExpression As Boolean, as_expression As String)

        End Sub

        Public Sub SetXLocation(ai_x As Integer)

        End Sub

        Public Sub SetYLocation(ab_isExpression As Boolean, as_expression As String)

        End Sub

        Public Sub SetYLocation(ai_y As Integer)

        End Sub

        Public ReadOnly Property Moveable() As Boolean
            Get
                ' Same rule as HideSnaked: only "1" reads as true.
                If Describeable.Describe(Name & ".Moveable") = "1" Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public Sub SetMoveable(ab_isExpression As Boolean, as_expression As String)

        End Sub

        Public Sub SetMoveable(ab_moveable As Boolean)
            If ab_moveable Then
                ' Written as unquoted 1 or 0, the same values the Moveable reader tests for.
                Describeable.Modify(Name & ".Moveable=1")
            Else
                Describeable.Modify(Name & ".Moveable=0")
            End If
        End Sub

        Public ReadOnly Property Pointer() As String
            Get
                Return Describeable.Describe(Name & ".Pointer")
            End Get
        End Property

        Public Sub SetPointer(ab_isExpression As Boolean, as_expression As String)
            Describeable.Modify(Name & ".Pointer='" & as_expression & "'")
        End Sub

        Private Function GetPointer(ai_pointer As SybasePointers) As String
            ' Builds the name by appending "!" to the enum member's name, so a member named Cross
            ' becomes "Cross!".
            Return ai_pointer.ToString() & "!"
        End Function

        Public Sub SetPointer(ai_pointer As SybasePointers)
            Dim as_pointer As String = GetPointer(ai_pointer)
            If as_pointer = "" Then Return
            Describeable.Modify(Name & ".Pointer='" & as_pointer & "'")
        End Sub

        ''' <summary>
        ''' Takes a cursor file path or pointer name exactly as given, without adding "!".
        ''' </summary>
        Public Sub SetPointer(as_path As String)
            Describeable.Modify(Name & ".Pointer='" & as_path & "'")
        End Sub

        Public Property Resizable() As Boolean
            Get
                ' The attribute is spelled Resizeable even though the property is Resizable; only
                ' "1" reads as true.
                If Describeable.Describe(Name & ".Resizeable") = "1" Then
                    Return True
                End If
                Return False
            End Get
            Set(value As Boolean)
                If value Then
                    Describeable.Modify(Name & ".Resizeable=1")
                Else
                    Describeable.Modify(Name & ".Resizeable=0")
                End If
            End Set
        End Property

        Public ReadOnly Property Size() As Size
            Get
                Dim Height As Integer, Width As Integer
                Try
                    ' Height is read before Width. A failure in either returns an empty size
                    ' rather than a partial one.
                    Height = CInt(Describeable.Describe(Name & ".Height"))
                    Width = CInt(Describeable.Describe(Name & ".Width"))
                Catch ex As Exception
                    'May happen if you try and Size a hidden band without knowing it.
                    Return New Size(0, 0)
                End Try
                ' Size takes width first, so the values are passed in the reverse of the order
                ' they were read.
                Return New Size(Width, Height)
            End Get
        End Property

        Public Sub SetHeight(ab_isExpression As Boolean, as_expression As String)

        End Sub

        Public Sub SetHeight(ai_height As Integer)
            ' The number is sent quoted, so 80 is written as Height='80'.
            Describeable.Modify(Name & ".Height='" & ai_height & "'")
        End Sub

        Public Sub SetWidth(ab_isExpression As Boolean, as_expression As String)

        End Sub

        Public Sub SetWidth(ai_width As Integer)
            Describeable.Modify(Name & ".Width='" & ai_width & "'")
        End Sub

        Public ReadOnly Property SlideLeft() As Boolean
            Get
                'probably best not to check Visible here
                If Describeable.Describe(Name & ".SlideLeft") = "yes" Then
                    Return True
                End If
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Writes 'yes' or 'no', matching the lower-case "yes" that the SlideLeft reader compares
        ''' against; that comparison is case-sensitive.
        ''' </summary>
        Public Sub SetSlideLeft(ab_slideLeft As Boolean)
            If ab_slideLeft Then
                Describeable.Modify(Name & ".SlideLeft='yes'")
            Else
                Describeable.Modify(Name & ".SlideLeft='no'")
            End If
        End Sub

        Public Sub SetSlideLeft(ab_isExpression As Boolean, as_expression As String)

        End Sub

        Public ReadOnly Property SlideUp() As SlideUpStyle
            Get
                ' Matching is case-sensitive on the exact words No, AllAbove and DirectlyAbove.
                ' Any other reply falls through to -1, which is none of those three members.
                Select Case Describeable.Describe(Name & ".SlideUp")
                    Case "No"
                        Return SlideUpStyle.No
                    Case "AllAbove"
                        Return SlideUpStyle.AllAbove
                    Case "DirectlyAbove"
                        Return SlideUpStyle.DirectlyAbove
                End Select
                Return -1
            End Get
        End Property

        Public Sub SetSlideUp(ab_isExpression As Boolean, as_expression As String)

        End Sub

        Public Sub SetSlideUp(ai_slideUp As SlideUpStyle)
            ' A value other than the three known members sends nothing and leaves the current
            ' setting unchanged.
            Select Case ai_slideUp
                Case SlideUpStyle.No
                    Describeable.Modify(Name & ".SlideUp='No'")
                Case SlideUpStyle.AllAbove
                    Describeable.Modify(Name & ".SlideUp='AllAbove'")
                Case SlideUpStyle.DirectlyAbove
                    Describeable.Modify(Name & ".SlideUp='DirectlyAbove'")
            End Select
        End Sub

        Public ReadOnly Property Tag() As String
            Get
                Return Describeable.Describe(Name & ".Tag")
            End Get
        End Property

        Public Sub SetTag(ab_isExpression As Boolean, as_expression As String)

        End Sub

        Public Sub SetTag(as_tag As String)
            Describeable.Modify(Name & ".Tag='" & as_tag & "'")
        End Sub

        Public ReadOnly Property TextAlignment() As AlignmentStyle
            Get
                ' Like Border, the reply is parsed with CInt and converted to the enum, so a
                ' non-numeric reply raises to the caller.
                Return CInt(Describeable.Describe(Name & ".Alignment"))
            End Get
        End Property

        Public Sub SetTextAlignment(ab_isExpression As Boolean, as_expression As String)

        End Sub

        Public Sub SetTextAlignment(ao_textAlignment As AlignmentStyle)
            Describeable.Modify(Name & ".Alignment='" & ao_textAlignment & "'")
        End Sub

        Public ReadOnly Property TextColor() As Color
            Get
                'Although it's of type long all the docs reference string
                'This does not seem to be the case in practice though
                Try
                    ' The colour comes back as a number in OLE order, with red in the low byte,
                    ' and FromOle turns it into a Color: "255" becomes pure red. Anything
                    ' non-numeric gives black.
                    Dim RGBColor As Integer = CInt(Describeable.Describe(Name & ".Color"))
                    Return ColorTranslator.FromOle(RGBColor)
                Catch ex As Exception
                    Return Color.Black
                End Try
            End Get
        End Property

        Public Sub SetTextColor(ab_isExpression As Boolean, as_expression As String)

        End Sub

        Public Sub SetTextColor(as_textColor As Color)
            Describeable.Modify(Name & ".Color='" & GetRGB(as_textColor) & "'")
        End Sub

#End Region

    End Class

End Namespace
