' Exposes a DataWindow button object's attributes as .NET properties and setter methods. Each
' getter builds a path of the form "Name.Attribute", reads it through Describeable.Describe and
' turns the returned text into a Boolean, number, Color or enum. Each setter builds
' "Name.Attribute=value" and passes it to Describeable.Modify, so the DataWindow holds the state
' rather than this object. Font and Background are the exceptions: they live in private fields and
' are only stored and handed back here.
Imports System.Drawing

Namespace DataWindow
Public Class DWButton
    Inherits BaseDataWindowChild

    ''' <summary>
    ''' Held only in this object; no Describe or Modify call reads or writes the font or background
    ''' in this class.
    ''' </summary>
    Private _font As DWColumnFont
    Private _background As DWColumnBackground

#Region " Accessibility "

    Public ReadOnly Property AccessibleDescription() As String
        Get
            ' Name is the object's name in the DataWindow, so every attribute path here is
            ' prefixed with it to address this button and not another object.
            Return Describeable.Describe(Name & ".AccessibleDescription")
        End Get
    End Property

    Public Sub SetAccessibleDescription(ByVal ab_isExpression As Boolean, ByVal description As String)

    End Sub

    Public Sub SetAccessibleDescription(ByVal description As String)
        ' The description is placed between single quotes inside the Modify string; the method
        ' gives no success or failure result, unlike SetAccessibleName below.
        Describeable.Modify(Name & ".AccessibleDescription='" & description & "'")
    End Sub

    Public ReadOnly Property AccessibleName() As String
        Get
            Return Describeable.Describe(Name & ".AccessibleName")
        End Get
    End Property

    Public Sub SetAccessibleName(ByVal isExpression As Boolean, ByVal description As String)

    End Sub

    ''' <summary>
    ''' When using visually impaired options, you can control exactly what gets narrated. The name of the object is included so you can use this to modify it's name.
    ''' </summary>
    ''' <param name="description"></param>
    ''' <returns>Returns 1 if successful and -1 if error.</returns>
    ''' <remarks></remarks>
    Public Function SetAccessibleName(ByVal description As String) As Integer
        ' Any exception raised by Modify is caught and reported as -1, so a caller sees 1 only
        ' when Modify returned without throwing.
        Try
            Describeable.Modify(Name & ".AccessibleName='" & description & "'")
            Return 1
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public ReadOnly Property AccessibleRole() As String
        Get
            Return Describeable.Describe(Name & ".AccessibleRole")
        End Get
    End Property

#End Region

#Region " Autosize ( Height and Width ) "

    Public Property AutoSizeHeight() As Boolean
        Get
            ' The comparison is case-sensitive, so only the exact text "yes" gives True; "Yes",
            ' "no", an empty string or anything else gives False.
            Dim s As String = Describeable.Describe(Name & ".Height.AutoSize")
            If s = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Describeable.Modify(Name & ".Height.AutoSize='yes'")
            Else
                Describeable.Modify(Name & ".Height.AutoSize='no'")
            End If
        End Set
    End Property

#End Region

    Public Property Background() As DWColumnBackground
        Get
            Return _background
        End Get
        Set(ByVal value As DWColumnBackground)
            _background = value
        End Set
    End Property

    ''' <summary>
    ''' Font attributes for the column.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Font() As DWColumnFont
        Get
            Return _font
        End Get
        Set(ByVal value As DWColumnFont)
            _font = value
        End Set
    End Property

    ''' <summary>
    ''' The DataWindow reports this flag as "1" or something else, unlike the "yes"/"no" flags
    ''' above, so each attribute has its own true marker.
    ''' </summary>
    Public ReadOnly Property HideSnaked() As Boolean
        Get
            Dim result As String = Describeable.Describe(Name & ".HideSnaked")
            If result = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Sub SetHideSnaked(ByVal ab_hideSnaked As Boolean)

    End Sub

    Public Sub SetHideSnaked(ByVal ab_isExpression As Boolean, ByVal expression As String)

    End Sub

#Region " Position and Size "

    Public Overrides Property Location() As Point
        Get
            Try
                ' Describe returns text that Visual Basic converts to Integer here; non-numeric
                ' text throws, and the catch then reports the origin.
                Dim xpos As Integer = Describeable.Describe(Name & ".X")
                Dim ypos As Integer = Describeable.Describe(Name & ".Y")
                Return New Size(xpos, ypos)
            Catch ex As Exception
                Return New Size(0, 0)
            End Try
        End Get
        Set(ByVal value As Point)
            ' X and Y are written in two separate Modify calls, so if the second one throws, the X
            ' change has already been applied.
            Describeable.Modify(Name & ".X='" & value.X & "'")
            Describeable.Modify(Name & ".Y='" & value.Y & "'")
        End Set
    End Property

    Public Sub SetXLocation(ByVal ab_isExpression As Boolean, ByVal expression As String)

    End Sub

    ''' <summary>
    ''' The integer is concatenated into the string, so SetXLocation(120) sends "Name.X='120'".
    ''' </summary>
    Public Sub SetXLocation(ByVal ai_x As Integer)
        Describeable.Modify(Name & ".X='" & ai_x & "'")
    End Sub

    Public Sub SetYLocation(ByVal ab_isExpression As Boolean, ByVal expression As String)
        ' The expression text goes into the Modify string as is; the ab_isExpression flag is not
        ' read.
        Describeable.Modify(Name & ".Y='" & expression & "'")
    End Sub

    Public Sub SetYLocation(ByVal ai_y As Integer)
        Describeable.Modify(Name & ".Y='" & ai_y & "'")
    End Sub
#End Region



    Public ReadOnly Property Moveable() As Boolean
        Get
            Dim s As String = Describeable.Describe(Name & ".Moveable")
            If s = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Sub SetMoveable(ByVal ab_isExpression As Boolean, ByVal expression As String)

    End Sub

    Public Sub SetMoveable(ByVal ab_moveable As Boolean)
        If ab_moveable Then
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

    Public Sub SetPointer(ByVal ab_isExpression As Boolean, ByVal expression As String)
        Describeable.Modify(Name & ".Pointer='" & expression & "'")
    End Sub

    ''' <summary>
    ''' Builds the pointer text from the enum member's name followed by "!", the form in which
    ''' built-in pointers are written in the Modify string.
    ''' </summary>
    Private Function GetPointer(ByVal ai_pointer As SybasePointers) As String
        Return ai_pointer.ToString() & "!"
    End Function

    Public Sub SetPointer(ByVal ai_pointer As SybasePointers)
        Dim pointer As String = GetPointer(ai_pointer)
        If pointer = "" Then Exit Sub
        Describeable.Modify(Name & ".Pointer='" & pointer & "'")
    End Sub

    ''' <summary>
    ''' Non standard DataWindow pointers are modifiable with this call.
    ''' </summary>
    ''' <param name="path">The pointer you want to use, passed in as a string.</param>
    ''' <remarks></remarks>
    Public Sub SetPointer(ByVal path As String)
        ' Unlike the enum overload, the text is used exactly as given, with no "!" added, so it
        ' can name a pointer outside the SybasePointers enum.
        Describeable.Modify(Name & ".Pointer='" & path & "'")
    End Sub

    Public Property Resizable() As Boolean
        Get
            ' The attribute is spelled "Resizeable" in both the getter and the setter; only the
            ' property name uses "Resizable".
            Dim s As String = Describeable.Describe(Name & ".Resizeable")
            If s = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Describeable.Modify(Name & ".Resizeable=1")
            Else
                Describeable.Modify(Name & ".Resizeable=0")
            End If
        End Set
    End Property

#Region " Size "

    Public ReadOnly Property Size() As Size
        Get
            Dim iheight, iwidth As Integer

            Try
                ' Height is read before width; either conversion failing falls into the catch,
                ' which returns an empty size instead of a partial one.
                iheight = Describeable.Describe(Name & ".Height")
                iwidth = Describeable.Describe(Name & ".Width")

            Catch ex As Exception
                Return New Size(0, 0)
            End Try

            ' Size takes width first, so the values read above are swapped back into (width,
            ' height) order.
            Return New Size(iwidth, iheight)
        End Get
    End Property

    Public Sub SetHeight(ByVal ab_isExpression As Boolean, ByVal expression As String)

    End Sub

    Public Sub SetHeight(ByVal ai_height As Integer)
        ' Height is written with single quotes around the number.
        Describeable.Modify(Name & ".Height='" & ai_height & "'")
    End Sub

    Public Sub SetWidth(ByVal ab_isExpression As Boolean, ByVal expression As String)
        Describeable.Modify(Name & ".Width='" & expression & "'")
    End Sub

    Public Sub SetWidth(ByVal ai_width As Integer)
        ' Width is written without quotes, so SetWidth(300) sends "Name.Width=300", while
        ' SetHeight(300) sends "Name.Height='300'".
        Describeable.Modify(Name & ".Width=" & ai_width)
    End Sub

#End Region

    Public ReadOnly Property SlideLeft() As Boolean
        Get
            Dim s As String = Describeable.Describe(Name & ".SlideLeft")
            ' Like AutoSizeHeight, this matches only the lowercase "yes"; SetSlideLeft writes that
            ' same lowercase form.
            If s = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Sub SetSlideLeft(ByVal ab_slideLeft As Boolean)
        If ab_slideLeft Then
            Describeable.Modify(Name & ".SlideLeft='yes'")
        Else
            Describeable.Modify(Name & ".SlideLeft='no'")
        End If
    End Sub

    Public Sub SetSlideLeft(ByVal ab_isExpression As Boolean, ByVal expression As String)

    End Sub

    Public ReadOnly Property SlideUp() As SlideUpStyle
        Get
            Dim slide As String = Describeable.Describe(Name & ".SlideUp")
            ' The match is case-sensitive against the same three spellings that SetSlideUp writes,
            ' so a value this class wrote reads back as the same member.
            Select Case slide
                Case "No"
                    Return SlideUpStyle.No
                Case "AllAbove"
                    Return SlideUpStyle.AllAbove
                Case "DirectlyAbove"
                    Return SlideUpStyle.DirectlyAbove
                Case Else
                    ' Any other text, including an empty reply, is returned as the number -1 cast
                    ' to SlideUpStyle instead of raising an error.
                    Return CType(-1, SlideUpStyle)
            End Select
        End Get
    End Property

    Public Sub SetSlideUp(ByVal ab_isExpression As Boolean, ByVal expression As String)

    End Sub

    Public Sub SetSlideUp(ByVal ai_slideUp As SlideUpStyle)
        ' A value outside the three listed members matches no case, so nothing is sent and the
        ' current setting stays as it is.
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

    Public Sub SetTag(ByVal ab_isExpression As Boolean, ByVal expression As String)

    End Sub

    Public Sub SetTag(ByVal tag As String)
        Describeable.Modify(Name & ".Tag='" & tag & "'")
    End Sub

#Region " Text "

    Public ReadOnly Property TextAlignment() As AlignmentStyle
        Get
            ' The described text is converted to the enum through its number; text that is not
            ' numeric throws, and no handler here catches it.
            Return Describeable.Describe(Name & ".Alignment")
        End Get
    End Property

    Public Sub SetTextAlignment(ByVal ab_isExpression As Boolean, ByVal expression As String)

    End Sub

    Public Sub SetTextAlignment(ByVal ao_textAlignment As AlignmentStyle)
        ' Concatenating an enum yields its underlying number, so an AlignmentStyle whose value is
        ' 2 is written as Alignment='2'; the getter reads that number back.
        Describeable.Modify(Name & ".Alignment='" & ao_textAlignment & "'")
    End Sub

    Public ReadOnly Property TextColor() As Color
        Get
            Try
                ' The DataWindow stores colors as an integer in OLE form, which
                ' ColorTranslator.FromOle turns into a Color; if the conversion fails, black is
                ' returned.
                Dim colorValue As Integer = Describeable.Describe(Name & ".Color")
                Return ColorTranslator.FromOle(colorValue)
            Catch ex As Exception
                Return Color.Black
            End Try
        End Get
    End Property

    Public Sub SetTextColor(ByVal ab_isExpression As Boolean, ByVal expression As String)

    End Sub

    Public Sub SetTextColor(ByVal textColor As Color)
        ' The Color is turned into the value for the Modify string by the shared GetRGB helper of
        ' the base class before it is quoted.
        Describeable.Modify(Name & ".Color='" & BaseDataWindowChild.GetRGB(textColor) & "'")
    End Sub
#End Region

    Public Property SuppressEventProcessing() As Boolean
        Get
            ' The reply is lowercased before the comparison, so "Yes", "YES" and "yes" all give
            ' True here, unlike the other yes/no flags in this class.
            Dim s As String = Describeable.Describe(Name & ".SuppressEventProcessing").ToLower()
            If s = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ' The setter writes capitalised "Yes" or "No", which the lowercasing in the getter
                ' still matches.
                Describeable.Modify(Name & ".SuppressEventProcessing='Yes'")
            Else
                Describeable.Modify(Name & ".SuppressEventProcessing='No'")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Identifies the object as a button to code that works through the base type.
    ''' </summary>
    Public Overrides Function GetControlType() As ControlType
        Return ControlType.Button
    End Function

    Public Overrides Sub ApplyDetailEditableStyle()

    End Sub
    Public Overrides Sub ApplyDetailReadOnlyStyle()

    End Sub

#Region " PowerBuilder 11.5 New Property "

	Public ReadOnly Property DefaultValue() As String
		Get
			' The property is exposed as DefaultValue, but the attribute read from the DataWindow
			' is "Initial".
			Return Describeable.Describe(Name & ".Initial")
		End Get
	End Property

#End Region


End Class
End Namespace
