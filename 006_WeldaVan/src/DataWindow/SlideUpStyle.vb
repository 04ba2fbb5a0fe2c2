' Slide-up setting of a control: none, all above, or directly above.
Namespace DataWindow
Public Enum SlideUpStyle
	No
	AllAbove
	DirectlyAbove
End Enum
End Namespace
