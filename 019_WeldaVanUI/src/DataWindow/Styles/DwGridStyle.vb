' Restyles a grid data window and then applies a saved layout for it. ApplyStyles runs three steps
' in a fixed order. ForceNoColumnMove stops column dragging and mouse selection. ApplyBasicStyles
' sets minimum band heights and restyles each detail-band column, its _t label and a header
' underline. ApplyColumnOrderAndWidthAndSort then takes the layout from GetLayoutControls and
' applies widths and sort order, and ApplyCustomisations applies titles, initial values, required
' flags and hidden columns. Every change is made through Describe and Modify syntax strings on the
' same IDataWindow.
Imports WeldaVan.DataWindow
Imports System.Text
Imports System.Drawing

Namespace DataWindow.Styles

Public Class DwGridStyle
    Inherits DwStyle

    ''' <summary>
    ''' Used as the background colour for labels, and in place of plain white column backgrounds.
    ''' </summary>
    Protected Const TRANSPARENT As String = "536870912" 'Transparent
    Protected Const HLINE_SUFFIX As String = "_hline"

    Public Overrides Function ApplyStyles(ByVal dw As IDataWindow, _
                                ByVal dwName As String, _
                                ByVal context As String) As DataStore
        ForceNoColumnMove(dw)
        ApplyBasicStyles(dw)
        ApplyColumnOrderAndWidthAndSort(dw, dwName, context)
        Return dw
    End Function

    Public Sub ApplyColumnOrderAndWidthAndSort(ByVal dw As IDataWindow, _
                                               ByVal dwName As String, _
                                               ByVal context As String)
        ' The layout comes back with every visible control that lacks a stored position already
        ' given one, so the ordering below has no gaps from position -1.
        Dim dwGrid As DwGridStyleProperties = GetLayoutControls(dw, dwName, context)
        'NOW HANDLE COLUMN PLACEMENT
        For Each c As GridLayoutControl In dwGrid.LayoutControls _
                                            .Where(Function(x) x.CanBeVisible) _
                                            .OrderBy(Function(x) x.Position)
            ' Each column is hidden, resized and shown again in ascending Position. The loop never
            ' sets an x coordinate, so placement depends on the order of these hide and show
            ' cycles alone.
            dw.Modify(c.Name + ".visible=0")
            dw.Modify(c.Name + ".width=" & c.Width.ToString)
            dw.Modify(c.Name + ".visible=1")
        Next


        ' The sort is applied only when a non-blank "sortorder" entry is stored. An invalid
        ' expression is caught and ignored, so a bad stored sort does not stop the customisations
        ' below.
        If dwGrid.Properties.ContainsKey("sortorder") Then
            Dim sortStr As String = dwGrid.Properties("sortorder")
            If Trim(sortStr) <> "" Then
                Try
                    dw.SetSortString(sortStr)
                Catch ex As Sybase.DataWindow.InvalidExpressionException
                End Try
            End If
        End If

        ApplyCustomisations(dw, dwName, context, dwGrid)


    End Sub

    ''' <summary>
    ''' Runs over all layout controls, including those that cannot be visible. Enterable fields take
    ''' the title on themselves; any other control puts it on its name_t label, if that label
    ''' exists.
    ''' </summary>
    Private Sub ApplyCustomisations(ByVal dw As IDataWindow, _
                                    ByVal dwName As String, _
                                    ByVal context As String, _
                                    ByVal dwGrid As DwGridStyleProperties)

        Dim dwControls() As String = dw.GetControls
        Dim enterableFields As Dictionary(Of String, BaseDataWindowChild) = dw.GetControlObjects(ControlType.AllEnterableField)
        Dim ctrName As String
        For Each gc As GridLayoutControl In dwGrid.LayoutControls
            ctrName = gc.Name

            Dim resp As String
            'If the control is not an enterable field, assign the title to its _t text control
            If Not enterableFields.ContainsKey(ctrName) Then
                ctrName &= "_t"
            End If
            If dwControls.Contains(ctrName) Then
                'Need to restore the non - displayed quotes '~''
                If gc.Title IsNot Nothing AndAlso Trim(gc.Title) <> "" Then
                    resp = gc.Title
                    ' Quotes and tabs are escaped so the text can sit inside a single-quoted
                    ' Modify value. For example, Cust's becomes Cust~'s, giving
                    ' name_t.text='Cust~'s'.
                    resp = Replace(resp, "'", "~'")
                    resp = Replace(resp, vbTab, "~t")
                    dw.Modify(ctrName & ".text='" & resp & "'")
                End If
            End If

            If gc.DefaultValue IsNot Nothing AndAlso Trim(gc.DefaultValue) <> "" Then
                resp = gc.DefaultValue
                resp = Replace(resp, "'", "~'")
                resp = Replace(resp, vbTab, "~t")
                ' The initial value always targets the control's own name, even when the title
                ' went to the _t label.
                dw.Modify(gc.Name & ".Initial='" & resp & "'")
            End If

            ' Required is set only on controls of type column. The edit style chooses the property
            ' path, and any style not listed here is left unchanged.
            If gc.Required AndAlso dw.Describe(gc.Name & ".Type") = "column" Then
                Select Case dw.Describe(gc.Name & ".Edit.Style")
                    Case "edit"
                        dw.Modify(gc.Name & ".Edit.Required='yes'")
                    Case "dddw"
                        dw.Modify(gc.Name & ".dddw.Required='yes'")
                    Case "ddlb"
                        dw.Modify(gc.Name & ".ddlb.Required='yes'")
                    Case "editmask"
                        dw.Modify(gc.Name & ".EditMask.Required='yes'")
                End Select
            End If
            ' Describe is checked first so that columns already hidden are not modified again.
            If Not gc.CanBeVisible AndAlso dw.Describe(gc.Name & ".Visible") <> "0" Then
                dw.Modify(gc.Name & ".Visible=0")
            End If
        Next
    End Sub

    ''' <summary>
    ''' The factory is disposed by the Using block once both the layout and the stored properties
    ''' have been read.
    ''' </summary>
    Private Function GetLayoutControls(ByVal ao_dw As IDataWindow, _
                                        ByVal dwName As String, _
                                        ByVal context As String) As DwGridStyleProperties
        Dim resp As New DwGridStyleProperties
        Using factory As New GridLayoutControlFactory
            resp.LayoutControls = factory.LoadLayoutInfo(ao_dw, dwName, context)
            resp.Properties = factory.GetDataWindowStoredProperties(ao_dw, _
                                                                    dwName, _
                                                                    context)
        End Using

        Dim nextPos As Integer = 0
        ' Visible controls with no stored position (-1) get 10, 20, 30 and so on, in order of
        ' their original x. For example, unplaced controls at x 400, 100 and 250 receive 30, 10
        ' and 20.
        For Each gc As GridLayoutControl In resp.LayoutControls _
                                .Where(Function(x) x.CanBeVisible And x.Position = -1) _
                                .OrderBy(Function(x) x.OriginalXLocation)
            nextPos += 10
            gc.Position = nextPos

        Next

        Return resp
    End Function

    Private Sub ApplyBasicStyles(ByVal dw As IDataWindow)

        'Adjust header
        Dim nInt As Integer = CInt(dw.Describe("DataWindow.Header.Height"))
        ' A header shorter than 110 is raised to 110, but a zero height is kept, so a window
        ' without a header does not gain one. For example, 80 becomes 110 and 0 stays 0.
        If nInt < 110 AndAlso nInt <> 0 Then
            nInt = 110
            dw.Modify("DataWindow.Header.Height=" & nInt.ToString)
        End If

        'Adjust the detail height
        nInt = CInt(dw.Describe("DataWindow.Detail.Height"))
        ' Only detail heights from 51 to 89 are raised to 90. A height of 40 or 120 is left as it
        ' is.
        If nInt > 50 And nInt < 90 Then
            nInt = 90
            dw.Modify("DataWindow.Detail.Height=" & nInt.ToString)
        End If

        Dim ato_columns As Dictionary(Of String, BaseDataWindowChild) = dw.GetControlObjects(ControlType.Column)
        Dim ls_band As String
        For Each chC As KeyValuePair(Of String, BaseDataWindowChild) In ato_columns
            ls_band = dw.Describe(chC.Key & ".Band")
            ' The band name is trimmed and lower-cased, so only columns placed in the detail band
            ' are restyled.
            If LCase(Trim(ls_band)) = "detail" Then
                ApplyBasicStylesForColumn(dw, chC.Key)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Collects all label and column settings into one space-separated string and applies it with a
    ''' single Modify. After that, it positions the label to fill the header and draws a thin
    ''' underline below it.
    ''' </summary>
    Private Sub ApplyBasicStylesForColumn(ByVal dw As IDataWindow, _
                                            ByVal colName As String)


        Dim xpos As String
        Dim dwWidth As String
        Dim hlineName As String
        Dim hlinePos As String
        Dim labelWidth As Integer
        Dim hLineHdPos As Integer
        Dim labelYPos As Integer


        Dim varString As New StringBuilder
        Dim colLabel As String = colName + "_t"
        Dim colVisible As String = dw.Describe(colName + ".visible")
        Dim colIsVisible As Boolean = colVisible <> "0"
        Dim mod_type As String = dw.Describe(colName + ".Type")
        Dim labelExists As Boolean

        If dw.GetControls.Contains(colLabel) Then
            labelExists = True

            varString.Append(colLabel + ".color=3801140 ")
            varString.Append(colLabel + ".background.color=" + TRANSPARENT + " ")
            varString.Append(colLabel + ".border=0 ")
            varString.Append(colLabel + ".font.family=0 ")
            varString.Append(colLabel + ".font.face='Calibri Light' ")
            varString.Append(colLabel + ".font.weight=400 ")
            varString.Append(colLabel + ".font.height=-11 ")
            varString.Append(colLabel + ".alignment='0' ")

            varString.Append(colLabel + ".height=80 ")
            varString.Append(colLabel + ".y=16 ")
            varString.Append(colLabel + ".color='" & RGB(105, 105, 105) & "' ")
        End If

        'Handle the detail code
        varString.Append(colName + ".font.family=0 ")
        varString.Append(colName + ".font.face='Segoe UI' ")
        varString.Append(colName + ".font.height=-9 ")

        Dim dcolor As String = dw.Describe(colName + ".color")
        ' A colour that contains a tab or ~t is an expression and is left as it is. Only a plain
        ' black value is softened to RGB(80,80,80).
        If Trim(dcolor).Contains(vbTab) Or Trim(dcolor).Contains("~t") Then
            'Do nothing
        Else
            If IsNumeric(dcolor) AndAlso CInt(dcolor) = RGB(0, 0, 0) Then
                varString.Append(colName + ".color='" & RGB(80, 80, 80) & "' ")
            End If
        End If

        varString.Append(colName + ".height=72 ")
        varString.Append(colName + ".y=8 ")

        'Check if this col must be adjusted if the auto sizing of row is set to no
        'and thsi col can display multi line data
        Dim dwDetailAutoSize As String = dw.Describe("DataWindow.Detail.Height.AutoSize")

        ' Applies only to visible columns of type column when the detail band does not auto-size.
        ' Plain edit columns then show an ellipsis instead of growing, and other edit styles are
        ' not changed.
        If colIsVisible AndAlso LCase(Trim(dwDetailAutoSize)) = "no" AndAlso mod_type = "column" Then
            Dim editStyle As String = LCase(dw.Describe(colName + ".Edit.Style"))
            Select Case editStyle
                Case "edit"
                    varString.Append(colName + ".Edit.UseEllipsis=Yes ")
                    varString.Append(colName + ".Height.AutoSize=No ")
            End Select

        End If
        Dim strTrans As String = dw.Describe(colName + ".background.color")
        ' For an expression background, every case-insensitive occurrence of RGB(255,255,255) is
        ' replaced by the transparent value. A plain white value (16777215) is replaced directly.
        If strTrans.Contains(vbTab) Then
            varString.Append(colName + ".background.color=" & Replace(Trim(strTrans), "RGB(255,255,255)", TRANSPARENT, 1, -1, CompareMethod.Text) + " ")
        ElseIf IsNumeric(strTrans) AndAlso CInt(strTrans) = RGB(255, 255, 255) Then
            varString.Append(colName + ".background.color=" + TRANSPARENT + " ")
        End If
        ' The style string is applied before the label's x and width are read, so the underline
        ' uses the label's geometry as it stands after styling.
        dw.Modify(varString.ToString)

        ' Columns without a _t label stop here and get no header underline.
        If labelExists Then
            xpos = dw.Describe(colName + "_t.x")
            dwWidth = dw.Describe(colName + "_t.width")
        Else
            Exit Sub
        End If

        hLineHdPos = 8
        ' The header height is read after ApplyBasicStyles may have raised it. For example, at 110
        ' the label gets y=8 and height 110-8-3=99, and the underline gets y=107 and height 3,
        ' ending at the header's bottom edge.
        Dim headerHeight As Integer = CInt(dw.Describe("DataWindow.Header.Height"))
        hlineName = colName & HLINE_SUFFIX & labelWidth
        labelYPos = hLineHdPos

        If labelExists Then
            'Set the header label position
            dw.Modify(colLabel + ".y=" & labelYPos.ToString)
            dw.Modify(colLabel + ".height=" & (headerHeight - labelYPos - 3).ToString)

        End If
        'Add the line under the header
        hlineName = colName & "_hline1"
        hlinePos = (headerHeight - 3).ToString
        varString.Clear()
        ' The underline is an empty text object in the header band, named column_hline1. Its x and
        ' width are copied from the label, and its background colour forms the visible line.
        varString.Append("create text(band=header alignment='0' text='' border='0' color='" & RGB(241, 241, 241) & "' ")

        varString.Append(" x='" & xpos & "' y='" & hlinePos & "' height='3' width='" & dwWidth & "' ")
        varString.Append("html.valueishtml='0' name=" & hlineName & " visible='1' font.face='Calibri UI Light' ")
        varString.Append("font.height='-10' font.weight='100' font.family='0' font.pitch='2' ")
        varString.Append("font.charset='0' background.mode='2' background.color='" & RGB(231, 231, 231) & "')")
        dw.Modify(varString.ToString)


    End Sub

    ''' <summary>
    ''' Turns off user column dragging in the grid and mouse-driven selection. ApplyStyles calls it
    ''' before any other styling.
    ''' </summary>
    Private Function ForceNoColumnMove(ByVal dw As IDataWindow) As Long
        dw.Modify("DataWindow.Grid.ColumnMove=No")
        dw.Modify("DataWindow.Selected.Mouse=No")
        Return 1L
    End Function

    ''' <summary>
    ''' Holds the layout controls together with the stored window properties, keyed by name (for
    ''' example "sortorder"), as returned by GetLayoutControls.
    ''' </summary>
    Public Class DwGridStyleProperties
        Public Property LayoutControls As List(Of GridLayoutControl)
        Public Property Properties As Dictionary(Of String, String)
    End Class
End Class

End Namespace
