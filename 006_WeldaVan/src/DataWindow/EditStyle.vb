' Column edit styles numbered 1 to 7; DDDW and DDLB are aliases.
Namespace DataWindow
Public Enum EditStyle
	Edit = 1
	CheckBox = 2
	DropDownDataWindow = 3
	DropDownListBox = 4
	EditMask = 5
	RadioButton = 6
	InkEdit = 7
	DDDW = DropDownDataWindow
	DDLB = DropDownListBox
End Enum
End Namespace
