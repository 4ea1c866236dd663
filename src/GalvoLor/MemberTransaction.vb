' Holds one line of a member's transaction history as plain settable values, with no logic of its
' own.
Namespace GalvoLor
    ''' <summary>
    ''' Any code that still references this class gets an obsolete warning naming the DataTypes
    ''' replacement.
    ''' </summary>
    <Obsolete("Obsolete, please use Calrevel.GalvoLor.DataTypes.MemberTransaction")>
    Public Class MemberTransaction

        Public Property TransactionId As Integer
        Public Property TransactionLineItem As Integer
        Public Property TransactionDate As DateTime
        Public Property CinemaName As String
        Public Property CinemaNameAlt As String
        Public Property BoxOfficeValue As Decimal
        Public Property ConcessionsValue As Decimal
        Public Property PointsRedeemed As Double
        Public Property PointsEarned As Double
        Public Property BalanceTypeId As Integer
        Public Property BalanceTypeName As String
        Public Property ItemName As String
        Public Property MovieName As String
        Public Property MovieNameAlt As String
        Public Property MovieCode As String
        ''' <summary>
        ''' SessionTime, CalrevelTransactionId and ComplexId are nullable, so Nothing means the
        ''' value was not supplied rather than zero or a minimum date.
        ''' </summary>
        Public Property SessionTime As Nullable(Of DateTime)
        Public Property CalrevelTransactionId As Nullable(Of Integer)
        Public Property ComplexId As Nullable(Of Integer)
    End Class
End Namespace
