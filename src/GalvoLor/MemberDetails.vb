Namespace GalvoLor
''' <summary>
''' Plain holder of a member's details; it does no validation, trimming or formatting of any value.
''' </summary>
Public Class MemberDetails
	''' <summary>
	''' Every backed string starts as "", so an unset property reads "" rather than Nothing.
	''' </summary>
	Private mstrFullName As String = ""
	Private mstrFirstName As String = ""
	Private mstrLastName As String = ""
	Private mstrClubId As String = ""
	Private mstrCardNumber As String = ""
	Private mstrMemberID As String = ""
	Private mstrHomePhone As String = ""
	Private mstrMobilePhone As String = ""
	Private mstrEmail As String = ""
	Private mstrAddress1 As String = ""
	Private mstrAddress2 As String = ""
	Private mstrLevel As String = ""
	Private mstrUserName As String = ""
	Private mstrPassword As String = ""
	Private mstrSuburb As String = ""
	Private mstrState As String = ""
	Private mstrTown As String = ""
	Private mstrPostCode As String = ""

    ''' <summary>
    ''' Unique ID for the member
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property MemberID() As String
		Get
			' Being a string, an unset ID reads "", so callers must test for empty rather than
			' Nothing.
			Return mstrMemberID
		End Get
		Set(ByVal Value As String)
			mstrMemberID = Value
		End Set
    End Property

    ''' <summary>
    ''' FullName is stored on its own; setting FirstName or LastName does not update it, nor the
    ''' reverse.
    ''' </summary>
    Property FullName() As String
        Get
            Return mstrFullName
        End Get
        Set(ByVal Value As String)
            mstrFullName = Value
        End Set
    End Property

    ''' <summary>
    ''' FirstName and LastName drive the ordering in MemberDetailsSort.
    ''' </summary>
    Property FirstName() As String
        Get
            Return mstrFirstName
        End Get
        Set(ByVal Value As String)
            mstrFirstName = Value
        End Set
    End Property

    Property LastName() As String
        Get
            Return mstrLastName
        End Get
        Set(ByVal Value As String)
            mstrLastName = Value
        End Set
    End Property

    ''' <summary>
    ''' Club Id (e.g. 1234)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ClubId() As String
        Get
            ' Kept as text, so "1234" and "01234" are different club IDs.
            Return mstrClubId
        End Get
        Set(ByVal Value As String)
            mstrClubId = Value
        End Set
    End Property

    ''' <summary>
    ''' Current Club Membership card number 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property CardNumber() As String
        Get
            Return mstrCardNumber
        End Get
        Set(ByVal Value As String)
            mstrCardNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Member home phone number (e.g. +123-12345678)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property HomePhone() As String
        Get
            Return mstrHomePhone
        End Get
        Set(ByVal Value As String)
            mstrHomePhone = Value
        End Set
    End Property

    ''' <summary>
    ''' Member mobile phone number (e.g. +123-987654321)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property MobilePhone() As String
        Get
            Return mstrMobilePhone
        End Get
        Set(ByVal Value As String)
            mstrMobilePhone = Value
        End Set
    End Property

    ''' <summary>
    ''' Customer First address line 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Address1() As String
		Get
			Return mstrAddress1
		End Get
		Set(ByVal Value As String)
			mstrAddress1 = Value
		End Set
	End Property

    ''' <summary>
    ''' Customer Second address line 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Address2() As String
		Get
			Return mstrAddress2
		End Get
		Set(ByVal Value As String)
			mstrAddress2 = Value
		End Set
    End Property

    ''' <summary>
    ''' Customer's suburb
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Suburb() As String
        Get
            ' Suburb and Town are separate fields; neither is filled from the other.
            Return mstrSuburb
        End Get
        Set(ByVal Value As String)
            mstrSuburb = Value
        End Set
    End Property

    ''' <summary>
    ''' Customer's town
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Town() As String
        Get
            Return mstrTown
        End Get
        Set(ByVal Value As String)
            mstrTown = Value
        End Set
    End Property

    ''' <summary>
    ''' Customer's state
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property State() As String
        Get
            Return mstrState
        End Get
        Set(ByVal Value As String)
            mstrState = Value
        End Set
    End Property

    ''' <summary>
    ''' Member's post code (e.g. +12345678)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property PostCode() As String
        Get
            ' Stored as text, so leading zeros and symbols are kept as given.
            Return mstrPostCode
        End Get
        Set(ByVal Value As String)
            mstrPostCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Member's email address
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Email() As String
        Get
            Return mstrEmail
        End Get
        Set(ByVal Value As String)
            mstrEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' Member's current level code 
    ''' (it does not equal to level name which comes from technical stuff "LVL" value of the "MLT" data element)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Level() As String
        Get
            Return mstrLevel
        End Get
        Set(ByVal Value As String)
            ' Any string is accepted; it is not checked against the known levels.
            mstrLevel = Value
        End Set
    End Property

    ''' <summary>
    ''' Club Membership account username. 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property UserName() As String
        Get
            Return mstrUserName
        End Get
        Set(ByVal Value As String)
            mstrUserName = Value
        End Set
    End Property

    ''' <summary>
    ''' Club Membership account password.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Password() As String
        Get
            Return mstrPassword
        End Get
        Set(ByVal Value As String)
            mstrPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' Auto-property with no initializer, so unlike the backed strings above it is Nothing until
    ''' set.
    ''' </summary>
    Property DefaultClubLevelName As String

    ''' <summary>
    ''' Nothing means no expiry date is known; check HasValue before reading Value.
    ''' </summary>
    Property DefaultClubExpiryDate As Date?

    ''' <summary>
    ''' Returns special requirements for the member
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property SpecialRequirements As String
End Class
End Namespace
