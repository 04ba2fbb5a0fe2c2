Namespace Database
Public Enum SortKey
	NoSortKey = -1
	''' <summary>015's name: the column keeps the default order, not wrapped in SORTKEY.</summary>
	[Default] = NoSortKey
	DefaultUnicodeMultilingual = &H0
	''' <summary>The key the import engine gives string key columns; SORTKEY(name, 2) orders them without case.</summary>
	Numeric = 2
	''' <summary>
	''' Shares &amp;H27 with CP850AlternativeNoAccent, so ToString on 39 may return either name.
	''' UnicodeUTF8BinarySort (260) is &amp;H104.
	''' </summary>
	PowerBuilderDataWindowString = &H27
	CP850AlternativeNoAccent = &H27
	CP850AlternativeLowerCaseFirst = &H2D
	CP850WesternEuropeanNoCasePreference = &H2E
	BinarySort = &H32
	Latin1EnglishFrenchGermanDictionary = &H33
	ISO14651OrderingStandard = &H102
	UnicodeUTF8BinarySort = 260
	CP932MSBinaryOrder = &H107
	Big5BinaryOrder = &H108
	EUCKSCBinaryOrder = &H109
End Enum
End Namespace
