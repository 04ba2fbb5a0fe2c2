Namespace Criteria
''' <summary>
''' The comparison of a list's select criterion (ListObject.AddSelectCriteria's match type): the values are
''' CriteriaMatchType's.
''' </summary>
Public Enum ComparisonOperator
	Equal = Database.CriteriaMatchType.Exact
End Enum
End Namespace
