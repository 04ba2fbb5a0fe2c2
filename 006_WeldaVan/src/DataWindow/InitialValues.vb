' Kinds of initial value a column can take, numbered 1 to 4.
Namespace DataWindow
Public Enum InitialValues
	Empty = 1
	[Null] = 2
	Spaces = 3
	Today = 4
End Enum
End Namespace
