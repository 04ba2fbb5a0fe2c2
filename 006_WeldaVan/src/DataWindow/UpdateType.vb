Namespace DataWindow
''' <summary>
''' Zero-based, so KeyColumnsOnly is the default.
''' </summary>
Public Enum UpdateType
	KeyColumnsOnly
	KeyAndUpdatable
	KeyAndModified
End Enum
End Namespace
