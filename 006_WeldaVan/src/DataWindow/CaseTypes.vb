' Letter case setting of an edit field, numbered from 1.
Namespace DataWindow
Public Enum CaseTypes
	Any = 1
	Upper
	Lower
End Enum
End Namespace
