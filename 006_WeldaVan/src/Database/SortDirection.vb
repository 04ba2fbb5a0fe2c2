' Sort order, ascending 1 and descending 2, with serializable alias spellings.
Namespace Database
<Serializable()>
Public Enum SortDirection
	Accending = 1
	Descending
	Ascending = Accending
	ASC = Accending
End Enum
End Namespace
