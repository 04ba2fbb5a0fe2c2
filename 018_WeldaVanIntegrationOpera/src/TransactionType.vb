''' <summary>
''' Bit flags, one per document kind, so values can be OR-combined.
''' </summary>
<Flags()> Public Enum TransactionType
	Order = 1
	Delivery = 2
	Invoice = 4
	Credit = 8
End Enum
