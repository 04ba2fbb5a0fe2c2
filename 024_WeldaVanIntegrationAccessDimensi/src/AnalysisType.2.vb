''' <summary>
''' Explicit values keep each member's integer fixed even if declaration order changes.
''' </summary>
Public Enum AnalysisType As Integer
    Sales = 0
    Purchase = 1
End Enum
