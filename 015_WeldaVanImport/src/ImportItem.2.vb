Imports WeldaVan.DataWindow
Imports WeldaVan.Integration

Public Enum RangeType
    AllData = 0
    UseRange = 1
    AutoRange = 2
    ' The names 024's range settings use: a From/To range of the sorted key.
    Alphanumeric = UseRange
    SortWise = UseRange
    AutoIncrement = AutoRange
End Enum
Public Enum RetrievalMethod
    RetrieveAll = 1
    DataWindowBlocks = 2
    DataTableBlocks = 3
    ' The names 018's items use: their report is retrieved whole (DynamicReport built by the item itself).
    Manually = RetrieveAll
    DynamicReport = RetrieveAll
    AddedFrom = RetrieveAll
End Enum
Public Enum ImportType
    Standard = 1
    OneToMany = 2
    ' The older engine's names (024): a standard import that only inserts, or never deletes.
    INSERT_ONLY = 3
    InsertUpdateOnly = 4
    Incremental = Standard
    DeleteSelection = Standard
End Enum
''' <summary>
''' Flags values are powers of two, so Or combines them without overlap.
''' </summary>
<System.Flags()>
Public Enum ImportProperties As Integer ' Integer: the plug-ins' option names need more bits than a Short holds.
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
    ' The older engine's names (024). Add and Undelete put rows in; the rest are options of an import that
    ' inserts, updates and deletes unless INSERT_DISABLED / DELETE_DISABLED say otherwise (ImportItem.ImportProperties).
    Add = Insert
    Undelete = Insert
    DELETE_DISABLED = 16
    INSERT_DISABLED = 32
    WhereClauses = 64
    UseNotes = 128
    UseDateCreated = 256
    UseDateModified = 512
    ShowCreate = 1024
    ShowUpdate = 2048
    ShowSkip = 4096
    ShowSummary = 8192
    UseMigrationPhases = 16384
    ' 018's names: CreateNewRecords / UpdateExistingRecords are Insert / Update; the others are options as above.
    CreateNewRecords = Insert
    UpdateExistingRecords = Update
    PreventDeletions = DELETE_DISABLED
    LinkToExisting = 32768
    UseRollback = 65536
    PrintReportsRecon = 131072
    PrintReport = 262144
    AllowRenumber = 524288
    UseTransactionRange = 1048576
    Tables = 2097152
    ' 002's names, the same way.
    AllowSourceOnlyInsert = Insert
    TrimStrings = 4194304
    RTrimZeroes = 8388608
    DeleteBlankRows = 16777216
    SourceNoHeaderRow = 33554432
    CreateDateTimesForDates = 67108864
    BlankRowsNotImported = 134217728
    AllowColumnValuesOverride = 268435456
End Enum
