' DataWindow presentation styles; the numbers skip 6 and 7, and Unknown is -1.
Namespace DataWindow
    Public Enum ReportType
        Default_Form_Group_Tabular = 0
        Grid = 1
        Label = 2
        Graph = 3
        Crosstab = 4
        Composite = 5
        TreeView = 8
        TreeView_WithGrid = 9
        Unknown = -1
    End Enum
End Namespace
