' DataWindow row buffers: primary, deleted and filtered rows, 0 to 2.
Namespace DataWindow
Public Enum DataBuffer
	Primary = 0
	Delete = 1
	Filter = 2
End Enum
End Namespace
