' Holds one loyalty member's profile, contact details and preferences, plus the loyalty items
' attached to the member, and filters those items for a given sale or session context. Nearly
' every accessor passes straight through to a private field. MailingFrequency is the exception
' that normalises its input, and the read-only MembershipActivated can only be written through the
' Friend MemberActivatedI. Other code fills the item lists through Friend properties. The Get
' methods walk those lists, keep displayable items that pass either a recognition check or a time
' check, and can sort them by expiry. GetMaxAdvanceSeatingTimeInMins and GetDefaultBalanceType
' each derive a single value from those lists.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq


Namespace GalvoLor

''' <summary>
''' This class carries no Serializable attribute, unlike LoyaltyMembership. The XmlElement
''' attributes on its list properties are read by XmlSerializer, which uses the implicit public
''' parameterless constructor this class has.
''' </summary>
Public Class LoyaltyMember

#Region " Property Declarations"

    ''' <summary>
    ''' String fields with an initializer start as empty strings, so their getters return "" rather
    ''' than Nothing until set. Compare mstrNationalID and the underscore-prefixed string fields
    ''' further down, which start as Nothing.
    ''' </summary>
    Private mstrFullName As String = ""
    Private mstrFirstName As String = ""
    Private mstrLastName As String = ""
    Private mstrMiddleName As String = ""
    Private mstrTitle As String = ""
    Private mstrClubName As String = ""
    Private mstrCardNumber As String = ""
    Private mstrMemberID As String = ""
    Private mstrDisplayHTML As String = ""
    Private mstrStatus As String = ""
    Private mstrHomePhone As String = ""
    Private mstrMobilePhone As String = ""
    Private mstrFaxNumber As String = ""
    Private mstrAddress1 As String = ""
    Private mstrAddress2 As String = ""
    Private mstrCity As String = ""
    Private mstrState As String = ""
    Private mstrEmail As String = ""
    Private mstrGender As String = ""
    Private mstrSuburb As String = ""
    ''' <summary>
    ''' These integers are stored exactly as given. Nothing in this class interprets their values,
    ''' and 0 is simply the value before anything is assigned.
    ''' </summary>
    Private mintEducationLevel As Integer = 0
    Private mintHouseholdIncome As Integer = 0
    Private mintPersonsInHouseHold As Integer = 0
    Private mintPickupComplex As Integer = 0
    Private mintPreferredComplex As Integer = 0
    ''' <summary>
    ''' Each list starts as an empty ArrayList, so the filters can iterate without a null check. The
    ''' setters accept Nothing, and the For Each loops over that list then throw
    ''' NullReferenceException.
    ''' </summary>
    Private mlstPreferredComplexes As New ArrayList
    ''' <summary>
    ''' Date fields without an initializer hold Date's default value (Date.MinValue) until set. An
    ''' unset birth date or expiry date therefore cannot be told apart from that value.
    ''' </summary>
    Private mdtmDateOfBirth As Date
    Private mblnSendNewsletter As Boolean
    Private mblnContactByThirdParty As Boolean
    Private mblnWishToReceiveSMS As Boolean
    Private mstrMaritalStatus As String = ""
    Private mstrOccupation As String = ""
    ''' <summary>
    ''' The kiosk lock flag and minute count are only stored here. This class neither ties one to
    ''' the other nor expires the lock over time.
    ''' </summary>
    Private mblnMemberLockedFromKiosk As Boolean = False
    Private mintMinutesLockedFromKiosk As Integer = 0
    Private mblnMembershipActivated As Boolean
    ''' <summary>
    ''' Only stored and returned here; nothing in this class reads the flag to trigger any
    ''' recalculation.
    ''' </summary>
    Private mblnRecalculateMember As Boolean = False
    Private mdtmMemberExpiryDate As Date
    Private mstrUserName As String = ""
    Private mstrPassword As String = ""
    Private mstrZIPCode As String = ""
    Private mstrWorkZIPCode As String = ""
    Private mstrPin As String = ""
    Private mstrClubID As String = ""
    Private mstrExternalID As String = ""
    Private mstrMailingFrequency As String = ""

    ''' <summary>
    ''' The filter methods cast each element of the ticket type, concession and discount lists to
    ''' TicketType, Concession or Discount respectively while iterating.
    ''' </summary>
    Private mlstGenres As New ArrayList
    Private mlstPreferences As New ArrayList
    Private mlstBalances As New ArrayList
    Private mlstTicketTypes As New ArrayList
    Private mlstConcessions As New ArrayList
    Private mlstMessages As New ArrayList
    Private mlstDiscounts As New ArrayList
    Private mlstExpiryPoints As New ArrayList
    Private mlstCards As New ArrayList

    ''' <summary>
    ''' Starts as Nothing, unlike the initialised string fields above.
    ''' </summary>
    Private mstrNationalID As String
    ''' <summary>
    ''' Nothing until assigned, so callers must check for Nothing before iterating the translations.
    ''' </summary>
    Private _DisplayHTMLTranslations As List(Of Translation)
    Private _SpecialRequirements As String
    ''' <summary>
    ''' Generic lists, so elements are typed at compile time and the advance booking and seating
    ''' filters need no cast.
    ''' </summary>
    Private _AdvanceBookingList As New List(Of AdvanceBooking)
    Private _AdvanceSeatingList As New List(Of AdvanceSeating)

    ''' <summary>
    ''' Stored separately from _Memberships. This class never derives one from the other, so the
    ''' count can differ from _Memberships.Count.
    ''' </summary>
    Private _MembershipCount As Int32
    Private _Memberships As New List(Of LoyaltyMembership)


    ''' <summary>
    ''' IBO is sending back more than one loyalty member this value is the id of the loyalty member item 
    ''' that should have membership number and expiry date with it when sent back to IBO.
    ''' </summary>
    Private _MemberItemId As String
    Private _PostalAddressReference As String

    Private _BadEmail As String

    ''' <summary>
    ''' The level id and level name are independent values; setting one does not look up or change
    ''' the other.
    ''' </summary>
    Private _MemberLevelId As Int32
    Private _MemberLevelName As String

    ''' <summary>
    ''' The gift card flag and balance are independent; setting a balance does not set the flag, and
    ''' clearing the flag leaves the balance as it was.
    ''' </summary>
    Private _GiftCard As Boolean = False
    Private _GiftCardBalance As Decimal = 0

    ''' <summary>
    ''' Nothing means there is no ban; a value is the moment the ban ends, which
    ''' IsBannedFromMakingUnpaidBookings compares with the current time.
    ''' </summary>
    Private _IsBannedFromMakingUnpaidBookingsUntil As Nullable(Of DateTime)
#End Region

    ''' <summary>
    ''' Identify the the device platform of member application to send push notifications 
    ''' </summary>
    Private _PushToken As String
    Private _PushPlatform As String

    ''' <summary>
    ''' Specify whether member with anonymous identity
    ''' </summary>
    Private _IsAnonymous As Boolean

#Region "Property Accessors"

    Public Property MemberID() As String
        Get
            ' Assigning to the property name inside the getter sets its return value, with the
            ' same effect as Return mstrMemberID.
            MemberID = mstrMemberID
        End Get
        Set(ByVal Value As String)
            mstrMemberID = Value
        End Set
    End Property

    Public Property DisplayHTML() As String
        Get
            DisplayHTML = mstrDisplayHTML
        End Get
        Set(ByVal Value As String)
            mstrDisplayHTML = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored list reference itself, which is Nothing until assigned. A caller that
    ''' adds to the returned list changes this member's translations.
    ''' </summary>
    Public Property DisplayHTMLTranslations As List(Of Translation)
        Get
            Return Me._DisplayHTMLTranslations
        End Get
        Set(value As List(Of Translation))
            Me._DisplayHTMLTranslations = value
        End Set
    End Property

    Public Property FullName() As String
        Get
            FullName = mstrFullName
        End Get
        Set(ByVal Value As String)
            mstrFullName = Value
        End Set

    End Property
    Public Property FirstName() As String
        Get
            FirstName = mstrFirstName
        End Get
        Set(ByVal Value As String)
            mstrFirstName = Value
        End Set

    End Property
    Public Property LastName() As String
        Get
            LastName = mstrLastName
        End Get
        Set(ByVal Value As String)
            mstrLastName = Value
        End Set

    End Property
    Public Property MiddleName() As String
        Get
            MiddleName = mstrMiddleName
        End Get
        Set(ByVal Value As String)
            mstrMiddleName = Value
        End Set

    End Property
    Public Property Title() As String
        Get
            Title = mstrTitle
        End Get
        Set(ByVal Value As String)
            mstrTitle = Value
        End Set
    End Property
    Public Property HomePhone() As String
        Get
            HomePhone = mstrHomePhone
        End Get
        Set(ByVal Value As String)
            mstrHomePhone = Value
        End Set
    End Property
    Public Property MobilePhone() As String
        Get
            MobilePhone = mstrMobilePhone
        End Get
        Set(ByVal Value As String)
            mstrMobilePhone = Value
        End Set
    End Property
    Public Property FaxNumber() As String
        Get
            FaxNumber = mstrFaxNumber
        End Get
        Set(ByVal Value As String)
            mstrFaxNumber = Value
        End Set
    End Property
    Public Property Address1() As String
        Get
            Address1 = mstrAddress1
        End Get
        Set(ByVal Value As String)
            mstrAddress1 = Value
        End Set
    End Property
    Public Property Address2() As String
        Get
            Address2 = mstrAddress2
        End Get
        Set(ByVal Value As String)
            mstrAddress2 = Value
        End Set
    End Property
    Public Property Email() As String
        Get
            Email = mstrEmail
        End Get
        Set(ByVal Value As String)
            mstrEmail = Value
        End Set
    End Property
    Public Property ClubName() As String
        Get
            ClubName = mstrClubName
        End Get
        Set(ByVal Value As String)
            mstrClubName = Value
        End Set
    End Property
    Public Property ClubID() As String
        Get
            ClubID = mstrClubID
        End Get
        Set(ByVal Value As String)
            mstrClubID = Value
        End Set
    End Property
    Public Property CardNumber() As String
        Get
            CardNumber = mstrCardNumber
        End Get
        Set(ByVal Value As String)
            mstrCardNumber = Value
        End Set
    End Property
    Public Property Status() As String
        Get
            Status = mstrStatus
        End Get
        Set(ByVal Value As String)
            mstrStatus = Value
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return mstrUserName
        End Get
        Set(ByVal Value As String)
            mstrUserName = Value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return mstrPassword
        End Get
        Set(ByVal Value As String)
            mstrPassword = Value
        End Set
    End Property

    Public Property ZipCode() As String
        Get
            Return mstrZIPCode
        End Get
        Set(ByVal Value As String)
            mstrZIPCode = Value
        End Set
    End Property

    Public Property WorkZipCode() As String
        Get
            Return mstrWorkZIPCode
        End Get
        Set(ByVal Value As String)
            mstrWorkZIPCode = Value
        End Set
    End Property
    Public Property Pin() As String
        Get
            Return mstrPin
        End Get
        Set(ByVal Value As String)
            mstrPin = Value
        End Set
    End Property
    Public Property MemberLockedFromKiosk() As Boolean
        Get
            Return mblnMemberLockedFromKiosk
        End Get
        Set(ByVal Value As Boolean)
            mblnMemberLockedFromKiosk = Value
        End Set
    End Property
    Public Property MinutesLockedFromKiosk() As Integer
        Get
            Return mintMinutesLockedFromKiosk
        End Get
        Set(ByVal Value As Integer)
            mintMinutesLockedFromKiosk = Value
        End Set
    End Property
    Public Property ExternalID() As String
        Get
            Return mstrExternalID
        End Get
        Set(ByVal Value As String)
            mstrExternalID = Value
        End Set
    End Property
    Public Property City() As String
        Get
            Return mstrCity
        End Get
        Set(ByVal Value As String)
            mstrCity = Value
        End Set
    End Property
    Public Property State() As String
        Get
            Return mstrState
        End Get
        Set(ByVal Value As String)
            mstrState = Value
        End Set
    End Property
    Public Property Gender() As String
        Get
            Return mstrGender
        End Get
        Set(ByVal Value As String)
            mstrGender = Value
        End Set
    End Property
    Public Property Suburb() As String
        Get
            Return mstrSuburb
        End Get
        Set(ByVal Value As String)
            mstrSuburb = Value
        End Set
    End Property

    Public Property SpecialRequirements() As String
        Get
            Return _SpecialRequirements
        End Get
        Set(ByVal Value As String)
            _SpecialRequirements = Value
        End Set
    End Property
    Public Property EducationLevel() As Integer
        Get
            Return mintEducationLevel
        End Get
        Set(ByVal Value As Integer)
            mintEducationLevel = Value
        End Set
    End Property
    Public Property SendNewsletter() As Boolean
        Get
            Return mblnSendNewsletter
        End Get
        Set(ByVal Value As Boolean)
            mblnSendNewsletter = Value
        End Set
    End Property
    Public Property ContactByThirdParty() As Boolean
        Get
            Return mblnContactByThirdParty
        End Get
        Set(ByVal Value As Boolean)
            mblnContactByThirdParty = Value
        End Set
    End Property
    Public Property WishToReceiveSMS() As Boolean
        Get
            Return mblnWishToReceiveSMS
        End Get
        Set(ByVal Value As Boolean)
            mblnWishToReceiveSMS = Value
        End Set
    End Property
    Public Property PickupComplex() As Integer
        Get
            Return mintPickupComplex
        End Get
        Set(ByVal Value As Integer)
            mintPickupComplex = Value
        End Set
    End Property
    Public Property PreferredComplex() As Integer
        Get
            Return mintPreferredComplex
        End Get
        Set(ByVal Value As Integer)
            mintPreferredComplex = Value
        End Set
    End Property
    ''' <summary>
    ''' Tells XmlSerializer that the ArrayList holds PreferredComplex items, written as elements
    ''' named after this property. This list is separate from the single PreferredComplex integer
    ''' above and is not kept in step with it.
    ''' </summary>
    <Xml.Serialization.XmlElement(Type:=GetType(PreferredComplex))> _
    Public Property PreferredComplexList() As ArrayList
        Get
            Return mlstPreferredComplexes
        End Get
        Set(ByVal Value As ArrayList)
            mlstPreferredComplexes = Value
        End Set
    End Property

    Public Property HouseholdIncome() As Integer
        Get
            Return mintHouseholdIncome
        End Get
        Set(ByVal Value As Integer)
            mintHouseholdIncome = Value
        End Set
    End Property
    Public Property PersonsInHousehold() As Integer
        Get
            Return mintPersonsInHouseHold
        End Get
        Set(ByVal Value As Integer)
            mintPersonsInHouseHold = Value
        End Set
    End Property
    Public Property MaritalStatus() As String
        Get
            Return mstrMaritalStatus
        End Get
        Set(ByVal Value As String)
            mstrMaritalStatus = Value
        End Set
    End Property
    Public Property OccupationId() As String
        Get
            Return mstrOccupation
        End Get
        Set(ByVal Value As String)
            mstrOccupation = Value
        End Set
    End Property
    Public Property DateOfBirth() As Date
        Get
            DateOfBirth = mdtmDateOfBirth
        End Get
        Set(ByVal Value As Date)
            mdtmDateOfBirth = Value
        End Set
    End Property
    ''' <summary>
    ''' GenreList and PreferenceList share the Favourite item type but are two separate lists.
    ''' </summary>
    <Xml.Serialization.XmlElement(Type:=GetType(Favourite))> _
    Public Property GenreList() As ArrayList
        Get
            Return mlstGenres
        End Get
        Set(ByVal Value As ArrayList)
            mlstGenres = Value
        End Set
    End Property
    <Xml.Serialization.XmlElement(Type:=GetType(Favourite))> _
    Public Property PreferenceList() As ArrayList
        Get
            Return mlstPreferences
        End Get
        Set(ByVal Value As ArrayList)
            mlstPreferences = Value
        End Set
    End Property
    ''' <summary>
    ''' GetDefaultBalanceType reads this list and expects every element to be a BalanceType.
    ''' </summary>
    <Xml.Serialization.XmlElement(Type:=GetType(BalanceType))> _
    Public Property BalanceList() As ArrayList
        Get
            Return mlstBalances
        End Get
        Set(ByVal value As ArrayList)
            mlstBalances = value
        End Set
    End Property
    <Xml.Serialization.XmlElement(Type:=GetType(Message))> _
    Public Property MessageList() As ArrayList
        Get
            Return mlstMessages
        End Get
        Set(ByVal Value As ArrayList)
            mlstMessages = Value
        End Set
    End Property
    ''' <summary>
    ''' XmlSerializer only handles public members, so this Friend list and the next two are not
    ''' written or read by it despite the attribute. Code within the assembly fills them directly.
    ''' </summary>
    <Xml.Serialization.XmlElement(Type:=GetType(LoyaltyItem))> _
    Friend Property TicketTypeList() As ArrayList
        Get
            Return mlstTicketTypes
        End Get
        Set(ByVal Value As ArrayList)
            mlstTicketTypes = Value
        End Set
    End Property
    <Xml.Serialization.XmlElement(Type:=GetType(LoyaltyItem))> _
    Friend Property ConcessionList() As ArrayList
        Get
            Return mlstConcessions
        End Get
        Set(ByVal Value As ArrayList)
            mlstConcessions = Value
        End Set
    End Property

    <Xml.Serialization.XmlElement(Type:=GetType(LoyaltyItem))> _
    Friend Property DiscountList() As ArrayList
        Get
            Return mlstDiscounts
        End Get
        Set(ByVal Value As ArrayList)
            mlstDiscounts = Value
        End Set
    End Property

    ''' <summary>
    ''' Not exposed outside the assembly; outside callers see these items only through
    ''' GetAdvanceBookingListForMember, which applies recognition limitations.
    ''' </summary>
    Friend Property AdvanceBookingList() As List(Of AdvanceBooking)
        Get
            Return _AdvanceBookingList
        End Get
        Set(ByVal Value As List(Of AdvanceBooking))
            _AdvanceBookingList = Value
        End Set
    End Property

    Friend Property AdvanceSeatingList() As List(Of AdvanceSeating)
        Get
            Return _AdvanceSeatingList
        End Get
        Set(ByVal Value As List(Of AdvanceSeating))
            _AdvanceSeatingList = Value
        End Set
    End Property


    <Xml.Serialization.XmlElement(Type:=GetType(ExpiryPoints))> _
    Public Property ExpiryPointsList() As ArrayList
        Get
            Return mlstExpiryPoints
        End Get
        Set(ByVal Value As ArrayList)
            mlstExpiryPoints = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only to outside code. The value changes only through the Friend MemberActivatedI setter
    ''' below, so only code inside this assembly can mark a membership activated.
    ''' </summary>
    Public ReadOnly Property MembershipActivated() As Boolean
        Get
            Return mblnMembershipActivated
        End Get
    End Property
    Friend WriteOnly Property MemberActivatedI() As Boolean
        Set(ByVal Value As Boolean)
            mblnMembershipActivated = Value
        End Set
    End Property

    Public Property RecalculateMember() As Boolean
        Get
            Return mblnRecalculateMember
        End Get
        Set(ByVal Value As Boolean)
            mblnRecalculateMember = Value
        End Set
    End Property
    ''' <summary>
    ''' Only three values are ever stored: "Weekly", "Fortnightly", "Monthly", or "" for anything
    ''' else.
    ''' </summary>
    Public Property MailingFrequency() As String
        Get
            Return mstrMailingFrequency
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes an empty string so that ToUpper cannot throw.
            Dim frequency = If(Value Is Nothing, String.Empty, Value)
            ' The match ignores case but is otherwise exact. For example, "monthly" is stored as
            ' "Monthly", while " Monthly" with a leading space or "Biweekly" falls to Case Else
            ' and is stored as "".
            Select Case frequency.ToUpper
                Case "WEEKLY"
                    mstrMailingFrequency = "Weekly"
                Case "FORTNIGHTLY"
                    mstrMailingFrequency = "Fortnightly"
                Case "MONTHLY"
                    mstrMailingFrequency = "Monthly"
                Case Else
                    mstrMailingFrequency = ""
            End Select
        End Set
    End Property
    ''' <summary>
    ''' The member-level expiry date; each LoyaltyMembership carries its own ExpiryDate, and this
    ''' class does not synchronise the two.
    ''' </summary>
    Public Property ExpiryDate() As Date
        Get
            Return mdtmMemberExpiryDate
        End Get
        Set(ByVal Value As Date)
            mdtmMemberExpiryDate = Value
        End Set
    End Property

    <Xml.Serialization.XmlElement(Type:=GetType(LoyaltyCard))> _
    Public Property CardList() As ArrayList
        Get
            Return mlstCards
        End Get
        Set(ByVal Value As ArrayList)
            mlstCards = Value
        End Set
    End Property

    Public Property NationalID() As String
        Get
            Return mstrNationalID
        End Get
        Set(ByVal Value As String)
            mstrNationalID = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by whoever fills the member; adding to or removing from Memberships does not update it.
    ''' </summary>
    Public Property MembershipCount() As Int32
        Get
            Return Me._MembershipCount
        End Get
        Set(ByVal Value As Int32)
            Me._MembershipCount = Value
        End Set
    End Property

    Public Property Memberships() As List(Of LoyaltyMembership)
        Get
            Return _Memberships
        End Get
        Set(ByVal Value As List(Of LoyaltyMembership))
            _Memberships = Value
        End Set
    End Property

    Public Property MemberItemId() As String
        Get
            Return _MemberItemId
        End Get
        Set(ByVal Value As String)
            _MemberItemId = Value
        End Set
    End Property

    Public Property PostalAddressReference() As String
        Get
            Return Me._PostalAddressReference
        End Get
        Set(ByVal Value As String)
            Me._PostalAddressReference = Value
        End Set
    End Property

    Public Property BadEmail() As String
        Get
            Return Me._BadEmail
        End Get
        Set(ByVal Value As String)
            Me._BadEmail = Value
        End Set
    End Property

    Public Property MemberLevelId() As Int32
        Get
            Return Me._MemberLevelId
        End Get
        Set(ByVal Value As Int32)
            Me._MemberLevelId = Value
        End Set
    End Property

    Public Property MemberLevelName() As String
        Get
            Return Me._MemberLevelName
        End Get
        Set(ByVal Value As String)
            Me._MemberLevelName = Value
        End Set
    End Property

    Public Property GiftCard() As Boolean
        Get
            Return _GiftCard
        End Get
        Set(ByVal Value As Boolean)
            _GiftCard = Value
        End Set
    End Property

    Public Property GiftCardBalance() As Decimal
        Get
            Return _GiftCardBalance
        End Get
        Set(ByVal Value As Decimal)
            _GiftCardBalance = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing clears the ban.
    ''' </summary>
    Public Property IsBannedFromMakingUnpaidBookingsUntil() As Nullable(Of DateTime)
        Get
            Return Me._IsBannedFromMakingUnpaidBookingsUntil
        End Get
        Set(ByVal Value As Nullable(Of DateTime))
            Me._IsBannedFromMakingUnpaidBookingsUntil = Value
        End Set
    End Property

    ''' <summary>
    ''' Computed on every read from the stored end time and the current clock, so the result can
    ''' change between two reads without any setter running.
    ''' </summary>
    Public ReadOnly Property IsBannedFromMakingUnpaidBookings() As Boolean
        Get
            If Me.IsBannedFromMakingUnpaidBookingsUntil.HasValue Then
                ' The end time must be strictly later than DateTime.Now. A ban ending at 14:00
                ' reads True at 13:59 and False from 14:00 onwards. The comparison ignores
                ' DateTime.Kind, so the stored value is compared as if it were local time.
                If IsBannedFromMakingUnpaidBookingsUntil.Value > DateTime.Now Then
                    Return True
                End If
            End If
            Return False
        End Get
    End Property

    Public Property PushToken() As String
        Get
            Return Me._PushToken
        End Get
        Set(ByVal Value As String)
            Me._PushToken = Value
        End Set
    End Property

    Public Property PushPlatform() As String
        Get
            Return Me._PushPlatform
        End Get
        Set(ByVal Value As String)
            Me._PushPlatform = Value
        End Set
    End Property

    ''' <summary>
    ''' Specify whether member with anonymous identity
    ''' </summary>
    Public Property IsAnonymous() As Boolean
        Get
            Return Me._IsAnonymous
        End Get
        Set(ByVal value As Boolean)
            Me._IsAnonymous = value
        End Set
    End Property

#End Region

#Region "Methods - Public"
    ''' <summary>
    ''' Chooses whether the item filters return results in list order (None) or sorted through
    ''' LoyaltyItemExpirySort (ExpiryDate).
    ''' </summary>
    Public Enum SortType
        None
        ExpiryDate
    End Enum

#Region "** Loyalty Items **"
    ''' <summary>
    ''' Returns a new ArrayList on each call that holds references to the member's TicketType items.
    ''' Removing entries from the result leaves TicketTypeList unchanged.
    ''' </summary>
    Public Overridable Function GetTicketTypeListForMember(ByVal sessionDateTime As Date, ByVal saleDateTime As Date, ByVal cinemaSite As String, ByVal cinemaOperator As String, ByVal movieCode As String, ByVal movieFormatCode As String, ByVal sort As SortType) As ArrayList
        Dim lstTickets As New ArrayList
        ' Each element is cast to TicketType as it is read, so an element of any other type throws
        ' InvalidCastException.
        For Each tt As TicketType In TicketTypeList
            If tt.Display Then
                ' An item with any recognition limitation is judged only by
                ' RecognitionIsAvailableForMember, which receives the full context. IsValidAtTime
                ' is not applied to such an item.
                Dim hasRecognitionLimitations As Boolean = tt.RecognitionLimitations.Count > 0
                If hasRecognitionLimitations Then
                    If tt.RecognitionIsAvailableForMember(sessionDateTime, saleDateTime, cinemaSite, cinemaOperator, movieCode, movieFormatCode) Then
                        lstTickets.Add(tt)
                    End If
                Else
                    ' Items without limitations are checked only against the session time. The
                    ' sale time, site, operator, movie and format are ignored for them.
                    If tt.IsValidAtTime(sessionDateTime) Then
                        lstTickets.Add(tt)
                    End If
                End If
            End If
        Next
        If sort = SortType.ExpiryDate Then
            ' Sorting is skipped for zero or one item. ArrayList.Sort is not stable, so items the
            ' comparer ranks as equal may swap relative order.
            If lstTickets.Count > 1 Then
                lstTickets.Sort(New LoyaltyItemExpirySort)
            End If
        End If
        Return lstTickets
    End Function

    ''' <summary>
    ''' Unlike GetTicketTypeListForMember, applies only the Display and IsValidAtTime tests, even to
    ''' items with recognition limitations. It can therefore return items the member filter would
    ''' drop.
    ''' </summary>
    Public Overridable Function GetTicketTypeListForSessionTime(ByVal SessionDTM As Date) As ArrayList
        Dim lstTickets As New ArrayList
        For Each tt As TicketType In TicketTypeList
            If tt.Display Then
                If tt.IsValidAtTime(SessionDTM) Then
                    lstTickets.Add(tt)
                End If
            End If
        Next
        Return lstTickets
    End Function

    ''' <summary>
    ''' Every displayable ticket type in list order, regardless of time or limitations.
    ''' </summary>
    Public Function GetTicketTypeListAll() As ArrayList
        Dim lstTickets As New ArrayList
        For Each tt As TicketType In TicketTypeList
            If tt.Display Then
                lstTickets.Add(tt)
            End If
        Next
        Return lstTickets
    End Function

    ''' <summary>
    ''' Wraps its arguments in GetConcessionListFilters with an empty operator and delegates, so
    ''' both overloads share one filtering path.
    ''' </summary>
    <Obsolete("Please use overload that accepts a single parameter of type GetConcessionListFilters")> _
    Public Overridable Function GetConcessionListForMember(ByVal saleDateTime As Date, ByVal cinemaSite As String, ByVal sort As SortType) As ArrayList
        Dim filters As New GetConcessionListFilters()
        filters.SaleDateTime = saleDateTime
        filters.CinemaSite = cinemaSite
        filters.CinemaOperator = ""
        filters.Sort = sort
        Return GetConcessionListForMember(filters)
    End Function

    Public Overridable Function GetConcessionListForMember(ByVal filters As GetConcessionListFilters) As ArrayList
        Dim lstConcessions As New ArrayList
        ' Casting each element to Concession throws InvalidCastException if the list holds any
        ' other type.
        For Each con As Concession In ConcessionList
            If con.Display Then
                Dim hasRecognitionLimitations As Boolean = con.RecognitionLimitations.Count > 0
                If hasRecognitionLimitations Then
                    ' Concessions have no session, so Nothing is passed for the session time and
                    ' empty strings for the movie code and format.
                    If con.RecognitionIsAvailableForMember(Nothing, filters.SaleDateTime, filters.CinemaSite, filters.CinemaOperator, "", "") Then
                        lstConcessions.Add(con)
                    End If
                Else
                    ' Or evaluates both operands, so IsValidAtTime runs even when ExpiredMembers
                    ' is True. A concession flagged ExpiredMembers is included whatever the sale
                    ' time is.
                    If con.IsValidAtTime(filters.SaleDateTime) Or con.ExpiredMembers Then
                        lstConcessions.Add(con)
                    End If
                End If
            End If
        Next
        If filters.Sort = SortType.ExpiryDate Then
            If lstConcessions.Count > 1 Then
                lstConcessions.Sort(New LoyaltyItemExpirySort)
            End If
        End If
        Return lstConcessions
    End Function

    ''' <summary>
    ''' Applies the same time test as the no-limitation branch of GetConcessionListForMember, but to
    ''' every displayable concession, ignoring limitations. The result is never sorted.
    ''' </summary>
    Public Function GetConcessionListForSaleTime(ByVal SaleDTM As Date) As ArrayList
        Dim lstConcessions As New ArrayList
        For Each con As Concession In ConcessionList
            If con.Display Then
                If con.IsValidAtTime(SaleDTM) Or con.ExpiredMembers Then
                    lstConcessions.Add(con)
                End If
            End If
        Next
        Return lstConcessions
    End Function

    ''' <summary>
    ''' Follows the ticket filter pattern but is keyed on the sale time. The recognition check
    ''' receives Nothing for the session time and empty strings for the operator, movie code and
    ''' format.
    ''' </summary>
    Public Overridable Function GetDiscountListForMember(ByVal saleDateTime As Date, ByVal cinemaSite As String, ByVal sort As SortType) As ArrayList
        Dim lstDiscounts As New ArrayList
        For Each disc As Discount In DiscountList
            If disc.Display Then
                Dim hasRecognitionLimitations As Boolean = disc.RecognitionLimitations.Count > 0
                If hasRecognitionLimitations Then
                    If disc.RecognitionIsAvailableForMember(Nothing, saleDateTime, cinemaSite, "", "", "") Then
                        lstDiscounts.Add(disc)
                    End If
                Else
                    If disc.IsValidAtTime(saleDateTime) Then
                        lstDiscounts.Add(disc)
                    End If
                End If
            End If
        Next
        If sort = SortType.ExpiryDate Then
            If lstDiscounts.Count > 1 Then
                lstDiscounts.Sort(New LoyaltyItemExpirySort)
            End If
        End If
        Return lstDiscounts
    End Function

    ''' <summary>
    ''' Applies the Display and sale-time tests only; recognition limitations are ignored and the
    ''' result is never sorted.
    ''' </summary>
    Public Function GetDiscountListForSaleTime(ByVal SaleDTM As Date) As ArrayList
        Dim lstDiscounts As New ArrayList
        For Each disc As Discount In DiscountList
            If disc.Display Then
                If disc.IsValidAtTime(SaleDTM) Then
                    lstDiscounts.Add(disc)
                End If
            End If
        Next
        Return lstDiscounts
    End Function

    ''' <summary>
    ''' Passes empty strings for every filter. How RecognitionIsAvailableForMember treats empty
    ''' values decides which limited items are kept.
    ''' </summary>
    Public Function GetAdvanceBookingListForMember() As List(Of AdvanceBooking)
        Return Me.GetAdvanceBookingListForMember(String.Empty, String.Empty, String.Empty, String.Empty)
    End Function

    ''' <summary>
    ''' No Display or time test is applied here. An advance booking without limitations is always
    ''' returned, and one with limitations is checked with Nothing for both the session and sale
    ''' times.
    ''' </summary>
    Public Function GetAdvanceBookingListForMember(ByVal cinemaSite As String, ByVal cinemaOperator As String, ByVal movieCode As String, ByVal movieFormatCode As String) As List(Of AdvanceBooking)
        Dim lstAdvanceBookings As New List(Of AdvanceBooking)
        For Each adb As AdvanceBooking In Me.AdvanceBookingList
            Dim hasRecognitionLimitations As Boolean = adb.RecognitionLimitations.Count > 0
            If hasRecognitionLimitations Then
                If adb.RecognitionIsAvailableForMember(Nothing, Nothing, cinemaSite, cinemaOperator, movieCode, movieFormatCode) Then
                    lstAdvanceBookings.Add(adb)
                End If
            Else
                lstAdvanceBookings.Add(adb)
            End If
        Next
        Return lstAdvanceBookings
    End Function

    ''' <summary>
    ''' Same empty-filter delegation as the advance booking overload above.
    ''' </summary>
    Public Function GetAdvanceSeatingListForMember() As List(Of AdvanceSeating)
        Return Me.GetAdvanceSeatingListForMember(String.Empty, String.Empty, String.Empty, String.Empty)
    End Function

    ''' <summary>
    ''' Mirrors GetAdvanceBookingListForMember: no Display or time test, and items without
    ''' limitations are always kept.
    ''' </summary>
    Public Function GetAdvanceSeatingListForMember(ByVal cinemaSite As String, ByVal cinemaOperator As String, ByVal movieCode As String, ByVal movieFormatCode As String) As List(Of AdvanceSeating)
        Dim lstAdvanceSeatings As New List(Of AdvanceSeating)
        For Each ads As AdvanceSeating In Me.AdvanceSeatingList
            Dim hasRecognitionLimitations As Boolean = ads.RecognitionLimitations.Count > 0
            If hasRecognitionLimitations Then
                If ads.RecognitionIsAvailableForMember(Nothing, Nothing, cinemaSite, cinemaOperator, movieCode, movieFormatCode) Then
                    lstAdvanceSeatings.Add(ads)
                End If
            Else
                lstAdvanceSeatings.Add(ads)
            End If
        Next
        Return lstAdvanceSeatings
    End Function

    Public Function GetMaxAdvanceSeatingTimeInMins() As Int32
        ' Uses the overload with empty filters, so the maximum covers all seatings that pass with
        ' no site, operator or movie context.
        Dim lstAdvanceSeatings As List(Of AdvanceSeating) = Me.GetAdvanceSeatingListForMember
        ' Any guards Max, which throws InvalidOperationException on an empty sequence. With
        ' seatings of 30 and 90 minutes the result is 90; with none it is 0.
        If lstAdvanceSeatings.Any Then
            Return lstAdvanceSeatings.Max(Function(recognition) recognition.AdvanceSeatingTimeInMinutes)
        End If
        Return 0
    End Function

    Public Function GetDefaultBalanceType() As BalanceType
        If Me.BalanceList Is Nothing Then Return Nothing
        ' Cast throws InvalidCastException if any element is not a BalanceType. ToList builds a
        ' new list, so BalanceList itself is not changed.
        Dim lstBalanceType = Me.BalanceList.Cast(Of BalanceType)().ToList
        ' When several balance types are flagged IsDefault, the first in list order wins; when
        ' none is flagged, the result is Nothing.
        Return lstBalanceType.FirstOrDefault(Function(bt) bt.IsDefault)
    End Function

#End Region

#End Region

End Class
End Namespace
