Imports System.Xml
Imports System.Xml.XPath
Imports System.Globalization
Namespace GalvoLor
    ''' <summary>
    ''' Shared readers for loyalty service replies. A reply has a root element with a MsgType child
    ''' and DataItem children, each tagged by a DataItemType attribute. Values are held in Param
    ''' elements whose Name attribute picks the field, matched in any case. Unknown names and
    ''' DataItem types are ignored.
    ''' </summary>
    Public Class MsgReader
        ''' <summary>
        ''' Holds the result of the most recent LoadLoyaltyReferenceData call.
        ''' </summary>
        Public Shared ReferenceData As LoyaltyReferenceData

        ''' <summary>
        ''' NullDate is the sentinel for missing or unreadable dates throughout this class. A new
        ''' value is built on each call, so compare it by value, as the callers do.
        ''' </summary>
        Public Shared ReadOnly Property NullDate As DateTime
            Get
                ' Midnight on the first day of 1900. CDateFromString returns this value for input
                ' it cannot read. CDateNullableFromString tests for it with =, which works because
                ' DateTime equality compares values, not object identity.
                Return New DateTime(1900, 1, 1)
            End Get
        End Property

        ''' <summary>
        ''' Parses a member search reply, either MsgType "mbrlist" or "mbrdetails". Each MbrDetails
        ''' item becomes one MemberDetails. Returns Nothing, with ResponseCode -1, when the XML does
        ''' not load or the MsgType is not one of those two.
        ''' </summary>
        Public Shared Function LoadMemberList(Msg As String, ByRef ResponseCode As Integer, ByRef ResponseMsg As String) As MemberDetailsList

            ' Each call parses into its own XmlDocument. Only the MemberDetails objects built from
            ' it outlive the call, so nothing from one reply leaks into the next call.
            Dim XmlDoc As New XmlDocument
            Dim Locator As Integer
            Dim Auxcode As Integer
            Dim AuxMsg As String
            Dim ParamName As String
            Dim MsgType As String
            Dim DataItemList As XmlNodeList
            Dim ParamList As XmlNodeList
            Dim DataItemElement As XmlElement
            Dim ParamElement As XmlElement
            Dim MemberList As MemberDetailsList
            Dim CurrentMember As MemberDetails
            Dim LoyaltyRoot As XmlElement

            MsgType = ""
            ' The list exists from the start, but both early returns below hand back Nothing.
            ' Callers must therefore test for Nothing separately from an empty list.
            MemberList = New MemberDetailsList
            AuxMsg = ""
            ' Set to -1 before loading so that a load failure or a wrong MsgType both report
            ' failure. Only a reply that passes validation moves to 0 further down.
            ResponseCode = -1

            Try
                ' With no resolver, loading the reply fetches no external DTD or entity it refers
                ' to.
                XmlDoc.XmlResolver = Nothing
                ' LoadXml throws an XmlException on malformed text, including an empty string. The
                ' Catch turns any such exception into ResponseMsg and a Nothing result, so parse
                ' errors never reach the caller as exceptions.
                XmlDoc.LoadXml(Msg)
                LoyaltyRoot = XmlDoc.DocumentElement
            Catch ex As Exception
                ' The exception's own message follows a fixed prefix, so the parser's detail
                ' reaches the caller. ResponseCode stays at the -1 set above.
                ResponseMsg = "Failed to load initial XML content. " & ex.Message
                Return Nothing
            End Try

            'Validation
            If LoyaltyRoot.SelectSingleNode("MsgType").InnerText.ToLower <> "mbrlist" And _
                        LoyaltyRoot.SelectSingleNode("MsgType").InnerText.ToLower <> "mbrdetails" Then
                ' SelectSingleNode finds a direct child element named exactly MsgType, while its
                ' text is compared in lower case, so "MbrList" passes. The rejected text is echoed
                ' here in its original casing.
                ResponseMsg = "Invalid Loyalty Message Type: " & LoyaltyRoot.SelectSingleNode("MsgType").InnerText
                Return Nothing
            End If

            'Interprete the content of the file
            ResponseCode = 0
            ' From here the reported code is 0 unless the reply carries a ResponseCode param. A
            ' member list with no status params therefore reads as success.
            ResponseMsg = ""
            ' The XPath "DataItem" selects only direct children of the root with that exact
            ' element name, in document order. DataItem elements nested deeper are not visited.
            DataItemList = LoyaltyRoot.SelectNodes("DataItem")
            For Locator = 0 To DataItemList.Count - 1
                ' Guards the assignment to an XmlElement on the next line. The same pattern
                ' repeats in every reader below.
                If DataItemList(Locator).NodeType = XmlNodeType.Element Then
                    DataItemElement = DataItemList(Locator)
                    ' MsgType now holds the DataItemType attribute, not the root MsgType validated
                    ' above. GetAttribute returns an empty string when the attribute is absent,
                    ' and that matches no case, so such an item is skipped.
                    MsgType = DataItemElement.GetAttribute("DataItemType")
                    Select Case MsgType.ToLower
                        Case "msgparamlist"
                            ' GetElementsByTagName returns every Param descendant of the DataItem,
                            ' not only its direct children. Nested Param elements are read too.
                            ' When a name repeats, the last value wins.
                            ParamList = DataItemElement.GetElementsByTagName("Param")
                            For Auxcode = 0 To ParamList.Count - 1
                                If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                                    ParamElement = ParamList(Auxcode)
                                    ' Param names are lower-cased before matching, so
                                    ' "ResponseCode" and "RESPONSECODE" select the same field. A
                                    ' Param with no Name attribute yields an empty name and
                                    ' matches nothing.
                                    ParamName = ParamElement.GetAttribute("Name").ToLower
                                    Select Case ParamName
                                        Case "responsecode"
                                            ' Implicit conversion from the text: "0" or "-5"
                                            ' assigns directly, and "3.7" rounds to 4. There is no
                                            ' IsNumeric check here, so text that is not a number
                                            ' raises a conversion exception that this method does
                                            ' not catch.
                                            ResponseCode = ParamElement.InnerText
                                        Case "responsedesc"
                                            AuxMsg = ParamElement.InnerText
                                    End Select
                                End If
                            Next
                        Case "mbrdetails"
                            ' A new MemberDetails for each MbrDetails item keeps one member's
                            ' params from leaking into the next. An item with no recognised params
                            ' still produces an entry with default fields.
                            CurrentMember = New MemberDetails
                            ParamList = DataItemElement.GetElementsByTagName("Param")
                            For Auxcode = 0 To ParamList.Count - 1
                                If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                                    ParamElement = ParamList(Auxcode)
                                    ParamName = ParamElement.GetAttribute("Name").ToLower
                                    Select Case ParamName
                                        Case "cardnumber"
                                            ' Values are the raw inner text with no trimming, so
                                            ' whitespace inside the Param element is kept in the
                                            ' field.
                                            CurrentMember.CardNumber = ParamElement.InnerText
                                        Case "memberfullname"
                                            CurrentMember.FullName = ParamElement.InnerText
                                        Case "memberfirstname"
                                            CurrentMember.FirstName = ParamElement.InnerText
                                        Case "memberlastname"
                                            CurrentMember.LastName = ParamElement.InnerText
                                        ' The joined and the underscored spelling both fill the
                                        ' same field. If a reply carries both, whichever comes
                                        ' later in document order wins.
                                        Case "memberhomephone", "member_homephone"
                                            CurrentMember.HomePhone = ParamElement.InnerText
                                        Case "membermobilephone", "member_mobilephone"
                                            CurrentMember.MobilePhone = ParamElement.InnerText
                                        Case "membershipid"
                                            ' The membership ID is read from "membershipid" and
                                            ' kept as text.
                                            CurrentMember.MemberID = ParamElement.InnerText
                                        Case "memberaddress1"
                                            ' Address parts are copied as raw text. None of them
                                            ' is trimmed or checked.
                                            CurrentMember.Address1 = ParamElement.InnerText
                                        Case "memberaddress2"
                                            CurrentMember.Address2 = ParamElement.InnerText
                                        Case "member_suburb"
                                            CurrentMember.Suburb = ParamElement.InnerText
                                        Case "member_town"
                                            CurrentMember.Town = ParamElement.InnerText
                                        Case "member_state"
                                            CurrentMember.State = ParamElement.InnerText
                                        Case "member_postcode"
                                            CurrentMember.PostCode = ParamElement.InnerText
                                        Case "clubid"
                                            ' The club comes from "clubid" here, while
                                            ' LoadMemberData reads it from "member_clubid". The
                                            ' two readers use different param names for the same
                                            ' idea.
                                            CurrentMember.ClubId = ParamElement.InnerText
                                        Case "memberemail"
                                            CurrentMember.Email = ParamElement.InnerText
                                        Case "membershiplevel"
                                            ' Level takes the raw "membershiplevel" text, kept
                                            ' apart from the level name read below.
                                            CurrentMember.Level = ParamElement.InnerText
                                        Case "member_username", "memberusername"
                                            ' Both spellings of each credential name are accepted,
                                            ' and the value is copied unchanged.
                                            CurrentMember.UserName = ParamElement.InnerText
                                        Case "member_password", "memberpassword"
                                            CurrentMember.Password = ParamElement.InnerText
                                        Case "membershiplevelname"
                                            ' The "membershiplevelname" value is stored as
                                            ' DefaultClubLevelName, separate from Level.
                                            CurrentMember.DefaultClubLevelName = ParamElement.InnerText
                                        Case "member_expires"
                                            ' Uses the nullable form. An absent, short or
                                            ' unreadable expiry comes out as Nothing, instead of
                                            ' the 1900-01-01 sentinel that LoadMemberData stores
                                            ' for its dates.
                                            CurrentMember.DefaultClubExpiryDate = CDateNullableFromString(ParamElement.InnerText)
                                        Case "memberspecialrequirements"
                                            CurrentMember.SpecialRequirements = ParamElement.InnerText
                                    End Select
                                End If
                            Next
                            ' Added only after all of the item's params are read. Entries are
                            ' never merged, so the same card number in two items yields two
                            ' entries.
                            MemberList.Add(CurrentMember)
                    End Select

                End If
            Next

            ' The list comes back ordered by MemberDetailsSort, not in document order.
            MemberList.Sort(New MemberDetailsSort)

            ' The list can be empty when the reply has no MbrDetails items. That still counts as
            ' success, with ResponseCode 0, unless a ResponseCode param says otherwise.
            Return MemberList

        End Function

        ''' <summary>
        ''' Convenience overload. The user-friendly message is read but discarded.
        ''' </summary>
        Public Shared Function LoadMemberData(Msg As String, ByRef ResponseCode As Integer, ByRef ResponseMsg As String) As LoyaltyMember
            ' Local holder for the ByRef argument that the four-parameter overload requires. Its
            ' value is dropped on return.
            Dim UserFriendlyErrorMessage As String = String.Empty
            ' ResponseCode and ResponseMsg pass straight through. This overload therefore reports
            ' the same code and the same message, with ResponseDescBase preferred, as the full
            ' version.
            Return LoadMemberData(Msg, ResponseCode, ResponseMsg, UserFriendlyErrorMessage)
        End Function

        ''' <summary>
        ''' Parses a full member reply: MsgType "mbrdata", "activateresp" or "deletemember".
        ''' ResponseMsg receives ResponseDescBase when present, else ResponseDesc.
        ''' UserFriendlyErrorMessage always receives ResponseDesc. ResponseCode stays -1 unless a
        ''' numeric ResponseCode param is found.
        ''' </summary>
        Public Shared Function LoadMemberData(Msg As String, ByRef ResponseCode As Integer, ByRef ResponseMsg As String, ByRef UserFriendlyErrorMessage As String) As LoyaltyMember

            ' All of the member's data comes from this one document. Across DataItems, only the
            ' LoyaltyMember, the buffered birth-date pieces and the buffered limitations are built
            ' up.
            Dim XmlDoc As New XmlDocument
            Dim Locator As Integer
            Dim Auxcode As Integer
            Dim ParamName As String
            Dim MsgType As String = ""
            Dim DataItemList As XmlNodeList
            Dim ParamList As XmlNodeList
            Dim DataItemElement, LoyaltyRoot As XmlElement
            Dim ParamElement As XmlElement
            ' One LoyaltyMember gathers data from every DataItem. List properties such as
            ' GenreList, CardList, BalanceList, MessageList and the recognition lists are only
            ' appended to here, so a new LoyaltyMember must already have them created.
            Dim LoyaltyMember As New LoyaltyMember
            ' Tracks whether the current Message item declared HTML format. It is reset at the
            ' start of each Message item.
            Dim IsHTML As Boolean = False
            Dim AuxSplit As String()
            Dim ElementCode As Integer
            Dim CurrentCard As LoyaltyCard
            Dim CurrentBalance As BalanceType
            Dim CurrentExpiry As ExpiryPoints
            Dim CurrentPreference As Favourite
            Dim ParsedRecognition As LoyaltyItem
            Dim CurrentMessage As Message
            ' Holds the technical description until the end, where it is preferred over
            ' ResponseDesc for ResponseMsg.
            Dim ResponseDescBase As String = String.Empty
            ' The birth date arrives as four separate params in any order. They are kept as text
            ' here and combined only after every DataItem has been read.
            Dim DateOfBirthDay As String = String.Empty
            Dim DateOfBirthMonth As String = String.Empty
            Dim DateOfBirthYear As String = String.Empty
            Dim DateOfBirthCentury As String = String.Empty
            ' Limitations are buffered here and applied after the loop. Their position in the
            ' reply relative to the recognitions therefore does not matter.
            Dim LimitationsList As IList(Of RecognitionLimitation) = New List(Of RecognitionLimitation)
            Dim CurrentLimitations As RecognitionLimitation
            Dim CurrentPreferredComplex As PreferredComplex
            ' Set when the member's PreferredComplex is found among the ComplexId items. It
            ' decides whether an extra favourite entry is added after the loop.
            Dim FoundFaveStore As Boolean

            ' Stays -1 until a numeric ResponseCode param is read. A reply that passes validation
            ' but carries no ResponseCode still returns a member, with code -1.
            ResponseCode = -1

            Try
                XmlDoc.XmlResolver = Nothing
                ' Malformed XML throws here. The Catch turns it into ResponseMsg and a Nothing
                ' result.
                XmlDoc.LoadXml(Msg)
                LoyaltyRoot = XmlDoc.DocumentElement
            Catch ex As Exception
                ' Only ResponseMsg is set on this path. UserFriendlyErrorMessage keeps whatever
                ' the caller passed in.
                ResponseMsg = "Failed to load initial XML content. " & ex.Message
                Return Nothing
            End Try

            'Validation
            If LoyaltyRoot.SelectSingleNode("MsgType").InnerText.ToLower <> "mbrdata" And _
                        LoyaltyRoot.SelectSingleNode("MsgType").InnerText.ToLower <> "activateresp" And _
                        LoyaltyRoot.SelectSingleNode("MsgType").InnerText.ToLower <> "deletemember" Then
                ' Three message types share this parser. The comparison is done in lower case, and
                ' the original text is echoed in the error.
                ResponseMsg = "Invalid Loyalty Message Type: " & LoyaltyRoot.SelectSingleNode("MsgType").InnerText
                Return Nothing
            End If

            'Interprete the content of the file
            DataItemList = LoyaltyRoot.SelectNodes("DataItem")
            ' Items are processed strictly in document order. A scalar field that appears in more
            ' than one item takes the value from the last one read.
            For Locator = 0 To DataItemList.Count - 1
                If DataItemList(Locator).NodeType = XmlNodeType.Element Then
                    DataItemElement = DataItemList(Locator)
                    MsgType = DataItemElement.GetAttribute("DataItemType")
                    ' DataItemType values matching no case below fall through and are ignored.
                    Select Case MsgType.ToLower
                        Case "msgparamlist"
                            ' Three alternate-language slots for the display HTML. They are local
                            ' to this case, so a second MsgParamList item starts from empty slots
                            ' and replaces DisplayHTMLTranslations.
                            Dim CurrentTranslation, DisplayHTMLTranslation1, DisplayHTMLTranslation2 As Translation
                            Dim DisplayHTMLTranslationList As New List(Of Translation)
                            CurrentTranslation = New Translation
                            DisplayHTMLTranslation1 = New Translation
                            DisplayHTMLTranslation2 = New Translation
                            ' GetElementsByTagName matches the element name "Param" exactly and
                            ' includes nested descendants, not only direct children.
                            ParamList = DataItemElement.GetElementsByTagName("Param")
                            For Auxcode = 0 To ParamList.Count - 1
                                If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                                    ParamElement = ParamList(Auxcode)
                                    ParamName = ParamElement.GetAttribute("Name").ToLower
                                    Select Case ParamName
                                        Case "responsecode"
                                            ' A non-numeric code is ignored and leaves the
                                            ' previous value, -1 at the start.
                                            If IsNumeric(ParamElement.InnerText) Then ResponseCode = ParamElement.InnerText
                                        Case "responsedesc"
                                            ' Here ResponseDesc goes only to the user-friendly
                                            ' output. It reaches ResponseMsg at the end only when
                                            ' no ResponseDescBase was read.
                                            UserFriendlyErrorMessage = ParamElement.InnerText
                                        Case "responsedescbase"
                                            ResponseDescBase = ParamElement.InnerText
                                        Case "membershipid"
                                            ' MemberID comes from the MsgParamList item.
                                            ' MbrDetails items record their own membership IDs
                                            ' separately, in Memberships.
                                            LoyaltyMember.MemberID = ParamElement.InnerText
                                        Case "cardnumber"
                                            ' The card number is kept as text. Cards listed in
                                            ' Card items go to CardList instead.
                                            LoyaltyMember.CardNumber = ParamElement.InnerText
                                        Case "memberfullname"
                                            LoyaltyMember.FullName = ParamElement.InnerText
                                        Case "membershipcount"
                                            ' CInt has no IsNumeric guard here. An empty or
                                            ' non-numeric count throws a conversion exception that
                                            ' this method does not catch, while "2.5" rounds to 2
                                            ' under round-half-to-even.
                                            LoyaltyMember.MembershipCount = CInt(ParamElement.InnerText)
                                        Case "memberfirstname", "member_firstname"
                                            ' Two spellings per field. When a reply carries both,
                                            ' the later one in the document wins.
                                            LoyaltyMember.FirstName = ParamElement.InnerText
                                        Case "memberlastname", "member_lastname"
                                            LoyaltyMember.LastName = ParamElement.InnerText
                                        Case "membermiddleinitial", "member_middleinitial"
                                            ' The middle initial is stored in MiddleName as given,
                                            ' with no length check.
                                            LoyaltyMember.MiddleName = ParamElement.InnerText
                                        Case "member_title"
                                            LoyaltyMember.Title = ParamElement.InnerText
                                        Case "memberhomephone", "member_homephone"
                                            LoyaltyMember.HomePhone = ParamElement.InnerText
                                        Case "membermobilephone", "member_mobilephone"
                                            LoyaltyMember.MobilePhone = ParamElement.InnerText
                                        Case "member_faxphone"
                                            ' The fax number is stored as raw text.
                                            LoyaltyMember.FaxNumber = ParamElement.InnerText
                                        Case "memberaddress1", "member_address"
                                            ' "member_address" is an alias for the first address
                                            ' line only. The second line has just the
                                            ' "memberaddress2" name.
                                            LoyaltyMember.Address1 = ParamElement.InnerText
                                        Case "memberaddress2"
                                            LoyaltyMember.Address2 = ParamElement.InnerText
                                        Case "member_suburb"
                                            LoyaltyMember.Suburb = ParamElement.InnerText
                                        Case "member_town"
                                            ' The town param fills City here, whereas
                                            ' LoadMemberList stores the same "member_town" value
                                            ' in Town.
                                            LoyaltyMember.City = ParamElement.InnerText
                                        Case "memberwishtoreceiveemail", "member_wishtoreceiveemail"
                                            ' Flags are trimmed and upper-cased. Only "Y" counts
                                            ' as true, and an empty or missing value gives False.
                                            LoyaltyMember.SendNewsletter = ParamElement.InnerText.Trim.ToUpper = "Y"
                                        Case "membercontactthirdparty"
                                            ' Same Y-only rule as the newsletter flag: "y ", " Y"
                                            ' and "y" count as true after trimming and
                                            ' upper-casing, while "Yes" does not.
                                            LoyaltyMember.ContactByThirdParty = ParamElement.InnerText.Trim.ToUpper = "Y"
                                        Case "memberwishtoreceivesms"
                                            ' The SMS flag follows the same trimmed, Y-only rule.
                                            LoyaltyMember.WishToReceiveSMS = ParamElement.InnerText.Trim.ToUpper = "Y"
                                        Case "member_state"
                                            LoyaltyMember.State = ParamElement.InnerText
                                        Case "member_gender"
                                            ' Gender is stored as raw text, with no mapping of
                                            ' codes.
                                            LoyaltyMember.Gender = ParamElement.InnerText
                                        Case "member_educationlevel"
                                            ' The IsNumeric guard leaves the property unassigned
                                            ' when the value is empty or not a number.
                                            If IsNumeric(ParamElement.InnerText) Then LoyaltyMember.EducationLevel = CInt(ParamElement.InnerText)
                                        Case "member_householdincome"
                                            ' Same guard as the education level: an empty or
                                            ' non-numeric income leaves HouseholdIncome
                                            ' unassigned.
                                            If IsNumeric(ParamElement.InnerText) Then LoyaltyMember.HouseholdIncome = CInt(ParamElement.InnerText)
                                        Case "member_householdmembers"
                                            ' "4" becomes 4, and "4.5" also becomes 4 through
                                            ' CInt's round-half-to-even. Text that is not numeric
                                            ' is ignored.
                                            If IsNumeric(ParamElement.InnerText) Then LoyaltyMember.PersonsInHousehold = CInt(ParamElement.InnerText)
                                        Case "memberemail", "member_email"
                                            ' Either email spelling fills Email, and the last one
                                            ' present wins.
                                            LoyaltyMember.Email = ParamElement.InnerText
                                        Case "member_postcode"
                                            ' The postal code is stored as ZipCode. The work
                                            ' postal code has its own field on the next case.
                                            LoyaltyMember.ZipCode = ParamElement.InnerText
                                        Case "member_workpostcode"
                                            ' The work postal code is kept separately from
                                            ' ZipCode.
                                            LoyaltyMember.WorkZipCode = ParamElement.InnerText
                                        Case "member_birthdaydate"
                                            ' Held as text. The day must be numeric for the birth
                                            ' date to be built after the loop.
                                            DateOfBirthDay = ParamElement.InnerText
                                        Case "member_birthdaymonth"
                                            ' The month may be a number or a month name. The step
                                            ' after the loop resolves names to numbers.
                                            DateOfBirthMonth = ParamElement.InnerText
                                        Case "member_centuryofbirth"
                                            ' Century and year are combined later as century times
                                            ' 100 plus year, so a year of "5" with century "20"
                                            ' gives 2005.
                                            DateOfBirthCentury = ParamElement.InnerText
                                        Case "member_yearofbirth"
                                            DateOfBirthYear = ParamElement.InnerText
                                        Case "displayhtml"
                                            ' The member's DisplayHTML comes straight from the
                                            ' MsgParamList item. Message items keep their own
                                            ' DisplayHTML.
                                            LoyaltyMember.DisplayHTML = ParamElement.InnerText
                                        Case "status"
                                            ' Status is stored as raw text and is not interpreted
                                            ' here.
                                            LoyaltyMember.Status = ParamElement.InnerText
                                        Case "member_username", "memberusername", "username"
                                            ' Three names feed UserName, including the bare
                                            ' "username". The last one present wins.
                                            LoyaltyMember.UserName = ParamElement.InnerText
                                        Case "member_password", "memberpassword"
                                            LoyaltyMember.Password = ParamElement.InnerText
                                        Case "member_clubid"
                                            ' The member's club ID is kept as text, separate from
                                            ' the per-club entries that MbrDetails items add to
                                            ' Memberships.
                                            LoyaltyMember.ClubID = ParamElement.InnerText
                                        Case "member_clubname"
                                            LoyaltyMember.ClubName = ParamElement.InnerText
                                        Case "member_pickupcomplexid"
                                            ' Unguarded CInt. An empty or non-numeric pickup
                                            ' complex ID throws out of this method.
                                            LoyaltyMember.PickupComplex = CInt(ParamElement.InnerText)
                                        Case "member_preferredcomplexid"
                                            ' After the loop, this value is matched against the
                                            ' trimmed ComplexID text of the ComplexId items to
                                            ' choose the favourite store.
                                            LoyaltyMember.PreferredComplex = CInt(ParamElement.InnerText)
                                        Case "member_externalid"
                                            LoyaltyMember.ExternalID = ParamElement.InnerText
                                        Case "membernationalid"
                                            ' The national ID is copied as raw text.
                                            LoyaltyMember.NationalID = ParamElement.InnerText
                                        Case "member_maritalstatus"
                                            LoyaltyMember.MaritalStatus = ParamElement.InnerText
                                        Case "member_pinnumber"
                                            ' The PIN is copied unchanged from the reply.
                                            LoyaltyMember.Pin = ParamElement.InnerText
                                        Case "member_occupation"
                                            LoyaltyMember.OccupationId = ParamElement.InnerText
                                        Case "memberlockedfromkiosk"
                                            ' The kiosk lock uses the same trimmed Y-only rule as
                                            ' the other member flags.
                                            LoyaltyMember.MemberLockedFromKiosk = ParamElement.InnerText.Trim.ToUpper = "Y"
                                        Case "member_activated"
                                            ' MemberActivatedI follows the same trimmed Y-only
                                            ' rule.
                                            LoyaltyMember.MemberActivatedI = ParamElement.InnerText.Trim.ToUpper = "Y"
                                        Case "member_mailingfrequency"
                                            ' The mailing frequency is stored as raw text.
                                            LoyaltyMember.MailingFrequency = ParamElement.InnerText
                                        Case "member_expiresasstring"
                                            ' An absent, short or unreadable value is stored as
                                            ' the NullDate sentinel, not as Nothing. Callers
                                            ' compare it with MsgReader.NullDate.
                                            LoyaltyMember.ExpiryDate = CDateFromString(ParamElement.InnerText)
                                        Case "member_postaladdressreference"
                                            ' The postal address reference is copied as text.
                                            LoyaltyMember.PostalAddressReference = ParamElement.InnerText
                                        Case "memberlevelid"
                                            ' Unguarded CInt, so the level ID must be numeric text
                                            ' whenever it appears.
                                            LoyaltyMember.MemberLevelId = CInt(ParamElement.InnerText)
                                        Case "memberlevel"
                                            ' The level name is kept beside the numeric
                                            ' MemberLevelId, with no check that the two agree.
                                            LoyaltyMember.MemberLevelName = ParamElement.InnerText
                                        Case "cardbalance"
                                            LoyaltyMember.GiftCard = True
                                            ' CInt and then "/", which divides as floating point.
                                            ' For example, "1250" becomes 12.5. Any CardBalance
                                            ' param, even zero, marks the member as a gift card.
                                            LoyaltyMember.GiftCardBalance = CInt(ParamElement.InnerText) / 100 ' We are not sure if in cents or dollars
                                        Case "member_nounpaidbookinguntil"
                                            ' Also goes through CDateFromString, so an absent ban
                                            ' is shown by NullDate rather than Nothing.
                                            LoyaltyMember.IsBannedFromMakingUnpaidBookingsUntil = CDateFromString(ParamElement.InnerText)
                                        Case "memberspecialrequirements"
                                            ' Special requirements are copied as raw text.
                                            LoyaltyMember.SpecialRequirements = ParamElement.InnerText
                                        Case "displayhtmlaltlang"
                                            ' Slot 1 of the display-HTML translations. The code
                                            ' param just below pairs with it, and without that
                                            ' code the text is dropped after the loop.
                                            CurrentTranslation.Text = ParamElement.InnerText
                                        Case "displayhtmlaltlangcode"
                                            CurrentTranslation.LanguageCode = ParamElement.InnerText
                                        Case "displayhtmlaltlang2"
                                            ' Slot 2 text. It pairs with the
                                            ' "displayhtmlaltlangcode2" param.
                                            DisplayHTMLTranslation1.Text = ParamElement.InnerText
                                        Case "displayhtmlaltlangcode2"
                                            DisplayHTMLTranslation1.LanguageCode = ParamElement.InnerText
                                        Case "displayhtmlaltlang3"
                                            ' Slot 3 text. It pairs with the
                                            ' "displayhtmlaltlangcode3" param.
                                            DisplayHTMLTranslation2.Text = ParamElement.InnerText
                                        Case "displayhtmlaltlangcode3"
                                            DisplayHTMLTranslation2.LanguageCode = ParamElement.InnerText
                                        Case "member_isanonymous"
                                            LoyaltyMember.IsAnonymous = ParamElement.InnerText.Trim.ToUpper = "Y"
                                        Case "member_devicepushtoken"
                                            ' The push token and platform are stored as raw text.
                                            LoyaltyMember.PushToken = ParamElement.InnerText
                                        Case "member_devicepushplatform"
                                            LoyaltyMember.PushPlatform = ParamElement.InnerText
                                    End Select
                                End If
                            Next
                            ' Each alternate-language display text is kept only when its language
                            ' code is present. Text without a code is dropped. List order is slot
                            ' 1, 2, 3.
                            If Not String.IsNullOrEmpty(CurrentTranslation.LanguageCode) Then DisplayHTMLTranslationList.Add(CurrentTranslation)
                            If Not String.IsNullOrEmpty(DisplayHTMLTranslation1.LanguageCode) Then DisplayHTMLTranslationList.Add(DisplayHTMLTranslation1)
                            If Not String.IsNullOrEmpty(DisplayHTMLTranslation2.LanguageCode) Then DisplayHTMLTranslationList.Add(DisplayHTMLTranslation2)
                            ' Assigned even when all three slots were dropped. After a
                            ' MsgParamList item the property therefore holds a list, possibly
                            ' empty.
                            LoyaltyMember.DisplayHTMLTranslations = DisplayHTMLTranslationList
                        Case "genreid"
                            ' A new Favourite for each GenreId item. An item without a "genre_id"
                            ' param still adds one, with FavouriteID at its default.
                            CurrentPreference = New Favourite
                            ParamList = DataItemElement.GetElementsByTagName("Param")
                            For Auxcode = 0 To ParamList.Count - 1
                                If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                                    ParamElement = ParamList(Auxcode)
                                    ParamName = ParamElement.GetAttribute("Name").ToLower
                                    Select Case ParamName
                                        Case "genre_id"
                                            ' The genre ID is assigned from the raw text.
                                            CurrentPreference.FavouriteID = ParamElement.InnerText
                                    End Select
                                End If
                            Next
                            LoyaltyMember.GenreList.Add(CurrentPreference)
                        Case "preferenceid"
                            ' Same shape as the genre case, but it reads "preference_id" and
                            ' appends to PreferenceList.
                            CurrentPreference = New Favourite
                            ParamList = DataItemElement.GetElementsByTagName("Param")
                            For Auxcode = 0 To ParamList.Count - 1
                                If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                                    ParamElement = ParamList(Auxcode)
                                    ParamName = ParamElement.GetAttribute("Name").ToLower
                                    Select Case ParamName
                                        Case "preference_id"
                                            CurrentPreference.FavouriteID = ParamElement.InnerText
                                    End Select
                                End If
                            Next
                            LoyaltyMember.PreferenceList.Add(CurrentPreference)
                        Case "card"
                            ' Each Card item adds one LoyaltyCard carrying only its card number.
                            ' Other params in a Card item are ignored.
                            CurrentCard = New LoyaltyCard
                            ParamList = DataItemElement.GetElementsByTagName("Param")
                            For Auxcode = 0 To ParamList.Count - 1
                                If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                                    ParamElement = ParamList(Auxcode)
                                    ParamName = ParamElement.GetAttribute("Name").ToLower
                                    Select Case ParamName
                                        Case "card_cardnumber"
                                            CurrentCard.CardNumber = ParamElement.InnerText
                                    End Select
                                End If
                            Next
                            LoyaltyMember.CardList.Add(CurrentCard)
                        Case "balance"
                            ' A new BalanceType and three name-translation slots for each Balance
                            ' item, so slots never carry over from one balance to the next.
                            CurrentBalance = New BalanceType
                            Dim CurrentTranslation1 As Translation = New Translation
                            Dim CurrentTranslation2 As Translation = New Translation
                            Dim CurrentTranslation3 As Translation = New Translation
                            Dim BalanceNameTranslations = New List(Of Translation)
                            ParamList = DataItemElement.GetElementsByTagName("Param")
                            For Auxcode = 0 To ParamList.Count - 1
                                If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                                    ParamElement = ParamList(Auxcode)
                                    ParamName = ParamElement.GetAttribute("Name").ToLower
                                    Select Case ParamName
                                        Case "balancetypeid"
                                            CurrentBalance.BalanceTypeID = ParamElement.InnerText
                                        Case "balancetypedesc"
                                            ' The primary balance name, used beside the NameAlt
                                            ' and translation values.
                                            CurrentBalance.Name = ParamElement.InnerText
                                        Case "balancetypedescaltlang"
                                            ' The first alternate name fills both NameAlt and the
                                            ' text of translation slot 1.
                                            CurrentBalance.NameAlt = ParamElement.InnerText
                                            CurrentTranslation1.Text = ParamElement.InnerText
                                        Case "qtyavailable"
                                            ' Val reads the leading number and never throws. ""
                                            ' gives 0, and "150.5pts" gives 150.5.
                                            CurrentBalance.PointsBalance = Val(ParamElement.InnerText)
                                        Case "message"
                                            CurrentBalance.Message = ParamElement.InnerText
                                        Case "lifetimeearned"
                                            ' Parsed with Val like QtyAvailable, so "1,000" stops
                                            ' at the comma and gives 1.
                                            CurrentBalance.LifetimePointsBalance = Val(ParamElement.InnerText)
                                        Case "balancedefault"
                                            ' Not trimmed, unlike the member flags: only exactly
                                            ' "y" or "Y" sets the default.
                                            CurrentBalance.IsDefault = ParamElement.InnerText.ToLower = "y"
                                        Case "redemptionrate"
                                            ' Text that is not empty and is not a decimal number
                                            ' makes Decimal.Parse throw, and this method has no
                                            ' handler around the loop.
                                            If Not String.IsNullOrEmpty(ParamElement.InnerText) Then
                                                ' Invariant culture makes "1.5" parse the same way
                                                ' whatever the server's locale. An empty value
                                                ' leaves the rate unassigned.
                                                CurrentBalance.RedemptionRate = Decimal.Parse(ParamElement.InnerText, CultureInfo.InvariantCulture)
                                            End If
                                        Case "balancetypedescaltlangcode"
                                            ' Pairs with slot 1's text. Either one alone is enough
                                            ' to keep slot 1 after the loop.
                                            CurrentTranslation1.LanguageCode = ParamElement.InnerText
                                        Case "balancetypedescaltlang2"
                                            CurrentTranslation2.Text = ParamElement.InnerText
                                        Case "balancetypedescaltlangcode2"
                                            CurrentTranslation2.LanguageCode = ParamElement.InnerText
                                        Case "balancetypedescaltlang3"
                                            CurrentTranslation3.Text = ParamElement.InnerText
                                        Case "balancetypedescaltlangcode3"
                                            CurrentTranslation3.LanguageCode = ParamElement.InnerText
                                    End Select
                                End If
                            Next
                            ' Slot 1 is kept when it has either a code or a text, because NameAlt
                            ' mirrors its text. Slots 2 and 3 need a language code.
                            If Not String.IsNullOrEmpty(CurrentTranslation1.LanguageCode) OrElse Not String.IsNullOrEmpty(CurrentTranslation1.Text) Then
                                BalanceNameTranslations.Add(CurrentTranslation1)
                            End If
                            If Not String.IsNullOrEmpty(CurrentTranslation2.LanguageCode) Then
                                BalanceNameTranslations.Add(CurrentTranslation2)
                            End If
                            If Not String.IsNullOrEmpty(CurrentTranslation3.LanguageCode) Then
                                BalanceNameTranslations.Add(CurrentTranslation3)
                            End If
                            ' Assigned even when empty, so every parsed balance carries a list of
                            ' zero to three translations.
                            CurrentBalance.NameTranslations = BalanceNameTranslations
                            ' Appended in document order. Several balances flagged as default are
                            ' all kept as they are.
                            LoyaltyMember.BalanceList.Add(CurrentBalance)

                        Case "message"
                            ' A new Message for each Message item, built only from that item's
                            ' params.
                            CurrentMessage = New Message
                            ' IsHTML is reset per Message item, so one HTML message does not mark
                            ' the ones after it.
                            IsHTML = False
                            ParamList = DataItemElement.GetElementsByTagName("Param")
                            For Auxcode = 0 To ParamList.Count - 1
                                If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                                    ParamElement = ParamList(Auxcode)
                                    ParamName = ParamElement.GetAttribute("Name").ToLower
                                    Select Case ParamName
                                        Case "messageid"
                                            ' MessageID is kept as raw text, unlike RecognitionId
                                            ' further down, which is guarded by IsNumeric.
                                            CurrentMessage.MessageID = ParamElement.InnerText
                                        Case "messageformat"
                                            ' Any casing of "html" marks the message. Other format
                                            ' values leave IsHTML False and the text in
                                            ' MessageText.
                                            If ParamElement.InnerText.ToLower = "html" Then IsHTML = True
                                        Case "message"
                                            ' This text may be moved to DisplayHTML after the loop
                                            ' when the item declared HTML format.
                                            CurrentMessage.MessageText = ParamElement.InnerText
                                        Case "messagealtlang"
                                            CurrentMessage.MessageTextAlt = ParamElement.InnerText
                                        Case "responsereq"
                                            ' One "y" sets both IsQuestion and ResponseRequired.
                                            ' Any other value assigns neither.
                                            If ParamElement.InnerText.ToLower = "y" Then
                                                CurrentMessage.IsQuestion = True
                                                CurrentMessage.ResponseRequired = True
                                            End If
                                        Case "responsedatareq"
                                            ' Exactly "y" or "Y" gives True. Any other value,
                                            ' including " y", gives False, unlike "responsereq",
                                            ' which leaves its fields unassigned in that case.
                                            CurrentMessage.ResponseDataRequired = ParamElement.InnerText.ToLower = "y"
                                        Case "responsedatatype"
                                            ' The expected data type for a reply is stored as raw
                                            ' text.
                                            CurrentMessage.ResponseDataType = ParamElement.InnerText
                                        Case "responselist"
                                            ' "^~^" and "|" both act as separators, and empty
                                            ' entries are dropped. For example, "Yes^~^No||Maybe"
                                            ' gives Yes, No, Maybe.
                                            AuxSplit = ParamElement.InnerText.Replace("^~^", "|").Split("|"c)
                                            ' Split pieces are checked in order, so the option
                                            ' order matches the reply.
                                            For ElementCode = 0 To AuxSplit.Length - 1
                                                If AuxSplit(ElementCode) <> String.Empty Then
                                                    ' ResponseOptionList must already exist on a new
                                                    ' Message. Options are appended, so a second
                                                    ' ResponseList param adds to the first rather than
                                                    ' replacing it.
                                                    CurrentMessage.ResponseOptionList.Add(AuxSplit(ElementCode))
                                                End If
                                            Next
                                        Case "includeonprint"
                                            ' Each print and display flag uses the untrimmed exact
                                            ' "y" test.
                                            CurrentMessage.IncludeOnPrint = ParamElement.InnerText.ToLower = "y"
                                        Case "printonly"
                                            CurrentMessage.PrintOnly = ParamElement.InnerText.ToLower = "y"
                                        Case "displayunattended"
                                            CurrentMessage.DisplayUnattended = ParamElement.InnerText.ToLower = "y"
                                        Case "messagesubject"
                                            ' The subject is copied as raw text. Its
                                            ' alternate-language form follows.
                                            CurrentMessage.MessageSubject = ParamElement.InnerText
                                        Case "messagesubjectaltlang"
                                            CurrentMessage.MessageSubjectAlt = ParamElement.InnerText
                                        Case "recogid"
                                            ' A non-numeric recognition ID leaves RecognitionId
                                            ' unassigned. In a Message item, only "recogid" is
                                            ' read for it.
                                            If IsNumeric(ParamElement.InnerText) Then CurrentMessage.RecognitionId = CInt(ParamElement.InnerText)
                                        Case "creationdate"
                                            ' Dates use CDateFromString, so a missing or bad value
                                            ' becomes NullDate.
                                            CurrentMessage.CreationDate = CDateFromString(ParamElement.InnerText)
                                        Case "readdate"
                                            ' A read date that is absent or unreadable also gives
                                            ' NullDate.
                                            CurrentMessage.MessageReadDate = CDateFromString(ParamElement.InnerText)
                                        Case "action"
                                            ' The action and its argument are stored as raw text.
                                            CurrentMessage.MessageAction = ParamElement.InnerText
                                        Case "actionarg"
                                            CurrentMessage.MessageActionArg = ParamElement.InnerText
                                    End Select
                                End If
                            Next
                            ' This runs after all params are read, so MessageFormat may come
                            ' before or after the Message param. HTML text is moved to DisplayHTML
                            ' and MessageText is left empty.
                            If IsHTML Then
                                CurrentMessage.DisplayHTML = CurrentMessage.MessageText
                                CurrentMessage.MessageText = ""
                            End If
                            ' Appended in document order after the HTML move, so the stored
                            ' message already has its final text fields.
                            LoyaltyMember.MessageList.Add(CurrentMessage)
                        Case "recognition"
                            ' All recognition types must have an ItemGroup
                            Dim itemGroupElement = CType(DataItemElement.SelectSingleNode("Param[@Name='ItemGroup']"), XmlElement)
                            ' The XPath matches only a direct Param child whose Name is exactly
                            ' "ItemGroup" in that case, unlike the lower-cased matching used
                            ' elsewhere. When it is absent the whole parse stops: Nothing is
                            ' returned and everything read so far, including earlier DataItems, is
                            ' discarded.
                            If itemGroupElement Is Nothing Then
                                ResponseMsg = "Invalid Loyalty Message Content: The 'ItemGroup' param is missing from the Recognition entity."
                                ResponseCode = -1
                                ' ResponseCode is forced back to -1 even if an earlier
                                ' MsgParamList item set it to a success value.
                                Return Nothing
                            End If
                            ' Every branch assigns ParsedRecognition, Case Else included, so the
                            ' previous item's object never carries over. The group text is
                            ' compared in lower case, so "Box Office" and "BOX" both give a
                            ' TicketType.
                            Select Case itemGroupElement.InnerText.ToLower()
                                Case "boxoffice", "box office", "box"
                                    ParsedRecognition = New TicketType()
                                Case "concession", "concessions"
                                    ParsedRecognition = New Concession()
                                Case "discount", "discounts"
                                    ParsedRecognition = New Discount()
                                Case Else
                                    ParsedRecognition = Nothing
                            End Select

                            ' RecogType is checked after ItemGroup and wins over it. An item in
                            ' any group, or in an unknown one, becomes an AdvanceBooking or
                            ' AdvanceSeating when RecogType is "advance booking" or "advance
                            ' seating". Other RecogType values keep the class chosen from the
                            ' group.
                            Dim recogTypeElement = CType(DataItemElement.SelectSingleNode("Param[@Name='RecogType']"), XmlElement)
                            ' Like ItemGroup, RecogType is found only as a direct child with that
                            ' exact Name casing. When it is absent, the class chosen from the
                            ' group stands.
                            If recogTypeElement IsNot Nothing Then
                                If recogTypeElement.InnerText.ToLower() = "advance booking" Then
                                    ParsedRecognition = New AdvanceBooking()
                                ElseIf recogTypeElement.InnerText.ToLower() = "advance seating" Then
                                    ParsedRecognition = New AdvanceSeating()
                                End If
                            End If

                            ' If can't work out what recognition this is then go to the next item in the file
                            If ParsedRecognition Is Nothing Then
                                ' With no known group and no advance RecogType, the item is
                                ' skipped without a message. Its params are never read, and any
                                ' limitation pointing at it later finds nothing to attach to.
                                Continue For
                            End If

                            ' All nine translation slots and their three lists are created fresh
                            ' for each Recognition item, so alternate texts never leak between
                            ' items.
                            Dim NameTranslations As List(Of Translation)
                            Dim CurrentTranslation1 As Translation
                            Dim CurrentTranslation2 As Translation
                            Dim CurrentTranslation3 As Translation
                            Dim DescriptionTranslationList As List(Of Translation)
                            Dim DescriptionTranslation1 As Translation
                            Dim DescriptionTranslation2 As Translation
                            Dim DescriptionTranslation3 As Translation
                            Dim MessageTranslationList As List(Of Translation)
                            Dim MessageTranslation1 As Translation
                            Dim MessageTranslation2 As Translation
                            Dim MessageTranslation3 As Translation
                            NameTranslations = New List(Of Translation)
                            CurrentTranslation1 = New Translation
                            CurrentTranslation2 = New Translation
                            CurrentTranslation3 = New Translation
                            DescriptionTranslationList = New List(Of Translation)
                            DescriptionTranslation1 = New Translation
                            DescriptionTranslation2 = New Translation
                            DescriptionTranslation3 = New Translation
                            MessageTranslationList = New List(Of Translation)
                            MessageTranslation1 = New Translation
                            MessageTranslation2 = New Translation
                            MessageTranslation3 = New Translation
                            ' Display defaults to True, so only a DisplayRecognition value other
                            ' than "y" hides the item.
                            ParsedRecognition.Display = True
                            ' The ItemGroup and RecogType params are in this list too, but no case
                            ' below reads them, so they are not stored on the item.
                            ParamList = DataItemElement.GetElementsByTagName("Param")
                            For Auxcode = 0 To ParamList.Count - 1
                                If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                                    ParamElement = ParamList(Auxcode)
                                    ParamName = ParamElement.GetAttribute("Name").ToLower
                                    Select Case ParamName
                                        Case "recogid", "recognitionid"
                                            ' Two names for the recognition ID. It is stored as
                                            ' text and later matched by string equality against
                                            ' each limitation's RecognitionId.
                                            ParsedRecognition.RecognitionID = ParamElement.InnerText
                                        Case "itemnumber"
                                            ' The item number is stored in CalrevelID as text.
                                            ParsedRecognition.CalrevelID = ParamElement.InnerText
                                        Case "message"
                                            ' This "message" is the recognition's own text,
                                            ' separate from Message DataItems.
                                            ParsedRecognition.MessageText = ParamElement.InnerText
                                        Case "displayrecognition"
                                            ParsedRecognition.Display = ParamElement.InnerText.ToLower = "y"
                                        Case "qtytotake"
                                            ' The quantity a member can take is stored as
                                            ' QtyAvailable. Val gives 0 for an empty value.
                                            ParsedRecognition.QtyAvailable = Val(ParamElement.InnerText)
                                        Case "pricetype"
                                            ' The price type is stored as raw text next to the
                                            ' numeric price.
                                            ParsedRecognition.PriceType = ParamElement.InnerText
                                        Case "pricevalue"
                                            ' Val reads the leading number, so "12.50" gives 12.5
                                            ' and "$12" gives 0.
                                            ParsedRecognition.Price = Val(ParamElement.InnerText)
                                        Case "balancetypeid"
                                            ' The balance type ID is kept as text, the same form
                                            ' used on Balance items.
                                            ParsedRecognition.BalanceTypeID = ParamElement.InnerText
                                        Case "pointscost"
                                            ' Points cost and conversion rate use Val, so text
                                            ' that is not a number gives 0.
                                            ParsedRecognition.PointsCost = Val(ParamElement.InnerText)
                                        Case "pointsconversion"
                                            ParsedRecognition.PointsConversionRate = Val(ParamElement.InnerText)
                                        Case "earliesttimeavail", "earliestdatetimeavailable"
                                            ' Both spellings of the earliest-availability name
                                            ' land here. An unreadable value yields NullDate.
                                            ParsedRecognition.EarliestDateAvail = CDateFromString(ParamElement.InnerText)
                                        Case "latesttimeavail", "latestdatetimeavailable"
                                            ' The latest availability follows the same two-name,
                                            ' NullDate-on-failure rule.
                                            ParsedRecognition.LatestDateAvail = CDateFromString(ParamElement.InnerText)
                                        Case "minimumvalue"
                                            ' Minimum and maximum transaction values come out as 0
                                            ' through Val when the text is empty.
                                            ParsedRecognition.MinTransValue = Val(ParamElement.InnerText)
                                        Case "maximumvalue"
                                            ParsedRecognition.MaxTransValue = Val(ParamElement.InnerText)
                                        Case "bfeepointsconversion", "bookingfeepointsconversion"
                                            ' This is an exact type test. A subclass of TicketType
                                            ' would not get booking-fee settings.
                                            If ParsedRecognition.GetType() Is GetType(TicketType) Then
                                                If IsNumeric(ParamElement.InnerText) Then
                                                    CType(ParsedRecognition, TicketType).ConvertBookingFeeToPoints = True
                                                    CType(ParsedRecognition, TicketType).BookingFeePointsConversionRate = Val(ParamElement.InnerText)
                                                Else
                                                    ' A non-numeric conversion value, including an empty
                                                    ' one, turns booking-fee conversion off rather than
                                                    ' leaving it unassigned.
                                                    CType(ParsedRecognition, TicketType).ConvertBookingFeeToPoints = False
                                                End If
                                            End If
                                        ' Four spellings of the booking-fee recognition ID. Only
                                        ' an exact TicketType stores it, and Val turns non-numeric
                                        ' text into 0.
                                        Case "bfeerecogid", "bfeerecognitionid", "bookingfeerecogid", "bookingfeerecognitionid"
                                            If ParsedRecognition.GetType() Is GetType(TicketType) Then
                                                CType(ParsedRecognition, TicketType).BookingFeeRecognitionId = Val(ParamElement.InnerText)
                                            End If
                                        Case "recognition_name"
                                            ParsedRecognition.Name = ParamElement.InnerText
                                        Case "recognition_description"
                                            ' The description is copied as raw text. Its
                                            ' alternate-language forms are handled further down.
                                            ParsedRecognition.Description = ParamElement.InnerText
                                        Case "qtyearned"
                                            ' The earned quantity is parsed with Val, so an empty
                                            ' value gives 0.
                                            ParsedRecognition.QtyEarned = Val(ParamElement.InnerText)
                                        Case "manuallyselected"
                                            ParsedRecognition.IsManuallySelected = ParamElement.InnerText.ToLower = "y"
                                        Case "recognition_expiredmembers"
                                            ' The expired-members value is stored as raw text.
                                            ParsedRecognition.ExpiredMembers = ParamElement.InnerText
                                        Case "recognition_sequenceno"
                                            ' An empty sequence number becomes 0. Other text goes
                                            ' through implicit conversion on assignment.
                                            ParsedRecognition.SequenceNumber = IIf(ParamElement.InnerText = "", 0, ParamElement.InnerText)
                                        ' Only the two advance classes use this value, chosen by
                                        ' exact type. The text is converted implicitly on
                                        ' assignment, and other recognition types ignore the
                                        ' param.
                                        Case "extraadvancebookingtime"
                                            If ParsedRecognition.GetType() Is GetType(AdvanceBooking) Then
                                                CType(ParsedRecognition, AdvanceBooking).AdvanceBookingTimeInMinutes = ParamElement.InnerText
                                            ElseIf ParsedRecognition.GetType() Is GetType(AdvanceSeating) Then
                                                CType(ParsedRecognition, AdvanceSeating).AdvanceSeatingTimeInMinutes = ParamElement.InnerText
                                            End If
                                        Case "messagealtlang"
                                            ParsedRecognition.MessageTextAlt = ParamElement.InnerText
                                            ' The first alternate message fills MessageTextAlt and
                                            ' the text of message slot 1. The same pairing is used
                                            ' for the name and description below.
                                            MessageTranslation1.Text = ParamElement.InnerText
                                        Case "messagealtlangcode"
                                            MessageTranslation1.LanguageCode = ParamElement.InnerText
                                        Case "messagealtlang2"
                                            MessageTranslation2.Text = ParamElement.InnerText
                                        Case "messagealtlangcode2"
                                            MessageTranslation2.LanguageCode = ParamElement.InnerText
                                        Case "messagealtlang3"
                                            MessageTranslation3.Text = ParamElement.InnerText
                                        Case "messagealtlangcode3"
                                            MessageTranslation3.LanguageCode = ParamElement.InnerText
                                        Case "recognition_namealtlang"
                                            ParsedRecognition.NameAlt = ParamElement.InnerText
                                            ' The first alternate name fills NameAlt and name slot
                                            ' 1.
                                            CurrentTranslation1.Text = ParamElement.InnerText
                                        Case "recognition_namealtlangcode"
                                            CurrentTranslation1.LanguageCode = ParamElement.InnerText
                                        Case "recognition_namealtlang2"
                                            CurrentTranslation2.Text = ParamElement.InnerText
                                        Case "recognition_namealtlangcode2"
                                            CurrentTranslation2.LanguageCode = ParamElement.InnerText
                                        Case "recognition_namealtlang3"
                                            CurrentTranslation3.Text = ParamElement.InnerText
                                        Case "recognition_namealtlangcode3"
                                            CurrentTranslation3.LanguageCode = ParamElement.InnerText
                                        Case "recognition_descriptionaltlang"
                                            ParsedRecognition.DescriptionAlt = ParamElement.InnerText
                                            ' The first alternate description fills DescriptionAlt
                                            ' and description slot 1.
                                            DescriptionTranslation1.Text = ParamElement.InnerText
                                        Case "recognition_descriptionaltlangcode"
                                            DescriptionTranslation1.LanguageCode = ParamElement.InnerText
                                        Case "recognition_descriptionaltlang2"
                                            DescriptionTranslation2.Text = ParamElement.InnerText
                                        Case "recognition_descriptionaltlangcode2"
                                            DescriptionTranslation2.LanguageCode = ParamElement.InnerText
                                        Case "recognition_descriptionaltlang3"
                                            DescriptionTranslation3.Text = ParamElement.InnerText
                                        Case "recognition_descriptionaltlangcode3"
                                            DescriptionTranslation3.LanguageCode = ParamElement.InnerText
                                    End Select
                                    ' This runs for every param, outside the Select. Any name
                                    ' starting with "validdays" in any case (ValidDays1,
                                    ' ValidDays2, ...) counts, but only values exactly 10
                                    ' characters long are kept. Other lengths are dropped without
                                    ' a message.
                                    If (Left(ParamElement.GetAttribute("Name").ToLower, 9) = "validdays" AndAlso ParamElement.InnerText.Length = 10) Then
                                        ' Qualifying values are appended in document order, and
                                        ' duplicates are kept.
                                        ParsedRecognition.ValidDaysList.Add(ParamElement.InnerText)
                                    End If
                                End If
                            Next
                            ' Same rule as for balances: slot 1 needs a code or a text, while
                            ' slots 2 and 3 need a code. Name and description translations below
                            ' follow it too.
                            If Not String.IsNullOrEmpty(MessageTranslation1.LanguageCode) OrElse Not String.IsNullOrEmpty(MessageTranslation1.Text) Then
                                MessageTranslationList.Add(MessageTranslation1)
                            End If
                            If Not String.IsNullOrEmpty(MessageTranslation2.LanguageCode) Then
                                MessageTranslationList.Add(MessageTranslation2)
                            End If
                            If Not String.IsNullOrEmpty(MessageTranslation3.LanguageCode) Then
                                MessageTranslationList.Add(MessageTranslation3)
                            End If
                            If Not String.IsNullOrEmpty(CurrentTranslation1.LanguageCode) OrElse Not String.IsNullOrEmpty(CurrentTranslation1.Text) Then
                                NameTranslations.Add(CurrentTranslation1)
                            End If
                            If Not String.IsNullOrEmpty(CurrentTranslation2.LanguageCode) Then
                                NameTranslations.Add(CurrentTranslation2)
                            End If
                            If Not String.IsNullOrEmpty(CurrentTranslation3.LanguageCode) Then
                                NameTranslations.Add(CurrentTranslation3)
                            End If
                            If Not String.IsNullOrEmpty(DescriptionTranslation1.LanguageCode) OrElse Not String.IsNullOrEmpty(DescriptionTranslation1.Text) Then
                                DescriptionTranslationList.Add(DescriptionTranslation1)
                            End If
                            If Not String.IsNullOrEmpty(DescriptionTranslation2.LanguageCode) Then
                                DescriptionTranslationList.Add(DescriptionTranslation2)
                            End If
                            If Not String.IsNullOrEmpty(DescriptionTranslation3.LanguageCode) Then
                                DescriptionTranslationList.Add(DescriptionTranslation3)
                            End If

                            ' All three lists are assigned even when empty, so every stored
                            ' recognition carries translation lists that are not Nothing.
                            ParsedRecognition.MessageTextTranslations = MessageTranslationList
                            ParsedRecognition.NameTranslations = NameTranslations
                            ParsedRecognition.DescriptionTranslations = DescriptionTranslationList

                            ' Routing goes by the runtime class name in lower case, so renaming
                            ' TicketType, Concession, Discount, AdvanceBooking or AdvanceSeating
                            ' would drop those recognitions from every member list without any
                            ' error. The five cases cover every class created above.
                            Select Case ParsedRecognition.GetType().Name.ToLower()
                                Case "concession"
                                    ' Each list receives the object created above. Limitations are
                                    ' attached to these same objects after the loop.
                                    LoyaltyMember.ConcessionList.Add(ParsedRecognition)
                                Case "tickettype"
                                    LoyaltyMember.TicketTypeList.Add(ParsedRecognition)
                                Case "discount"
                                    LoyaltyMember.DiscountList.Add(ParsedRecognition)
                                Case "advancebooking"
                                    ' DirectCast to the concrete class, which the name test just
                                    ' confirmed.
                                    LoyaltyMember.AdvanceBookingList.Add(DirectCast(ParsedRecognition, AdvanceBooking))
                                Case "advanceseating"
                                    LoyaltyMember.AdvanceSeatingList.Add(DirectCast(ParsedRecognition, AdvanceSeating))
                            End Select

                        ' Limitations are not attached here. They are held in LimitationsList
                        ' until every recognition has been read.
                        Case "limitation"
                            ' A new RecognitionLimitation for each Limitation item, filled only
                            ' from that item's own params.
                            CurrentLimitations = New RecognitionLimitation()
                            ParamList = DataItemElement.GetElementsByTagName("Param")
                            For Auxcode = 0 To ParamList.Count - 1
                                If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                                    ParamElement = ParamList(Auxcode)
                                    ParamName = ParamElement.GetAttribute("Name").ToLower
                                    Select Case ParamName
                                        Case "recogid", "recognitionid"
                                            ' Together with the sequence number, this ID is the
                                            ' key used to find matching recognitions after the
                                            ' loop.
                                            CurrentLimitations.RecognitionId = ParamElement.InnerText
                                        Case "recognition_sequenceno"
                                            CurrentLimitations.SequenceNumber = IIf(ParamElement.InnerText = "", 0, ParamElement.InnerText)
                                        Case "site"
                                            ' Site, movie and time range are stored as raw text.
                                            CurrentLimitations.Site = ParamElement.InnerText
                                        Case "cinemas"
                                            ' The cinemas text is turned into a list by the
                                            ' limitation's own DelimStringToList. Formats use the
                                            ' same helper below.
                                            CurrentLimitations.Cinemas = CurrentLimitations.DelimStringToList(ParamElement.InnerText)
                                        Case "movie"
                                            CurrentLimitations.Movie = ParamElement.InnerText
                                        Case "formats"
                                            CurrentLimitations.Formats = CurrentLimitations.DelimStringToList(ParamElement.InnerText)
                                        Case "timerange"
                                            CurrentLimitations.TimeRange = ParamElement.InnerText
                                        Case "datefrom"
                                            ' Dates use the compact reader, so a missing bound
                                            ' becomes NullDate.
                                            CurrentLimitations.DateFrom = CDateFromString(ParamElement.InnerText)
                                        Case "dateto"
                                            CurrentLimitations.DateTo = CDateFromString(ParamElement.InnerText)
                                    End Select
                                End If
                            Next

                            ' Only buffered here. The attach step after the loop reads this list.
                            LimitationsList.Add(CurrentLimitations)

                        Case "expirypoints"
                            ' A new ExpiryPoints record for each ExpiryPoints item.
                            CurrentExpiry = New ExpiryPoints
                            ParamList = DataItemElement.GetElementsByTagName("Param")
                            For Auxcode = 0 To ParamList.Count - 1
                                If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                                    ParamElement = ParamList(Auxcode)
                                    ParamName = ParamElement.GetAttribute("Name").ToLower
                                    Select Case ParamName
                                        Case "expireon"
                                            ' Compact dates, as elsewhere. Unreadable values
                                            ' become NullDate.
                                            CurrentExpiry.ExpireOn = CDateFromString(ParamElement.InnerText)
                                        Case "pointsearned"
                                            ' Point counts use Val, so "250" gives 250 and an
                                            ' empty value gives 0.
                                            CurrentExpiry.PointsEarned = Val(ParamElement.InnerText)
                                        Case "pointsexpiring"
                                            CurrentExpiry.PointsExpiring = Val(ParamElement.InnerText)
                                        Case "pointsspent"
                                            CurrentExpiry.PointsSpent = Val(ParamElement.InnerText)
                                        Case "startdate"
                                            ' The start date follows the same compact format as
                                            ' the expiry date.
                                            CurrentExpiry.StartDate = CDateFromString(ParamElement.InnerText)
                                        Case "balancetypeid"
                                            ' Val and then CInt. "3.6" gives 4, "2.5" rounds to
                                            ' even and gives 2, and "abc" gives 0.
                                            CurrentExpiry.BalanceTypeId = CInt(Val(ParamElement.InnerText))
                                    End Select
                                End If
                            Next
                            ' Records are appended in document order. Nothing groups them by
                            ' balance type.
                            LoyaltyMember.ExpiryPointsList.Add(CurrentExpiry)
                        Case "complexid"
                            ' A new PreferredComplex for each ComplexId item.
                            CurrentPreferredComplex = New PreferredComplex
                            ParamList = DataItemElement.GetElementsByTagName("Param")
                            For Auxcode = 0 To ParamList.Count - 1
                                If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                                    ParamElement = ParamList(Auxcode)
                                    ParamName = ParamElement.GetAttribute("Name").ToLower
                                    Select Case ParamName
                                        Case "person_complexid"
                                            ' Trimmed so padding in the reply does not stop the
                                            ' match against PreferredComplex below.
                                            CurrentPreferredComplex.ComplexID = ParamElement.InnerText.Trim
                                    End Select
                                End If
                            Next

                            ' Added even without a "person_complexid" param, in which case
                            ' ComplexID keeps its default.
                            LoyaltyMember.PreferredComplexList.Add(CurrentPreferredComplex)
                        Case "mbrdetails"
                            ' Here each MbrDetails item becomes a LoyaltyMembership on the same
                            ' member, not a separate member as in LoadMemberList.
                            Dim membership = New LoyaltyMembership()
                            ' Each MbrDetails item adds one membership. A member with several
                            ' clubs therefore gets one entry per item.
                            For Each membershipParam As XmlElement In DataItemElement.GetElementsByTagName("Param")
                                Select Case membershipParam.GetAttribute("Name").ToLower()
                                    Case "membershipid"
                                        ' Membership fields are stored as raw text, except the
                                        ' expiry date.
                                        membership.Id = membershipParam.InnerText
                                    Case "member_clubid"
                                        membership.ClubId = membershipParam.InnerText
                                    Case "member_clubname"
                                        membership.ClubName = membershipParam.InnerText
                                    Case "member_clubnamealt"
                                        membership.ClubNameAlt = membershipParam.InnerText
                                    Case "cardnumber"
                                        membership.CardNumber = membershipParam.InnerText
                                    Case "expirydate"
                                        ' The expiry here comes from "expirydate", and unreadable
                                        ' values give NullDate, while LoadMemberList reads
                                        ' "member_expires" and gives Nothing.
                                        membership.ExpiryDate = CDateFromString(membershipParam.InnerText)
                                End Select
                            Next
                            ' Memberships are appended in document order.
                            LoyaltyMember.Memberships.Add(membership)
                    End Select
                End If
            Next

            ' Runs after the loop, so ComplexId items and the member_preferredcomplexid param may
            ' appear in any order.
            FoundFaveStore = False
            ' Marks only the first complex whose ID matches PreferredComplex, then stops.
            For Each store As PreferredComplex In LoyaltyMember.PreferredComplexList
                ' Compares the trimmed ComplexID text with the PreferredComplex value read through
                ' CInt. For example, " 12 " in a ComplexId item is compared as "12".
                If store.ComplexID = LoyaltyMember.PreferredComplex Then
                    store.IsFavourite = True
                    FoundFaveStore = True
                    Exit For
                End If
            Next

            ' When no ComplexId item matched, a new entry carrying PreferredComplex is appended
            ' and marked favourite. This also runs when the reply had no member_preferredcomplexid
            ' at all, so the added entry then carries PreferredComplex's default value.
            If Not FoundFaveStore Then
                Dim tmpStore As PreferredComplex = New PreferredComplex
                tmpStore.ComplexID = LoyaltyMember.PreferredComplex
                tmpStore.IsFavourite = True
                LoyaltyMember.PreferredComplexList.Add(tmpStore)
            End If

            ' The date of birth is built only when the century, day and year are numeric and a
            ' month is present. If any piece is missing, DateOfBirth is not assigned here.
            If IsNumeric(DateOfBirthCentury) And IsNumeric(DateOfBirthDay) And DateOfBirthMonth <> "" And IsNumeric(DateOfBirthYear) Then
                ' DateOfBirth is cleared before the attempt. A month that matches no name, or an
                ' exception swallowed below, therefore leaves Nothing rather than an earlier
                ' value.
                LoyaltyMember.DateOfBirth = Nothing
                ' Any exception inside, such as an overflow from a very large century, is
                ' swallowed, and DateOfBirth stays Nothing from the reset above.
                Try
                    ' It looks like we are getting a number month or month name depending on how the XML is, so the month name step is added just in case
                    Dim monthNames As String() = DateTimeFormatInfo.CurrentInfo.MonthNames
                    ' A numeric month such as "3" skips both name lookups.
                    If Not IsNumeric(DateOfBirthMonth) Then
                        Dim monthIndex As Integer = 0
                        ' MonthNames has 13 entries, and the last one is empty. Since
                        ' DateOfBirthMonth was checked to be non-empty, that blank entry can never
                        ' match.
                        While monthIndex < monthNames.Length
                            If (monthNames(monthIndex).ToLower() = DateOfBirthMonth.ToLower()) Then
                                ' An integer is stored back into the text variable. A name found
                                ' at index 2 becomes "3", which passes the IsNumeric test further
                                ' down.
                                DateOfBirthMonth = monthIndex + 1
                                Exit While
                            End If
                            monthIndex = monthIndex + 1
                        End While
                        ' IN INTERNATIONAL CALREVEL we never tell the CIS the locale so it sends in English
                        If Not IsNumeric(DateOfBirthMonth) Then
                            ' This second pass tries English names when the current culture's
                            ' names do not match. A month like "March" therefore resolves on a
                            ' server with a non-English culture.
                            monthNames = DateTimeFormatInfo.InvariantInfo.MonthNames ' Defaults to english
                            ' The index restarts for the second pass over the invariant culture's
                            ' names.
                            monthIndex = 0
                            While monthIndex < monthNames.Length
                                If (monthNames(monthIndex).ToLower() = DateOfBirthMonth.ToLower()) Then
                                    DateOfBirthMonth = monthIndex + 1
                                    Exit While
                                End If
                                monthIndex = monthIndex + 1
                            End While
                        End If
                    End If
                    ' When neither pass matched, the month is still a name. The date is not built,
                    ' and DateOfBirth stays Nothing.
                    If (IsNumeric(DateOfBirthMonth)) Then
                        ' Example: century "19", year "85", month "3", day "7" gives 19 * 100 + 85
                        ' = 1985, so the date is 7 March 1985. DateSerial rolls invalid days
                        ' forward instead of failing, so day 31 in month 2 lands in March.
                        LoyaltyMember.DateOfBirth = DateSerial(CInt(DateOfBirthCentury) * 100 + CInt(DateOfBirthYear), CInt(DateOfBirthMonth), CInt(DateOfBirthDay))
                    End If
                Catch e As Exception
                End Try
            End If

            ' Limitations are collected during the loop and attached only after every DataItem is
            ' read. This lets a Limitation item appear before or after the Recognition it refers
            ' to. Moving this call into the loop would lose limitations for recognitions that come
            ' later in the reply.
            PopulateMemberItemLimitations(LoyaltyMember, LimitationsList)

            ' The technical text wins over the user-friendly one when both are present.
            ResponseMsg = If(String.IsNullOrEmpty(ResponseDescBase), UserFriendlyErrorMessage, ResponseDescBase)

            ' The member is returned whatever ResponseCode says. Nothing comes back only from the
            ' load, MsgType and missing-ItemGroup exits.
            Return LoyaltyMember

        End Function

        ''' <summary>
        ''' Parses reference data. MembershipProgram, MemberLevel and CustomerRatingType items
        ''' become typed objects. Club becomes a typed object and also a generic property. Every
        ''' other DataItemType is stored through AddProperty. The MsgType is not checked here.
        ''' </summary>
        Public Shared Function LoadLoyaltyReferenceData(Msg As String, ByRef ResponseCode As Integer, ByRef ResponseMsg As String) As LoyaltyReferenceData

            Dim XmlDoc As New XmlDocument
            Dim Locator As Integer
            Dim Auxcode As Integer
            Dim MsgType As String
            Dim DataItemList As XmlNodeList
            Dim ParamList As XmlNodeList
            Dim DataItemElement As XmlElement
            Dim ParamElement As XmlElement
            ' This local shadows the shared ReferenceData field of the same name. The shared field
            ' is replaced only at the end, through the qualified MsgReader.ReferenceData.
            Dim ReferenceData As New LoyaltyReferenceData
            Dim LoyaltyRoot As XmlElement
            Dim IDParamName As String
            Dim ParamValue As String
            Dim NameParamName As String
            Dim ParamValueName As String
            Dim DefaultParamName As String
            Dim ParamValueDefault As String
            Dim ExtendedParamName As String
            Dim ParamValueExtended As String

            MsgType = ""
            ' ResponseMsg is never set on success here. Only the load-failure path writes it.
            ResponseCode = -1

            Try
                XmlDoc.XmlResolver = Nothing
                XmlDoc.LoadXml(Msg)
                LoyaltyRoot = XmlDoc.DocumentElement
            Catch ex As Exception
                ' Returns before the shared ReferenceData is touched, so a failed load keeps the
                ' data from the previous successful call.
                ResponseMsg = "Failed to load initial XML content. " & ex.Message
                Return Nothing
            End Try

            'Interprete the content of the file
            DataItemList = LoyaltyRoot.SelectNodes("DataItem")
            ' DataItems are handled one at a time in document order. Each one reaches exactly one
            ' of the branches below.
            For Locator = 0 To DataItemList.Count - 1
                If DataItemList(Locator).NodeType = XmlNodeType.Element Then
                    DataItemElement = DataItemList(Locator)
                    ' Holds this item's DataItemType. It drives both the typed branches and the
                    ' generic capture.
                    MsgType = DataItemElement.GetAttribute("DataItemType")
                    ' Fetched once per item and used by whichever branch handles it.
                    ParamList = DataItemElement.GetElementsByTagName("Param")

                    ' All captured names and values are reset for each DataItem, so one item's
                    ' params never carry into the next item's AddProperty call.
                    IDParamName = ""
                    ParamValue = ""
                    NameParamName = ""
                    ParamValueName = ""
                    ExtendedParamName = ""
                    ParamValueExtended = ""
                    DefaultParamName = ""
                    ParamValueDefault = ""
                    ' Type names here match in any case, unlike the typed branches of the generic
                    ' Select below, which lower-case first.
                    If String.Equals(MsgType, "MembershipProgram", StringComparison.OrdinalIgnoreCase) Then
                        Dim _program = New MembershipProgram()
                        ' For Each with As XmlElement casts each node in the list. The NodeType
                        ' test inside mirrors the other loops.
                        For Each programParam As XmlElement In ParamList
                            If programParam.NodeType = XmlNodeType.Element Then
                                Select Case programParam.GetAttribute("Name").ToLower()
                                    Case "membershipprogramid"
                                        ' Program fields are stored as raw text, except the
                                        ' renewal period.
                                        _program.Id = programParam.InnerText
                                    Case "clubid"
                                        _program.ClubId = programParam.InnerText
                                    Case "levelid"
                                        _program.LevelId = programParam.InnerText
                                    Case "activateitemcode"
                                        _program.ActivateItemId = programParam.InnerText
                                    Case "renewitemcode"
                                        _program.RenewItemId = programParam.InnerText
                                    Case "membershipprogramname"
                                        _program.Name = programParam.InnerText
                                    Case "renewalperiod"
                                        Dim period As Int32
                                        ' Cleared first, so a non-numeric period leaves Nothing
                                        ' rather than a value from an earlier param of the same
                                        ' item.
                                        _program.RenewalPeriod = Nothing
                                        ' RenewalPeriod is left as Nothing when the text is not a
                                        ' whole Int32.
                                        If Int32.TryParse(programParam.InnerText, period) Then _program.RenewalPeriod = period
                                    Case "renewalperiodunit"
                                        ' The unit is kept as raw text and is not checked against
                                        ' the period.
                                        _program.RenewalPeriodUnit = programParam.InnerText
                                End Select
                            End If
                        Next
                        ' A program is added even when none of its params matched.
                        ReferenceData.Programs.Add(_program)
                    ElseIf String.Equals(MsgType, "MemberLevel", StringComparison.OrdinalIgnoreCase) Then
                        ' A level reads its fields by exact param name. Unknown names are ignored,
                        ' and the level is added regardless.
                        Dim level = New MemberLevel()
                        For Each levelParam As XmlElement In ParamList
                            If levelParam.NodeType = XmlNodeType.Element Then
                                Select Case levelParam.GetAttribute("Name").ToLower()
                                    Case "levelid"
                                        level.LevelId = levelParam.InnerText
                                    Case "levelname"
                                        level.Name = levelParam.InnerText
                                    Case "clubid"
                                        level.ClubId = levelParam.InnerText
                                End Select
                            End If
                        Next
                        ReferenceData.Levels.Add(level)
                    ElseIf String.Equals(MsgType, "CustomerRatingType", StringComparison.OrdinalIgnoreCase) Then
                        ' A new parser is created for each CustomerRatingType item and given
                        ' ReferenceData together with this item's params. No generic property is
                        ' recorded for these items.
                        Dim parser = New MessageParsers.CustomerRatings.CustomerRatingsParser()
                        parser.ParseCustomerRatingType(ReferenceData, ParamList)
                    Else
                        If String.Equals(MsgType, "Club", StringComparison.OrdinalIgnoreCase) Then
                            ' Club items are built into a typed Club here and then also pass
                            ' through the generic capture below.
                            Dim club As New DataTypes.Club
                            Dim translations As IList(Of Translation) = New List(Of Translation)
                            Dim currentTranslation1 = New Translation()
                            Dim currentTranslation2 = New Translation()
                            Dim currentTranslation3 = New Translation()

                            For Each clubParam As XmlElement In ParamList
                                If clubParam.NodeType = XmlNodeType.Element Then
                                    Dim paramName As String = clubParam.GetAttribute("Name").ToLower()
                                    Select Case paramName
                                        Case "clubid"
                                            ' The club ID and name are stored as raw text.
                                            club.Id = clubParam.InnerText
                                        Case "clubname"
                                            club.Name = clubParam.InnerText
                                        Case "clubnamealtlang"
                                            club.NameAlt = clubParam.InnerText
                                            ' The first alternate name fills NameAlt and slot 1's
                                            ' text. For clubs, the language codes come from
                                            ' separate "languagealtlang" params rather than from
                                            ' code params named after the texts.
                                            currentTranslation1.Text = clubParam.InnerText
                                        Case "clubnamealtlang2"
                                            currentTranslation2.Text = clubParam.InnerText
                                        Case "clubnamealtlang3"
                                            currentTranslation3.Text = clubParam.InnerText
                                        Case "languageprimary"
                                            ' The primary language code is kept on the club
                                            ' itself, outside the translation list.
                                            club.PrimaryLanguageCode = clubParam.InnerText
                                        Case "languagealtlang"
                                            ' Slot 1's language code. Either this or the slot 1
                                            ' text keeps slot 1 in the list.
                                            currentTranslation1.LanguageCode = clubParam.InnerText
                                        Case "languagealtlang2"
                                            currentTranslation2.LanguageCode = clubParam.InnerText
                                        Case "languagealtlang3"
                                            currentTranslation3.LanguageCode = clubParam.InnerText
                                    End Select
                                End If
                            Next
                            If Not String.IsNullOrEmpty(currentTranslation1.LanguageCode) OrElse Not String.IsNullOrEmpty(currentTranslation1.Text) Then
                                translations.Add(currentTranslation1)
                            End If
                            If Not String.IsNullOrEmpty(currentTranslation2.LanguageCode) Then
                                translations.Add(currentTranslation2)
                            End If
                            If Not String.IsNullOrEmpty(currentTranslation3.LanguageCode) Then
                                translations.Add(currentTranslation3)
                            End If
                            ' Assigned even when the list is empty.
                            club.NameTranslations = translations
                            ' The Clubs list is created on first use, so it stays Nothing when the
                            ' reply has no Club items.
                            If ReferenceData.Clubs Is Nothing Then
                                ' Created only here, so the Clubs list stays Nothing until a Club
                                ' item is read.
                                ReferenceData.Clubs = New List(Of DataTypes.Club)
                            End If
                            ' Clubs are appended in document order.
                            ReferenceData.Clubs.Add(club)
                        End If ' Club
                        ' Club items fall through to this loop as well. So each club is stored
                        ' twice: once as a Club object and once as a generic property.
                        For Auxcode = 0 To ParamList.Count - 1
                            ' The same NodeType guard as the typed loops. The index Auxcode
                            ' matters in the positional branch below.
                            If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                                ParamElement = ParamList(Auxcode)
                                ' The DataItemType is tested again for every param. The chosen
                                ' case decides which param names fill the ID, name, extended and
                                ' default values.
                                Select Case MsgType.ToLower
                                    Case "preference"
                                        ' For a Preference, params are matched by name, so their
                                        ' order in the item does not matter.
                                        IDParamName = "preferenceid"
                                        NameParamName = "preferencename"
                                        ExtendedParamName = "preferencenamealtlang"
                                        ' The Default slot carries different things per type: the
                                        ' preference type ID for a Preference, and the maximum
                                        ' selection count for a PreferenceType.
                                        DefaultParamName = "preferencetypeid"
                                        ' Each If is separate, so a param fills only the value
                                        ' whose name it carries.
                                        If ParamElement.GetAttribute("Name").ToLower = IDParamName Then ParamValue = ParamElement.InnerText
                                        If ParamElement.GetAttribute("Name").ToLower = NameParamName Then ParamValueName = ParamElement.InnerText
                                        If ParamElement.GetAttribute("Name").ToLower = ExtendedParamName Then ParamValueExtended = ParamElement.InnerText
                                        If ParamElement.GetAttribute("Name").ToLower = DefaultParamName Then ParamValueDefault = ParamElement.InnerText
                                    Case "preferencetype"
                                        IDParamName = "preferencetypeid"
                                        NameParamName = "preferencetypename"
                                        ExtendedParamName = "preferencetypenamealtlang"
                                        ' For a PreferenceType, the Default value holds the
                                        ' maximum selection count.
                                        DefaultParamName = "preferencetypemaxselections"
                                        If ParamElement.GetAttribute("Name").ToLower = IDParamName Then ParamValue = ParamElement.InnerText
                                        If ParamElement.GetAttribute("Name").ToLower = NameParamName Then ParamValueName = ParamElement.InnerText
                                        If ParamElement.GetAttribute("Name").ToLower = ExtendedParamName Then ParamValueExtended = ParamElement.InnerText
                                        If ParamElement.GetAttribute("Name").ToLower = DefaultParamName Then ParamValueDefault = ParamElement.InnerText
                                    Case "timerange"
                                        ' A TimeRange has no extended or default param. Those stay
                                        ' empty from the reset, and the name slot receives the
                                        ' joined ValidDays text.
                                        IDParamName = "timerangeid"
                                        NameParamName = "validdays"
                                        If ParamElement.GetAttribute("Name").ToLower = IDParamName Then ParamValue = ParamElement.InnerText
                                        If Left(ParamElement.GetAttribute("Name").ToLower, 9) = "validdays" Then
                                            ' Qualifying ValidDays values are joined with "|". Two
                                            ' 10-character values A and B give "A|B", which is 21
                                            ' characters. Values of any other length are skipped.
                                            If ParamElement.InnerText.Length = 10 Then ParamValueName = ParamValueName & (IIf(ParamValueName <> "", "|", "") & ParamElement.InnerText)
                                        End If
                                    Case "club"
                                        ' For clubs, only the ID, name and first alternate name
                                        ' are captured. The other club params were used only by
                                        ' the typed Club above.
                                        IDParamName = "clubid"
                                        NameParamName = "clubname"
                                        ExtendedParamName = "clubnamealtlang"
                                        If ParamElement.GetAttribute("Name").ToLower = IDParamName Then ParamValue = ParamElement.InnerText
                                        If ParamElement.GetAttribute("Name").ToLower = NameParamName Then ParamValueName = ParamElement.InnerText
                                        If ParamElement.GetAttribute("Name").ToLower = ExtendedParamName Then ParamValueExtended = ParamElement.InnerText
                                    ' Any other DataItemType, including the MsgParamList status
                                    ' item, is captured by position. For a MsgParamList with
                                    ' ResponseCode "0" then ResponseDesc "OK", AddProperty
                                    ' receives ID name "responsecode", value "0", name
                                    ' "responsedesc" and name value "OK".
                                    Case Else
                                        ' In the generic case the meaning comes from position, not
                                        ' name. The first Param is the ID and the second the name,
                                        ' while the third gives only its value as the extended
                                        ' text. The third param's name is not kept. Reordering the
                                        ' params in the reply changes what is stored.
                                        Select Case Auxcode
                                            Case 0
                                                ' The first param's own Name becomes the ID name
                                                ' passed to AddProperty.
                                                IDParamName = ParamElement.GetAttribute("Name").ToLower
                                                ParamValue = ParamElement.InnerText
                                                ' ResponseCode is updated only when a generic
                                                ' DataItem's first param is named ResponseCode.
                                                ' Otherwise it stays -1 for the whole call, even
                                                ' when reference data loads.
                                                If IDParamName = "responsecode" Then
                                                    If IsNumeric(ParamValue) Then
                                                        ' Implicit conversion after the IsNumeric check, so
                                                        ' "0" gives 0 and "3.7" rounds to 4.
                                                        ResponseCode = ParamValue
                                                    Else
                                                        ' A non-numeric code resets to -1 even if an earlier
                                                        ' item set a value.
                                                        ResponseCode = -1
                                                    End If
                                                End If
                                            Case 1
                                                ' The second param's Name is kept as the name key,
                                                ' lower-cased.
                                                NameParamName = ParamElement.GetAttribute("Name").ToLower
                                                ParamValueName = ParamElement.InnerText
                                            Case 2
                                                ' Params after the third are read but not captured.
                                                ParamValueExtended = ParamElement.InnerText
                                        End Select
                                End Select
                            End If
                        Next

                        ' AddProperty runs once for every DataItem that reaches this branch,
                        ' including Club, and even when no param matched. In that case it receives
                        ' the empty strings set above.
                        ReferenceData.AddProperty(MsgType, IDParamName, ParamValue, NameParamName, ParamValueName, _
                                                  ParamValueExtended, DefaultParamName, ParamValueDefault)
                    End If
                End If
            Next

            ' Every call that gets past XML loading overwrites the shared ReferenceData, even if
            ' the reply carried no items. Until the first call it is Nothing.
            MsgReader.ReferenceData = ReferenceData
            ' The same object is returned and stored in the shared field.
            Return ReferenceData

        End Function

        ''' <summary>
        ''' Convenience overload. The user-friendly message is discarded.
        ''' </summary>
        Public Shared Function NextCardNumber(Msg As String, ByRef ResponseCode As Integer, ByRef ResponseMsg As String) As String
            ' Placeholder for the ByRef user-friendly text. It is dropped after the call.
            Dim UserFriendlyErrorMessage As String = String.Empty
            ' The caller's ResponseMsg is passed through as it is, so a value it held on entry can
            ' survive, as the full overload describes.
            Return NextCardNumber(Msg, ResponseCode, ResponseMsg, UserFriendlyErrorMessage)
        End Function

        ''' <summary>
        ''' Returns the CardNumber param, or "" when the reply has none. Returns Nothing when the
        ''' XML does not load. Params are read from every DataItem, and the last occurrence of a
        ''' name wins.
        ''' </summary>
        Public Shared Function NextCardNumber(Msg As String, ByRef ResponseCode As Integer, ByRef ResponseMsg As String, ByRef UserFriendlyErrorMessage As String) As String
            Dim XmlDoc As New XmlDocument
            Dim Locator As Integer
            Dim Auxcode As Integer
            Dim DataItemList As XmlNodeList
            Dim ParamList As XmlNodeList
            Dim DataItemElement As XmlElement
            Dim ParamElement As XmlElement
            Dim LoyaltyRoot As XmlElement
            Dim ParamName As String
            Dim ParamValue As String
            Dim CardNumber As String = ""

            ' Stays -1 unless a ResponseCode param appears. A non-numeric one also resets it to
            ' -1.
            ResponseCode = -1

            Try
                XmlDoc.XmlResolver = Nothing
                XmlDoc.LoadXml(Msg)
                LoyaltyRoot = XmlDoc.DocumentElement
            Catch ex As Exception
                ResponseMsg = "Failed to load initial XML content. " & ex.Message
                ' Nothing, rather than an empty string, signals an unreadable reply. An empty
                ' string means the reply loaded but had no CardNumber.
                Return Nothing
            End Try

            ' Every DataItem is scanned whatever its DataItemType.
            DataItemList = LoyaltyRoot.SelectNodes("DataItem")
            For Locator = 0 To DataItemList.Count - 1
                If DataItemList(Locator).NodeType = XmlNodeType.Element Then
                    DataItemElement = DataItemList(Locator)
                    ParamList = DataItemElement.GetElementsByTagName("Param")
                    ' ParamName and ParamValue are scratch values for each param. Results go
                    ' straight into the ByRef outputs and CardNumber.
                    ParamName = ""
                    ParamValue = ""
                    For Auxcode = 0 To ParamList.Count - 1
                        If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                            ParamElement = ParamList(Auxcode)
                            ParamName = ParamElement.GetAttribute("Name").ToLower
                            ParamValue = ParamElement.InnerText
                            Select Case ParamName
                                Case "responsecode"
                                    If IsNumeric(ParamValue) Then
                                        ' A later ResponseCode param overrides an earlier one, so
                                        ' "2" followed by "x" ends at -1.
                                        ResponseCode = ParamValue
                                    Else
                                        ResponseCode = -1
                                    End If
                                Case "responsedesc"
                                    ' Overwrites the caller's value only when the reply has a
                                    ' ResponseDesc.
                                    UserFriendlyErrorMessage = ParamValue
                                Case "responsedescbase"
                                    ' Written straight into the ByRef argument. The final step
                                    ' therefore cannot tell a message the caller passed in from a
                                    ' ResponseDescBase.
                                    ResponseMsg = ParamValue
                                Case "cardnumber"
                                    ' Any DataItem may carry the card number, and the last one
                                    ' wins.
                                    CardNumber = ParamValue
                            End Select
                        End If
                    Next
                End If
            Next

            ' ResponseMsg is not cleared on entry. An incoming non-empty value is treated like a
            ' ResponseDescBase and kept over ResponseDesc.
            ResponseMsg = If(Not String.IsNullOrEmpty(ResponseMsg), ResponseMsg, UserFriendlyErrorMessage)
            ' Returned whatever ResponseCode says. Callers get the code separately.
            Return CardNumber

        End Function

        ''' <summary>
        ''' Convenience overload. The error description is discarded.
        ''' </summary>
        Public Shared Sub TransPts(Msg As String, ByRef TransactionID As String, ByRef SequenceNo As String, ByRef PointID As String, ByRef ResponseCode As Integer, _
                                   ByRef ResponseMsg As String)
            ' Holder for the ByRef description, discarded on return.
            Dim ErrorDescription As String = String.Empty
            ' TransactionID, SequenceNo and PointID pass through by reference, so the caller sees
            ' the same updates as with the full overload.
            TransPts(Msg, TransactionID, SequenceNo, PointID, ResponseCode, ResponseMsg, ErrorDescription)
        End Sub

        ''' <summary>
        ''' Reads a points transaction reply. TransactionID, SequenceNo and PointID are written only
        ''' when their params appear, so the caller's values survive otherwise.
        ''' </summary>
        Public Shared Sub TransPts(Msg As String, ByRef TransactionID As String, ByRef SequenceNo As String, ByRef PointID As String, ByRef ResponseCode As Integer, _
                                   ByRef ResponseMsg As String, ByRef ErrorDescription As String)

            Dim XmlDoc As New XmlDocument
            Dim Locator As Integer
            Dim Auxcode As Integer
            Dim DataItemList As XmlNodeList
            Dim ParamList As XmlNodeList
            Dim DataItemElement As XmlElement
            Dim ParamElement As XmlElement
            Dim LoyaltyRoot As XmlElement
            Dim ParamName As String
            Dim ParamValue As String
            Dim ResponseDesc As String
            Dim ResponseDescBase As String

            ' Both descriptions start empty as locals, so the final message depends only on this
            ' reply, unlike ActivateMember and NextCardNumber, which read into ResponseMsg
            ' directly.
            ResponseCode = -1
            ResponseDesc = ""
            ResponseDescBase = ""

            Try
                XmlDoc.XmlResolver = Nothing
                XmlDoc.LoadXml(Msg)
                LoyaltyRoot = XmlDoc.DocumentElement
            Catch ex As Exception
                ResponseMsg = "Failed to load initial XML content. " & ex.Message
                ' On an unreadable reply the three transaction outputs keep the caller's values,
                ' and ErrorDescription is untouched.
                Return
            End Try

            DataItemList = LoyaltyRoot.SelectNodes("DataItem")
            For Locator = 0 To DataItemList.Count - 1
                If DataItemList(Locator).NodeType = XmlNodeType.Element Then
                    DataItemElement = DataItemList(Locator)
                    ParamList = DataItemElement.GetElementsByTagName("Param")
                    ParamName = ""
                    ParamValue = ""
                    For Auxcode = 0 To ParamList.Count - 1
                        If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                            ParamElement = ParamList(Auxcode)
                            ParamName = ParamElement.GetAttribute("Name").ToLower
                            ParamValue = ParamElement.InnerText
                            Select Case ParamName
                                Case "responsecode"
                                    If IsNumeric(ParamValue) Then
                                        ' The last ResponseCode param decides the code.
                                        ' Non-numeric text means -1.
                                        ResponseCode = ParamValue
                                    Else
                                        ResponseCode = -1
                                    End If
                                Case "responsedesc"
                                    ResponseDesc = ParamValue
                                Case "responsedescbase"
                                    ResponseDescBase = ParamValue
                                Case "transactionid"
                                    ' Each identifier is written only when its param is present. A
                                    ' repeated one keeps the last value in document order.
                                    TransactionID = ParamValue
                                Case "sequenceno"
                                    SequenceNo = ParamValue
                                Case "pointid"
                                    PointID = ParamValue
                            End Select
                        End If
                    Next
                End If
            Next

            ' On success ResponseMsg and ErrorDescription keep whatever the caller passed in.
            If ResponseCode = 0 Then
                ' Any code other than 0, including the -1 for a reply with no ResponseCode, falls
                ' through to set the messages.
                Return
            End If


            ' ErrorDescription always gets ResponseDesc. ResponseMsg prefers ResponseDescBase and
            ' falls back to ResponseDesc.
            If String.IsNullOrEmpty(ResponseDescBase) Then
                ' With no ResponseDescBase, both outputs get the same ResponseDesc, which may be
                ' empty.
                ResponseMsg = ResponseDesc
                ErrorDescription = ResponseDesc
            Else
                ResponseMsg = ResponseDescBase
                ErrorDescription = ResponseDesc
            End If

        End Sub

        ''' <summary>
        ''' Reads the compact form yyyyMMdd, optionally followed by HH, mm and ss. A value of 8
        ''' characters gives midnight of that day, 10 adds the hour, 12 the minutes and 14 the
        ''' seconds. Nothing, fewer than 8 characters, or any part that fails to convert returns
        ''' NullDate.
        ''' </summary>
        Friend Shared Function CDateFromString(DateIn As String) As DateTime
            ' The Try maps every conversion or range failure to NullDate, so this function does
            ' not throw.
            Try
                Dim OutDate As DateTime
                ' Checked before Length, which cannot be read on Nothing.
                If DateIn Is Nothing Then Return NullDate
                If DateIn.Length >= 8 Then
                    ' Characters 0-3, 4-5 and 6-7 become year, month and day through CShort.
                    ' Letters in any slot fail conversion, and a month of "13" or a day of "32"
                    ' makes the DateTime constructor throw; both land in the Catch. A 9-character
                    ' value reads only the date.
                    OutDate = New DateTime(CShort(DateIn.Substring(0, 4)), CShort(DateIn.Substring(4, 2)), CShort(DateIn.Substring(6, 2)))
                Else : Return NullDate
                End If
                ' Time parts are added rather than built into the constructor. An hour of "25"
                ' therefore moves the result one day forward plus one hour instead of failing.
                If DateIn.Length >= 10 Then OutDate = OutDate.AddHours(CDbl(DateIn.Substring(8, 2)))
                ' Minutes come from characters 10-11. A value of 12 or 13 characters stops after
                ' this step.
                If DateIn.Length >= 12 Then OutDate = OutDate.AddMinutes(CDbl(DateIn.Substring(10, 2)))
                ' Seconds come from characters 12-13. A 14-character value whose last six
                ' characters are "093045" adds 9 hours, 30 minutes and 45 seconds, and anything
                ' beyond 14 characters is ignored.
                If DateIn.Length >= 14 Then OutDate = OutDate.AddSeconds(CDbl(DateIn.Substring(12, 2)))
                ' Assigning to the function name sets the return value without leaving the Try.
                CDateFromString = OutDate
            Catch ex As Exception
                ' Every failure, including a day beyond the month's length, returns the sentinel
                ' rather than a partial date.
                CDateFromString = NullDate
            End Try
        End Function

        ''' <summary>
        ''' Maps the NullDate sentinel to Nothing. A reply that really says 1900-01-01 also comes
        ''' back as Nothing.
        ''' </summary>
        Friend Shared Function CDateNullableFromString(dateIn As String) As DateTime?
            ' Goes through the same parser, so every rule for short or bad input applies.
            Dim date1 = CDateFromString(dateIn)
            ' Value equality against a newly built sentinel. A parsed result of midnight on
            ' 1900-01-01 therefore also maps to Nothing.
            If date1 = NullDate Then Return Nothing
            Return date1
        End Function

        ''' <summary>
        ''' Convenience overload. The user-friendly message is discarded.
        ''' </summary>
        Public Shared Sub ActivateMember(Msg As String, ByRef ResponseCode As Integer, ByRef ResponseMsg As String)
            ' Holder for the ByRef user-friendly message, dropped on return.
            Dim UserFriendlyErrorMessage As String = String.Empty
            ' The caller's ResponseMsg passes through by reference, so its incoming value can
            ' survive as the full overload describes.
            ActivateMember(Msg, ResponseCode, ResponseMsg, UserFriendlyErrorMessage)
        End Sub

        ''' <summary>
        ''' Reads an activation reply. Only the code and the two descriptions are taken from it.
        ''' </summary>
        Public Shared Sub ActivateMember(Msg As String, ByRef ResponseCode As Integer, ByRef ResponseMsg As String, ByRef UserFriendlyErrorMessage As String)
            Dim XmlDoc As New XmlDocument
            Dim Locator As Integer
            Dim Auxcode As Integer
            Dim DataItemList As XmlNodeList
            Dim ParamList As XmlNodeList
            Dim DataItemElement As XmlElement
            Dim ParamElement As XmlElement
            Dim LoyaltyRoot As XmlElement
            Dim ParamName As String
            Dim ParamValue As String

            ' ResponseMsg is not reset here. See the final step.
            ResponseCode = -1

            Try
                XmlDoc.XmlResolver = Nothing
                XmlDoc.LoadXml(Msg)
                LoyaltyRoot = XmlDoc.DocumentElement
            Catch ex As Exception
                ResponseMsg = "Failed to load initial XML content. " & ex.Message
                ' UserFriendlyErrorMessage keeps the caller's value on this path.
                Return
            End Try

            DataItemList = LoyaltyRoot.SelectNodes("DataItem")
            For Locator = 0 To DataItemList.Count - 1
                If DataItemList(Locator).NodeType = XmlNodeType.Element Then
                    DataItemElement = DataItemList(Locator)
                    ParamList = DataItemElement.GetElementsByTagName("Param")
                    ParamName = ""
                    ParamValue = ""
                    For Auxcode = 0 To ParamList.Count - 1
                        If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                            ParamElement = ParamList(Auxcode)
                            ParamName = ParamElement.GetAttribute("Name").ToLower
                            ParamValue = ParamElement.InnerText
                            Select Case ParamName
                                Case "responsecode"
                                    If IsNumeric(ParamValue) Then
                                        ' The last ResponseCode param decides. Non-numeric text
                                        ' sets -1.
                                        ResponseCode = ParamValue
                                    Else
                                        ResponseCode = -1
                                    End If
                                Case "responsedesc"
                                    ' ResponseDesc is stored as the user-friendly message on
                                    ' success and on failure alike.
                                    UserFriendlyErrorMessage = ParamValue
                                Case "responsedescbase"
                                    ' ResponseDescBase is written straight into ResponseMsg.
                                    ResponseMsg = ParamValue
                            End Select
                        End If
                    Next
                End If
            Next

            ' ResponseMsg is not cleared on entry. A value passed in is kept when the reply has no
            ' ResponseDescBase.
            If String.IsNullOrEmpty(ResponseMsg) Then
                ' Unlike Response and TransPts, this fallback runs on success too, so a successful
                ' reply with only a ResponseDesc puts that text in ResponseMsg.
                ResponseMsg = UserFriendlyErrorMessage
            End If

        End Sub

        ''' <summary>
        ''' Convenience overload. The user-friendly message is discarded.
        ''' </summary>
        Public Shared Sub Response(Msg As String, ByRef ResponseCode As Integer, ByRef ResponseMsg As String)
            ' Holder for the ByRef user-friendly message, dropped on return.
            Dim UserFriendlyErrorMessage As String = String.Empty
            ' Passes the caller's ResponseMsg by reference, so on success it keeps the value it
            ' came in with.
            Response(Msg, ResponseCode, ResponseMsg, UserFriendlyErrorMessage)
        End Sub

        ''' <summary>
        ''' Reads a plain status reply. UserFriendlyErrorMessage is set whenever ResponseDesc is
        ''' present, even on success.
        ''' </summary>
        Public Shared Sub Response(Msg As String, ByRef ResponseCode As Integer, ByRef ResponseMsg As String, ByRef UserFriendlyErrorMessage As String)

            Dim XmlDoc As New XmlDocument
            Dim Locator As Integer
            Dim Auxcode As Integer
            Dim DataItemList As XmlNodeList
            Dim ParamList As XmlNodeList
            Dim DataItemElement As XmlElement
            Dim ParamElement As XmlElement
            Dim LoyaltyRoot As XmlElement
            Dim ParamName As String
            Dim ParamValue As String
            Dim ResponseDescBase As String

            ' A reply with no ResponseCode param ends at -1 and takes the message path below.
            ResponseCode = -1

            Try
                XmlDoc.XmlResolver = Nothing
                XmlDoc.LoadXml(Msg)
                LoyaltyRoot = XmlDoc.DocumentElement
            Catch ex As Exception
                ResponseMsg = "Failed to load initial XML content. " & ex.Message
                ' On an unreadable reply UserFriendlyErrorMessage is left as the caller passed it.
                Return
            End Try

            ' Kept local, so ResponseMsg is untouched until the final choice.
            ResponseDescBase = ""
            DataItemList = LoyaltyRoot.SelectNodes("DataItem")
            For Locator = 0 To DataItemList.Count - 1
                If DataItemList(Locator).NodeType = XmlNodeType.Element Then
                    DataItemElement = DataItemList(Locator)
                    ParamList = DataItemElement.GetElementsByTagName("Param")
                    ParamName = ""
                    ParamValue = ""
                    For Auxcode = 0 To ParamList.Count - 1
                        If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                            ParamElement = ParamList(Auxcode)
                            ParamName = ParamElement.GetAttribute("Name").ToLower
                            ParamValue = ParamElement.InnerText
                            Select Case ParamName
                                Case "responsecode"
                                    If IsNumeric(ParamValue) Then
                                        ' The last ResponseCode param decides. Non-numeric text
                                        ' sets -1.
                                        ResponseCode = ParamValue
                                    Else
                                        ResponseCode = -1
                                    End If
                                Case "responsedesc"
                                    ' Written on success and on failure whenever ResponseDesc is
                                    ' present.
                                    UserFriendlyErrorMessage = ParamValue
                                Case "responsedescbase"
                                    ' Held only locally. It reaches ResponseMsg only on failure.
                                    ResponseDescBase = ParamValue
                            End Select
                        End If
                    Next
                End If
            Next

            ' On success ResponseMsg keeps the caller's value.
            If ResponseCode = 0 Then
                Return
            End If

            ' Example: code 3 with ResponseDesc "Card locked" and no ResponseDescBase gives
            ' ResponseMsg "Card locked". A ResponseDescBase of "ERR_LOCK" in the same reply would
            ' give "ERR_LOCK" instead.
            ResponseMsg = If(Not String.IsNullOrEmpty(ResponseDescBase), ResponseDescBase, UserFriendlyErrorMessage)

        End Sub

        ''' <summary>
        ''' Returns the LoyaltyTransNo param, or "" when absent, and Nothing when the XML does not
        ''' load. ResponseMsg takes ResponseDesc only; no ResponseDescBase is read.
        ''' </summary>
        Public Shared Function ValidateRecognition(Msg As String, ByRef ResponseCode As Integer, ByRef ResponseMsg As String) As String
            Dim XmlDoc As New XmlDocument
            Dim Locator As Integer
            Dim Auxcode As Integer
            Dim DataItemList As XmlNodeList
            Dim ParamList As XmlNodeList
            Dim DataItemElement As XmlElement
            Dim ParamElement As XmlElement
            Dim LoyaltyRoot As XmlElement
            Dim ParamName As String
            Dim ParamValue As String
            Dim ReturnValue As String = ""

            ' Stays -1 unless a ResponseCode param is read.
            ResponseCode = -1

            Try
                XmlDoc.XmlResolver = Nothing
                XmlDoc.LoadXml(Msg)
                LoyaltyRoot = XmlDoc.DocumentElement
            Catch ex As Exception
                ResponseMsg = "Failed to load initial XML content. " & ex.Message
                ' Nothing on an unreadable reply. An empty string comes back when the reply loaded
                ' but had no LoyaltyTransNo.
                Return Nothing
            End Try

            DataItemList = LoyaltyRoot.SelectNodes("DataItem")
            For Locator = 0 To DataItemList.Count - 1
                If DataItemList(Locator).NodeType = XmlNodeType.Element Then
                    DataItemElement = DataItemList(Locator)
                    ParamList = DataItemElement.GetElementsByTagName("Param")
                    ParamName = ""
                    ParamValue = ""
                    For Auxcode = 0 To ParamList.Count - 1
                        If ParamList(Auxcode).NodeType = XmlNodeType.Element Then
                            ParamElement = ParamList(Auxcode)
                            ParamName = ParamElement.GetAttribute("Name").ToLower
                            ParamValue = ParamElement.InnerText
                            Select Case ParamName
                                Case "responsecode"
                                    If IsNumeric(ParamValue) Then
                                        ' The last ResponseCode param decides. Non-numeric text
                                        ' sets -1.
                                        ResponseCode = ParamValue
                                    Else
                                        ResponseCode = -1
                                    End If
                                Case "responsedesc"
                                    ' Only ResponseDesc is read, and it is written straight into
                                    ' ResponseMsg. Without it, the caller's value stays.
                                    ResponseMsg = ParamValue
                                Case "loyaltytransno"
                                    ' The last LoyaltyTransNo in the reply wins.
                                    ReturnValue = ParamValue
                            End Select
                        End If
                    Next
                End If
            Next

            ' Returned whatever the code. The caller checks ResponseCode separately.
            Return ReturnValue

        End Function

        ''' <summary>
        ''' Builds one RecognitionUpdate for each DataItem whose DataItemType is exactly
        ''' "RecognitionUpdate", taking every field from the Value attribute of the Param with the
        ''' matching Name. Other DataItems are skipped, and a reply with none gives an empty array.
        ''' A DataItem or Param without the attribute being read makes .Value fail on Nothing.
        ''' </summary>
        Public Shared Function LoadDataItemsOfTypeRecognitionUpdates(msg As String) As IEnumerable(Of RecognitionUpdate)
            ' XDocument.Parse has no Try around it. Malformed XML throws to the caller instead of
            ' setting a response message as the other readers do.
            Dim xmlDocument = XDocument.Parse(msg)

            ' Unlike the other readers, each value comes from the Param's Value attribute, not its
            ' inner text. Names and the DataItemType match with exact case. Every one of the
            ' twelve names must appear exactly once in each RecognitionUpdate item, because Single
            ' throws when one is missing or repeated. ToArray runs the query here, so those errors
            ' surface inside this call.
            Return xmlDocument.Root.Elements("DataItem").Where(Function(e) String.Compare(e.Attribute("DataItemType").Value, "RecognitionUpdate") = 0).Select(Function(e) e.Elements("Param").Select(Function(p) New With {.Name = p.Attribute("Name").Value, .Value = p.Attribute("Value").Value})).Select(Function(params) New RecognitionUpdate() With {.RecognitionName = params.Where(Function(p) String.Compare(p.Name, "RecognitionName") = 0).Single().Value, .RecognitionNameAltLang = params.Where(Function(p) String.Compare(p.Name, "RecognitionNameAltLang") = 0).Single().Value, .Message = params.Where(Function(p) String.Compare(p.Name, "Message") = 0).Single().Value, .MessageAltLang = params.Where(Function(p) String.Compare(p.Name, "MessageAltLang") = 0).Single().Value, .QtyToTake = params.Where(Function(p) String.Compare(p.Name, "QtyToTake") = 0).Single().Value, .RecognitionExpires = params.Where(Function(p) String.Compare(p.Name, "RecognitionExpires") = 0).Single().Value, .RecognitionStatus = params.Where(Function(p) String.Compare(p.Name, "RecognitionStatus") = 0).Single().Value, .CardNumber = params.Where(Function(p) String.Compare(p.Name, "CardNumber") = 0).Single().Value, .MemberID = params.Where(Function(p) String.Compare(p.Name, "MemberID") = 0).Single().Value, .MemberFullName = params.Where(Function(p) String.Compare(p.Name, "MemberFullName") = 0).Single().Value, .ClubName = params.Where(Function(p) String.Compare(p.Name, "ClubName") = 0).Single().Value, .Barcode = params.Where(Function(p) String.Compare(p.Name, "Barcode") = 0).Single().Value}).ToArray()
        End Function

        ''' <summary>
        ''' Searches all descendants for a Param whose Name matches exactly. Returns Nothing when
        ''' there is none. Throws when more than one matches, or when a Param has no Name attribute.
        ''' </summary>
        Private Shared Function GetParamElementValue(nameAttributeValue As String, parentElement As XElement) As String
            ' Descendants reaches Params at any depth. Every Param visited must have a Name
            ' attribute, since .Value is read on each before the compare.
            Dim element = parentElement.Descendants("Param").SingleOrDefault(Function(e) String.Compare(e.Attribute("Name").Value, nameAttributeValue) = 0)
            If element IsNot Nothing Then
                ' XElement.Value returns the element's text content, not a Value attribute, unlike
                ' LoadDataItemsOfTypeRecognitionUpdates.
                Return element.Value
            End If
            ' An absent Param gives Nothing rather than an empty string.
            Return Nothing
        End Function

        ''' <summary>
        ''' Attaches each limitation to every matching concession, ticket type, discount, advance
        ''' booking and advance seating of the member.
        ''' </summary>
        Private Shared Sub PopulateMemberItemLimitations(ByVal ltyMember As LoyaltyMember, ByVal limitations As IEnumerable(Of RecognitionLimitation))
            ' Limitations are applied in reply order. Each one is checked against all five
            ' recognition lists.
            For Each limitation As RecognitionLimitation In limitations
                Dim recognitionId As String = limitation.RecognitionId
                ' Empty sequence numbers became 0 through the same IIf rule in both the
                ' recognition and limitation parsing, so the two sides match on 0.
                Dim sequenceNumber As Integer = limitation.SequenceNumber
                ' A limitation attaches only to items whose RecognitionID and SequenceNumber both
                ' match. The same recognition listed twice with sequence numbers 1 and 2 therefore
                ' gets separate limitation sets. A missing or empty sequence number on either side
                ' counts as 0.
                Dim concessions = ltyMember.ConcessionList().Cast(Of LoyaltyItem)().Where(Function(loyaltyItem) (loyaltyItem.RecognitionID = recognitionId) AndAlso (loyaltyItem.SequenceNumber = sequenceNumber))
                ' Concessions and discounts tag the limitation with the Purchase time type.
                AddLimitationToLoyaltyItems(limitation, concessions, RecognitionLimitation.LimitationTimeType.Purchase)

                Dim ticketTypes = ltyMember.TicketTypeList().Cast(Of LoyaltyItem)().Where(Function(loyaltyItem) (loyaltyItem.RecognitionID = recognitionId) AndAlso (loyaltyItem.SequenceNumber = sequenceNumber))
                ' Ticket types use the Session time type.
                AddLimitationToLoyaltyItems(limitation, ticketTypes, RecognitionLimitation.LimitationTimeType.Session)

                Dim discounts = ltyMember.DiscountList().Cast(Of LoyaltyItem)().Where(Function(loyaltyItem) (loyaltyItem.RecognitionID = recognitionId) AndAlso (loyaltyItem.SequenceNumber = sequenceNumber))
                AddLimitationToLoyaltyItems(limitation, discounts, RecognitionLimitation.LimitationTimeType.Purchase)

                ' The advance lists are projected with DirectCast instead of Cast. Either way, the
                ' items are treated as LoyaltyItem for matching.
                Dim advanceBookings = ltyMember.AdvanceBookingList().Select(Function(loyaltyItem) DirectCast(loyaltyItem, LoyaltyItem)).Where(Function(loyaltyItem) (loyaltyItem.RecognitionID = recognitionId) AndAlso (loyaltyItem.SequenceNumber = sequenceNumber))
                ' Advance bookings and advance seatings use the None time type.
                AddLimitationToLoyaltyItems(limitation, advanceBookings, RecognitionLimitation.LimitationTimeType.None)

                Dim advanceSeatings = ltyMember.AdvanceSeatingList().Select(Function(loyaltyItem) DirectCast(loyaltyItem, LoyaltyItem)).Where(Function(loyaltyItem) (loyaltyItem.RecognitionID = recognitionId) AndAlso (loyaltyItem.SequenceNumber = sequenceNumber))
                AddLimitationToLoyaltyItems(limitation, advanceSeatings, RecognitionLimitation.LimitationTimeType.None)
            Next
        End Sub

        ''' <summary>
        ''' The time type is set on the limitation before it is added to each matched item. An empty
        ''' sequence of items leaves it as it was.
        ''' </summary>
        Private Shared Sub AddLimitationToLoyaltyItems(ByVal limitation As RecognitionLimitation, ByVal loyaltyItems As IEnumerable(Of LoyaltyItem), ByVal timeType As RecognitionLimitation.LimitationTimeType)
            ' The lazy LINQ queries passed in are evaluated here, against the lists as they stand.
            For Each loyaltyItem As LoyaltyItem In loyaltyItems
                ' The same limitation object is shared by every matching item across all five
                ' lists, and TimeType is set on that one object. A limitation that matches a
                ' concession and then an advance booking ends with None, and the concession sees
                ' that value too.
                limitation.TimeType = timeType
                loyaltyItem.RecognitionLimitations.Add(limitation)
            Next
        End Sub

    End Class
End Namespace
