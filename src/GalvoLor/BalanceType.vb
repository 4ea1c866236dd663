Imports System
Imports System.Collections.Generic

Namespace GalvoLor

    ''' <summary>
    ''' One points balance of a given type, with the points set aside for payment and for
    ''' recognition.
    ''' </summary>
    Public Class BalanceType

#Region "Private members"
	
	''' <summary>
	''' The strings start empty, so an object from New() returns empty text until a setter or the
	''' full constructor assigns a value.
	''' </summary>
	Private mstrTypeID As String = ""
	Private mstrName As String = ""
	Private mstrNameAlt As String = ""
    Private mdecPointsBalance As Decimal = 0
	Private mdecPointsPayment As Decimal = 0
	Private mdecPointsRecognition As Decimal = 0
	Private mdecPointsRemain As Decimal = 0
	Private mdecValuePayment As Decimal = 0
	Private mstrMessage As String = ""
    Private mdecLifetimePointsBalance As Decimal = 0
	Private mblnIsDefaultBalanceType As Boolean

#End Region

#Region "public properties"

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Payment, recognition and value-used amounts stay zero here, so PointsRemaining starts
        ''' equal to pointsBalance.
        ''' </summary>
        Public Sub New(ByVal balanceTypeId As String, ByVal name As String, ByVal nameAlt As String, ByVal lifetimePointsBalance As Decimal, ByVal pointsBalance As Decimal, _
                       ByVal message As String, ByVal isDefault As Boolean)
            mstrTypeID = balanceTypeId
            mstrName = name
            mstrNameAlt = nameAlt
            mdecLifetimePointsBalance = lifetimePointsBalance
            mdecPointsBalance = pointsBalance
            mstrMessage = message
            mblnIsDefaultBalanceType = isDefault
        End Sub

	''' <summary>
	''' Get or set the BalanceTypeID.
	''' </summary>
    Public Property BalanceTypeID() As String
        Get
            Return mstrTypeID
        End Get
        Set(ByVal Value As String)
            mstrTypeID = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the balance type name.
    ''' </summary>
    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(ByVal Value As String)
            mstrName = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the balance type alternative name.
    ''' </summary>
    Public Property NameAlt() As String
        Get
            Return mstrNameAlt
        End Get
        Set(ByVal Value As String)
            mstrNameAlt = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the Message.
    ''' </summary>
    Public Property Message() As String
        Get
            Return mstrMessage
        End Get
        Set(ByVal Value As String)
            mstrMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the PointsBalance for the current Balance Type.
    ''' </summary>
    Friend Property PointsBalance() As Decimal
        Get
            ' Friend, so outside this assembly the raw balance can be read only through
            ' PointsRemaining.
            Return mdecPointsBalance
        End Get
        Set(ByVal Value As Decimal)
            mdecPointsBalance = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the PointsUsedPayment for the current Balance Type.
    ''' </summary>
    Public Property PointsUsedPayment() As Decimal
        Get
            Return mdecPointsPayment
        End Get
        Set(ByVal Value As Decimal)
            mdecPointsPayment = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the PointsRecognition for the current Balance Type.
    ''' </summary>
    Public Property PointsUsedRecognition() As Decimal
        Get
            Return mdecPointsRecognition
        End Get
        Set(ByVal Value As Decimal)
            mdecPointsRecognition = Value
        End Set
    End Property

    ''' <summary>
    ''' Get the PointsRemaining for the current Balance Type.
    ''' </summary>
    Public ReadOnly Property PointsRemaining() As Decimal
        Get
            ' Worked out on each read, not stored: balance 500, payment 200, recognition 50 gives
            ' 250. Nothing clamps it, so it goes negative when usage exceeds the balance.
            Return mdecPointsBalance - (mdecPointsPayment + mdecPointsRecognition)
        End Get
    End Property

    ''' <summary>
    ''' Get or set the ValuePayment for the current Balance Type.
    ''' </summary>
    Public Property ValueUsedPayment() As Decimal
        Get
            ' A money amount, not points; PointsRemaining does not subtract it.
            Return mdecValuePayment
        End Get
        Set(ByVal Value As Decimal)
            mdecValuePayment = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the LifetimePointsBalance.
    ''' </summary>
    Friend Property LifetimePointsBalance() As Decimal
        Get
            ' Friend, so only code in this assembly may set the lifetime balance.
            Return mdecLifetimePointsBalance
        End Get
        Set(ByVal Value As Decimal)
            mdecLifetimePointsBalance = Value
        End Set
    End Property

    ''' <summary>
    ''' Public read-only view of the same lifetime field, for callers outside the assembly.
    ''' </summary>
    Public ReadOnly Property LifetimePointsBalanceDisplay() As Decimal
        Get
            Return mdecLifetimePointsBalance
        End Get
    End Property
        
        Public Property IsDefault() As Boolean
            Get
                Return mblnIsDefaultBalanceType
            End Get
            Set(ByVal value As Boolean)
                mblnIsDefaultBalanceType = value
            End Set
        End Property

        ''' <summary>
        ''' Neither constructor sets this, so it is Nothing until assigned.
        ''' </summary>
        Public Property NameTranslations() As List(Of Translation)

        ''' <summary>
        ''' Nullable, so an unset rate is Nothing rather than zero; neither constructor sets it.
        ''' </summary>
        Public Property RedemptionRate As Decimal?

#End Region

    End Class

End Namespace
