' Discount line item; none of LoyaltyTransaction's ticket or concession totals include it.
Namespace GalvoLor
Public Class LoyaltyTransactionDiscount
    Inherits LoyaltyTransactionItem

End Class
End Namespace
