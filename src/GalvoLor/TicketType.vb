Namespace GalvoLor
Public Class TicketType
    Inherits LoyaltyItem

    ''' <summary>
    ''' 9999 marks no booking fee conversion; any other rate, including 0, turns conversion on.
    ''' </summary>
    Private mdecPointsConversionRate As Decimal = mdecNullConvRate
    Private mstrBFeeRecogId As String = ""
    ''' <summary>
    ''' The sentinel is shared by the getter and the setter below, so a genuine rate of exactly 9999
    ''' would read back as conversion switched off.
    ''' </summary>
    Private Const mdecNullConvRate As Decimal = 9999

    ''' <summary>
    ''' The flag is worked out from the rate rather than stored separately, so the two properties
    ''' can never disagree.
    ''' </summary>
    Public Property ConvertBookingFeeToPoints() As Boolean
        Get
            If mdecPointsConversionRate = mdecNullConvRate Then
                Return False
            End If
            Return True
        End Get
        Set(value As Boolean)
            ' Setting True resets the rate to 0, so set BookingFeePointsConversionRate afterwards.
            If value Then
                mdecPointsConversionRate = 0
            Else
                mdecPointsConversionRate = mdecNullConvRate
            End If
        End Set
    End Property

    Public Property BookingFeePointsConversionRate() As Decimal
        Get
            Return mdecPointsConversionRate
        End Get
        Set(value As Decimal)
            ' Writing the rate also sets the flag: assigning 2.5 makes ConvertBookingFeeToPoints
            ' True without setting it directly.
            mdecPointsConversionRate = value
        End Set
    End Property

    Public Property BookingFeeRecognitionId() As String
        Get
            ' This starts as an empty string and is not checked when set.
            Return mstrBFeeRecogId
        End Get
        Set(value As String)
            mstrBFeeRecogId = value
        End Set
    End Property

End Class
End Namespace
