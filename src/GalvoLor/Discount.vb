' A discount kind of loyalty item, inheriting all LoyaltyItem behaviour unchanged.
Namespace GalvoLor
Public Class Discount
    Inherits LoyaltyItem
End Class
End Namespace
