Imports System.ComponentModel

''' <summary>
''' Explicit values keep each member's integer fixed even if declaration order changes.
''' </summary>
Public Enum AnalysisType As Integer
    <Description("S")>
    Sales = 0
    <Description("B")>
    Purchase = 1
End Enum
