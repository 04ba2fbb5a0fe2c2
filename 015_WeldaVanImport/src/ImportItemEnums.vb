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
    ' 011's names.
    Range = UseRange
    KeyRange = UseRange
    Custom = UseRange
    Numeric = UseRange
    Limited = UseRange
    IncludeRange = UseRange
    FromTo = UseRange
    CustomRange = UseRange
    Manual = UseRange
    Auto = AutoRange
    All = AllData
    FullRange = AllData
End Enum
''' <summary>
''' What an item's load returns when it ends early because a stop was requested (011's items; a full load returns 1).
''' </summary>
Public Enum LoopReturnCode
    EndProcess = 1
End Enum
Public Enum RetrievalMethod
    RetrieveAll = 1
    DataWindowBlocks = 2
    DataTableBlocks = 3
    ' The names 018's items use: their report is retrieved whole (DynamicReport built by the item itself).
    Manually = RetrieveAll
    DynamicReport = RetrieveAll
    AddedFrom = RetrieveAll
    ' 011's names: its items fill their source themselves (LoadSource) or retrieve it whole.
    ByIndex = RetrieveAll
    ByRowPosition = RetrieveAll
    ChangeLogRequired = RetrieveAll
    ClipperIntegration = RetrieveAll
    Custom = RetrieveAll
    DataWindow = RetrieveAll
    LoadByStaticList = RetrieveAll
    Retrieve = RetrieveAll
End Enum
Public Enum ImportType
    Standard = 1
    OneToMany = 2
    ' The older engine's names (024): a standard import that only inserts, or never deletes.
    INSERT_ONLY = 3
    InsertUpdateOnly = 4
    Incremental = Standard
    DeleteSelection = Standard
    ' 011's names.
    Update = Standard
    iSync = Standard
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
    ' 011's names: the three operations (and the row results of comparing keys), and item options without engine
    ' behaviour, which share one bit (those an item adds up with "+" take other behaviour-free bits).
    UpdateTargetRow = Update
    Updates = Update
    UpdateExisting = Update
    SupportsUpdate = Update
    AmendedInSource = Update
    RowChanged = Update
    LoadChanged = Update
    Duplicates = Update
    InsertTargetRow = Insert
    InsertRow = Insert
    Inserts = Insert
    AllowAdd = Insert
    Create = Insert
    NewRow = Insert
    NewInSource = Insert
    LoadNew = Insert
    DeleteTargetRow = Delete
    DeleteRow = Delete
    Deletes = Delete
    DeleteNotInSource = Delete
    CheckForDeletedRecords = Delete
    AllowClear = Delete
    AllowInsertEdit = Insert Or Update
    All = StandardAll
    NoChange = 0
    NoChanges = 0
    ItemOptions = 536870912
    Compare = ItemOptions
    SupportsFilters = ItemOptions
    NewDatasources = ItemOptions
    MergingSource = ItemOptions
    PreviewRequired = ItemOptions
    RangesSupported = ItemOptions
    ImportSpecificsEditable = ShowCreate
    UsesImportMode = ShowUpdate
    UsesOverwriteFlag = ShowSkip
    OverwriteFlagEnabled = UseMigrationPhases
    SourceFilters = ItemOptions
    UseTransaction = ItemOptions
    TargetFilter = ItemOptions
    ManageLineItemNumber = ItemOptions
    UseSourceTargetTranslation = ItemOptions
    UseTargetSourceTranslation = ItemOptions
    IsMergeImportItem = ItemOptions
    IntegrationItem = ItemOptions
    Financial = ItemOptions
    ReportGrowth = ItemOptions
    AllowIDJoin = ItemOptions
    AllowSourceMultipleMatch = ItemOptions
    PerformCatalogueMatching = ItemOptions
End Enum
