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
	' Names the callers also use for the kinds above.
	ColumnControl = Column
	ComputedColumn = Compute
	ComputedField = Compute
	ComputedFieldControl = Compute
	TextControl = Text
	DataWindowChild = Report
	' Column controls of any edit style (DWColumn.GetEditStyle tells the styles apart).
	TextBox = Column
	CheckBox = Column
	ListBox = Column
	DropDownListBox = Column
	DropDownDataWindow = Column
	dwColumnDDDW = Column
	EditMask = Column
	' Selections of several kinds for GetControlObjects.
	Columns = Column
	AllEnterableField = Column
	Grid = Column Or Compute Or Text
	GraphicObjects = Bitmap Or Groupbox Or Line Or Ellipse Or Rectangle Or RoundRectangle
End Enum
End Namespace
