' Models one member's loyalty transaction. It holds the line items, the transaction-level points
' adjustments and a points balance snapshot per balance type, and works out all totals on every
' read. Money totals come from the line items alone. Earned and redeemed points add the line
' items' per-balance-type sums to the adjustments' sums, keyed by balance type id. Most members
' enumerate LineItems and PointsAdjustments directly, so both are expected to be non-Nothing, and
' a lazy sequence passed in is re-enumerated on each access.
Namespace GalvoLor.DataTypes
    Public Class MemberTransaction
        ''' <summary>
        ''' Balance snapshot supplied by the caller and never computed here. It may be Nothing, in
        ''' which case TotalPointsBalanceByBalanceType hands out an empty dictionary instead.
        ''' </summary>
        Private ReadOnly _totalPointsBalanceByBalanceType As IDictionary(Of Integer, Decimal)
        ''' <summary>
        ''' Assigns every argument as given, with no validation. Note that bookingId comes before
        ''' pointsAdjustments in the parameter order but is assigned after it.
        ''' </summary>
        Public Sub New(loyaltyTransactionId As Integer, calrevelTransactionId? As Integer, lineItems As IEnumerable(Of MemberTransactionLineItem), transactionDate As Date, loyaltyCinemaId? As Integer, cinemaName As String, cinemaNameAlt As String, bookingId As String, pointsAdjustments As IEnumerable(Of MemberTransactionPointsAdjustment), totalPointsBalanceByBalanceType As IDictionary(Of Integer, Decimal))
            Me.LoyaltyTransactionId = loyaltyTransactionId
            Me.CalrevelTransactionId = calrevelTransactionId
            Me.LineItems = lineItems
            Me.TransactionDate = transactionDate
            Me.LoyaltyCinemaId = loyaltyCinemaId
            Me.CinemaName = cinemaName
            Me.CinemaNameAlt = cinemaNameAlt
            Me.PointsAdjustments = pointsAdjustments
            Me.BookingId = bookingId
            _totalPointsBalanceByBalanceType = totalPointsBalanceByBalanceType
        End Sub
        Public Property BookingId As String
        Public Property LoyaltyTransactionId As Integer
        Public Property CalrevelTransactionId As Integer?
        Public Property LineItems As IEnumerable(Of MemberTransactionLineItem)
        Public Property TransactionDate As Date
        Public Property LoyaltyCinemaId As Integer?
        Public Property CinemaName As String
        Public Property CinemaNameAlt As String
        Public Property PointsAdjustments As IEnumerable(Of DataTypes.MemberTransactionPointsAdjustment)
        
        ''' <summary>
        ''' Net monetary value of the line items. For example, box office 12.50 plus concessions
        ''' -15.00 gives -2.50, which makes IsRefund true.
        ''' </summary>
        Public ReadOnly Property TotalValue As Decimal
            Get
                Return TotalBoxOfficeValue + TotalConcessionsValue
            End Get
        End Property
        Public ReadOnly Property TotalBoxOfficeValue As Decimal
            Get
                ' Sum over an empty sequence also yields 0, so the Any check changes nothing in
                ' the result.
                If LineItems.Any() Then
                    Return LineItems.Sum(Function(i) i.BoxOfficeValue)
                Else
                    Return 0
                End If
            End Get
        End Property
        Public ReadOnly Property TotalConcessionsValue As Decimal
            Get
                If LineItems.Any() Then
                    Return LineItems.Sum(Function(i) i.ConcessionsValue)
                Else
                    Return 0
                End If
            End Get
        End Property
        Public ReadOnly Property IsRefund As Boolean
            Get
                ' A total of exactly zero does not count as a refund.
                Return TotalValue < 0
            End Get
        End Property
        Public ReadOnly Property IsPointsAdjustmentOnly As Boolean
            Get
                ' True for transactions that only moved points, with no purchased items.
                Return (Not LineItems.Any() AndAlso PointsAdjustments.Any())
            End Get
        End Property
        Public ReadOnly Property TotalPointsRedeemedByBalanceType As IDictionary(Of Integer, Decimal)
            Get
                ' With nothing to aggregate, returns a fresh empty dictionary, so callers can
                ' always use ContainsKey.
                If (Not PointsAdjustments.Any()) AndAlso (Not LineItems.Any()) Then
                    Return New Dictionary(Of Integer, Decimal)()
                End If
                ' First pass: collapses the dictionaries of all line items into one total per
                ' balance type. For example, items {1:10} and {1:5, 2:3} become {1:15, 2:3}.
                Dim lineItemPointsRedeemedByBalanceType = LineItems.
                    SelectMany(Function(i) i.TotalPointsRedeemedByBalanceType).
                    GroupBy(Function(e) e.Key, Function(e) e, Function(id, balances) New With {.Key = id, .g = balances}).
                    Select(Function(t) New With {.id = t.Key, .balance = t.g.Sum(Function(kvp) kvp.Value)}).
                    ToDictionary(Function(t) t.id, Function(t) t.balance)

                ' Second pass: Concat can repeat a key that appears in both the line items and the
                ' adjustments, so the pairs are grouped again before ToDictionary, which would
                ' otherwise fail on a duplicate key. For example, {1:15, 2:3} plus adjustments
                ' {1:4} gives {1:19, 2:3}.
                Return lineItemPointsRedeemedByBalanceType.
                    Concat(TransactionPointsRedeemedByBalanceType()).
                    GroupBy(Function(kvp) kvp.Key, Function(kvp) kvp, Function(id, balances) New With {.Key = id, .g = balances}).
                    Select(Function(t) New With {.id = t.Key, .balance = t.g.Sum(Function(k) k.Value)}).
                    ToDictionary(Function(t) t.id, Function(t) t.balance)
            End Get
        End Property
        ''' <summary>
        ''' Same two-pass merge as the redeemed total, but it uses the earned figures of the line
        ''' items and PointsEarned of the adjustments.
        ''' </summary>
        Public ReadOnly Property TotalPointsEarnedByBalanceType As IDictionary(Of Integer, Decimal)
            Get
                If (Not PointsAdjustments.Any()) AndAlso (Not LineItems.Any()) Then
                    Return New Dictionary(Of Integer, Decimal)
                End If
                Dim lineItemPointsEarnedByBalanceType = LineItems.
                    SelectMany(Function(i) i.TotalPointsEarnedByBalanceType).
                    GroupBy(Function(e) e.Key, Function(e) e, Function(id, balances) New With {.Key = id, .g = balances}).
                    Select(Function(t) New With {.id = t.Key, .balance = t.g.Sum(Function(kvp) kvp.Value)}).
                    ToDictionary(Function(t) t.id, Function(t) t.balance)

                Return lineItemPointsEarnedByBalanceType.
                    Concat(TransactionPointsEarnedByBalanceType()).
                    GroupBy(Function(kvp) kvp.Key, Function(kvp) kvp, Function(id, balances) New With {.Key = id, .g = balances}).
                    Select(Function(t) New With {.id = t.Key, .balance = t.g.Sum(Function(k) k.Value)}).
                    ToDictionary(Function(t) t.id, Function(t) t.balance)
            End Get
        End Property
        Public ReadOnly Property TotalPointsBalanceByBalanceType As IDictionary(Of Integer, Decimal)
            Get
                ' Each read builds a new empty dictionary here, so changes made to the result are
                ' not kept.
                If _totalPointsBalanceByBalanceType Is Nothing Then
                    Return New Dictionary(Of Integer, Decimal)
                End If
                Return _totalPointsBalanceByBalanceType
            End Get
        End Property
        Public ReadOnly Property ContainsBoxOfficeItems As Boolean
            Get
                ' Guards only against a Nothing LineItems; an empty sequence gives False through
                ' Any.
                If LineItems Is Nothing Then
                    Return False
                End If
                Return LineItems.Any(Function(i) i.IsBoxOfficeItem)
            End Get
        End Property
        Public ReadOnly Property ContainsConcessionItems As Boolean
            Get
                If LineItems Is Nothing Then
                    Return False
                End If
                Return LineItems.Any(Function(i) i.IsConcessionItem)
            End Get
        End Property
        ''' <summary>
        ''' The dictionary is rebuilt twice per call, once for ContainsKey and once for First. A
        ''' balance type that is absent returns 0, so callers cannot tell it apart from zero points.
        ''' </summary>
        Public Function GetTotalPointsRedeemedForBalanceType(ByVal balanceTypeId As Integer) As Decimal
            If TotalPointsRedeemedByBalanceType.ContainsKey(balanceTypeId) Then
                Return TotalPointsRedeemedByBalanceType.First(Function(kvp) kvp.Key = balanceTypeId).Value
            End If
            Return 0
        End Function
        Public Function GetTotalPointsEarnedForBalanceType(ByVal balanceTypeId As Integer) As Decimal
            If TotalPointsEarnedByBalanceType.ContainsKey(balanceTypeId) Then
                Return TotalPointsEarnedByBalanceType.First(Function(kvp) kvp.Key = balanceTypeId).Value
            End If
            Return 0
        End Function
        ''' <summary>
        ''' Returns Nothing rather than 0 when the snapshot lacks the balance type. This lets
        ''' callers tell an unknown balance from a zero one.
        ''' </summary>
        Public Function GetTotalPointsBalanceForBalanceType(ByVal balanceTypeId As Integer) As Decimal?
            If TotalPointsBalanceByBalanceType.ContainsKey(balanceTypeId) Then
                Return TotalPointsBalanceByBalanceType.First(Function(kvp) kvp.Key = balanceTypeId).Value
            End If
            Return Nothing
        End Function
        Public ReadOnly Property HasActivity As Boolean
            Get
                ' Line items whose values cancel out do not count as activity. For example, box
                ' office +10 and -10 with no concessions and no adjustments gives False.
                If (PointsAdjustments IsNot Nothing AndAlso PointsAdjustments.Any()) OrElse
                        (TotalBoxOfficeValue <> 0) OrElse
                         (TotalConcessionsValue <> 0) Then
                    Return True
                End If
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Produces one entry per balance type present in the adjustments, even when its redeemed
        ''' sum is zero. TotalPointsRedeemedByBalanceType then merges it with the line item totals.
        ''' </summary>
        Private Function TransactionPointsRedeemedByBalanceType() As IDictionary(Of Integer, Decimal)
            If (Not PointsAdjustments.Any) Then
                Return New Dictionary(Of Integer, Decimal)()
            End If
            Return PointsAdjustments.
                GroupBy(Function(adjustment) adjustment.BalanceTypeId, Function(adjustment) adjustment, Function(id, adjustments) New With {.BalanceTypeId = id, .g = adjustments}).
                Select(Function(t) New With {.id = t.BalanceTypeId, .redeemed = t.g.Sum(Function(a) a.PointsRedeemed)}).
                ToDictionary(Function(t) t.id, Function(t) t.redeemed)
        End Function
        ''' <summary>
        ''' Mirror of TransactionPointsRedeemedByBalanceType, summing PointsEarned instead. It feeds
        ''' TotalPointsEarnedByBalanceType.
        ''' </summary>
        Private Function TransactionPointsEarnedByBalanceType() As IDictionary(Of Integer, Decimal)
            If (Not PointsAdjustments.Any) Then
                Return New Dictionary(Of Integer, Decimal)()
            End If
            Return PointsAdjustments.
                            GroupBy(Function(adjustment) adjustment.BalanceTypeId, Function(adjustment) adjustment, Function(id, adjustments) New With {.BalanceTypeId = id, .g = adjustments}).
                            Select(Function(t) New With {.id = t.BalanceTypeId, .earned = t.g.Sum(Function(a) a.PointsEarned)}).
                            ToDictionary(Function(t) t.id, Function(t) t.earned)
        End Function
    End Class
End Namespace
