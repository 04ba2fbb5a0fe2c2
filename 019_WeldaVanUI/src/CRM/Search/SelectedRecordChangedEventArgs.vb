' Carries the drill-down value of the record that was just selected.
Imports WeldaVan.UI.DataWindow
Imports TD.SandDock

Namespace CRM.Search
Public Class SelectedRecordChangedEventArgs

Inherits EventArgs

	Public Property SelectedRecord as DrillDownService.DrillDownValue


End Class
End Namespace
