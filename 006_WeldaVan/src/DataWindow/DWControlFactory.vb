' Creates the matching wrapper object for a named control inside a DataWindow, and maps the data
' window's type text onto ControlType. InitialiseControl picks a class from the control type, and
' for columns from the edit style. It then calls Initialise on the new object so it is bound to
' the data window and control name before being returned. Control types with no wrapper come back
' as Nothing.
Imports Sybase.DataWindow
Namespace DataWindow
    Public Class DWControlFactory

        ''' <summary>
        ''' dataWindow is passed ByRef but never reassigned. Callers must check for Nothing: InkEdit
        ''' columns, unknown edit styles, and any type other than column, compute, text, report or
        ''' button produce no object.
        ''' </summary>
        Public Shared Function InitialiseControl(ByRef dataWindow As IDataWindow, ByVal controlName As String) As BaseDataWindowChild
            Dim results As BaseDataWindowChild

            Select Case dataWindow.GetControlType(controlName)
                Case ControlType.Column
                    Select Case DWColumn.GetEditStyle(dataWindow, controlName)
                        Case EditStyle.CheckBox : results = New DWColumnCheckbox()
                        Case EditStyle.DropDownDataWindow : results = New DWColumnDDDW()
                        Case EditStyle.DropDownListBox : results = New DWColumnDDLB()
                        Case EditStyle.Edit : results = New DWColumnEdit()
                        Case EditStyle.EditMask : results = New DWColumnEditMask()
                        Case EditStyle.InkEdit : results = Nothing
                        Case EditStyle.RadioButton : results = New DWColumnRadioButton()
                        Case Else : results = Nothing
                    End Select
                Case ControlType.Compute : results = New DWComputedColumn()
                Case ControlType.Text : results = New DWText()
                Case ControlType.Report : results = New DWReport()
                Case ControlType.Button : results = New DWButton()
                Case Else : results = Nothing
            End Select

            ' Initialise is the only setup step after construction; it is skipped when no class
            ' matched, so Nothing is returned as-is.
            If Not results Is Nothing Then results.Initialise(dataWindow, controlName)
            Return results
        End Function

        Public Shared Function GetControlType(ByVal dataWindow As IDataWindow, ByVal controlName As String) As ControlType

            ' Lower-casing makes the match case-insensitive, so "Compute" maps to
            ' ControlType.Compute; an empty or error reply becomes Unknown.
            Select Case LCase(dataWindow.Describe(controlName & ".Type"))
                Case "datawindow" : Return ControlType.Datawindow
                Case "bitmap" : Return ControlType.Bitmap
                Case "button" : Return ControlType.Button
                Case "column" : Return ControlType.Column
                Case "compute" : Return ControlType.Compute
                Case "graph" : Return ControlType.Graph
                Case "groupbox" : Return ControlType.Groupbox
                Case "line" : Return ControlType.Line
                Case "ellipse" : Return ControlType.Ellipse
                Case "rectangle" : Return ControlType.Rectangle
                Case "report" : Return ControlType.Report
                Case "roundrectangle" : Return ControlType.RoundRectangle
                Case "tableblob" : Return ControlType.TableBlob
                Case "text" : Return ControlType.Text
                Case Else : Return ControlType.Unknown
            End Select
        End Function


    End Class
End Namespace
