' Wraps the controls inside a data window as .NET objects whose properties become string calls on
' an IDataWindow. Reads go through Describe with "<name>.<property>", and writes go through Modify
' with "<name>.<property>=<value>". BaseDataWindowChild holds the data window and control name
' that every wrapper needs, and Initialise must run before any member is touched, since each one
' dereferences Describeable. DWText builds its DWColumnFont and background helpers inside
' Initialise, and those helpers, like DWCriteria, keep a reference back to the child and read its
' Name and Describeable on every call. Replies come back as strings and are compared with "1",
' "yes" or fixed words, or converted to numbers implicitly.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.ComponentModel.Design.Serialization
Namespace DataWindow

''' <summary>
''' Base for the wrapped controls. Subclasses share the data window and name set by Initialise and
''' must supply the type, the location and the two detail style hooks.
''' </summary>
Public MustInherit Class BaseDataWindowChild

    ''' <summary>
    ''' Target of every Describe and Modify issued by this child and by the helpers that hold it. It
    ''' is Nothing until Initialise runs, so any member called earlier throws
    ''' NullReferenceException.
    ''' </summary>
    Friend Property Describeable As IDataWindow
    Private _name As String

    Private _controls As String()
    Private _controlObjects As Dictionary(Of String, BaseDataWindowChild)

    ''' <summary>
    ''' RGB weights red by 1, green by 256 and blue by 65536, so (255, 128, 0) gives 255 + 128*256 =
    ''' 33023. TextColor decodes such values with ColorTranslator.FromOle, which uses the same
    ''' ordering.
    ''' </summary>
    Friend Shared Function GetRGB(color As System.Drawing.Color) As Integer
        Return RGB(color.R, color.G, color.B)
    End Function

    ''' <summary>
    ''' The control's name inside the data window, used as the prefix of every Describe and Modify
    ''' syntax string.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' Call once after construction and before any other member. Overrides call this first so that
    ''' Describeable and Name are set before they build anything that reads them.
    ''' </summary>
    Friend Overridable Sub Initialise(dataWindow As IDataWindow, childName As String)
        Me.Describeable = dataWindow
        _name = childName
    End Sub

#Region "Group Box"


#End Region

#Region "Shared"

    Public Property Visible As Boolean
        Get
            ' Only the exact reply "1" counts as visible; any other reply, including an empty one,
            ' reads as hidden.
            Return Describeable.Describe(Name & ".Visible") = "1"
        End Get
        Set(value As Boolean)
            ' IIf picks the flag before concatenation, giving for example "cust_id.Visible=1".
            Describeable.Modify(Name & ".Visible=" & IIf(value, "1", "0"))
        End Set
    End Property


    ''' <summary>
    ''' Return the associated text
    ''' </summary>
    Public Overridable Function GetTextLabel() As DWText
        ' Labels are found by naming convention, so a column "cust_id" is paired with the text
        ' control "cust_id_t".
        Dim textControlName As String = Name & "_t"

        ' The label is looked up among the data window's text controls. If it is missing, or the
        ' stored object is not a DWText so TryCast yields Nothing, the caller gets Nothing.
        Dim objects As Dictionary(Of String, BaseDataWindowChild) = Describeable.GetControlObjects(ControlType.Text)
        If objects.ContainsKey(textControlName) Then
            Return TryCast(objects.Item(textControlName), DWText)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the control type for this instance 
    ''' </summary>
    Public Function GetControlType(as_control As String) As ControlType
        Dim type As String
        ' Lowercased so that a reply such as "Column" or "COLUMN" still matches the cases below.
        type = LCase(Describeable.Describe(as_control & ".Type"))

        Select Case type
            Case "datawindow"
                Return ControlType.Datawindow
            Case "bitmap"
                Return ControlType.Bitmap
            Case "button"
                Return ControlType.Button
            Case "column"
                Return ControlType.Column
            Case "compute"
                Return ControlType.Compute
            Case "graph"
                Return ControlType.Graph
            Case "groupbox"
                Return ControlType.Groupbox
            Case "line"
                Return ControlType.Line
            Case "ellipse"
                Return ControlType.Ellipse
            Case "rectangle"
                Return ControlType.Rectangle
            Case "report"
                Return ControlType.Report
            Case "roundrectangle"
                Return ControlType.RoundRectangle
            Case "tableblob"
                Return ControlType.TableBlob
            Case "text"
                Return ControlType.Text
            ' Any reply not listed, including an empty string, maps to Unknown rather than
            ' throwing.
            Case Else
                Return ControlType.Unknown
        End Select
    End Function

    Public Function GetControlType(control As Integer) As ControlType
        ' Turns the index into a control name through GetControls, then asks for that name's type.
        ' An index outside the collection throws instead of returning Unknown.
        Return GetControlType(Describeable.GetControls()(control))
    End Function

    ''' <summary>
    ''' Here to prevent abort and therefore ps query on an invalid 
    ''' </summary>
    Protected Function SafeDescribe(syntax As String, Optional ByRef ls_errors As String = "") As String
        Try
            Return Describeable.Describe(syntax)

        Catch ex As Exception
            ls_errors = ex.ToString
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Subclasses return their own fixed type here without querying the data window, unlike the two
    ''' overloads above.
    ''' </summary>
    Public MustOverride Function GetControlType() As ControlType
    Public MustOverride Sub ApplyDetailReadOnlyStyle()
    Public MustOverride Sub ApplyDetailEditableStyle()
    ''' <summary>
    ''' Implementations read and write the control's X and Y; DWText reports the origin when the
    ''' values cannot be read.
    ''' </summary>
    Public MustOverride Property Location() As Point

#End Region

End Class

''' <summary>
''' Wrapper for a text control. Apart from the cached Font and Background helpers, each getter calls
''' Describe on every access, and each working setter sends its Modify immediately.
''' </summary>
Public Class DWText
    Inherits BaseDataWindowChild

    Private _font As DWColumnFont
    Private _background As DWColumnBackground

    ''' <summary>
    ''' The base runs first so that Name and Describeable exist before the font and background
    ''' helpers, which hold this instance, are created.
    ''' </summary>
    Friend Overrides Sub Initialise(dataWindow As IDataWindow, childName As String)
        MyBase.Initialise(dataWindow, childName)

        _font = New DWColumnFont(Me)
        _background = New DWColumnBackground(Me)
    End Sub

    Public Overrides Function GetControlType() As ControlType
        Return ControlType.Text
    End Function


    Public Overrides Sub ApplyDetailEditableStyle()

    End Sub

    Public Overrides Sub ApplyDetailReadOnlyStyle()

    End Sub

    Public ReadOnly Property AccessibleDescription As String
        Get
            Return Describeable.Describe(Name & ".AccessibleDescription")
        End Get
    End Property

    Public Sub SetAccessibleDescription(ab_isExpression As Boolean, description As String)

    End Sub

    Public Sub SetAccessibleDescription(description As String)
        ' The description is wrapped in single quotes, giving syntax such as
        ' "title_t.AccessibleDescription='Customer'".
        Describeable.Modify(Name & ".AccessibleDescription='" & description & "'")
    End Sub


    Public ReadOnly Property AccessibleName As String
        Get
            Return Describeable.Describe(Name & ".AccessibleName")
        End Get
    End Property

    Public Sub SetAccessibleName(ab_isExpression As Boolean, description As String)

    End Sub

    Public Sub SetAccessibleName(description As String)
        Describeable.Modify(Name & ".AccessibleName='" & description & "'")
    End Sub


    Public ReadOnly Property AccessibleRole As String
        Get
            Return Describeable.Describe(Name & ".AccessibleRole")
        End Get
    End Property

    Public Property AutoSizeHeight As Boolean
        Get
            ' Compared case-sensitively with "yes", so "Yes" or an empty reply reads as False.
            Return Describeable.Describe(Name & ".Height.AutoSize") = "yes"
        End Get
        Set(value As Boolean)
            If value Then
                Describeable.Modify(Name & ".Height.AutoSize='yes'")
            Else
                Describeable.modify(Name & ".Height.AutoSize='no'")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the helper created in Initialise. Assigning a new one replaces it without sending
    ''' anything to the data window.
    ''' </summary>
    Public Property Background As DWColumnBackground
        Get
            Return _background
        End Get
        Set(value As DWColumnBackground)
            _background = value
        End Set
    End Property

    Public ReadOnly Property Band As String
        Get
            Return Describeable.Describe(Name & ".Band")
        End Get
    End Property
    ''' <summary>
    ''' The Describe reply is converted to BorderStyle implicitly. When either the Describe or that
    ''' conversion fails, the catch returns BorderStyle.Unknown.
    ''' </summary>
    Public ReadOnly Property Border As BorderStyle
        Get
            Try
                Return Describeable.Describe(Name & ".Border")
            Catch ex As Exception
                Return BorderStyle.Unknown
            End Try
        End Get
    End Property

    Public Sub SetBorder(isExpression As Boolean, expression As String)

    End Sub

    Public Sub SetBorder(style As BorderStyle)
        ' The enum value is concatenated straight into the quoted syntax.
        Describeable.Modify(Name & ".Border='" & style & "'")
    End Sub


    ''' <summary>
    ''' Cached like Background: the setter swaps the helper object and sends nothing to the data
    ''' window.
    ''' </summary>
    Public Property Font As DWColumnFont
        Set(value As DWColumnFont)
            _font = value
        End Set
        Get
            Return _font
        End Get
    End Property

    Public ReadOnly Property HideSnaked As Boolean
        Get
            ' Only "1" counts as hidden; any other reply gives False.
            Return (Describeable.Describe(Name & ".HideSnaked") = "1")
        End Get
    End Property
    Public Sub SetHideSnaked(ab_hideSnaked As Boolean)

    End Sub

    Public Sub SetHideSnaked(ab_isExpression As Boolean, expression As String)

    End Sub

    Public Overrides Property Location() As Point
        Get
            Try
                ' X and Y come back as strings and are converted to Integer implicitly, so a
                ' non-numeric reply throws and lands in the catch.
                Dim ll_x As Integer = Describeable.Describe(Name & ".X")
                Dim ll_y As Integer = Describeable.Describe(Name & ".Y")
                ' The Size is converted to the Point the property returns, so X "120" and Y "40"
                ' yield (120, 40).
                Return New Size(ll_x, ll_y)
            Catch ex As Exception
                ' Any failure reading X or Y reports the origin, so (0, 0) can mean either a real
                ' position or an unreadable one.
                Return New Size(0, 0)
            End Try
        End Get
        Set(value As Point)
            ' X and Y go out as two separate Modify calls, X first. If the second call fails, the
            ' X change stays applied.
            Describeable.Modify(Name & ".X='" & value.X & "'")
            Describeable.Modify(Name & ".Y='" & value.Y & "'")

        End Set
    End Property

    Public Sub SetXLocation(ab_isExpression As Boolean, expression As String)

    End Sub

    Public Sub SetXLocation(ai_x As Integer)
        Describeable.Modify(Name & ".X='" & ai_x & "'")
    End Sub


    Public Sub SetYLocation(ab_isExpression As Boolean, expression As String)
        ' This overload sends the expression text as the Y value inside single quotes, and it
        ' never examines the flag argument.
        Describeable.Modify(Name & ".Y='" & expression & "'")
    End Sub

    Public Sub SetYLocation(ai_y As Integer)
        Describeable.Modify(Name & ".Y='" & ai_y & "'")
    End Sub

    Public ReadOnly Property Moveable As Boolean
        Get
            ' Only "1" counts as moveable.
            Return (Describeable.Describe(Name & ".Moveable") = "1")
        End Get
    End Property

    Sub SetMoveable(ab_isExpression As Boolean, expression As String)

    End Sub

    Public Sub SetMoveable(ab_moveable As Boolean)
        If ab_moveable Then
            ' Written unquoted as 1 or 0, matching what the Moveable getter compares against.
            Describeable.Modify(Name & ".Moveable=1")
        Else
            Describeable.Modify(Name & ".Moveable=0")
        End If
    End Sub

    Public ReadOnly Property Pointer As String
        Get
            Return Describeable.Describe(Name & ".Pointer")
        End Get
    End Property

    Public Sub SetPointer(ab_isExpression As Boolean, expression As String)
        Describeable.Modify(Name & ".Pointer='" & expression & "'")
    End Sub

    Private Function GetPointer(pointerType As SybasePointers) As String
        ' Builds the pointer syntax from the enum member's name plus a trailing "!", so a member
        ' named N becomes "N!".
        Return pointerType.ToString() & "!"
    End Function

    Public Sub SetPointer(pointerType As SybasePointers)
        Dim spointer As String
        spointer = GetPointer(pointerType)
        If spointer = "" Then
        Else
            Describeable.Modify(Name & ".Pointer='" & spointer & "'")
        End If

    End Sub

    ' Either .cur, .ani, .bmp extensions
    Public Sub SetPointer(path As String)
        Describeable.Modify(Name & ".Pointer='" & path & "'")
    End Sub

    Public Property Resizable As Boolean
        Get
            ' Only "1" counts as resizable; the setter writes the same 1 or 0 unquoted.
            Return (Describeable.Describe(Name & ".Resizeable") = "1")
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
            Dim height As Integer, width As Integer
            Try
                ' Both replies must convert to Integer. If either fails, the getter returns an
                ' empty size rather than a partial one.
                height = Describeable.Describe(Name & ".Height")
                width = Describeable.Describe(Name & ".Width")
            Catch ex As Exception
                Return New Size(0, 0)
            End Try
            ' Width goes first in the Size constructor even though it was read second.
            Return New Size(width, height)
        End Get
    End Property

    Public Sub SetHeight(ab_isExpression As Boolean, expression As String)

    End Sub

    Public Sub SetHeight(ai_height As Integer)
        Describeable.Modify(Name & ".Height='" & ai_height & "'")
    End Sub

    Public Sub SetWidth(ab_isExpression As Boolean, expression As String)
        Describeable.Modify(Name & ".Width='" & expression & "'")
    End Sub

    Public Sub SetWidth(ai_width As Integer)
        Describeable.Modify(Name & ".Width='" & ai_width & "'")
    End Sub

    Public ReadOnly Property SlideLeft As Boolean
        Get
            ' Case-sensitive match on "yes".
            Return Describeable.Describe(Name & ".SlideLeft") = "yes"
        End Get
    End Property

    Public Sub SetSlideLeft(ab_slideLeft As Boolean)
        If ab_slideLeft Then
            ' name resolves to the Name property, because VB identifiers are case-insensitive.
            Describeable.Modify(name & ".SlideLeft='yes'")
        Else
            Describeable.Modify(name & ".SlideLeft='no'")
        End If
    End Sub

    Public Sub SetSlideLeft(ab_isExpression As Boolean, expression As String)

    End Sub

    ''' <summary>
    ''' Maps only the exact replies "No", "AllAbove" and "DirectlyAbove". Anything else, including a
    ''' different casing, becomes -1 cast to SlideUpStyle.
    ''' </summary>
    Public ReadOnly Property SlideUp As SlideUpStyle
        Get
            Dim ls_SlideUp As String
            ls_SlideUp = Describeable.Describe(Name & ".SlideUp")
            Select Case ls_SlideUp
                Case "No"
                    Return SlideUpStyle.No
                Case "AllAbove"
                    Return SlideUpStyle.AllAbove
                Case "DirectlyAbove"
                    Return SlideUpStyle.DirectlyAbove
                Case Else
                    Return CType(-1, SlideUpStyle)
            End Select
        End Get
    End Property

    Public Sub SetSlideUp(ab_isExpression As Boolean, expression As String)

    End Sub

    ''' <summary>
    ''' Writes the same three strings the getter recognises. Any other enum value falls through the
    ''' Select and sends nothing.
    ''' </summary>
    Public Sub SetSlideUp(ai_slideUp As SlideUpStyle)
        Select Case ai_slideUp
            Case SlideUpStyle.No
                Describeable.Modify(Name & ".SlideUp='No'")
            Case SlideUpStyle.AllAbove
                Describeable.Modify(Name & ".SlideUp='AllAbove'")
            Case SlideUpStyle.DirectlyAbove
                Describeable.Modify(Name & ".SlideUp='DirectlyAbove'")
        End Select
    End Sub

    Public ReadOnly Property Tag As String
        Get
            Return Describeable.Describe(Name & ".Tag")
        End Get
    End Property

    Public Sub SetTag(ab_isExpression As Boolean, expression As String)

    End Sub

    Public Sub SetTag(tagValue As String)
        Describeable.Modify(Name & ".Tag='" & tagValue & "'")

    End Sub


    Public ReadOnly Property TextAlignment As AlignmentStyle
        Get
            ' The reply is converted to AlignmentStyle implicitly. Unlike Border there is no catch
            ' here, so a non-numeric reply throws to the caller.
            Return Describeable.Describe(Name & ".Alignment")
        End Get
    End Property

    Public Sub SetTextAlignment(ab_isExpression As Boolean, expression As String)

    End Sub

    Public Sub SetTextAlignment(ao_textAlignment As AlignmentStyle)
        Describeable.Modify(Name & ".Alignment='" & ao_textAlignment & "'")
    End Sub

    Public ReadOnly Property TextColor As System.Drawing.Color
        Get
            Try
                ' The colour comes back as a numeric string and FromOle decodes it in the same
                ' order GetRGB writes. A failed Describe or conversion yields black.
                Dim text_color As Integer = Describeable.Describe(Name & ".Color")
                Return System.Drawing.ColorTranslator.FromOle(text_color)
            Catch ex As Exception
                Return Drawing.Color.Black
            End Try
        End Get
    End Property

    Public Sub SetTextColor(isExpression As Boolean, expression As String)

    End Sub

    Public Sub SetTextColor(newColor As System.Drawing.Color)
        ' GetRGB turns the colour into that integer before it is quoted, so pure blue (0, 0, 255)
        ' is sent as '16711680'.
        Describeable.Modify(Name & ".Color='" & GetRGB(newColor) & "'")

    End Sub

    Public Property Text As String
        Get
            ' Each read queries the data window afresh; nothing is cached.
            Return Describeable.Describe(Name & ".Text")
        End Get
        Set(value As String)
            ' The new text goes between single quotes, like the other string setters here.
            Describeable.Modify(Name & ".Text='" & value & "'")

        End Set
    End Property

    Public Sub SetText(expression As String)
        ' Sends the same Modify as assigning the Text property.
        Describeable.Modify(Name & ".Text='" & expression & "'")
    End Sub

    Public Overrides Function ToString() As String
        ' Returns the current text, so formatting or printing this object triggers a Describe
        ' call.
        Return Text
    End Function

End Class

''' <summary>
''' Font view of one data window child. It keeps no font state of its own, and each member builds
''' "&lt;child name&gt;.Font.&lt;attribute&gt;" against the child's current Describeable.
''' </summary>
Public Class DWColumnFont
    Private _baseDataWindowChild As BaseDataWindowChild

    Public Sub New(baseDataWindowChild As BaseDataWindowChild)
        _baseDataWindowChild = baseDataWindowChild
    End Sub

    ''' <summary>
    ''' SetCharacterSet writes these underlying numbers, not the member names, to the data window.
    ''' </summary>
    Public Enum CharacterSets
        ANSI = 0
        Use_Font_Default = 1
        Symbol = 2
        Shift_JIS = 128
        OEM = 255
    End Enum

    Public Enum FontFamily
        AnyFont = 0
        Roman = 1
        Swiss = 2
        Modern = 3
        Script = 4
        Decorative = 5
    End Enum

    Public Enum FontPitch
        SystemDefault = 0
        Fixed = 1
        Variable = 2
    End Enum

    Public ReadOnly Property Bold As Boolean
        Get
            Dim weight As Integer
            weight = _baseDataWindowChild.Describeable.Describe(_baseDataWindowChild.Name & ".Font.Weight")
            ' Weights above 550 count as bold, so the 700 written by SetBold(True) reads True and
            ' the 400 written by SetBold(False) reads False. A non-numeric reply throws, because
            ' the implicit conversion has no catch.
            If weight > 550 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Boolean calls map to the two fixed weights and forward them. Because li_weight is an
    ''' Integer, the call picks the Integer overload instead of recursing into this one.
    ''' </summary>
    Public Sub SetBold(ab_bold As Boolean)
        Dim li_weight As Integer
        If ab_bold = True Then
            li_weight = 700
            SetBold(li_weight)
        Else
            li_weight = 400
            SetBold(li_weight)
        End If
    End Sub

    Public Sub SetBold(ByRef ai_weight As Integer)
        ' The weight is sent unchecked, so values other than 400 and 700 are written as given.
        _baseDataWindowChild.Describeable.Modify(_baseDataWindowChild.Name & ".Font.Weight='" & ai_weight & "'")
    End Sub

    Public Sub SetBold(ab_isExpression As Boolean, as_expression As String)

    End Sub

    Public ReadOnly Property CharacterSet As CharacterSets
        Get
            ' The reply is converted to CharacterSets implicitly, so a non-numeric reply throws to
            ' the caller.
            Return _baseDataWindowChild.Describeable.Describe(_baseDataWindowChild.Name & ".Font.CharSet")
        End Get
    End Property

    Public Sub SetCharacterSet(ab_isExpression As Boolean, as_expression As String)

    End Sub

    Public Sub SetCharacterSet(ao_characterSet As CharacterSets)
        ' CInt sends the enum's number rather than its name, so Shift_JIS goes out as '128'.
        _baseDataWindowChild.Describeable.Modify(_baseDataWindowChild.Name & ".Font.CharSet='" & CInt(ao_characterSet) & "'")
    End Sub

    Public ReadOnly Property Face As String
        Get
            Return _baseDataWindowChild.Describeable.Describe((_baseDataWindowChild.Name & ".Font.Face"))
        End Get
    End Property

    Public Sub SetFace(ab_isExpression As Boolean, as_expression As String)

    End Sub

    Public Sub SetFace(as_face As String)
        _baseDataWindowChild.Describeable.Modify(_baseDataWindowChild.Name & ".Font.Face='" & as_face & "'")
    End Sub

    Public ReadOnly Property Family As FontFamily
        Get
            ' Uses the same implicit numeric conversion as CharacterSet, and Pitch below reads the
            ' same way.
            Return _baseDataWindowChild.Describeable.Describe(_baseDataWindowChild.Name & ".Font.Family")
        End Get
    End Property

    Public Sub SetFamily(ab_isExpression As Boolean, as_expression As String)

    End Sub

    Public Sub SetFamily(ao_family As FontFamily)
        _baseDataWindowChild.Describeable.Modify(_baseDataWindowChild.Name & ".Font.Family='" & CInt(ao_family) & "'")
    End Sub

    Public ReadOnly Property Size As Size
        Get
            Dim height As Integer, width As Integer
            Try
                ' As in DWText.Size, if either value fails to convert the result is an empty size,
                ' and the pair is ordered width then height.
                height = _baseDataWindowChild.Describeable.Describe(_baseDataWindowChild.Name & ".Font.Height")
                width = _baseDataWindowChild.Describeable.Describe(_baseDataWindowChild.Name & ".Font.Width")
            Catch ex As Exception
                Return New Size(0, 0)
            End Try
            Return New Size(width, height)
        End Get
    End Property

    Public Sub SetHeight(ab_isExpression As Boolean, as_expression As String)

    End Sub

    Public Sub SetHeight(ai_height As Integer)
        _baseDataWindowChild.Describeable.Modify(_baseDataWindowChild.Name & ".Font.Height='" & ai_height & "'")
    End Sub

    Public Sub SetWidth(ab_isExpression As Boolean, as_expression As String)

    End Sub

    Public Sub SetWidth(ai_width As Integer)
        _baseDataWindowChild.Describeable.Modify(_baseDataWindowChild.Name & ".Font.Width='" & ai_width & "'")
    End Sub

    Public ReadOnly Property Italic As Boolean
        Get
            ' Case-sensitive match on "yes"; Strikethrough and Underline below test their replies
            ' the same way.
            If _baseDataWindowChild.Describeable.Describe(_baseDataWindowChild.Name & ".Font.Italic") = "yes" Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property

    Public Sub SetItalic(ab_italic As Boolean)

        If ab_italic Then
            _baseDataWindowChild.Describeable.Modify(_baseDataWindowChild.Name & ".Font.Italic='yes'")
        Else
            _baseDataWindowChild.Describeable.Modify(_baseDataWindowChild.Name & ".Font.Italic='no'")
        End If
    End Sub

    Public Sub SetItalic(ab_isExpression As Boolean, as_expression As String)

    End Sub

    Public ReadOnly Property Pitch As FontPitch
        Get
            Return _baseDataWindowChild.Describeable.Describe(_baseDataWindowChild.Name & ".Font.Pitch")
        End Get
    End Property

    Public Sub SetPitch(ab_isExpression As Boolean, as_expression As String)

    End Sub

    Public Sub SetPitch(ao_pitch As FontPitch)
        _baseDataWindowChild.Describeable.Modify(_baseDataWindowChild.Name & ".Font.Pitch='" & CInt(ao_pitch) & "'")
    End Sub

    Public ReadOnly Property Rotation As Integer
        Get
            Try
                ' The escapement reply is converted to Integer implicitly, and a failed Describe
                ' or conversion reports 0.
                Return _baseDataWindowChild.Describeable.Describe(_baseDataWindowChild.Name & ".Font.Escapement")
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    Public Sub SetRotation(ab_isExpression As Boolean, as_expression As String)

    End Sub

    Public Sub SetRotation(ai_rotation As Integer)
        ' Writes the rotation to the same Escapement attribute that the Rotation getter reads.
        _baseDataWindowChild.Describeable.Modify(_baseDataWindowChild.Name & ".Font.Escapement='" & ai_rotation & "'")
    End Sub

    Public ReadOnly Property Strikethrough As Boolean
        Get
            If _baseDataWindowChild.Describeable.Describe(_baseDataWindowChild.Name & ".Font.Strikethrough") = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Sub SetStrikethrough(ab_strikethrough As Boolean)
        If ab_strikethrough Then
            _baseDataWindowChild.Describeable.Modify(_baseDataWindowChild.Name & ".Font.Strikethrough='yes'")
        Else
            _baseDataWindowChild.Describeable.Modify(_baseDataWindowChild.Name & ".Font.Strikethrough='no'")
        End If
    End Sub

    Public Sub SetStrikethrough(ab_isExpression As Boolean, as_expression As String)

    End Sub

    Public ReadOnly Property Underline As Boolean
        Get
            If _baseDataWindowChild.Describeable.Describe(_baseDataWindowChild.Name & ".Font.Underline") = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Sub SetUnderline(ab_underline As Boolean)
        If ab_underline = True Then
            _baseDataWindowChild.Describeable.Modify(_baseDataWindowChild.Name & ".Font.Underline='yes'")
        Else
            _baseDataWindowChild.Describeable.Modify(_baseDataWindowChild.Name & ".Font.Underline='no'")
        End If
    End Sub

    Public Sub SetUnderline(ab_isExpression As Boolean, as_expression As String)

    End Sub
End Class

Partial Public Class DWColumnRadioButton
    Inherits DWColumn

    Public Property Columns As Integer
        Set(value As Integer)
            ' Written without quotes, e.g. "gender.RadioButtons.Columns=2". The getter converts
            ' the reply to Integer implicitly and throws if it is not numeric.
            Describeable.Modify(Name & ".RadioButtons.Columns=" & value)
        End Set
        Get
            Return Describeable.Describe(Name & ".RadioButtons.Columns")
        End Get
    End Property

    Public Property LeftText As Boolean
        Set(value As Boolean)
            Dim ls_val As String
            If value = True Then
                ls_val = "yes"
            Else
                ls_val = "no"
            End If
            Describeable.Modify(Name & ".RadioButtons.LeftText='" & ls_val & "'")
        End Set
        Get
            Dim ls_val As String
            ' Lowercased first, so "Yes" and "YES" both read as True; Scale and ThreeD read their
            ' replies the same way.
            ls_val = LCase(Describeable.Describe(Name & ".RadioButtons.LeftText"))
            If ls_val = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property Scale As Boolean
        Get
            Dim ls_val As String
            ls_val = LCase(Describeable.Describe(Name & ".RadioButtons.Scale"))
            If ls_val = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            Dim ls_val As String
            If value = True Then
                ls_val = "yes"
            Else
                ls_val = "no"
            End If

            Describeable.Modify(Name & ".RadioButtons.Scale='" & ls_val & "'")
        End Set
    End Property

    Public Property ThreeD As Boolean
        Set(value As Boolean)
            Dim ls_val As String
            If value = True Then
                ls_val = "yes"
            Else
                ls_val = "no"
            End If

            ' The data window attribute is named 3D; the property is called ThreeD because a VB
            ' identifier cannot start with a digit.
            Describeable.Modify(Name & ".RadioButtons.3D='" & ls_val & "'")
        End Set
        Get
            Dim ls_val As String
            ls_val = LCase(Describeable.Describe(Name & ".RadioButtons.3D"))
            If ls_val = "yes" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Radio button columns report not required on every read, and assigning has no effect.
    ''' </summary>
    Public Overrides Property Required() As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property

    Public Overrides ReadOnly Property Style() As EditStyle
        Get
            Return EditStyle.RadioButton
        End Get

    End Property

    ''' <summary>
    ''' Maps straight onto the base column's protect setting: the value passes to SetProtect
    ''' unchanged and is read back from Protect.
    ''' </summary>
    Public Property Enabled As Boolean
        Set(value As Boolean)
            SetProtect(value)
        End Set
        Get
            Return Protect
        End Get
    End Property

End Class

''' <summary>
''' Criteria settings of one child. Like DWColumnFont it holds only the child and issues
''' "&lt;name&gt;.Criteria.*" calls through that child's Describeable.
''' </summary>
Public Class DWCriteria
    Private _baseDataWindowControl As BaseDataWindowChild
    Public Sub New(baseDataWindowChild As BaseDataWindowChild)
        _baseDataWindowControl = baseDataWindowChild
    End Sub

    Public Property Dialog As Boolean
        Get
            ' Lowercased before the compare, so "Yes" and "yes" both read as True.
            Return LCase(_baseDataWindowControl.Describeable.Describe(_baseDataWindowControl.Name & ".Criteria.Dialog")) = "yes"
        End Get
        Set(value As Boolean)
            If value Then
                ' Written unquoted as Yes or No, which the lowercased getter reads back as True or
                ' False.
                _baseDataWindowControl.Describeable.Modify(_baseDataWindowControl.Name & ".Criteria.Dialog=Yes")
            Else
                _baseDataWindowControl.Describeable.Modify(_baseDataWindowControl.Name & ".Criteria.Dialog=No")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads as False on every call, and assignments return without contacting the data window.
    ''' </summary>
    Public Property Override_Edit As Boolean
        Set(value As Boolean)
            Return
        End Set
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Also fixed at False, with a setter that ignores its value.
    ''' </summary>
    Public Property Required As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property
End Class

End Namespace
