' Loyalty transaction header with a list of typed line items. Callers fill the list through
' TransItems, and each total property rescans it on every read, picking items by runtime type.
' LoyaltyTransactionTicket items feed the ticket totals and LoyaltyTransactionConc items feed the
' concession totals. Other item types, such as LoyaltyTransactionDiscount, count toward none of
' them.
Namespace GalvoLor
Public Class LoyaltyTransaction
    Private m_strMembershipID As String
    Private m_strCardNumber As String
    Private m_intTransactionNo As Integer
    Private m_blnAllowDuplicateNo As Boolean
    Private m_dtmTransactionTime As DateTime
    ''' <summary>
    ''' Created together with the object and, having no setter, not replaced in this class; items
    ''' are added through TransItems.
    ''' </summary>
    Private m_lstTransItems As New List(Of LoyaltyTransactionItem)

    Public Property MembershipID() As String
        Get
            Return m_strMembershipID
        End Get
        Set(ByVal value As String)
            m_strMembershipID = value
        End Set
    End Property

    Public Property CardNumber() As String
        Get
            Return m_strCardNumber
        End Get
        Set(ByVal value As String)
            m_strCardNumber = value
        End Set
    End Property

    Public Property TransactionNo() As Integer
        Get
            Return m_intTransactionNo
        End Get
        Set(ByVal value As Integer)
            m_intTransactionNo = value
        End Set
    End Property

    Public Property AllowDuplicateNo() As Boolean
        Get
            Return m_blnAllowDuplicateNo
        End Get
        Set(ByVal value As Boolean)
            m_blnAllowDuplicateNo = value
        End Set
    End Property

    Public Property TransactionTime() As DateTime
        Get
            Return m_dtmTransactionTime
        End Get
        Set(ByVal value As DateTime)
            m_dtmTransactionTime = value
        End Set
    End Property

    ''' <summary>
    ''' Sums ItemValue over ticket items only: tickets of 10 and 12.50 plus a concession of 4 give
    ''' 22.50. With no ticket items it returns 0. TypeOf also matches subclasses of
    ''' LoyaltyTransactionTicket.
    ''' </summary>
    Public ReadOnly Property TicketValue() As Decimal
        Get
            If m_lstTransItems Is Nothing Then
                Return 0
            End If
            Dim decValue As Decimal
            For Each TransItem As LoyaltyTransactionItem In m_lstTransItems
                If TypeOf TransItem Is LoyaltyTransactionTicket Then
                    decValue += TransItem.ItemValue
                End If
            Next
            Return decValue
        End Get
    End Property

    ''' <summary>
    ''' Uses the same ticket filter as TicketValue but sums ItemTaxValue.
    ''' </summary>
    Public ReadOnly Property TicketTaxValue() As Decimal
        Get
            If m_lstTransItems Is Nothing Then
                Return 0
            End If
            Dim decValue As Decimal
            For Each TransItem As LoyaltyTransactionItem In m_lstTransItems
                If TypeOf TransItem Is LoyaltyTransactionTicket Then
                    decValue += TransItem.ItemTaxValue
                End If
            Next
            Return decValue
        End Get
    End Property

    ''' <summary>
    ''' Concession counterpart of TicketValue; ticket and discount items are excluded.
    ''' </summary>
    Public ReadOnly Property ConcValue() As Decimal
        Get
            If m_lstTransItems Is Nothing Then
                Return 0
            End If
            Dim decValue As Decimal
            For Each TransItem As LoyaltyTransactionItem In m_lstTransItems
                If TypeOf TransItem Is LoyaltyTransactionConc Then
                    decValue += TransItem.ItemValue
                End If
            Next
            Return decValue
        End Get
    End Property

    Public ReadOnly Property ConcTaxValue() As Decimal
        Get
            If m_lstTransItems Is Nothing Then
                Return 0
            End If
            Dim decValue As Decimal
            For Each TransItem As LoyaltyTransactionItem In m_lstTransItems
                If TypeOf TransItem Is LoyaltyTransactionConc Then
                    decValue += TransItem.ItemTaxValue
                End If
            Next
            Return decValue
        End Get
    End Property

    ''' <summary>
    ''' Add Up the quantity taken for tickets only
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TicketCount() As Integer
        Get
            ' Adds up QtyTaken rather than counting list entries, so two ticket items with
            ' QtyTaken 3 and 1 give 4.
            If m_lstTransItems Is Nothing Then
                Return 0
            End If
            Dim intQty As Integer
            For Each TransItem As LoyaltyTransactionItem In m_lstTransItems
                If TypeOf TransItem Is LoyaltyTransactionTicket Then
                    intQty += TransItem.QtyTaken
                End If
            Next
            Return intQty
        End Get
    End Property

    ''' <summary>
    ''' Add up the quantity taken for concessions only
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ConcCount() As Integer
        Get
            ' Same quantity sum as TicketCount, but for concession items.
            If m_lstTransItems Is Nothing Then
                Return 0
            End If
            Dim intQty As Integer
            For Each TransItem As LoyaltyTransactionItem In m_lstTransItems
                If TypeOf TransItem Is LoyaltyTransactionConc Then
                    intQty += TransItem.QtyTaken
                End If
            Next
            Return intQty
        End Get
    End Property

    ''' <summary>
    ''' Returns the object's own list, so adding or removing items through it changes every total on
    ''' the next read.
    ''' </summary>
    Public ReadOnly Property TransItems() As List(Of LoyaltyTransactionItem)
        Get
            Return m_lstTransItems
        End Get
    End Property

    Public Property BookingId As String

End Class
End Namespace
