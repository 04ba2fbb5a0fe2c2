Imports WeldaVan.DataWindow
Imports WeldaVan.Integration

Public Enum RangeType
    AllData = 0
    UseRange = 1
    AutoRange = 2
End Enum
Public Enum RetrievalMethod
    RetrieveAll = 1
    DataWindowBlocks = 2
    DataTableBlocks = 3
End Enum
Public Enum ImportType
    Standard = 1
    OneToMany = 2
End Enum
''' <summary>
''' Flags values are powers of two, so Or combines them without overlap.
''' </summary>
<System.Flags()>
Public Enum ImportProperties As Short
    Insert = 1
    Update = 2
    Delete = 4
    ''' <summary>
    ''' Equals 7 (1 Or 2 Or 4); RunInBlocks is a separate bit not included here.
    ''' </summary>
    StandardAll = Insert Or Update Or Delete
    RunInBlocks = 8
    ' The names the integrations (002) use for the three.
    AllowInsert = Insert
    AllowUpdate = Update
    AllowDelete = Delete
End Enum
