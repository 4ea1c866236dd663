Imports Calrevel.GalvoLor.DataTypes
Imports Calrevel.GalvoLor.MessageParsers
Imports Calrevel.GalvoLor.MessageParsers.CustomerRatings

''' <summary>
''' Tests reference-data loading through typed collections and generic element lookups, and
''' MsgReader.ReferenceData, the shared copy that member time-range checks later read.
''' </summary>
Public Class ReferenceDataTests

    ''' <summary>
    ''' Builds one BaseData reply with a single example of each element kind. Loading it also
    ''' replaces MsgReader.ReferenceData, which other tests here rely on.
    ''' </summary>
    Private Shared Function LoadReferenceData(ByRef code As Integer) As LoyaltyReferenceData
        Dim message As String = ""
        Return MsgReader.LoadLoyaltyReferenceData(Reply("BaseData",
            Item("Status", "ResponseCode", "0"),
            Item("MembershipProgram", "MembershipProgramID", "P1", "ClubID", "2", "MembershipProgramName", "Gold", "RenewalPeriod", "12", "RenewalPeriodUnit", "MONTHS"),
            Item("MemberLevel", "LevelID", "L1", "LevelName", "Gold", "ClubID", "0"),
            Item("Club", "ClubID", "2", "ClubName", "Main", "ClubNameAltLang", "Principal", "LanguageAltLang", "es", "ClubNameAltLang2", "no code"),
            Item("CustomerRatingType", "Type", "FILM", "AllowStarRatings", "Y", "AllowComments", "true"),
            Item("Preference", "PreferenceID", "1", "PreferenceName", "Email", "PreferenceTypeID", "3"),
            Item("Preference", "PreferenceID", "2", "PreferenceName", "SMS", "PreferenceTypeID", "3"),
            Item("TimeRange", "TimeRangeID", "TR1", "ValidDays1", "1517002200", "ValidDays2", "short", "ValidDays3", "6711001300"),
            Item("WebShowMembershipList", "WebShowMembershipList", "Y"),
            Item("PointsValidityPeriod", "PointsValidityPeriod", "12")), code, message)
    End Function

    <Fact>
    Public Sub LoadLoyaltyReferenceData_ReadsTypedAndGenericElements()
        Dim code As Integer
        Dim data = LoadReferenceData(code)
        ' The loaded data is kept as the same instance in the shared MsgReader.ReferenceData.
        Assert.Same(data, MsgReader.ReferenceData)
        Assert.Equal(0, code)
        Assert.Equal(12, data.Programs.Single().RenewalPeriod)
        ' ClubID "0" marks the level as available for all clubs.
        Assert.True(data.Levels.Single().IsAvailableForAllClubs)
        ' The translation code comes from LanguageAltLang, and ClubNameAltLang2, which has no
        ' code, is dropped.
        Assert.Equal("es:Principal", data.Clubs.Single().NameTranslations.Select(Function(t) t.LanguageCode & ":" & t.Text).Single())
        ' The generic view exposes the Club item's params as fields; index 1 holds the ClubName
        ' text.
        Assert.Equal("Main", CStr(data.GetDataElement("Club").Fields(1).TextValue))
        Dim ratingType = data.CustomerRatingTypes.Single()
        ' AllowStarRatings "Y" sets AllowScoreRating, and IsActive is true without any param for
        ' it.
        Assert.True(ratingType.IsActive AndAlso ratingType.AllowScoreRating)
        ' AllowComments "true" reads as false, so only the "Y" form counts as yes here.
        Assert.False(ratingType.AllowComment)
        ' Both Preference items fall under one element, one field per item.
        Dim preferences = data.GetDataItemsByType("Preference").Single().Fields.Cast(Of LoyaltyReferenceData.LoyaltyReferenceDataElement.LoyaltyReferenceDataElementField)()
        ' Each field takes its ID, text and group ID from PreferenceID, PreferenceName and
        ' PreferenceTypeID.
        Assert.Equal({"1:Email:3", "2:SMS:3"}, preferences.Select(Function(f) f.IDValue & ":" & f.TextValue & ":" & f.GroupIDValue))
        ' The malformed "short" entry is skipped, and the other two keep their order.
        Assert.Equal({"1517002200", "6711001300"}, data.GetTimeRangeList("TR1"))
        ' An unknown time range id gives an empty list, not Nothing.
        Assert.Empty(data.GetTimeRangeList("TR9"))
        Assert.True(data.WebShowMembershipList)
        Assert.Equal(12, data.PointsValidityPeriod)
        Assert.Null(data.GetDataElement("Nothing here"))

        Dim message As String = ""
        Assert.Null(MsgReader.LoadLoyaltyReferenceData("<broken", code, message))
        Assert.StartsWith("Failed to load initial XML content.", message)
        ' A BaseData reply with no items still loads; its flags read false and 0, and Clubs stays
        ' Nothing rather than empty.
        Dim empty = MsgReader.LoadLoyaltyReferenceData(Reply("BaseData"), code, message)
        Assert.False(empty.WebShowMembershipList)
        Assert.Equal(0, empty.PointsValidityPeriod)
        Assert.Null(empty.Clubs)
    End Sub

    <Fact>
    Public Sub BrandedTimeRange_FromStoredReferenceData_DecidesTheTicketType()
        ' Loads the TR1 time range into the shared reference data that the member's limitation
        ' looks up. The 0 passed here is a temporary, so no code is kept.
        LoadReferenceData(0)
        Dim code As Integer
        Dim message As String = ""
        ' The recognition's LatestDateTimeAvailable is in 2000, and the second limitation ties it
        ' to time range TR1.
        Dim member = MsgReader.LoadMemberData(Reply("MbrData",
            Item("Recognition", "ItemGroup", "Box Office", "RecogID", "11", "ItemNumber", "I11", "LatestDateTimeAvailable", "20000101"),
            Item("Limitation", "RecogID", "11"),
            Item("Limitation", "RecogID", "11", "TimeRange", "TR1")), code, message)
        Dim offered = Function(session As Date) member.GetTicketTypeListForMember(session, Date.Now, "", "", "", "", LoyaltyMember.SortType.None).Count
        ' Monday 18:00 falls in TR1's first window, so the ticket type is offered despite its past
        ' latest date.
        Assert.Equal(1, offered(New Date(2026, 6, 1, 18, 0, 0)))
        ' Sunday 11:00 falls in TR1's other window.
        Assert.Equal(1, offered(New Date(2026, 6, 7, 11, 0, 0)))
        ' Monday 12:00 is outside both windows, so nothing is offered.
        Assert.Equal(0, offered(New Date(2026, 6, 1, 12, 0, 0)))
    End Sub

End Class

''' <summary>
''' Tests MsgReader's status-style readers, which return one data value and fill the code, message
''' and optional friendly text.
''' </summary>
Public Class StatusReplyTests

    <Fact>
    Public Sub StatusReaders_ReadCodesAndPreferResponseDescBase()
        Dim code As Integer
        Dim message As String = ""
        Dim friendly As String = ""
        ' Carries both descriptions, so each reader shows which one it puts in message.
        Dim both = Item("MsgParamList", "ResponseCode", "5", "ResponseDesc", "Friendly", "ResponseDescBase", "Technical")

        Assert.Equal("7001", MsgReader.NextCardNumber(Reply("Resp", both, Item("Data", "CardNumber", "7001")), code, message, friendly))
        ' NextCardNumber puts ResponseDescBase in message and ResponseDesc in friendly.
        Assert.Equal((5, "Technical", "Friendly"), (code, message, friendly))

        ' The "kept" start value checks that a returned TransactionID overwrites it.
        Dim transactionId As String = "kept", sequenceNo As String = "", pointId As String = ""
        MsgReader.TransPts(Reply("Resp", both, Item("Data", "TransactionID", "T1")), transactionId, sequenceNo, pointId, code, message, friendly)
        Assert.Equal(("T1", 5, "Technical", "Friendly"), (transactionId, code, message, friendly))
        message = "caller's"
        ' With no Data item and no ResponseDescBase, this overload without friendly leaves
        ' transactionId and message as the caller set them.
        MsgReader.TransPts(Reply("Resp", Item("MsgParamList", "ResponseCode", "0", "ResponseDesc", "Done")), transactionId, sequenceNo, pointId, code, message)
        Assert.Equal(("T1", 0, "caller's"), (transactionId, code, message))

        message = ""
        ' A non-numeric ResponseCode "x" becomes -1, and with no base description, message falls
        ' back to ResponseDesc.
        MsgReader.ActivateMember(Reply("Resp", Item("MsgParamList", "ResponseCode", "x", "ResponseDesc", "Friendly")), code, message, friendly)
        Assert.Equal((-1, "Friendly"), (code, message))

        message = ""
        ' Response prefers ResponseDescBase and, as the next call shows, falls back to
        ' ResponseDesc when the base is absent.
        MsgReader.Response(Reply("Resp", both), code, message)
        Assert.Equal((5, "Technical"), (code, message))
        MsgReader.Response(Reply("Resp", Item("MsgParamList", "ResponseCode", "3", "ResponseDesc", "Friendly")), code, message)
        Assert.Equal((3, "Friendly"), (code, message))

        ' ValidateRecognition returns LoyaltyTransNo, but unlike the others it puts the friendly
        ' ResponseDesc in message.
        Assert.Equal("77", MsgReader.ValidateRecognition(Reply("Resp", both, Item("Data", "LoyaltyTransNo", "77")), code, message))
        Assert.Equal((5, "Friendly"), (code, message))

        Assert.Null(MsgReader.NextCardNumber("<broken", code, message))
        Assert.Equal(-1, code)
        Assert.StartsWith("Failed to load initial XML content.", message)
        Assert.Null(MsgReader.ValidateRecognition("<broken", code, message))
    End Sub

    ''' <summary>
    ''' RecognitionUpdate params hold their values in a Value attribute, not in element text.
    ''' </summary>
    <Fact>
    Public Sub RecognitionUpdates_ReadFromValueAttributes()
        Dim names = {"RecognitionName", "RecognitionNameAltLang", "Message", "MessageAltLang", "QtyToTake", "RecognitionExpires",
                     "RecognitionStatus", "CardNumber", "MemberID", "MemberFullName", "ClubName", "Barcode"}
        Dim values = {"Free ticket", "", "Enjoy", "", "2", "2027-01-31", "Issued", "C1", "M1", "Ann Lee", "Gold", "B123"}
        Dim update = New XElement("DataItem", New XAttribute("DataItemType", "RecognitionUpdate"),
            names.Select(Function(n, i) New XElement("Param", New XAttribute("Name", n), New XAttribute("Value", values(i)))))
        ' The "Other" item is ignored, leaving one update.
        Dim updates = MsgReader.LoadDataItemsOfTypeRecognitionUpdates(Reply("RecogUpdate", update, Item("Other")))
        Dim recognitionUpdate = updates.Single()
        ' QtyToTake "2" becomes 2, and the dashed "2027-01-31" is read as a date.
        Assert.Equal(("Free ticket", 2, New Date(2027, 1, 31), "B123"), (recognitionUpdate.RecognitionName, recognitionUpdate.QtyToTake, recognitionUpdate.RecognitionExpires, recognitionUpdate.Barcode))
    End Sub

End Class

''' <summary>
''' Tests the separate response parsers for member transactions, reward items and customer ratings,
''' plus culture-independent number reading.
''' </summary>
Public Class ParserTests

    ''' <summary>
    ''' Each MBRTRANS row is one Item whose params are given as name and value pairs.
    ''' </summary>
    Private Shared Function Row(ParamArray namesAndValues As String()) As XElement
        Return Item("MBRTRANS", namesAndValues)
    End Function

    <Fact>
    Public Sub MemberTransactions_GroupRowsIntoTransactionsAndLineItems()
        Dim parser As IMemberTransactionResponseParser = New MemberTransactionResponseParser()
        ' Rows sharing transaction_id 1 merge into one transaction. The first row carries a line
        ' item and a points adjustment; the second only a line item; the third only an adjustment.
        Dim transactions = parser.GetMemberTransactions(Reply("MbrTrans",
            Item("MsgParamList", "ResponseCode", "0"),
            Row("transaction_id", "1", "transaction_dateTime", "20260105120000", "complex_name", "Main", "transaction_bookingId", "B1",
                "transactionItem_lineItemCount", "1", "item_name", "Ticket", "itemGroup_name", "BOX OFFICE", "movie_code", "F1",
                "BoxOfficeValue", "12.50", "ConcessionsValue", "0", "transactionMembershipBalance_balanceType_id", "48",
                "PointsEarned", "10", "PointsRedeemed", "0", "TotalPoints", "120"),
            Row("transaction_id", "1", "transactionItem_lineItemCount", "2", "item_name", "Popcorn", "itemGroup_name", "CONCESSIONS",
                "BoxOfficeValue", "0", "ConcessionsValue", "4.50"),
            Row("transaction_id", "1", "transactionMembershipBalance_balanceType_id", "48", "balanceType_name", "Points",
                "PointsEarned", "5", "PointsRedeemed", "2", "TotalPoints", "95"),
            Row("transaction_id", "2", "transactionItem_lineItemCount", "1", "itemGroup_name", "Mystery", "BoxOfficeValue", "-10", "ConcessionsValue", "0"))).ToList()

        ' Rows are grouped into transactions 1 and 2, kept in reply order.
        Assert.Equal({1, 2}, transactions.Select(Function(t) t.LoyaltyTransactionId))
        Dim first = transactions(0)
        Assert.Equal(("Main", "B1", New Date(2026, 1, 5, 12, 0, 0)), (first.CinemaName, first.BookingId, first.TransactionDate))
        Assert.Equal({"Ticket", "Popcorn"}, first.LineItems.Select(Function(i) i.Item.Name))
        ' The totals are summed across line items: 12.5 + 4.5 = 17.
        Assert.Equal((12.5D, 4.5D, 17D), (first.TotalBoxOfficeValue, first.TotalConcessionsValue, first.TotalValue))
        Assert.True(first.ContainsBoxOfficeItems AndAlso first.ContainsConcessionItems)
        Assert.Equal("Points", first.PointsAdjustments.Single().BalanceTypeName)
        ' For balance type 48, points earned are 10 + 5 = 15 and redeemed are 0 + 2 = 2, taken
        ' across rows.
        Assert.Equal((15D, 2D), (first.GetTotalPointsEarnedForBalanceType(48), first.GetTotalPointsRedeemedForBalanceType(48)))
        ' The balance is the first row's 120, not the later 95.
        Assert.Equal(120D, first.GetTotalPointsBalanceForBalanceType(48))
        ' A balance type with no rows gives Nothing.
        Assert.Null(first.GetTotalPointsBalanceForBalanceType(1))
        Assert.False(first.IsRefund)
        Dim refund = transactions(1)
        ' Transaction 2's BoxOfficeValue of -10 marks it as a refund.
        Assert.True(refund.IsRefund)
        Assert.False(refund.ContainsBoxOfficeItems)
        ' The group name "Mystery" resolves to Unknown.
        Assert.Equal(ItemGroupType.Unknown, refund.LineItems.Single().Item.ItemGroupType)
        ' "12.50" reads as 12.5 even when the current culture uses a comma decimal separator.
        UnderCommaCulture(Sub() Assert.Equal(12.5, New ParamParser().GetParamAsDouble(Row("BoxOfficeValue", "12.50"), "BoxOfficeValue")))
    End Sub

    <Fact>
    Public Sub RewardItems_RecognitionsClassesGroupsAndTypes()
        Dim rewardReply = Reply("RewardItems",
            Item("MsgParamList", "ResponseCode", "0"),
            Item("Recognition", "RecogID", "3021", "BalanceTypeID", "48", "recognition_daysToCollectReward", "10", "DisplayRecognition", "1",
                 "recognition_name", "Laptop", "RecogType", "Tickets", "PointsCost", "50.00", "QtyToTake", "2", "ItemNumber", "TC01",
                 "ItemClass", "TICKETS", "ItemClassName", "Tickets", "ItemGroup", "BOX OFFICE"),
            Item("Recognition", "RecogID", "3022", "BalanceTypeID", "48", "recognition_daysToCollectReward", "5", "RecogType", "Food",
                 "RecogTypeAltLang", "Comida", "ItemClass", "SNACK", "ItemGroup", "CONCESSIONS"),
            Item("Recognition", "RecogID", "3023", "BalanceTypeID", "48", "recognition_daysToCollectReward", "5", "RecogType", "Tickets",
                 "ItemClass", "TICKETS", "ItemClassName", "Other name", "ItemGroup", "BOX OFFICE"))
        Dim parser As New GetRewardItemsResponseParser()
        Dim recognitions = parser.GetRecognitions(rewardReply)
        Assert.Equal({3021, 3022, 3023}, recognitions.Select(Function(r) r.Id))
        Dim laptop = recognitions(0)
        ' DisplayRecognition "1" counts as true.
        Assert.True(laptop.DisplayRecognition)
        ' "50.00" gives a points cost of 50, and QtyToTake 2 fills both QuantityToTake and
        ' LimitPerMember.
        Assert.Equal((50D, 2, 2, "TC01", "Tickets"), (laptop.PointsCost, laptop.QuantityToTake.Value, laptop.LimitPerMember.Value, laptop.Item.Code, laptop.RecognitionTypeName))
        ' A missing PointsCost reads as 0, and a missing QtyToTake leaves no value.
        Assert.Equal((0D, False), (recognitions(1).PointsCost, recognitions(1).QuantityToTake.HasValue))
        ' Item classes are distinct by code: the first name seen, "Tickets", is kept, and SNACK,
        ' which has no name, gets an empty one.
        Assert.Equal({"TICKETS:Tickets", "SNACK:"}, parser.GetItemClasses(rewardReply).Select(Function(c) c.Code & ":" & c.Name))
        Assert.Equal({"BOX OFFICE", "CONCESSIONS"}, parser.GetItemGroups(rewardReply).Select(Function(g) g.Name))
        ' Recognition types are distinct by name, and the alternate name comes from
        ' RecogTypeAltLang.
        Assert.Equal({"Tickets:", "Food:Comida"}, parser.GetRecognitionTypes(rewardReply).Select(Function(t) t.Name & ":" & t.NameAlt))
        ' Group names are matched case-sensitively, so "Box Office" gives Unknown.
        Assert.Equal({ItemGroupType.BoxOffice, ItemGroupType.Concessions, ItemGroupType.Discount, ItemGroupType.Unknown},
                     {"BOX OFFICE", "CONCESSIONS", "DISCOUNT", "Box Office"}.Select(Function(g) ItemGroupTypeResolver.Resolve(g)))
    End Sub

    <Fact>
    Public Sub CustomerRatings_FilmTrailerExperienceAndSummaries()
        Dim ratingsReply = Reply("CustomerRatings",
            Item("MsgParamList", "ResponseCode", "0"),
            Item("FilmRating", "FilmCode", "F1", "Rating", "4", "Comment", "Good"),
            Item("FilmRating", "FilmCode", "F2"),
            Item("TrailerRating", "FilmCode", "F1", "Liked", "Y"),
            Item("TrailerRating", "FilmCode", "F1", "TrailerCode", "T9", "Liked", "N"),
            Item("FoodRating", "MembershipId", "M1", "CinemaID", "3", "SessionTime", "20260102193000", "Rating", "5"))
        Dim parser As New RatingsParser(ratingsReply)
        ' F2 has no Rating and is left out of the film ratings.
        Assert.Equal("F1:4:Good", parser.GetFilmRatings().Select(Function(r) r.FilmCode & ":" & r.Score & ":" & r.Comment).Single())
        ' Only the trailer rating without a TrailerCode is returned; the T9 entry is excluded.
        Assert.Equal("F1:True", parser.GetFilmTrailerRatings().Select(Function(r) r.FilmCode & ":" & r.Liked).Single())
        Dim experience = parser.GetExperienceRatings()
        ' Five experience entries come back, and only the last, from FoodRating, has a rating
        ' type.
        Assert.Equal({"", "", "", "", "FOOD"}, experience.Select(Function(r) If(r.RatingType, "")))
        ' CinemaID, Rating and the yyyyMMddHHmmss SessionTime are read into typed values.
        Assert.Equal(("M1", 3, 5, New Date(2026, 1, 2, 19, 30, 0)), (experience(4).MembershipId, experience(4).LoyaltyCinemaId.Value, experience(4).Score.Value, experience(4).SessionTime.Value))

        Dim summaries = New FilmRatingSummariesParser(Reply("AvgRatings",
            Item("FilmRating", "FilmCode", "F1", "RatingsCount", "10", "AverageRating", "7.5"),
            Item("TrailerRating", "FilmCode", "F1", "RatingsCount", "4", "LikesCount", "3"),
            Item("TrailerRating", "FilmCode", "F2", "TrailerCode", "T9", "RatingsCount", "8", "LikesCount", "1"))).GetFilmRatingSummaries()
        ' One summary results, for F1; F2's only item is a trailer entry with a TrailerCode, and
        ' it yields none.
        Dim summary = summaries.Single()
        ' The film and trailer statistics for F1 come from separate items and are combined into
        ' one summary.
        Assert.Equal(("F1", 10, 7.5D, 4, 3), (summary.FilmCode, summary.FilmRatingStatistics.RatingCount, summary.FilmRatingStatistics.AverageScore.Value,
                      summary.FilmTrailerRatingStatistics.RatingCount, summary.FilmTrailerRatingStatistics.RatingCountLiked))
    End Sub

End Class
