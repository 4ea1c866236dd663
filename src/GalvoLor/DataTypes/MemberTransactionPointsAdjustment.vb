' Records one points movement on a transaction line for a single balance type, split into earned
' and redeemed amounts.
Namespace GalvoLor.DataTypes
Public Class MemberTransactionPointsAdjustment

    Public Property PointsEarned As Decimal
    Public Property PointsRedeemed As Decimal
    Public Property BalanceTypeId As Integer
    Public Property BalanceTypeName As String
    Public Property BalanceTypeNameAlt As String

End Class
End Namespace
