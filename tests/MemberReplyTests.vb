''' <summary>
''' Tests check how MsgReader turns member replies into member lists and LoyaltyMember objects, and
''' how LoyaltyMember's query methods choose ticket types, concessions, discounts, advance bookings
''' and seatings. Each test builds a reply with the Reply and Item helpers, loads it, then asserts
''' on the returned values. Recognitions are chosen by item group or RecogType, then narrowed by
''' Limitation entries, ValidDays windows, earliest and latest dates, and the expired-member flag.
''' Sorting, price types and display prices are checked last.
''' </summary>
Public Class MemberReplyTests

    ''' <summary>
    ''' Returns only the loaded member and drops the code and message, so tests using it cannot see
    ''' why a load gave Nothing.
    ''' </summary>
    Private Shared Function Load(msg As String) As LoyaltyMember
        Dim code As Integer
        Dim message As String = ""
        Return MsgReader.LoadMemberData(msg, code, message)
    End Function

    ''' <summary>
    ''' Every recognition gets ItemNumber "I" plus its id and DisplayRecognition "Y". The pairs in
    ''' more are appended after these, so repeating a name gives the item two Params of that name,
    ''' as the seating test does with DisplayRecognition "N".
    ''' </summary>
    Private Shared Function Recognition(group As String, id As String, ParamArray more As String()) As XElement
        Return Item("Recognition", {"ItemGroup", group, "RecogID", id, "ItemNumber", "I" & id, "DisplayRecognition", "Y"}.Concat(more).ToArray())
    End Function

    ''' <summary>
    ''' Keeps reply order, so each assertion on its result checks order as well as membership. The
    ''' ids come from ItemNumber, so recognition 11 shows as "I11".
    ''' </summary>
    Private Shared Function Names(items As IEnumerable) As String()
        Return items.Cast(Of LoyaltyItem)().Select(Function(i) i.CalrevelID).ToArray()
    End Function

    <Fact>
    Public Sub LoadMemberList_SortsByLastThenFirstName_AndRejectsBadReplies()
        Dim code As Integer
        Dim message As String = ""
        ' The three MbrDetails arrive as Lee Bob, Adams Zed, Lee Ann and must come back sorted by
        ' last name, then first name.
        Dim list = MsgReader.LoadMemberList(Reply("MbrList",
            Item("MsgParamList", "ResponseCode", "0", "ResponseDesc", "ok"),
            Item("MbrDetails", "MemberLastName", "Lee", "MemberFirstName", "Bob", "CardNumber", "C2"),
            Item("MbrDetails", "MemberLastName", "Adams", "MemberFirstName", "Zed", "Member_Expires", "20271231"),
            Item("MbrDetails", "MemberLastName", "Lee", "MemberFirstName", "Ann")), code, message)
        Assert.Equal(0, code)
        Assert.Equal({"Adams Zed", "Lee Ann", "Lee Bob"}, list.Cast(Of MemberDetails)().Select(Function(m) m.LastName & " " & m.FirstName))
        ' Member_Expires "20271231" is read as yyyyMMdd; Adams is index 0 only after sorting.
        Assert.Equal(New Date(2027, 12, 31), list(0).DefaultClubExpiryDate.Value)
        ' C2 was sent first but is third after sorting, so each field stays with its own entry.
        Assert.Equal("C2", list(2).CardNumber)

        ' Malformed XML yields Nothing, code -1 and a load-failure message, not an exception.
        Assert.Null(MsgReader.LoadMemberList("<oops", code, message))
        Assert.Equal(-1, code)
        Assert.StartsWith("Failed to load initial XML content.", message)
        ' Well-formed XML with the wrong MsgType is rejected, and the message names the type
        ' received.
        Assert.Null(MsgReader.LoadMemberList(Reply("MbrData"), code, message))
        Assert.Equal("Invalid Loyalty Message Type: MbrData", message)
    End Sub

    <Fact>
    Public Sub LoadMemberData_ReadsEveryPartOfTheMember()
        Dim code As Integer
        Dim message As String = ""
        Dim friendly As String = ""
        Dim member = MsgReader.LoadMemberData(Reply("MbrData",
            Item("MsgParamList", "ResponseCode", "0", "ResponseDesc", "Welcome", "ResponseDescBase", "OK", "MembershipID", "1001",
                 "MemberFullName", "Ann Lee", "Member_BirthdayDate", "7", "Member_BirthdayMonth", "3", "Member_CenturyOfBirth", "19",
                 "Member_YearOfBirth", "85", "MemberWishToReceiveEmail", " y ", "Member_Activated", "Y", "Member_PreferredComplexID", "5",
                 "Member_MailingFrequency", "weekly", "DisplayHTMLAltLang", "Hola", "DisplayHTMLAltLangCode", "es", "DisplayHTMLAltLang2", "dropped"),
            Item("Balance", "BalanceTypeID", "1", "BalanceTypeDesc", "Points", "QtyAvailable", "250", "BalanceTypeDescAltLang", "Puntos",
                 "BalanceTypeDescAltLangCode", "es", "BalanceTypeDescAltLang2", "Punkte", "BalanceTypeDescAltLangCode2", "de", "RedemptionRate", "1.5"),
            Item("Message", "MessageFormat", "HTML", "Message", "<p>Hi</p>", "ResponseReq", "Y", "ResponseList", "Yes^~^No||Maybe"),
            Item("Card", "Card_CardNumber", "6001"),
            Item("GenreID", "Genre_ID", "G1"),
            Item("PreferenceID", "Preference_ID", "P1"),
            Item("ExpiryPoints", "ExpireOn", "20270101", "PointsExpiring", "40", "BalanceTypeID", "1"),
            Item("ComplexID", "Person_ComplexID", " 4 "),
            Item("ComplexID", "Person_ComplexID", " 5 "),
            Item("MbrDetails", "MembershipID", "1001", "Member_ClubName", "Gold", "ExpiryDate", "20271231"),
            Recognition("Box Office", "11"),
            Recognition("Concession", "12"),
            Recognition("Discounts", "13"),
            Recognition("Box", "14", "RecogType", "Advance Booking", "ExtraAdvanceBookingTime", "30"),
            Recognition("Other", "15", "RecogType", "Advance Seating", "ExtraAdvanceBookingTime", "60"),
            Recognition("Other", "16")), code, message, friendly)

        ' The message argument takes ResponseDescBase and the extra friendly argument takes
        ' ResponseDesc.
        Assert.Equal(0, code)
        Assert.Equal("OK", message)
        Assert.Equal("Welcome", friendly)
        Assert.Equal("Ann Lee", member.FullName)
        ' Day 7, month 3, century 19 and year 85 combine into 7 March 1985.
        Assert.Equal(New Date(1985, 3, 7), member.DateOfBirth)
        ' " y " counts as yes despite its spaces and lower case.
        Assert.True(member.SendNewsletter)
        Assert.True(member.MembershipActivated)
        ' "weekly" is returned capitalised as "Weekly".
        Assert.Equal("Weekly", member.MailingFrequency)
        ' DisplayHTMLAltLang2 has no matching code param, so only the es translation is kept.
        Assert.Equal("es:Hola", member.DisplayHTMLTranslations.Select(Function(t) t.LanguageCode & ":" & t.Text).Single())

        Dim balance As BalanceType = member.BalanceList(0)
        Assert.Equal(250D, balance.PointsRemaining)
        Assert.Equal(1.5D, balance.RedemptionRate)
        ' AltLang pairs with AltLangCode and AltLang2 with AltLangCode2, in that order.
        Assert.Equal({"es:Puntos", "de:Punkte"}, balance.NameTranslations.Select(Function(t) t.LanguageCode & ":" & t.Text))

        Dim msg As Message = member.MessageList(0)
        Assert.Equal("<p>Hi</p>", msg.DisplayHTML)
        ' With MessageFormat HTML the text goes to DisplayHTML and MessageText stays empty.
        Assert.Equal("", msg.MessageText)
        Assert.True(msg.IsQuestion AndAlso msg.ResponseRequired)
        ' "Yes^~^No||Maybe" splits on both "^~^" and "||", giving three options.
        Assert.Equal({"Yes", "No", "Maybe"}, msg.ResponseOptionList.Cast(Of String)())

        Assert.Equal("6001", CType(member.CardList(0), LoyaltyCard).CardNumber)
        Assert.Equal("G1", CType(member.GenreList(0), Favourite).FavouriteID)
        Assert.Equal("P1", CType(member.PreferenceList(0), Favourite).FavouriteID)
        Assert.Equal(40D, CType(member.ExpiryPointsList(0), ExpiryPoints).PointsExpiring)
        ' Complex ids " 4 " and " 5 " are trimmed, and only 5, which matches
        ' Member_PreferredComplexID, is the favourite.
        Assert.Equal({"4:False", "5:True"}, member.PreferredComplexList.Cast(Of PreferredComplex)().Select(Function(c) c.ComplexID & ":" & c.IsFavourite))
        Assert.Equal("Gold", member.Memberships.Single().ClubName)
        Assert.Equal(New Date(2027, 12, 31), member.Memberships.Single().ExpiryDate)

        ' Group "Box Office" gives ticket types, "Concession" concessions and "Discounts"
        ' discounts. Recognitions 14 to 16 are in other groups and appear in none of these three
        ' lists.
        Assert.Equal({"I11"}, Names(member.GetTicketTypeListAll()))
        Assert.Equal({"I12"}, Names(member.GetConcessionListForSaleTime(Date.Now)))
        Assert.Equal({"I13"}, Names(member.GetDiscountListForSaleTime(Date.Now)))
        ' Recognition 14 sits in group "Box", so its RecogType, not its group, puts it in the
        ' advance booking list.
        Assert.Equal(30, member.GetAdvanceBookingListForMember().Single().AdvanceBookingTimeInMinutes)
        ' The 60 comes from recognition 15, an Advance Seating entry in group "Other".
        Assert.Equal(60, member.GetMaxAdvanceSeatingTimeInMins())
    End Sub

    <Fact>
    Public Sub LoadMemberData_DateOfBirthFromMonthName_AndFavouriteAddedWhenNotListed()
        ' Month "march" is matched by name regardless of case, and century 20 with year 01 gives
        ' 2001.
        Dim member = Load(Reply("MbrData", Item("MsgParamList", "Member_BirthdayDate", "31", "Member_BirthdayMonth", "march",
            "Member_CenturyOfBirth", "20", "Member_YearOfBirth", "01", "Member_PreferredComplexID", "9"),
            Item("ComplexID", "Person_ComplexID", "4")))
        Assert.Equal(New Date(2001, 3, 31), member.DateOfBirth)
        ' The preferred complex 9 is not among the ComplexID items, so it is appended as the
        ' favourite after complex 4.
        Assert.Equal({"4:False", "9:True"}, member.PreferredComplexList.Cast(Of PreferredComplex)().Select(Function(c) c.ComplexID & ":" & c.IsFavourite))

        Dim noMonth = Load(Reply("MbrData", Item("MsgParamList", "Member_BirthdayDate", "31", "Member_BirthdayMonth", "Smarch",
            "Member_CenturyOfBirth", "20", "Member_YearOfBirth", "01")))
        ' An unrecognised month name leaves the date of birth unset rather than failing the load.
        Assert.Equal(Nothing, noMonth.DateOfBirth)
    End Sub

    <Fact>
    Public Sub LoadMemberData_ErrorPathsGiveNothingWithTheirMessage()
        Dim code As Integer
        Dim message As String = ""
        Assert.Null(MsgReader.LoadMemberData("not xml", code, message))
        Assert.StartsWith("Failed to load initial XML content.", message)
        Assert.Null(MsgReader.LoadMemberData(Reply("MbrList"), code, message))
        Assert.Equal("Invalid Loyalty Message Type: MbrList", message)
        ' The reply gets past the type check, but a Recognition without ItemGroup makes the whole
        ' load fail with code -1 and a message naming the param and the entity.
        Assert.Null(MsgReader.LoadMemberData(Reply("ActivateResp", Item("MsgParamList", "ResponseCode", "0"), Item("Recognition", "RecogID", "1")), code, message))
        Assert.Equal(-1, code)
        Assert.Equal("Invalid Loyalty Message Content: The 'ItemGroup' param is missing from the Recognition entity.", message)
    End Sub

    <Fact>
    Public Sub TicketTypes_LimitationBeforeItsRecognitionChecksSiteCinemaMovieFormatAndSessionDates()
        ' The Limitation comes before the Recognition it targets and still applies to it. Cinemas
        ' has a space after its comma, and Formats has none.
        Dim member = Load(Reply("MbrData",
            Item("Limitation", "RecogID", "11", "Site", "S1", "Cinemas", "OP1, OP2", "Movie", "F1", "Formats", "2D,IMAX",
                 "DateFrom", "20260601", "DateTo", "20260630"),
            Recognition("Box Office", "11"),
            Recognition("Box Office", "12")))
        Dim session As New Date(2026, 6, 10, 19, 0, 0)
        ' The sale date falls after DateTo, yet the first assertion offers I11, so the limitation
        ' dates are compared with the session date.
        Dim sale As New Date(2026, 7, 10)
        Dim offered = Function(s As Date, site As String, op As String, movie As String, format As String) _
            Names(member.GetTicketTypeListForMember(s, sale, site, op, movie, format, LoyaltyMember.SortType.None))

        ' OP2 matches although it follows ", " in the Cinemas list.
        Assert.Equal({"I11", "I12"}, offered(session, "S1", "OP2", "F1", "IMAX"))
        ' Empty site, operator, movie and format skip those checks, so only the session date is
        ' tested.
        Assert.Equal({"I11", "I12"}, offered(session, "", "", "", ""))
        ' The next four calls each change one filter to a value the limitation lacks; I11 drops
        ' out each time, while I12, which has no limitation, stays.
        Assert.Equal({"I12"}, offered(session, "S2", "OP2", "F1", "IMAX"))
        Assert.Equal({"I12"}, offered(session, "S1", "OP3", "F1", "IMAX"))
        Assert.Equal({"I12"}, offered(session, "S1", "OP2", "F2", "IMAX"))
        Assert.Equal({"I12"}, offered(session, "S1", "OP2", "F1", "3D"))
        Assert.Equal({"I12"}, offered(New Date(2026, 5, 31, 23, 0, 0), "S1", "OP2", "F1", "IMAX"))
        ' Midnight on 1 July falls after DateTo 20260630, so the range ends with 30 June.
        Assert.Equal({"I12"}, offered(New Date(2026, 7, 1), "S1", "OP2", "F1", "IMAX"))
    End Sub

    <Fact>
    Public Sub ValidDaysWindowsAndEarliestAndLatestDates()
        ' The third ValidDays value is malformed and is ignored rather than failing the load.
        ' Recognition 12's earliest time carries hours, while its latest is a bare date.
        Dim member = Load(Reply("MbrData",
            Recognition("Box Office", "11", "ValidDays1", "1517002200", "ValidDays2", "6711001300", "ValidDays3", "bad"),
            Recognition("Box Office", "12", "EarliestDateTimeAvailable", "20260601120000", "LatestDateTimeAvailable", "20261231")))
        Dim monday As New Date(2026, 6, 1)
        ' 1 June 2026 is a Monday. At 18:00 the first window admits I11, and I12 is within its
        ' dates.
        Assert.Equal({"I11", "I12"}, Names(member.GetTicketTypeListForSessionTime(monday.AddHours(18))))
        ' By 22:01 the first window no longer admits I11.
        Assert.Equal({"I12"}, Names(member.GetTicketTypeListForSessionTime(monday.AddHours(22).AddMinutes(1))))
        ' Six days on, a Sunday at 13:00, the second window admits I11.
        Assert.Equal({"I11", "I12"}, Names(member.GetTicketTypeListForSessionTime(monday.AddDays(6).AddHours(13))))
        ' The day before, at 12:00, I12 is still before its earliest time of 1 June 12:00.
        Assert.Equal({"I11"}, Names(member.GetTicketTypeListForSessionTime(New Date(2026, 5, 31, 12, 0, 0))))
        ' 23:59 on 31 December is still within I12's date-only latest, so that date covers the
        ' whole day; I11 is outside both windows.
        Assert.Equal({"I12"}, Names(member.GetTicketTypeListForSessionTime(New Date(2026, 12, 31, 23, 59, 0))))
        ' On 1 January 2027, I12 is past its latest date and I11 is outside its windows, so
        ' nothing is offered.
        Assert.Empty(Names(member.GetTicketTypeListForSessionTime(New Date(2027, 1, 1, 12, 0, 0))))
    End Sub

    <Fact>
    Public Sub Concessions_ExpiredMembersBypassTheirTimeCheck_DiscountsDoNot()
        ' An earliest date this far ahead makes an item unavailable at any sale time used here.
        Dim later = "20990101"
        Dim member = Load(Reply("MbrData",
            Recognition("Concessions", "12", "EarliestDateTimeAvailable", later, "Recognition_ExpiredMembers", "True"),
            Recognition("Concessions", "13", "EarliestDateTimeAvailable", later),
            Recognition("Discount", "14", "EarliestDateTimeAvailable", later, "Recognition_ExpiredMembers", "True"),
            Recognition("Discount", "15"),
            Item("Limitation", "RecogID", "16", "Site", "S1", "DateFrom", "20260601"),
            Recognition("Concessions", "16"),
            Item("Limitation", "RecogID", "17", "Site", "S1", "DateTo", "20260601"),
            Recognition("Discount", "17")))
        Dim sale As New Date(2026, 6, 10)
        Dim filters As New GetConcessionListFilters With {.SaleDateTime = sale, .CinemaSite = "S1", .CinemaOperator = "OP1"}
        ' I12 passes despite its future earliest date because Recognition_ExpiredMembers is True;
        ' I13 lacks the flag and drops out. I16 passes its S1 limitation, whose DateFrom is before
        ' the sale.
        Assert.Equal({"I12", "I16"}, Names(member.GetConcessionListForMember(filters)))
#Disable Warning BC40000
        ' The older overload is called with its obsolete warning suppressed; at site S2, I16's S1
        ' limitation removes it.
        Assert.Equal({"I12"}, Names(member.GetConcessionListForMember(sale, "S2", LoyaltyMember.SortType.None)))
#Enable Warning BC40000
        ' With only a sale time, I16 is still offered.
        Assert.Equal({"I12", "I16"}, Names(member.GetConcessionListForSaleTime(sale)))
        ' Discount I14 has the expired-member flag but stays out, so the bypass applies to
        ' concessions only. I17's DateTo is before the 10 June sale.
        Assert.Equal({"I15"}, Names(member.GetDiscountListForMember(sale, "S1", LoyaltyMember.SortType.None)))
        ' A sale on 1 May is before I17's DateTo, so discount limitation dates are compared with
        ' the sale date.
        Assert.Equal({"I15", "I17"}, Names(member.GetDiscountListForMember(New Date(2026, 5, 1), "S1", LoyaltyMember.SortType.None)))
        ' Here I17 is offered even though the 10 June sale is past its limitation's DateTo.
        Assert.Equal({"I15", "I17"}, Names(member.GetDiscountListForSaleTime(sale)))
    End Sub

    <Fact>
    Public Sub AdvanceBookingsAndSeatings_FollowTheirLimitations()
        Dim member = Load(Reply("MbrData",
            Item("Limitation", "RecogID", "21", "Site", "S1", "DateTo", "20000101"),
            Recognition("Box Office", "21", "RecogType", "Advance Booking", "ExtraAdvanceBookingTime", "30"),
            Recognition("Box Office", "22", "RecogType", "Advance Seating", "ExtraAdvanceBookingTime", "30"),
            Item("Limitation", "RecogID", "23", "Movie", "F1"),
            Recognition("Box Office", "23", "RecogType", "Advance Seating", "ExtraAdvanceBookingTime", "90", "DisplayRecognition", "N")))
        ' Called with no arguments, the list includes I21 although its limitation's DateTo is long
        ' past.
        Assert.Equal({"I21"}, Names(member.GetAdvanceBookingListForMember()))
        ' Giving site S2 removes I21, whose limitation allows only S1.
        Assert.Empty(member.GetAdvanceBookingListForMember("S2", "", "", ""))
        ' I23 is still listed although its Params say DisplayRecognition both "Y" and "N".
        Assert.Equal({"I22", "I23"}, Names(member.GetAdvanceSeatingListForMember()))
        ' Movie F2 removes I23, whose limitation allows only F1.
        Assert.Equal({"I22"}, Names(member.GetAdvanceSeatingListForMember("", "", "F2", "")))
        ' The maximum of 90 comes from I23, despite its movie limitation.
        Assert.Equal(90, member.GetMaxAdvanceSeatingTimeInMins())
        ' With no seating recognitions the maximum is 0, not an error.
        Assert.Equal(0, Load(Reply("MbrData")).GetMaxAdvanceSeatingTimeInMins())
    End Sub

    <Fact>
    Public Sub ExpirySort_PutsDatedItemsFirstAndTiesBySequence()
        Dim member = Load(Reply("MbrData",
            Recognition("Box Office", "11", "LatestDateTimeAvailable", "20990201"),
            Recognition("Box Office", "12"),
            Recognition("Box Office", "13", "LatestDateTimeAvailable", "20990101", "Recognition_SequenceNo", "2"),
            Recognition("Box Office", "14", "LatestDateTimeAvailable", "20990101", "Recognition_SequenceNo", "1")))
        Dim session As New Date(2026, 6, 1)
        ' Dated items come first, earliest first: I14 and I13 (20990101) before I11 (20990201).
        ' The tie is broken by Recognition_SequenceNo ascending, so 1 comes before 2, and undated
        ' I12 comes last.
        Assert.Equal({"I14", "I13", "I11", "I12"}, Names(member.GetTicketTypeListForMember(session, session, "", "", "", "", LoyaltyMember.SortType.ExpiryDate)))
        ' SortType.None keeps the reply order.
        Assert.Equal({"I11", "I12", "I13", "I14"}, Names(member.GetTicketTypeListForMember(session, session, "", "", "", "", LoyaltyMember.SortType.None)))
    End Sub

    <Fact>
    Public Sub PriceTypesAndDisplayPrices_AndDefaultBalance()
        Dim member = Load(Reply("MbrData",
            Item("Balance", "BalanceTypeID", "1"),
            Item("Balance", "BalanceTypeID", "2", "BalanceDefault", "Y"),
            Recognition("Concessions", "11", "PriceType", "% Off", "PriceValue", "15"),
            Recognition("Concessions", "12", "PriceType", "$off", "PriceValue", "1.5"),
            Recognition("Concessions", "13", "PriceType", "Price To Use", "PriceValue", "5"),
            Recognition("Concessions", "14", "PriceType", "ConvertToPoints", "PriceValue", "5"),
            Recognition("Concessions", "15", "PriceType", "mystery", "PriceValue", "5")))
        Dim items = member.GetConcessionListForSaleTime(Date.Now).Cast(Of LoyaltyItem)().ToList()
        ' Spelling and case vary ("% Off", "$off"), and an unrecognised type maps to Unknown.
        Assert.Equal({PriceType.PercentOff, PriceType.DollarOff, PriceType.PriceToUse, PriceType.ConvertPriceToPoints, PriceType.Unknown}, items.Select(Function(i) i.ItemPriceType))
        ' For a base price of 12: 15% off gives 10.2, 1.5 off gives 10.5, Price To Use gives 5,
        ' ConvertToPoints gives 0, and Unknown returns 12 unchanged.
        Assert.Equal({10.2D, 10.5D, 5D, 0D, 12D}, items.Select(Function(i) i.CalcDisplayPrice(12D)))
        ' 12.5 less 15% is 10.625, which is kept whole when 3 is passed.
        Assert.Equal(10.625D, items(0).CalcDisplayPrice(12.5D, 3))
        ' The balance flagged BalanceDefault "Y" is chosen, even though it is listed second.
        Assert.Equal("2", member.GetDefaultBalanceType().BalanceTypeID)
        ' If no balance is flagged, the result is Nothing rather than the first balance.
        Assert.Null(Load(Reply("MbrData", Item("Balance", "BalanceTypeID", "1"))).GetDefaultBalanceType())
    End Sub

End Class
