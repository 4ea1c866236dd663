Imports System.Globalization

Namespace GalvoLor
''' <summary>
''' A reward, discount, concession or ticket type. PriceType decides how Price and PointsCost are
''' read: as a fixed price, an amount or percent off, or a points rate.
''' </summary>
Public Class LoyaltyItem

#Region "Private Members"

    Private mstrItemId As String = ""
    Private mstrName As String = ""
    Private mstrNameAlt As String = ""
    Private mstrDescription As String = ""
    Private mstrDescriptionAlt As String = ""
    Private mstrMessage As String = ""
    Private mstrMessageAlt As String = ""
    Private mdecQtyAvailable As Decimal = 0
    Private mstrPriceType As String = ""
    Private mdecPrice As Decimal = 0
    Private mstrBalanceTypeID As String = ""
    Private mdecPointsCost As Decimal = 0
    Private mdecPointsConversionRate As Decimal = 0
    ''' <summary>
    ''' NullDate in either date field means no bound on that side.
    ''' </summary>
    Private mdtmEarliestDateAvail As DateTime = MsgReader.NullDate
    Private mdtmLatestDateAvail As DateTime = MsgReader.NullDate
    Private mdecMinTransValue As Decimal = 0
    Private mdecMaxTransValue As Decimal = 0
    ''' <summary>
    ''' Each entry is a day and time window string in the DateRangeValid layout; an empty list means
    ''' any day and time.
    ''' </summary>
    Private mlstValidDaysList As New ArrayList
    Private mstrRecognitionID As String = ""
    Private mdecQtyEarned As Decimal = 0
    Private mblnDisplay As Boolean = False
    Private mblnIsManuallySelected As Boolean = False
    Private mbolExpiredMembers As Boolean

#End Region

#Region "Public Properties"

    Public Property CalrevelID() As String
        ' Gets or sets the Calrevel item ID
        Get
            Return mstrItemId
        End Get
        Set(ByVal Value As String)
            mstrItemId = Value
        End Set
    End Property

    Public Property Name() As String
        ' Gets or sets the item description.
        Get
            Return mstrName
        End Get
        Set(ByVal Value As String)
            mstrName = Value
        End Set
    End Property


    Public Property NameAlt() As String
        ' Gets or sets the alternate item description.
        ' NOTE: This property is obsolete. Use the NameTranslations collection instead.
        Get
            Return mstrNameAlt
        End Get
        Set(ByVal Value As String)
            mstrNameAlt = Value
        End Set
    End Property

    Public Property NameTranslations() As List(Of Translation)
        Get
            Return _NameTranslations
        End Get
        Set(ByVal value As List(Of Translation))
            _NameTranslations = value
        End Set
    End Property
    Private _NameTranslations As List(Of Translation)

    Public Property Description() As String
        ' Gets or sets the item description.
        Get
            Return mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property

    Public Property DescriptionAlt() As String
        ' Gets or sets the alternate item description.
        ' NOTE: This property is obsolete. Use the DescriptionTranslations collection instead.
        Get
            Return mstrDescriptionAlt
        End Get
        Set(ByVal Value As String)
            mstrDescriptionAlt = Value
        End Set
    End Property

    Public Property DescriptionTranslations() As List(Of Translation)
        Get
            Return _DescriptionTranslations
        End Get
        Set(ByVal value As List(Of Translation))
            _DescriptionTranslations = value
        End Set
    End Property
    Private _DescriptionTranslations As List(Of Translation)

    Public Property RecognitionID() As String
        ' Gets or sets the recognition id to be assigned to the member as a result of purchasing this item.
        Get
            Return mstrRecognitionID
        End Get
        Set(ByVal Value As String)
            mstrRecognitionID = Value
        End Set
    End Property

    Public Property BalanceTypeID() As String
        ' Gets or sets the balance type ID that applies to this item (points type).
        Get
            Return mstrBalanceTypeID
        End Get
        Set(ByVal Value As String)
            mstrBalanceTypeID = Value
        End Set
    End Property

    Public Property MessageText() As String
        ' Store the current language message text.
        Get
            Return mstrMessage
        End Get
        Set(ByVal Value As String)
            mstrMessage = Value
        End Set
    End Property

    Public Property MessageTextAlt() As String
        ' Gets or sets the alternate message text.
        ' NOTE: This property is obsolete. Use the MessageTextTranslations collection instead.
        Get
            Return mstrMessageAlt
        End Get
        Set(ByVal Value As String)
            mstrMessageAlt = Value
        End Set
    End Property

    Public Property MessageTextTranslations() As List(Of Translation)
        Get
            Return _MessageTextTranslations
        End Get
        Set(ByVal value As List(Of Translation))
            _MessageTextTranslations = value
        End Set
    End Property
    Private _MessageTextTranslations As List(Of Translation)

    Public Property QtyAvailable() As Decimal
        Get
            Return mdecQtyAvailable
        End Get
        Set(ByVal Value As Decimal)
            mdecQtyAvailable = Value
        End Set
    End Property

    Public Property QtyEarned() As Decimal
        Get
            Return mdecQtyEarned
        End Get
        Set(ByVal Value As Decimal)
            mdecQtyEarned = Value
        End Set
    End Property

    Friend Property PriceType() As String
        Get
            Return mstrPriceType
        End Get
        Set(ByVal Value As String)
            mstrPriceType = Value
        End Set
    End Property

    Public ReadOnly Property GetPriceType() As String
        Get
            Return mstrPriceType
        End Get
    End Property

    Public Overridable ReadOnly Property ItemPriceType() As PriceType
        Get
            ' Matching ignores case; strings not listed here map to Unknown.
            Select Case Me.PriceType.ToLower(CultureInfo.InvariantCulture)
                Case "price to use", "pricetouse"
                    Return Calrevel.GalvoLor.PriceType.PriceToUse
                Case "$ off", "$off"
                    Return Calrevel.GalvoLor.PriceType.DollarOff
                Case "% off", "%off"
                    Return Calrevel.GalvoLor.PriceType.PercentOff
                Case "apply discount code"
                    Return Calrevel.GalvoLor.PriceType.ApplyDiscountCode
                Case "converttopoints", "convertvaluetopoints"
                    Return Calrevel.GalvoLor.PriceType.ConvertPriceToPoints
                Case "discount convert points"
                    Return Calrevel.GalvoLor.PriceType.DiscountConvertPoints
                Case "use price as points cost"
                    Return Calrevel.GalvoLor.PriceType.UsePriceAsPointsCode
                Case Else
                    Return Calrevel.GalvoLor.PriceType.Unknown
            End Select
        End Get
    End Property

    Friend Property EarliestDateAvail() As DateTime
        Get
            Return mdtmEarliestDateAvail
        End Get
        Set(ByVal Value As DateTime)
            mdtmEarliestDateAvail = Value
        End Set
    End Property

    Public Property LatestDateAvail() As DateTime
        Get
            Return mdtmLatestDateAvail
        End Get
        Set(ByVal Value As DateTime)
            mdtmLatestDateAvail = Value
        End Set
    End Property

    Public ReadOnly Property GetLatestDateAvail() As DateTime
        Get
            Return mdtmLatestDateAvail
        End Get
    End Property


    Friend Property ValidDaysList() As ArrayList
        Get
            Return mlstValidDaysList
        End Get
        Set(ByVal Value As ArrayList)
            mlstValidDaysList = Value
        End Set
    End Property

    Friend Property Price() As Decimal
        Get
            Return mdecPrice
        End Get
        Set(ByVal Value As Decimal)
            mdecPrice = Value
        End Set
    End Property

    Friend Property PointsCost() As Decimal
        'Sets the number of points earned from the current Recognition for the present transaction.
        Get
            Return mdecPointsCost
        End Get
        Set(ByVal Value As Decimal)
            mdecPointsCost = Value
        End Set
    End Property

    Friend Property PointsConversionRate() As Decimal
        'For kiosk only (version 5).
        'Sets the number of points earned from the current Recognition for the present transaction.
        Get
            Return mdecPointsConversionRate
        End Get
        Set(ByVal Value As Decimal)
            mdecPointsConversionRate = Value
        End Set
    End Property


    Friend Property MinTransValue() As Decimal
        Get
            Return mdecMinTransValue
        End Get
        Set(ByVal Value As Decimal)
            mdecMinTransValue = Value
        End Set
    End Property

    Friend Property MaxTransValue() As Decimal
        Get
            Return mdecMaxTransValue
        End Get
        Set(ByVal Value As Decimal)
            mdecMaxTransValue = Value
        End Set
    End Property

    Public Property Display() As Boolean
        Get
            Return mblnDisplay
        End Get
        Set(ByVal Value As Boolean)
            mblnDisplay = Value
        End Set
    End Property

    Public Property IsManuallySelected() As Boolean
        Get
            Return mblnIsManuallySelected
        End Get
        Set(ByVal Value As Boolean)
            mblnIsManuallySelected = Value
        End Set
    End Property


    Public Property ExpiredMembers() As Boolean
        Get
            Return mbolExpiredMembers
        End Get

        Set(ByVal value As Boolean)
            mbolExpiredMembers = value
        End Set
    End Property

    Public Property RecognitionLimitations() As List(Of RecognitionLimitation)
        Get
            Return _RecognitionLimitations
        End Get
        Set(ByVal value As List(Of RecognitionLimitation))
            _RecognitionLimitations = value
        End Set
    End Property
    Private _RecognitionLimitations As New List(Of RecognitionLimitation)

    Public Property SequenceNumber() As Integer
        ' Get or set the sequence that rewards should be shown/ applied in.
        Get
            Return _SequenceNumber
        End Get
        Set(ByVal value As Integer)
            _SequenceNumber = value
        End Set
    End Property
    Private _SequenceNumber As Integer = 0

#End Region


#Region "Public Functions"

    ''' <summary>
    ''' Only price-to-use items have a points cost that does not depend on a value, so every other
    ''' type returns Nothing.
    ''' </summary>
    Public Overridable Function GetKnownPointsCost() As Decimal?
        'This function calculates the points cost given the reward and it's Price.
        'Can only be calculated in certain cases (Price To Use rewards).
        Select Case Me.PriceType.ToLower
            Case "price to use", "pricetouse"
                Return Me.PointsCost
            Case Else
                Return Nothing
        End Select
    End Function

    Public Overridable Function CalcPointsCost(ByVal [Price] As Decimal) As Decimal
        'This function calculates the points cost given the reward and it's Price.
        Select Case Me.PriceType.ToLower
            ' PointsConversionRate is points per unit of value: a value of 10 at rate 50 costs 500
            ' points.
            Case "converttopoints", "convertvaluetopoints"
                ' Convert reward value to points. Ignore qty in this case (displayQty will always be 1)
                Return [Price] * Me.PointsConversionRate
            ' PointsCost acts as a rate here, not a fixed cost: 4.00 at 100 gives 400 points.
            Case "discount convert points"
                ' Convert item value to points
                Return [Price] * Me.PointsCost
            ' The passed value is itself the points count.
            Case "use price as points cost"
                ' Use PriceToUse as points cost
                Return [Price]
            ' Price to use and every other type charge the fixed PointsCost whatever value is
            ' passed.
            Case Else
                Return Me.PointsCost
        End Select
    End Function

    ''' <summary>
    ''' True only when the field this type's points calculation uses is above zero; a zero or
    ''' negative setting means the item cannot be charged in points.
    ''' </summary>
    Public Overridable ReadOnly Property CanIncurPointsCost() As Boolean
        Get
            'Can we charge points for this item?
            Select Case Me.ItemPriceType
                Case Calrevel.GalvoLor.PriceType.ConvertPriceToPoints
                    Return Me.PointsConversionRate > 0

                Case Calrevel.GalvoLor.PriceType.DiscountConvertPoints
                    Return Me.PointsCost > 0

                ' For this type the item's own Price holds the points cost.
                Case Calrevel.GalvoLor.PriceType.UsePriceAsPointsCode
                    Return Me.Price > 0

                Case Else
                    Return Me.PointsCost > 0

            End Select
        End Get
    End Property

    Public Function GetPriceToUse() As Decimal?
        'This function displays the value of the item under "price to use" reward types.
        Select Case Me.PriceType.ToLower
            Case "price to use", "pricetouse"
                Return Me.Price
            Case Else
                Return Nothing
        End Select
    End Function

    Public Function GetPercentageOff() As Decimal?
        'This function displays the percentage discount.
        Select Case Me.PriceType.ToLower
            ' Returns a fraction: a stored Price of 15 gives 0.15.
            Case "% off", "%off"
                Return Me.Price / 100
            Case Else
                Return Nothing
        End Select
    End Function

    Public Function GetDollarAmountOff() As Decimal?
        'This function displays the dollar discount.
        Select Case Me.PriceType.ToLower
            Case "$ off", "$off"
                Return Me.Price
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Uses two decimal places for rounding.
    ''' </summary>
    Public Overridable Function CalcDisplayPrice(ByVal ListPrice As Decimal) As Decimal
        'This function displays the price of the item in a concessions "I have" screen.
        Return CalcDisplayPrice(ListPrice, 2)
    End Function

    Public Overridable Function CalcDisplayPrice(ByVal ListPrice As Decimal, ByVal CcyScale As Short) As Decimal
        'This function displays the price of the item in a concessions "I have" screen.
        Select Case Me.PriceType.ToLower
            Case "price to use", "pricetouse"
                ' price to use
                Return Me.Price
            ' Not rounded, unlike the percentage types; ListPrice 9.00 less 1.50 gives 7.50.
            Case "$ off", "$off"
                ' $ off
                Return ListPrice - Me.Price
            ' Price is a whole percentage. ListPrice 12.50 at 15 gives 12.50 - 1.875 = 10.625,
            ' rounded to 10.63 at scale 2.
            Case "% off", "%off"
                ' % off
                Return CalrevelRound(ListPrice - (ListPrice * (Me.Price / 100)), CcyScale)
            ' Same arithmetic and rounding as percent off.
            Case "apply discount code"
                ' Apply a % off a concession or booking fee (ie, a % surcharge).
                Return CalrevelRound(ListPrice - (ListPrice * (Me.Price / 100)), CcyScale)
            ' Both points types display 0 whatever ListPrice is.
            Case "converttopoints", "convertvaluetopoints"
                ' Points or money.
                Return 0
            Case "use price as points cost"
                ' The concession can be bought for points.
                ' The points cost is set in the price field.
                Return 0
            ' Unknown types show the unchanged list price.
            Case Else
                Return ListPrice
        End Select
    End Function

    ''' <summary>
    ''' Rounds half up at CcyScale places by shifting, flooring with Int and shifting back: 10.625
    ''' at scale 2 becomes 1062.5 + 0.5 = 1063, then 10.63; -10.625 becomes -1062.5 + 0.5 = -1062,
    ''' then -10.62. The multiply is done in Double, so a value not exact in binary can land just
    ''' under a half and round down. The shifted value must fit Int32 or CInt throws
    ''' OverflowException; at scale 2 that caps the value near 21.4 million.
    ''' </summary>
    Friend Function CalrevelRound(ByVal [Value] As Decimal, ByVal CcyScale As Short) As Decimal
        Dim intValue As Int32 = CInt(Int(CDec([Value] * 10 ^ CcyScale + 0.5)))
        Return intValue / 10 ^ CcyScale
    End Function

    ''' <summary>
    ''' Three checks in turn: not before EarliestDateAvail, compared with full date and time; not
    ''' after the day of LatestDateAvail; and inside at least one ValidDaysList window.
    ''' </summary>
    Public Function IsValidAtTime(ByVal InputTime As DateTime) As Boolean
        Dim blnDateRangeValid As Boolean
        Dim strDateRange As String = ""

        ' First check for optional earliest availability date of the item (MT Version 5).
        If Me.EarliestDateAvail <> MsgReader.NullDate AndAlso InputTime < Me.EarliestDateAvail Then
            Return False
        End If

        ' Only the date part counts, so an item stays valid through its whole last day.
        ' ExpiredMembers True skips this check.
        If Me.LatestDateAvail <> MsgReader.NullDate AndAlso Me.ExpiredMembers = False Then
            If InputTime.Date > Me.LatestDateAvail.Date Then
                Return False
            End If
        End If

        ' The first matching window is enough; with no windows the item is valid at any day and
        ' time.
        If Me.ValidDaysList.Count > 0 Then
            For Each strDateRange In Me.ValidDaysList
                blnDateRangeValid = DateRangeValid(InputTime, strDateRange)
                If blnDateRangeValid Then Exit For
            Next
        Else
            blnDateRangeValid = True
        End If

        Return blnDateRangeValid

    End Function

    ''' <summary>
    ''' dateRangeString layout: char 0 first day, char 1 last day (1 Monday to 7 Sunday), then start
    ''' hour, start minute, end hour and end minute as two digits each. For example "1517002200" is
    ''' Monday to Friday, 17:00 to 22:00. Both ends are inclusive and neither range wraps: days run
    ''' forward within one week and times within one day. A string shorter than ten characters
    ''' throws once its days match.
    ''' </summary>
    Private Function DateRangeValid(ByVal dateToCheck As DateTime, ByVal dateRangeString As String) As Boolean
        'This is a private function to check if a date is within a specific date range provided
        'e.g. DateTime to check = Friday 6pm
        ' the string may contain 1 - 6 and 19:00 - 20:00
        Dim intDayOfWeekCheck As Integer
        Dim intDayRangeCompare1 As Integer
        Dim intDayRangeCompare2 As Integer
        Dim dtmTimeRangeCompare1 As New DateTime
        Dim dtmTimeRangeCompare2 As New DateTime
        Dim dtmTimeToCompare As New DateTime

        dtmTimeRangeCompare1 = (MsgReader.NullDate)
        dtmTimeRangeCompare2 = (MsgReader.NullDate)
        ' All three times are built on the same base, so only hour and minute are compared;
        ' seconds are dropped, so 22:00:59 falls inside a window ending 22:00.
        dtmTimeToCompare = (MsgReader.NullDate)


        ' Get the day from the Test Date (mon is 1, sun is 7 not 0)
        intDayOfWeekCheck = dateToCheck.DayOfWeek
        ' DayOfWeek gives Sunday as 0; mapping it to 7 keeps Monday to Sunday ascending as 1 to 7.
        If intDayOfWeekCheck = 0 Then
            intDayOfWeekCheck = 7
        End If

        ' load the time to compare to (not reading a date, so only need to zero the time and date attributes)
        dtmTimeToCompare = dtmTimeToCompare.AddHours(dateToCheck.Hour)
        dtmTimeToCompare = dtmTimeToCompare.AddMinutes(dateToCheck.Minute)

        'Get the date ranges to compare against

        intDayRangeCompare1 = dateRangeString.Substring(0, 1)
        intDayRangeCompare2 = dateRangeString.Substring(1, 1)
        dtmTimeRangeCompare1 = MsgReader.NullDate
        dtmTimeRangeCompare2 = MsgReader.NullDate


        ' Compare the date range
        If intDayRangeCompare1 <= intDayOfWeekCheck AndAlso intDayRangeCompare2 >= intDayOfWeekCheck Then
            ' day of week is contained in the string so now need to check the time.
            dtmTimeRangeCompare1 = dtmTimeRangeCompare1.AddHours(Val(dateRangeString.Substring(2, 2)))
            ' Val reads leading digits and returns 0 when there are none, so a non-numeric time
            ' part counts as 00.
            dtmTimeRangeCompare1 = dtmTimeRangeCompare1.AddMinutes(Val(dateRangeString.Substring(4, 2)))
            dtmTimeRangeCompare2 = dtmTimeRangeCompare2.AddHours(Val(dateRangeString.Substring(6, 2)))
            dtmTimeRangeCompare2 = dtmTimeRangeCompare2.AddMinutes(Val(dateRangeString.Substring(8, 2)))

            ' Compare the time range (inclusive)
            If dtmTimeRangeCompare1 <= dtmTimeToCompare AndAlso _
             dtmTimeRangeCompare2 >= dtmTimeToCompare Then
                Return True   ' Reward is valid today and at this time, so return true.
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Limitations are tried in list order. One is skipped when site, operator, movie or format
    ''' rule it out; a blank argument or blank limitation field matches anything. A TimeType of None
    ''' accepts as soon as those match, skipping every date and time check including the item's own.
    ''' An empty list always gives False.
    ''' </summary>
    Public Function RecognitionIsAvailableForMember(ByVal sessionDateTime As Date, _
                                                    ByVal saleDateTime As Date, _
                                                    ByVal cinemaSite As String, _
                                                    ByVal cinemaOperator As String, _
                                                    ByVal movieCode As String, _
                                                    ByVal movieFormatCode As String) As Boolean
        '* Purpose:     To check whether a reward/discount is available to a member at the given
        '*              time, cinema, movie and format.
        Dim dtmTimeToValidate As DateTime

        ' Check all limitation objects in the list.
        ' If any one of them matches the given parameters then the reward/discount
        ' will be available to the member.
        For Each limitation As RecognitionLimitation In Me.RecognitionLimitations

            ' Cinema Site must match if it is specified in the limitation.
            If limitation.Site <> "" AndAlso cinemaSite <> "" Then
                If cinemaSite <> limitation.Site Then
                    Continue For
                End If
            End If

            ' Cinema Operator must be in the list (if the list has any items).
            If limitation.Cinemas.Count > 0 AndAlso cinemaOperator <> "" Then
                If Not limitation.Cinemas.Contains(cinemaOperator) Then
                    Continue For
                End If
            End If

            ' Movie must match if it is specified in the limitation.
            If limitation.Movie <> "" AndAlso movieCode <> "" Then
                If limitation.Movie <> movieCode Then
                    Continue For
                End If
            End If

            ' Format must be in the list (if the list has any items). 
            If limitation.Formats.Count > 0 AndAlso movieFormatCode <> "" Then
                If Not limitation.Formats.Contains(movieFormatCode) Then
                    Continue For
                End If
            End If

            ' Time available in general ?
            ' Limitation has a session time or purchase time type ?
            If limitation.TimeType = RecognitionLimitation.LimitationTimeType.None Then
                ' item is available according to this limitation.
                Return True
            ElseIf limitation.TimeType = RecognitionLimitation.LimitationTimeType.Purchase Then
                ' Purchase-type limitations check the sale time; session-type ones check the
                ' session time, or the sale time when the session time is the Date default.
                dtmTimeToValidate = saleDateTime
            Else
                ' Use the sale date time if the session date time has no value.
                If sessionDateTime = Nothing Then
                    dtmTimeToValidate = saleDateTime
                Else
                    dtmTimeToValidate = sessionDateTime
                End If
            End If

            ' Date is within given time period ?
            If limitation.DateFrom <> MsgReader.NullDate AndAlso dtmTimeToValidate < limitation.DateFrom Then
                Continue For
            End If
            ' Both bounds compare full date and time, unlike the date-only LatestDateAvail check.
            If limitation.DateTo <> MsgReader.NullDate AndAlso dtmTimeToValidate > limitation.DateTo Then
                Continue For
            End If

            ' With a branded time range, matching any of its windows accepts without the item's
            ' own date and day checks. Without one, IsValidAtTime decides; on False the search goes
            ' on with the next limitation.
            If limitation.TimeRange <> "" Then
                ' Date must fall within a branded time range.
                ' Check if date is within any of the time ranges for the given branded time range.

                Dim timeMatch As Boolean = False
                ' Each string is read with the DateRangeValid layout.
                For Each timeRangeString As String In MsgReader.ReferenceData.GetTimeRangeList(limitation.TimeRange)
                    If Me.DateRangeValid(dtmTimeToValidate, timeRangeString) Then
                        timeMatch = True
                        Exit For
                    End If
                Next

                If Not timeMatch Then
                    Continue For
                End If

                Return True
            Else
                ' No branded time range in the limitation, check if item is valid at the given time.
                If Me.IsValidAtTime(dtmTimeToValidate) Then
                    ' item is available according to this limitation.
                    Return True
                Else
                    ' item is not available according to this limitation.
                    Continue For
                End If
            End If
        Next

        ' Item is not available according to any limitation.
        Return False

    End Function

#End Region


End Class
End Namespace
