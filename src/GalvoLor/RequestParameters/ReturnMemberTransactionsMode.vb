' Declares six named options, valued 0 through 5 in listed order.
Namespace GalvoLor.RequestParameters
Public Enum ReturnMemberTransactionsMode
    ''' <summary>
    ''' As value 0, this is what an unassigned variable of this type holds.
    ''' </summary>
    DefaultMode
    RedemptionHistory
    SummaryHistory
    PointsEarned
    TransactionDetail
    TransactionDetailWithPointsPromotion
End Enum
End Namespace
