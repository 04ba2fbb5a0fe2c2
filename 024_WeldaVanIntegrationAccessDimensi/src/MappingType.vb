''' <summary>
''' Kinds of source a mapped value can be taken from.
''' </summary>
Public Enum MappingType As Integer
    DatabaseValue = 0
    StaticValue = 1
    ReportColumn = 2
    ReportColumnLine = 3
End Enum
