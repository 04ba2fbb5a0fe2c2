Imports System.ComponentModel

Public Enum AnalysisType
    <Description("S")>
    Sales
    <Description("B")>
    Purchase
End Enum
