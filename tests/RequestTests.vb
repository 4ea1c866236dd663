Imports Calrevel.GalvoLor.MessageBuilders
Imports Calrevel.GalvoLor.RequestParameters
Imports Calrevel.GalvoLor.DataTypes.CustomerRatings

''' <summary>
''' Builds each kind of loyalty request through MsgBuilder, the request-parameter factories and the
''' customer-rating builders, then compares the result with exact expected text. Each check covers
''' RequestType, the pipe-delimited RequestDelimParams string, the data-item nodes or
''' MsgParamListParameters. Several tests reuse one builder for successive builds, so the later
''' assertions also show that each build replaces the earlier output rather than appending to it.
''' Member hands out a fresh LoyaltyMember on every call, so changes made in one test never reach
''' another. The expected strings fix pair order, flag spellings such as Y/N and YES/NO, and the
''' fourteen-digit year-to-second date layout.
''' </summary>
Public Class RequestTests

    ''' <summary>
    ''' Returns a new instance on each call with member M1, card C1, club 2 and first name Ann, so
    ''' callers may mutate it freely.
    ''' </summary>
    Private Shared Function Member() As LoyaltyMember
        Return New LoyaltyMember With {.MemberID = "M1", .CardNumber = "C1", .ClubID = "2", .FirstName = "Ann"}
    End Function

    <Fact>
    Public Sub MemberSearch_WritesSetCriteriaAndReturnFormat()
        Dim builder As New MsgBuilder
        Dim search As New MemberSearchDetails With {.FirstName = "Ann", .LastName = "Lee", .ReturnFormatOption = MemberSearchReturnFormat.WEB}
        ' With WEB chosen, the ReturnFormat pair follows the two name criteria, and the expected
        ' string holds only the fields that were set.
        builder.BuildMemberSearch(search)
        Assert.Equal("MBRSEARCH", builder.RequestType)
        Assert.Equal("|MemberFirstName|Ann|MemberLastName|Lee|ReturnFormat|WEB|", builder.RequestDelimParams)
        ' Building must leave the search object's chosen format untouched.
        Assert.Equal(MemberSearchReturnFormat.WEB, search.ReturnFormatOption)

        ' DEFAULTFORMAT drops the ReturnFormat pair entirely, and the rebuilt string fully
        ' replaces the one from the first build.
        search.ReturnFormatOption = MemberSearchReturnFormat.DEFAULTFORMAT
        builder.BuildMemberSearch(search)
        Assert.Equal("|MemberFirstName|Ann|MemberLastName|Lee|", builder.RequestDelimParams)
        Assert.Equal(MemberSearchReturnFormat.DEFAULTFORMAT, search.ReturnFormatOption)
    End Sub

    <Fact>
    Public Sub ActivateMember_SendsNullsOnlyOnUpdate()
        Dim builder As New MsgBuilder
        Dim m = Member()
        ' The birth date splits into four fields: day 7 padded to 07, month 3 unpadded, century 19
        ' and two-digit year 85 from 1985.
        m.DateOfBirth = New Date(1985, 3, 7)
        ' With the flag True no field is sent as the literal NULL, and the language tag is the
        ' final pair after AnonymousMembership N.
        builder.BuildActivateMember(m, True, "en")
        Assert.Equal("ACTIVATE", builder.RequestType)
        Assert.DoesNotContain("NULL", builder.RequestDelimParams)
        Assert.Contains("|MemberBirthdayDate|07|MemberBirthdayMonth|3|MemberCenturyOfBirth|19|MemberYearOfBirth|85|", builder.RequestDelimParams)
        Assert.EndsWith("|AnonymousMembership|N|LangIETFCode|en|", builder.RequestDelimParams)

        ' With the flag False, unset fields of a fresh member are sent as NULL, including the
        ' birthday fields, and the string opens with MemberAddress1, CardNumber, MemberTown.
        builder.BuildActivateMember(Member(), False)
        Assert.StartsWith("|MemberAddress1|NULL|CardNumber|C1|MemberTown|NULL|", builder.RequestDelimParams)
        Assert.Contains("|MemberBirthdayDate|NULL|", builder.RequestDelimParams)
    End Sub

    <Fact>
    Public Sub ActivateMemberSubNodes_WriteGenresPreferencesAndComplexes()
        ' One entry goes into each of the three lists, so each node is expected to hold exactly
        ' one parameter line.
        Dim m = Member()
        m.GenreList.Add(New Favourite With {.FavouriteID = "G1"})
        m.PreferenceList.Add(New Favourite With {.FavouriteID = "P1"})
        m.PreferredComplexList.Add(New PreferredComplex With {.ComplexID = "5"})
        Dim builder As New MsgBuilder
        ' The default call writes all three node kinds, rendering favourites as GenreID= or
        ' PreferenceID= and complexes as ComplexID=.
        builder.BuildActivateMemberSubNodes(m)
        Assert.Equal({"GenreID=G1"}, Params(builder.RequestDataItemNodes, "MemberPreferredGenres"))
        Assert.Equal({"PreferenceID=P1"}, Params(builder.RequestDataItemNodes, "MemberPreferredPreferences"))
        Assert.Equal({"ComplexID=5"}, Params(builder.RequestDataItemNodes, "MemberPreferredComplexes"))

        ' False for the middle flag leaves the preferences node with no entries, while genres and
        ' complexes are rebuilt with the same content.
        builder.BuildActivateMemberSubNodes(m, True, False, True)
        Assert.Equal({"GenreID=G1"}, Params(builder.RequestDataItemNodes, "MemberPreferredGenres"))
        Assert.Empty(Params(builder.RequestDataItemNodes, "MemberPreferredPreferences"))
        Assert.Equal({"ComplexID=5"}, Params(builder.RequestDataItemNodes, "MemberPreferredComplexes"))
    End Sub

    <Fact>
    Public Sub ActivateMembership_SendsIdAndFlag()
        Dim builder As New MsgBuilder
        ' This string overload produces ACTIVATEMEMBERSHIP rather than ACTIVATE, and writes the
        ' Boolean as its text False instead of a Y/N letter.
        builder.BuildActivateMember("M1", False, "en")
        Assert.Equal("ACTIVATEMEMBERSHIP", builder.RequestType)
        Assert.Equal("|MembershipID|M1|Activated|False|LangIETFCode|en|", builder.RequestDelimParams)
    End Sub

    <Fact>
    Public Sub ValidateMembership_SendsMemberFields()
        Dim builder As New MsgBuilder
        ' The trailing arguments are sales channel, user ID and mode. POSType leads with an empty
        ' value, unset member strings give empty pairs, and MemberPickUpComplexID defaults to 0.
        builder.BuildValidateMembership(Member(), "WWW", "U1", "Create")
        Assert.Equal("VALIDATEMEMBERSHIP", builder.RequestType)
        Assert.StartsWith("|POSType||UserID|U1|SalesChannel|WWW|MemberFirstName|Ann|", builder.RequestDelimParams)
        Assert.EndsWith("|CardNumber|C1|ClubID|2|MemberUsername||MemberPassword||MemberPickUpComplexID|0|MemberExternalID||MemberItemID||Mode|Create|", builder.RequestDelimParams)
    End Sub

    <Fact>
    Public Sub ReturnMember_ByModeAndParams()
        Dim builder As New MsgBuilder
        ' The mode string chooses which keys the positional values fill; MEMBERID maps them to
        ' MemberID then ClubID, and the channel is written last.
        Assert.True(builder.BuildReturnMember("MEMBERID", {"M1", "2"}, "WWW"))
        Assert.Equal("RETURNMBR", builder.RequestType)
        Assert.Equal("|MemberID|M1|ClubID|2|SalesChannel|WWW|", builder.RequestDelimParams)
        ' In CardNumber mode the empty second value gives no pair, the third value becomes
        ' LangIETFCode, and a Nothing channel drops SalesChannel.
        Assert.True(builder.BuildReturnMember("CardNumber", {"C1", "", "en"}, Nothing))
        Assert.Equal("|CardNumber|C1|LangIETFCode|en|", builder.RequestDelimParams)
        ' EMAIL mode writes lower-case email and password keys, skips the empty third value, and
        ' adds LangIETFCode before SalesChannel.
        Assert.True(builder.BuildReturnMember("EMAIL", {"a@b.c", "pw", "", "en"}, "KIOSK"))
        Assert.Equal("|email|a@b.c|password|pw|LangIETFCode|en|SalesChannel|KIOSK|", builder.RequestDelimParams)
        ' Failure is reported only through the False result, here for USERNAME with one value and
        ' for an empty value array, not by an exception.
        Assert.False(builder.BuildReturnMember("USERNAME", {"bob"}, "WWW"))
        Assert.False(builder.BuildReturnMember("MEMBERID", {}, "WWW"))
    End Sub

    <Fact>
    Public Sub ReturnMember_FromEachFactory()
        Dim builder As New MsgBuilder
        ' Each factory fixes its identifying keys, and ReturnMemberMode values are written by enum
        ' name in a Mode pair after the others.
        builder.BuildReturnMember(ReturnMemberRequestParameters.FromUserNamePasswordFactory("bob", "pw", "2", "WWW", ReturnMemberMode.NameOnly))
        Assert.Equal("RETURNMBR", builder.RequestType)
        Assert.Equal("|username|bob|password|pw|ClubID|2|SalesChannel|WWW|Mode|NameOnly|", builder.RequestDelimParams)
        ' Several modes are joined with ^~^, and Nothing for club and channel drops both of those
        ' pairs.
        builder.BuildReturnMember(ReturnMemberRequestParameters.FromEmailPasswordFactory("a@b.c", "pw", Nothing, Nothing, returnMemberModes:={ReturnMemberMode.NameOnly, ReturnMemberMode.AdvanceBooking}))
        Assert.Equal("|email|a@b.c|password|pw|Mode|NameOnly^~^AdvanceBooking|", builder.RequestDelimParams)
        ' With no mode given, the factory writes DefaultMode.
        builder.BuildReturnMember(ReturnMemberRequestParameters.FromMemberIdFactory("42", "7", "W"))
        Assert.Equal("|MemberID|42|ClubID|7|SalesChannel|W|Mode|DefaultMode|", builder.RequestDelimParams)
        ' In this factory's output LangIETFCode comes after Mode.
        builder.BuildReturnMember(ReturnMemberRequestParameters.FromCardNumberFactory("C1", Nothing, Nothing, customerLanguageTag:="en"))
        Assert.Equal("|CardNumber|C1|Mode|DefaultMode|LangIETFCode|en|", builder.RequestDelimParams)
    End Sub

    <Fact>
    Public Sub ReturnReferenceData_AsksForCustomerRatingsAsExtraData()
        Dim builder As New MsgBuilder
        ' Setting CustomerRatings adds ExtraData=CustomerRating to MsgParamListParameters, not to
        ' the delimited string. The language pair is keyed customerLanguageTag here rather than
        ' LangIETFCode.
        builder.BuildReturnReferenceData("WWW", "POS", "en", New LoyaltyReferenceDataExtraData With {.CustomerRatings = True})
        Assert.Equal("RTNBASEDATA", builder.RequestType)
        Assert.Equal("|SalesChannel|WWW|POSType|POS|customerLanguageTag|en|", builder.RequestDelimParams)
        Assert.Equal("CustomerRating", builder.MsgParamListParameters("ExtraData"))

        ' A second builder starts with an empty parameter list. A Nothing channel drops
        ' SalesChannel, and omitting extra data leaves the list empty.
        Dim plain As New MsgBuilder
        plain.BuildReturnReferenceData(Nothing, "POS")
        Assert.Equal("|POSType|POS|", plain.RequestDelimParams)
        Assert.Empty(plain.MsgParamListParameters)
    End Sub

    <Fact>
    Public Sub ReturnTransactions_SendsRangeAndModeLetter()
        Dim builder As New MsgBuilder
        ' The from-value 2026-01-02 03:04:05 becomes 20260102030405, the Nothing end value writes
        ' no dateto, and TransactionDetail becomes mode letter M.
        builder.BuildReturnTransactions(ReturnMemberTransactionsParameters.FromDateRangeFactory("M1", New Date(2026, 1, 2, 3, 4, 5), Nothing, ReturnMemberTransactionsMode.TransactionDetail, 10, "en"))
        Assert.Equal("RETURNMBRTRANS", builder.RequestType)
        Assert.Equal("|MembershipID|M1|Quantity|10|mode|M|datefrom|20260102030405|LangIETFCode|en|", builder.RequestDelimParams)
    End Sub

    <Fact>
    Public Sub ReturnTransactions_MapsEveryModeToItsLetter()
        ' The checks cover only these five mode-to-letter pairs; the map is written out by hand,
        ' not derived from the enum.
        Dim letters As New Dictionary(Of ReturnMemberTransactionsMode, String) From {
            {ReturnMemberTransactionsMode.RedemptionHistory, "R"}, {ReturnMemberTransactionsMode.SummaryHistory, "S"},
            {ReturnMemberTransactionsMode.PointsEarned, "B"}, {ReturnMemberTransactionsMode.TransactionDetail, "M"},
            {ReturnMemberTransactionsMode.TransactionDetailWithPointsPromotion, "V"}}
        For Each pair In letters
            Assert.Contains("|mode|" & pair.Value & "|", ReturnMemberTransactionsParameters.FromDateRangeFactory("M1", Nothing, Nothing, pair.Key).BuildParameterString())
        Next
        ' With no mode and no quantity, the string carries Quantity 0 and no mode pair, and only
        ' the end value is written, as dateto.
        Assert.Equal("|MembershipID|M1|Quantity|0|dateto|20260101000000|", ReturnMemberTransactionsParameters.FromDateRangeFactory("M1", Nothing, New Date(2026, 1, 1)).BuildParameterString())
        ' An undefined mode value of 99 must raise some exception when the string is built.
        Assert.ThrowsAny(Of Exception)(Function() ReturnMemberTransactionsParameters.FromDateRangeFactory("M1", Nothing, Nothing, CType(99, ReturnMemberTransactionsMode)).BuildParameterString())
    End Sub

    <Fact>
    Public Sub ManualRecognitions_ByIdCardAndRedeem()
        Dim builder As New MsgBuilder
        ' The ID and card variants share one request type and differ only in the key written.
        builder.BuildManualRecognitionWithId("M1")
        Assert.Equal("MANUALRECOGNITION", builder.RequestType)
        Assert.Equal("|MembershipID|M1|", builder.RequestDelimParams)
        builder.BuildManualRecognitionWithCardNumber("C1")
        Assert.Equal("|CardNumber|C1|", builder.RequestDelimParams)

        ' Redeem puts just MembershipID in the delimited string and the item details in one Item
        ' node. The fourth argument, Nothing, still appears as an empty ItemClass=, while the
        ' second Nothing leaves no trace.
        builder.BuildRedeemManualRecognition("M1", Nothing, "Concessions", Nothing, "P1", 2, "11", "3")
        Assert.Equal("REDEEMMANUALRECOGNITION", builder.RequestType)
        Assert.Equal("|MembershipID|M1|", builder.RequestDelimParams)
        Assert.Equal({"ItemGroup=Concessions,ItemClass=,ItemCode=P1,Qty=2,RecognitionId=11,ComplexId=3"}, Params(builder.RequestDataItemNodes, "Item"))
    End Sub

    <Fact>
    Public Sub MemberRating_ByCardNumber()
        Dim builder As New MsgBuilder
        ' The rating 4 and film ID precede the two flags, which are written as Y/N.
        builder.BuildMemberRating(MemberRatingRequestParameters.FromCardNumberFactory("C1", "F1", 4, True, False))
        Assert.Equal("MEMBERRATING", builder.RequestType)
        Assert.Equal("|CardNumber|C1|MovieID|F1|MovieRating|4|FacebookLiked|Y|Tweeted|N|", builder.RequestDelimParams)
        ' A Nothing film and rating drop MovieID and MovieRating, while both flags are still
        ' written.
        builder.BuildMemberRating(MemberRatingRequestParameters.FromMembershipIdFactory("M1", Nothing, Nothing, False, True))
        Assert.Equal("|MembershipID|M1|FacebookLiked|N|Tweeted|Y|", builder.RequestDelimParams)
    End Sub

    <Fact>
    Public Sub TransferMember_BetweenClubs()
        Dim builder As New MsgBuilder
        ' The arguments fill MemberID, NewClubID and NewCardNumber in that order.
        builder.BuildTransferMember("M1", "3", "C9")
        Assert.Equal("TRANSFERMEMBER", builder.RequestType)
        Assert.Equal("|MemberID|M1|NewClubID|3|NewCardNumber|C9|", builder.RequestDelimParams)
    End Sub

    <Fact>
    Public Sub TransPts_FromBothFactories()
        Dim builder As New MsgBuilder
        ' Every supplied value is written in a fixed order. The midnight date gives
        ' 20260102000000, True becomes YES, and 10D prints as 10 with no fraction.
        builder.BuildTransPts(PointsTransactionRequestParameters.FromDefaultFactory("M1", "C1", New Date(2026, 1, 2), "L1", "T9", "P1", "PT", "PS", "PR", "PM", 10D, True, 3, "note"))
        Assert.Equal("TRANSPTS", builder.RequestType)
        Assert.Equal("|MemberID|M1|MemberCardNumber|C1|TransactionDate|20260102000000|LocationCode|L1|TransNo|T9|PointID|P1|PointTypeCode|PT|PointSourceCode|PS|PointReportingTypeCode|PR|PointMetaDataCode|PM|Points|10|CheckAlreadyGiven|YES|BalanceTypeID|3|ManualNote|note|", builder.RequestDelimParams)
        ' The build runs inside UnderCommaCulture, yet the expected 10.5 keeps a period. A Nothing
        ' date and empty strings drop their pairs, and False prints as NO.
        UnderCommaCulture(Sub() builder.BuildTransPts(PointsTransactionRequestParameters.FromBalanceTypeFactory("M1", 2, Nothing, 10.5D, "T", "", "", "", "")))
        Assert.Equal("|MemberID|M1|PointTypeCode|T|Points|10.5|CheckAlreadyGiven|NO|BalanceTypeID|2|", builder.RequestDelimParams)
    End Sub

    <Fact>
    Public Sub NextCardNumber_PlainAndWithParameters()
        Dim builder As New MsgBuilder
        ' The parameterless overload leaves RequestDelimParams as the bare empty string, with no
        ' enclosing pipes.
        builder.BuildGetNextCardNumber()
        Assert.Equal("GETNEXTCARDNUMBER", builder.RequestType)
        Assert.Equal("", builder.RequestDelimParams)
        builder.BuildGetNextCardNumber(GetNextCardNumberRequestParameters.FromDefaultFactory(3, "ACT", "en"))
        Assert.Equal("|ClubID|3|ActivateItemCode|ACT|LangIETFCode|en|", builder.RequestDelimParams)
        ' Each Nothing argument removes its own pair, so the string shrinks from three pairs to
        ' two here and to one on the next call.
        builder.BuildGetNextCardNumber(GetNextCardNumberRequestParameters.FromDefaultFactory(Nothing, "ACT", "en"))
        Assert.Equal("|ActivateItemCode|ACT|LangIETFCode|en|", builder.RequestDelimParams)
        builder.BuildGetNextCardNumber(GetNextCardNumberRequestParameters.FromDefaultFactory(Nothing, Nothing, "en"))
        Assert.Equal("|LangIETFCode|en|", builder.RequestDelimParams)
    End Sub

    <Fact>
    Public Sub ValidateAndVoidRecognition()
        Dim builder As New MsgBuilder
        ' The empty seventh and tenth arguments and the default Date in the last one write no
        ' pair, yet a zero ValueRequested is still sent. SessionTime is written as 20260102193000.
        builder.BuildValidateRecognition("C1", 5, 11, 2, 0, "TKT1", "", "TICKETS", "F1", "", New Date(2026, 1, 2, 19, 30, 0), New Date)
        Assert.Equal("VALIDATERECOGNITION", builder.RequestType)
        Assert.Equal("|CardNumber|C1|TransNo|5|RecognitionID|11|QuantityRequested|2|ValueRequested|0|ItemNumber|TKT1|ItemClass|TICKETS|MovieId|F1|SessionTime|20260102193000|", builder.RequestDelimParams)
        builder.BuildVoidRecognition(9)
        Assert.Equal("VOIDRECOGNITION", builder.RequestType)
        Assert.Equal("|LoyaltyTransNo|9|", builder.RequestDelimParams)
    End Sub

    <Fact>
    Public Sub VoucherPrintFailed_ForAllBarcodes()
        Dim builder As New MsgBuilder
        ' This variant writes the literal ALL in place of individual barcodes.
        builder.BuildVoucherPrintFailedAll(5)
        Assert.Equal("NOTIFYVOUCHERPRINTFAILED", builder.RequestType)
        Assert.Equal("|TransNo|5|Barcodes|ALL|", builder.RequestDelimParams)
    End Sub

    <Fact>
    Public Sub TransUpdate_WritesEveryItemInOneDataNode()
        Dim trans As New LoyaltyTransaction With {.MembershipID = "M1", .CardNumber = "C1", .TransactionNo = 7, .BookingId = "B1"}
        ' The ticket, concession and discount items each drive different totals and node fields.
        trans.TransItems.Add(New LoyaltyTransactionTicket With {.ItemCode = "T1", .QtyTaken = 2, .FilmID = "F1", .ItemValue = 25D, .ItemTaxValue = 2D, .Showtime = New Date(2026, 1, 2, 19, 30, 0)})
        trans.TransItems.Add(New LoyaltyTransactionConc With {.ItemCode = "P1", .QtyTaken = 1, .ItemValue = 4.5D, .RecognitionID = 11})
        trans.TransItems.Add(New LoyaltyTransactionDiscount With {.ItemCode = "D1", .QtyTaken = 1, .ItemValue = 3D})
        Dim builder As New MsgBuilder
        ' Ticket value 25 and tax 2 come from the ticket and concession value 4.5 from the
        ' concession, with tax 0. The counts are 2 and 1 from QtyTaken, and the discount's 3 is
        ' added to neither total.
        UnderCommaCulture(Sub() builder.BuildTransUpdate(trans))

        Assert.Equal("TRANSUPD", builder.RequestType)
        Assert.Contains("|TotalTicketValue|25|TotalTicketTaxValue|2|TotalConcValue|4.5|TotalConcTaxValue|0|TotalTicketCount|2|TotalConcCount|1|AllowDuplicateNo|N|BookingId|B1|", builder.RequestDelimParams)
        ' Each item becomes one Item entry. Tickets add film and session fields, unset
        ' SessionEndTime and RecognitionID render empty, and the concession carries
        ' RecognitionId=11.
        Assert.Equal({"ItemGroup=,ItemCode=T1,Qty=2,RecognitionId=,FilmID=F1,FilmFormat=,SessionShowTime=20260102193000,SessionEndTime=",
                      "ItemGroup=,ItemCode=P1,Qty=1,RecognitionId=11",
                      "ItemGroup=,ItemCode=D1,Qty=1,RecognitionId="}, Params(builder.RequestDataItemNodes, "Item"))
    End Sub

    <Fact>
    Public Sub DeleteMember_BothOverloads()
        Dim builder As New MsgBuilder
        ' The member overload writes the member ID as both MembershipID and UserID.
        builder.BuildDeleteMember(Member())
        Assert.Equal("DELETEMEMBER", builder.RequestType)
        Assert.Equal("|MembershipID|M1|UserID|M1|", builder.RequestDelimParams)
        ' An empty membership ID drops MembershipID, leaving only UserID.
        builder.BuildDeleteMember("", "U1")
        Assert.Equal("|UserID|U1|", builder.RequestDelimParams)
    End Sub

    <Fact>
    Public Sub ReplaceCard_SendsOldAndNewCard()
        Dim builder As New MsgBuilder
        ' The old card number is taken from the member's CardNumber, and the new one from the
        ' argument.
        builder.BuildReplaceCard(Member(), "C2", "en")
        Assert.Equal("REPLACECARD", builder.RequestType)
        Assert.Equal("|MembershipID|M1|OldCardNumber|C1|NewCardNumber|C2|LangIETFCode|en|", builder.RequestDelimParams)
    End Sub

    <Fact>
    Public Sub MemberMessages_ResponseAndRead()
        Dim builder As New MsgBuilder
        ' The Nothing third argument writes no pair, and the recognition ID is keyed RecogID.
        builder.BuildMessageResponse("M1", 11, Nothing, "Yes")
        Assert.Equal("MSGRESP", builder.RequestType)
        Assert.Equal("|MembershipID|M1|RecogID|11|MessageData|Yes|", builder.RequestDelimParams)
        ' The Nothing middle argument is omitted, and the number is keyed MessageID.
        builder.BuildMarkMessageAsRead("M1", Nothing, 4)
        Assert.Equal("MSGREAD", builder.RequestType)
        Assert.Equal("|MembershipID|M1|MessageID|4|", builder.RequestDelimParams)
    End Sub

    <Fact>
    Public Sub TrackUserActivity_OneDataItemPerEntry_AndRejectsNoEntries()
        Dim builder As New MsgBuilder
        Dim entry As New UserActivityTrackingEntry With {.MembershipId = "M1", .MessageId = 4, .ActivityTimeLocal = New Date(2026, 1, 2, 10, 0, 0), .ActivityTimeUtc = New Date(2026, 1, 2, 9, 0, 0), .Action = "OPEN"}
        ' Each entry becomes one UserActivity item while RequestDelimParams stays empty. Unset
        ' strings are omitted, but unset dates are written as 00010101000000, the default Date.
        builder.BuildTrackUserActivity({entry, New UserActivityTrackingEntry With {.MessageId = 5}})
        Assert.Equal("TRACKUSERACTIVITY", builder.RequestType)
        Assert.Equal("", builder.RequestDelimParams)
        Assert.Equal({"MembershipId=M1,MessageId=4,ActivityTimeLocal=20260102100000,ActivityTimeUtc=20260102090000,Action=OPEN",
                      "MessageId=5,ActivityTimeLocal=00010101000000,ActivityTimeUtc=00010101000000"}, Params(builder.RequestDataItemNodes, "UserActivity"))
        ' A null list throws ArgumentNullException and an empty list throws
        ' ArgumentOutOfRangeException, so at least one entry is required.
        Assert.Throws(Of ArgumentNullException)(Sub() builder.BuildTrackUserActivity(Nothing))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() builder.BuildTrackUserActivity(New List(Of UserActivityTrackingEntry)))
    End Sub

    <Fact>
    Public Sub CustomerRatingBuilders_FillMsgParamList()
        Dim rating As New CustomerRating With {.MembershipId = "M1", .FilmCode = "F1", .RatingType = CustomerRatingTypes.Film, .Score = 4, .Liked = True, .SessionTime = New Date(2026, 1, 2, 19, 30, 5)}
        ' Rating builders return a message whose data sits only in MsgParamListParameters, in a
        ' fixed key order. The Film type is written as FILM, seconds are kept in SessionTime, and
        ' True becomes Y.
        Dim submit = New SubmitCustomerRatingMessageBuilder().Build(rating)
        Assert.Equal("CUSTOMERRATING", submit.RequestType)
        Assert.Equal({"MembershipID=M1", "FilmCode=F1", "RatingType=FILM", "SessionTime=20260102193005", "Rating=4", "Liked=Y"}, submit.MsgParamListParameters.Select(Function(p) p.Key & "=" & p.Value))

        ' Film codes are joined with a single pipe, the Nothing third argument adds no key, and
        ' the language key is LanguageIETFCode.
        Dim ratings = New ReturnCustomerRatingsBuilder().Build("M1", New List(Of String) From {"F1", "F2"}, Nothing, "en")
        Assert.Equal("RETURNCUSTOMERRATING", ratings.RequestType)
        Assert.Equal({"MembershipID=M1", "FilmCodes=F1|F2", "LanguageIETFCode=en"}, ratings.MsgParamListParameters.Select(Function(p) p.Key & "=" & p.Value))

        ' Experience ratings share RETURNCUSTOMERRATING with film ratings. Their rating types are
        ' pipe-joined, and the final Nothing adds no key.
        Dim experience = New ReturnCustomerExperienceRatingBuilder().Build("M1", 3, 9, New Date(2026, 1, 2, 19, 30, 0), New List(Of String) From {"FOOD", "EXPERIENCE"}, Nothing)
        Assert.Equal("RETURNCUSTOMERRATING", experience.RequestType)
        Assert.Equal({"MembershipID=M1", "CinemaId=3", "TransNo=9", "SessionTime=20260102193000", "RatingType=FOOD|EXPERIENCE"}, experience.MsgParamListParameters.Select(Function(p) p.Key & "=" & p.Value))

        ' The empty second list writes no key, leaving only FilmCodes.
        Dim average = New ReturnAverageCustomerRatingsBuilder().Build(New List(Of String) From {"F1"}, New List(Of String))
        Assert.Equal("RETURNAVGCUSTOMERRATING", average.RequestType)
        Assert.Equal({"FilmCodes=F1"}, average.MsgParamListParameters.Select(Function(p) p.Key & "=" & p.Value))
    End Sub

End Class
