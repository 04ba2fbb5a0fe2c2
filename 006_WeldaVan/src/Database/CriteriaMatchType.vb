' Comparison kinds for query criteria; 98 and 99 join criteria with AND or OR.
Namespace Database
Public Enum CriteriaMatchType
	Exact = 1
	Equal = Exact
	EqualTo = Exact
	IsEqualTo = Exact
	Pattern = 2
	SoundsLike = 3
	GreaterThan = 4
	GreaterThanOrEqual = 5
	LessThan = 6
	LessThanOrEqual = 7
	[In] = 8
	[Is] = 9
	StartsWith = 10
	JoinAnd = 98
	JoinOr = 99
End Enum
End Namespace
