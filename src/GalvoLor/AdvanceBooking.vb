' Extends LoyaltyItem with one whole-number minute count, stored and returned unchanged.
Namespace GalvoLor
Public Class AdvanceBooking
    Inherits LoyaltyItem

#Region "Private Members"

    Private _AdvanceBookingTimeInMinutes As Integer

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' The value is in minutes, so two hours is 120. The setter accepts any Integer, including
    ''' negatives.
    ''' </summary>
    Public Property AdvanceBookingTimeInMinutes() As Integer
        Get
            Return _AdvanceBookingTimeInMinutes
        End Get
        Set(ByVal value As Integer)
            _AdvanceBookingTimeInMinutes = value
        End Set
    End Property

#End Region

End Class
End Namespace
