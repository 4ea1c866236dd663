' Holds the point figures for one balance type: points earned and spent since a start date, and
' the amount due to expire on a given date. Each property reads and writes only its own private
' field, with no validation or derived value. Nothing in the class links PointsExpiring to
' PointsEarned or PointsSpent.
Namespace GalvoLor
Public Class ExpiryPoints

#Region "Private Member Variables"

    ''' <summary>
    ''' Until they are set, the Date fields read as Date.MinValue and the numeric fields read as
    ''' zero.
    ''' </summary>
    Private mdtmStartDate As Date
    Private mdecPointsEarned As Decimal
    Private mdecPointsSpent As Decimal
    Private mdecPointsExpiring As Decimal
    Private mdtmExpireOn As Date
    Private mintBalanceTypeId As Integer

#End Region

#Region "Properties"

    Public Property StartDate() As Date
        Get
            Return mdtmStartDate
        End Get
        Set(ByVal Value As Date)
            mdtmStartDate = Value
        End Set
    End Property

    Public Property PointsEarned() As Decimal
        Get
            Return mdecPointsEarned
        End Get
        Set(ByVal value As Decimal)
            mdecPointsEarned = value
        End Set
    End Property

    Public Property PointsSpent() As Decimal
        Get
            Return mdecPointsSpent
        End Get
        Set(ByVal value As Decimal)
            mdecPointsSpent = value
        End Set
    End Property

    Public Property PointsExpiring() As Decimal
        Get
            Return mdecPointsExpiring
        End Get
        Set(ByVal value As Decimal)
            mdecPointsExpiring = value
        End Set
    End Property

    Public Property ExpireOn() As Date
        Get
            Return mdtmExpireOn
        End Get
        Set(ByVal value As Date)
            mdtmExpireOn = value
        End Set
    End Property

    ''' <summary>
    ''' Says which balance type the other figures belong to.
    ''' </summary>
    Public Property BalanceTypeId() As Integer
        Get
            Return mintBalanceTypeId
        End Get
        Set(ByVal Value As Integer)
            mintBalanceTypeId = Value
        End Set
    End Property

#End Region


End Class
End Namespace
