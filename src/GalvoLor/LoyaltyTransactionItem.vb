Namespace GalvoLor
''' <summary>
''' Base for ticket, concession and discount items; LoyaltyTransaction chooses the total an item
''' counts toward from its concrete type, so a new subclass counts toward none.
''' </summary>
Public MustInherit Class LoyaltyTransactionItem
    Private m_strItemGroup As String
    Private m_strItemCode As String
    Private m_decItemValue As Decimal
    Private m_decItemTaxValue As Decimal
    Private m_intQtyTaken As Integer
    Private m_intRecognitionID As Integer


    Public Property ItemGroup() As String
        Get
            Return m_strItemGroup
        End Get
        Set(ByVal value As String)
            m_strItemGroup = value
        End Set
    End Property

    Public Property ItemCode() As String
        Get
            Return m_strItemCode
        End Get
        Set(ByVal value As String)
            m_strItemCode = value
        End Set
    End Property

    ''' <summary>
    ''' The currency value of the items that contribute to awards.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ItemValue() As Decimal
        Get
            Return m_decItemValue
        End Get
        Set(ByVal value As Decimal)
            m_decItemValue = value
        End Set
    End Property

    ''' <summary>
    ''' The estimated amount of Tax contained in the Item Value.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ItemTaxValue() As Decimal
        Get
            Return m_decItemTaxValue
        End Get
        Set(ByVal value As Decimal)
            m_decItemTaxValue = value
        End Set
    End Property

    ''' <summary>
    ''' The number of (Tickets/Concessions) that contribute to awards.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property QtyTaken() As Integer
        Get
            Return m_intQtyTaken
        End Get
        Set(ByVal value As Integer)
            ' Added as is into TicketCount or ConcCount; no range is enforced here.
            m_intQtyTaken = value
        End Set
    End Property

    Public Property RecognitionID() As Integer
        Get
            Return m_intRecognitionID
        End Get
        Set(ByVal value As Integer)
            ' Unset, this reads 0.
            m_intRecognitionID = value
        End Set
    End Property
End Class
End Namespace
