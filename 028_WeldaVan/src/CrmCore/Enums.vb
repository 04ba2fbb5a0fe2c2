Namespace CrmCore

  ''' <summary>
  ''' The legacy client's save-as types, by the numbers the backstage list and the legacy client pass as text.
  ''' </summary>
  Public Enum DwSaveAsType
    Excel = 0
    Text = 1
    CSV = 2
    HTMLTable = 13
    Excel5 = 14
    XML = 15
    PDF = 17
    Excel8 = 18
    XLSX = 24
  End Enum

  ''' <summary>
  ''' What a drag between tree views does with the dragged node.
  ''' </summary>
  Public Enum NodeMoveMethod
    ''' <summary>The node leaves the source and goes to the destination.</summary>
    Move
    ''' <summary>A copy (a clone, with its children) goes to the destination; the source keeps the node.</summary>
    Copy
    ''' <summary>The same as Copy: the helper copies by cloning the node.</summary>
    Clone = Copy
    ''' <summary>The node is removed from the source; nothing is added.</summary>
    Remove
  End Enum

End Namespace
