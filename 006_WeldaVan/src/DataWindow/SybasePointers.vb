' Mouse pointer shapes, numbered upward from 1 in listed order.
Namespace DataWindow
Public Enum SybasePointers
	AppStarting = 1
	Arrow
	Cross
	Help
	HourGlass
	Hyperlink
	IBeam
	Icon
	No
	Size
	SizeNESW
	SizeNS
	SizeNWSE
	SizeWE
	UpArrow
End Enum
End Namespace
