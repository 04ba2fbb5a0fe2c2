' Three update key settings, 0 to 2; the three aliases reuse them.
Namespace DataWindow
Public Enum UpdateType
	KeyColumnsOnly
	KeyAndUpdatable
	KeyAndModified
	KeyOnly = KeyColumnsOnly
	KeySearchOnly = KeyColumnsOnly
	KeyAndTimestamp = KeyAndModified
End Enum
End Namespace
