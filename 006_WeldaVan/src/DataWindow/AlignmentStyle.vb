' Text alignment of a control; Unknown is -1, the others 0 to 3.
Namespace DataWindow
Public Enum AlignmentStyle
	Left
	Right
	Center
	Justified
	Unknown = -1
End Enum
End Namespace
