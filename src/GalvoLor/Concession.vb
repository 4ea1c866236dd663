' A loyalty item kind that adds nothing to LoyaltyItem's own behaviour.
Namespace GalvoLor
Public Class Concession
    Inherits LoyaltyItem

End Class
End Namespace
