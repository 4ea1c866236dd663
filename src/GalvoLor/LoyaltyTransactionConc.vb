' Concession line item; LoyaltyTransaction sums these into ConcValue, ConcTaxValue and ConcCount.
Namespace GalvoLor
Public Class LoyaltyTransactionConc
	Inherits LoyaltyTransactionItem
End Class
End Namespace
