Namespace DataWindow
''' <summary>
''' Flags are powers of two so they can be combined. Unknown (0) matches no flag.
''' </summary>
<Flags()>
Public Enum ControlType
	Unknown = 0
	Datawindow = 1
	Bitmap = 2
	Button = 4
	Column = 8
	Compute = 16
	Graph = 32
	Groupbox = 64
	Line = 128
	Ellipse = 256
	Rectangle = 512
	Report = 1024
	RoundRectangle = 2048
	TableBlob = 4096
	Text = 8192
End Enum
End Namespace
