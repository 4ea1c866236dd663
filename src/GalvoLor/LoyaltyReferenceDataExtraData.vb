' Flag holder for extra reference data; CustomerRatings defaults to False.
Namespace GalvoLor
Public Class LoyaltyReferenceDataExtraData

    Public Property CustomerRatings As Boolean

End Class
End Namespace
