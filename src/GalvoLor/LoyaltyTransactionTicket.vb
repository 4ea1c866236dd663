' Ticket line item that adds film, showtime, film format and session end time to the shared item
' values. LoyaltyTransaction sums only items of this type into TicketValue, TicketTaxValue and
' TicketCount.
Namespace GalvoLor
Public Class LoyaltyTransactionTicket
    Inherits LoyaltyTransactionItem
    Private m_strFilmID As String
    Private m_dtmShowtime As Date
    Private m_strFilmFormat As String

    Public Property FilmID() As String
        Get
            Return m_strFilmID
        End Get
        Set(ByVal value As String)
            m_strFilmID = value
        End Set
    End Property

    ''' <summary>
    ''' Showtime and SessionEndTime are both System.DateTime; Date is the VB alias for it.
    ''' </summary>
    Public Property Showtime() As Date
        Get
            Return m_dtmShowtime
        End Get
        Set(ByVal value As Date)
            m_dtmShowtime = value
        End Set
    End Property

    Public Property FilmFormat() As String
        Get
            Return m_strFilmFormat
        End Get
        Set(ByVal value As String)
            m_strFilmFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Time when the ticket was consumed. 
    ''' </summary>
    ''' <remarks></remarks>
	Public Property SessionEndTime As DateTime

End Class
End Namespace
