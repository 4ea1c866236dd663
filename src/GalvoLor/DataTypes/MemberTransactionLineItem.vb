' Holds one line of a member transaction and derives two things from it: point totals per balance
' type, and whether the line counts as box office or concessions. The constructor sets every
' property and replaces a null adjustments sequence with an empty one, so the total properties can
' call Any and GroupBy straight away. The classification reads the Item's group type first and,
' when that type is Unknown, falls back to whether the matching value is above zero.
Namespace GalvoLor.DataTypes
Public Class MemberTransactionLineItem

    Sub New(ByVal transactionLineItemId As Integer, _
            ByVal item As Item, _
            ByVal movieCode As String, _
            ByVal movieName As String, _
            ByVal movieNameAlt As String, _
            ByVal sessionDate As Date?, _
            ByVal pointsAdjustments As IEnumerable(Of MemberTransactionPointsAdjustment), _
            ByVal boxOfficeValue As Decimal, _
            ByVal concessionsValue As Decimal)

        Me.TransactionLineItemId = transactionLineItemId
        Me.Item = item
        Me.MovieCode = movieCode
        Me.MovieName = movieName
        Me.MovieNameAlt = movieNameAlt
        Me.SessionDate = sessionDate
        ' An empty sequence stands in for Nothing, so reading either total returns an empty
        ' dictionary instead of throwing.
        Me.PointsAdjustments = If(pointsAdjustments Is Nothing, _
            Enumerable.Empty(Of MemberTransactionPointsAdjustment)(), _
            pointsAdjustments)
        Me.BoxOfficeValue = boxOfficeValue
        Me.ConcessionsValue = concessionsValue

    End Sub

#Region " Properties "

    Public Property TransactionLineItemId As Integer
    Public Property Item As Item
    Public Property MovieCode As String
    Public Property MovieName As String
    Public Property MovieNameAlt As String
    Public Property SessionDate As Date?
    Public Property PointsAdjustments As IEnumerable(Of MemberTransactionPointsAdjustment)
    Public Property BoxOfficeValue As Decimal
    Public Property ConcessionsValue As Decimal

    ''' <summary>
    ''' Groups the adjustments by BalanceTypeId and sums PointsRedeemed in each group, giving one
    ''' key per distinct id. For example, (type 1, 5), (type 1, 3) and (type 2, 4) give {1: 8, 2:
    ''' 4}. The sequence is grouped again on every read.
    ''' </summary>
    Public ReadOnly Property TotalPointsRedeemedByBalanceType As IDictionary(Of Integer, Decimal)
        Get

            ' With no adjustments this returns a new empty dictionary without building a grouping.
            If Not PointsAdjustments.Any() Then
                Return New Dictionary(Of Integer, Decimal)
            End If

            Return PointsAdjustments.GroupBy(
                Function(adjustment) adjustment.BalanceTypeId,
                Function(adjustment) adjustment,
                Function(BalanceTypeId, a) New With {
                    .BalanceTypeId = BalanceTypeId,
                    .g = a
                }
            ).Select(
                Function(a) New With {
                    .id = a.BalanceTypeId,
                    .redeemed = a.g.Sum(Function(aa) aa.PointsRedeemed)
                }
            ).ToDictionary(
                Function(t) t.id,
                Function(t) t.redeemed
            )

        End Get
    End Property

    ''' <summary>
    ''' Uses the same grouping as the redeemed total but sums PointsEarned. For example, (type 3,
    ''' earned 10) and (type 3, earned 2.5) give {3: 12.5}.
    ''' </summary>
    Public ReadOnly Property TotalPointsEarnedByBalanceType As IDictionary(Of Integer, Decimal)
        Get

            If Not PointsAdjustments.Any() Then
                Return New Dictionary(Of Integer, Decimal)
            End If

            Return PointsAdjustments.GroupBy(
                Function(adjustment) adjustment.BalanceTypeId,
                Function(adjustment) adjustment,
                Function(BalanceTypeId, a) New With {
                    .BalanceTypeId = BalanceTypeId,
                    .g = a
                }
            ).Select(
                Function(a) New With {
                    .id = a.BalanceTypeId,
                    .earned = a.g.Sum(Function(aa) aa.PointsEarned)
                }
            ).ToDictionary(
                Function(t) t.id,
                Function(t) t.earned
            )

        End Get
    End Property

    ''' <summary>
    ''' True when the Item's group type is BoxOffice, or when it is Unknown and BoxOfficeValue is
    ''' above zero, and a null Item gives False. For example, Unknown with 12.50 is True, Unknown
    ''' with 0 is False, and Concessions is False whatever the value.
    ''' </summary>
    Public ReadOnly Property IsBoxOfficeItem As Boolean
        Get

            If Item Is Nothing _
                OrElse Not Item.ItemGroupType = ItemGroupType.BoxOffice Then

                ' Item is tested again because the outer branch is also entered when Item is
                ' Nothing.
                If Item IsNot Nothing _
                    AndAlso Item.ItemGroupType = ItemGroupType.Unknown _
                    AndAlso BoxOfficeValue > 0 Then

                    Return True

                End If

                Return False
            End If

            Return True

        End Get
    End Property

    ''' <summary>
    ''' Follows IsBoxOfficeItem, with Concessions and ConcessionsValue in place of BoxOffice and
    ''' BoxOfficeValue. An Unknown item with both values positive reports true for both properties.
    ''' </summary>
    Public ReadOnly Property IsConcessionItem As Boolean
        Get

            If Item Is Nothing _
                OrElse Not Item.ItemGroupType = ItemGroupType.Concessions Then

                If Item IsNot Nothing _
                    AndAlso Item.ItemGroupType = ItemGroupType.Unknown _
                    AndAlso ConcessionsValue > 0 Then

                    Return True

                End If

                Return False
            End If

            Return True

        End Get
    End Property

#End Region

End Class
End Namespace
