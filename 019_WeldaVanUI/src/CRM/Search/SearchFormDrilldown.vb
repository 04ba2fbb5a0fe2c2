' Drill-down service for search grids that records the chosen rows instead of opening them. It
' stores the object type, IDs and drill-down values of the selection, then closes the hosting form
' with OK. The single-row overload replaces the lists with one-item lists, and the multi-row
' overload rebuilds them row by row.
Namespace CRM.Search
Public Class SearchFormDrilldown
    Inherits DataWindow.DrillDownService


    Public Overrides Sub DoDrillDown(ByVal row As Integer)

        If Not Me.DrillDownFields Is Nothing Then
            Dim drillDownValue As DataWindow.DrillDownService.DrillDownValue = Me.GetDrillDownValue(row)
            Dim objectId As String = drillDownValue.ObjectId
            Me.SelectedType = drillDownValue.ObjectType
            Me.SelectedIDs = New List(Of String)(New String() {objectId})
            Me.SelectedItems = New List(Of DataWindow.DrillDownService.DrillDownValue)(New DataWindow.DrillDownService.DrillDownValue() {drillDownValue})

        End If

        ' This line runs even when DrillDownFields is Nothing, so the form still closes with OK
        ' but the Selected properties keep their earlier values.
        Me._dataWindow.FindForm().DialogResult = DialogResult.OK

    End Sub

    Public Overrides Sub DoDrillDown(ByVal rows() As Integer)
        ' The lists are reset before the field check, so a missing DrillDownFields or an empty
        ' rows array leaves empty lists. SelectedType ends as the type of the last row.
        Me.SelectedIDs = New List(Of String)
        Me.SelectedItems = New List(Of DataWindow.DrillDownService.DrillDownValue)
        If Not Me.DrillDownFields Is Nothing Then
            For i As Integer = 0 To rows.Length - 1
                Dim drillDownValue As DataWindow.DrillDownService.DrillDownValue = Me.GetDrillDownValue(rows(i))
                Dim objectId As String = drillDownValue.ObjectId
                Me.SelectedType = drillDownValue.ObjectType
                Me.SelectedIDs.Add(objectId)
                Me.SelectedItems.Add(drillDownValue)
            Next
        End If
        Me._dataWindow.FindForm().DialogResult = DialogResult.OK
    End Sub

    Public Property SelectedIDs As List(Of String)

    Public Property SelectedType As String

    Public Property SelectedItems As List(Of DataWindow.DrillDownService.DrillDownValue)
End Class
End Namespace
