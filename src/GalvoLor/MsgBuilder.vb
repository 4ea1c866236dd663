Imports System.Text
Imports Calrevel.GalvoLor.RequestParameters

Namespace GalvoLor
  ''' <summary>
  ''' Builds requests to be sent by the Tcp Client
  ''' </summary>
  Public Class MsgBuilder
    Public Const LTY_DATE_FORMAT As String = "yyyyMMddHHmmss"
    Private ReadOnly _xmlConstructor As New XmlConstructor
    Private mstrRequestType As String = ""

    ''' <summary>
    ''' The type of Request being sent
    ''' </summary>
    ''' <remarks>
    ''' Request Types include:
    ''' 
    ''' - ACTIVATE (Creates Loyalty Member)
    ''' - ACTIVATEMEMBERSHIP (Activates an existing Loyalty Member)
    ''' - VALIDATEMEMBERSHIP (Validates that a LTY Member is unique)
    ''' - RETURNMBR (Returns a Loyalty Member)
    ''' - RTNBASEDATA (Returns Loyalty Base Data)
    ''' - RETURNMBRTRANS (Returns Loyalty Member Transactions)
    ''' - MANUALRECOGNITION (Retrieves the manual recognitions with a Member)
    ''' - REDEEMMANUALRECOGNITION (Redeems a manual Recognition with a Member)
    ''' - TRANSPTS (Transfers Loyalty Points to a Loyalty Member)
    ''' - TRANSUPD (Transfers purchases against a Loyalty Member)
    ''' - REPLACECARD (Replace a Loyalty Card)
    ''' - GETNEXTCARDNUMBER (Gets next Card Number)
    ''' - VALIDATERECOGNITION (Validates Recognitions and Limits prior to purchase)
    ''' - VOIDRECOGNITION (Voids a Transaction that was Validated Prior but not purchased)
    ''' </remarks>
    Public Property RequestType() As String
      Get
        Return mstrRequestType
      End Get
      Set(ByVal value As String)
        mstrRequestType = value
      End Set
    End Property
    Private mstrRequestDelimParams As String = ""
    Private mstbRequestDataItemNodes As System.Text.StringBuilder

    Public ReadOnly Property RequestDelimParams() As String
      Get
        Return mstrRequestDelimParams
      End Get
    End Property

    Public Property MsgParamListParameters() As Dictionary(Of String, String) = New Dictionary(Of String, String)()

    ''' <summary>
    ''' Get the Member Data Node
    ''' </summary>
    Public ReadOnly Property RequestDataItemNodes() As String
      Get
        If mstbRequestDataItemNodes IsNot Nothing Then
          Return mstbRequestDataItemNodes.ToString
        Else
          Return String.Empty
        End If
      End Get
    End Property

    ''' <summary>
    ''' Builds the Member Search Request
    ''' </summary>
    ''' <param name="SearchDetails"></param>
    Public Sub BuildMemberSearch(ByVal SearchDetails As MemberSearchDetails)

      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "MBRSEARCH"

      With SearchDetails
        If .FirstName <> String.Empty Then
          sbParams.Append("|MemberFirstName|" & .FirstName)
        End If

        If .LastName <> String.Empty Then
          sbParams.Append("|MemberLastName|" & .LastName)
        End If

        If .HomePhone <> String.Empty Then
          sbParams.Append("|MemberHomePhone|" & .HomePhone)
        End If

        If .MobilePhone <> String.Empty Then
          sbParams.Append("|MemberMobilePhone|" & .MobilePhone)
        End If

        ' Do not think you need this
        If .Address1 <> String.Empty Then
          sbParams.Append("|MemberAddress1|" & .Address1)
        End If

        If .ClubId <> String.Empty Then
          sbParams.Append("|ClubId|" & .ClubId)
        End If

        If .Email <> String.Empty Then
          sbParams.Append("|MemberEmail|" & .Email)
        End If

        If .UserName <> String.Empty Then
          sbParams.Append("|UserName|" & .UserName)
        End If

        If .CardNumber <> String.Empty Then
          sbParams.Append("|CardNumber|" & .CardNumber)
        End If

        If .ReturnFormat <> String.Empty Then
          sbParams.Append("|ReturnFormat|" & .ReturnFormat)
        End If

        If (Not String.IsNullOrEmpty(.GroupId)) Then
          sbParams.Append("|GroupID|" & .GroupId)
        End If

        If (Not String.IsNullOrEmpty(.CustomerLanguageTag)) Then
          sbParams.Append("|LangIETFCode|" & .CustomerLanguageTag)
        End If
      End With

      If sbParams.Length > 0 Then sbParams.Append("|")

      mstrRequestDelimParams = sbParams.ToString


    End Sub

    ''' <summary>
    ''' Builds the Activate Member Request
    ''' </summary>
    ''' <param name="Member">The Loyalty Member to be Activated</param>
    ''' <param name="CreateMode">Are we creating or updating the member</param>
    Public Sub BuildActivateMember(ByVal Member As LoyaltyMember, ByVal CreateMode As Boolean, Optional ByVal CustomerLanguageTag As String = "")

      Dim sbParams As New System.Text.StringBuilder
      Dim intCustomerAgeYears As Integer
      Dim dte As Date

      mstrRequestType = "ACTIVATE"

      With Member
        ' 2010-09-2 - only send data when populated or being created - not when an update and no value.
        If .Address1 <> String.Empty Then
          sbParams.Append("|MemberAddress1|" & .Address1)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberAddress1|NULL")
        End If

        If .CardNumber <> String.Empty Then
          sbParams.Append("|CardNumber|" & .CardNumber)
        ElseIf Not CreateMode Then
          sbParams.Append("|CardNumber|NULL")
        End If

        If .City <> String.Empty Then
          sbParams.Append("|MemberTown|" & .City)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberTown|NULL")           ' ----- Else no Town exists
        End If

        If .Gender <> String.Empty Then
          sbParams.Append("|MemberGender|" & .Gender)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberGender|NULL") ' ----- Else no Gender exists
        End If

        sbParams.Append("|ClubID|" & .ClubID)

        ' 2011-05-09 Only send date of birth if a valid date
        'SL-1317 Assume that all members have a supplied DOB on enrolment rather than risk sending invalid or missing values that skew the data
        If .DateOfBirth > MsgReader.NullDate Then
          sbParams.Append("|MemberBirthdayDate|" & IIf(.DateOfBirth.Day.ToString.Length = 1, "0" & .DateOfBirth.Day, .DateOfBirth.Day))
          sbParams.Append("|MemberBirthdayMonth|" & .DateOfBirth.Month)
          sbParams.Append("|MemberCenturyOfBirth|" & .DateOfBirth.Year.ToString.Substring(0, 2))
          sbParams.Append("|MemberYearOfBirth|" & .DateOfBirth.Year.ToString.Substring(2, 2))

          ' calculate the age if Valid DOB
          dte = Date.Today
          intCustomerAgeYears = dte.Year - Member.DateOfBirth.Date.Year
          If dte.AddYears(-intCustomerAgeYears) < Member.DateOfBirth Then intCustomerAgeYears -= 1
          'Record Age against loyalty card.
          sbParams.Append("|MemberAge|" & intCustomerAgeYears)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberBirthdayDate|NULL")
          sbParams.Append("|MemberBirthdayMonth|NULL")
          sbParams.Append("|MemberCenturyOfBirth|NULL")
          sbParams.Append("|MemberYearOfBirth|NULL")
          sbParams.Append("|MemberAge|NULL")
        End If

        If .Email <> String.Empty Then
          sbParams.Append("|MemberEmail|" & .Email)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberEmail|NULL")       ' ----- Else no Email exists
        End If

        If .FirstName <> String.Empty Then
          sbParams.Append("|MemberFirstName|" & .FirstName)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberFirstName|NULL")           ' ----- Else no FirstName exists
        End If

        If .MiddleName <> String.Empty Then
          sbParams.Append("|MemberMiddleInitial|" & .MiddleName)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberMiddleInitial|NULL")           ' ----- Else no MiddleName exists
        End If

        If .HomePhone <> String.Empty Then
          sbParams.Append("|MemberHomePhone|" & .HomePhone)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberHomePhone|NULL")       ' ----- Else no HomePhone exists
        End If

        If .LastName <> String.Empty Then
          sbParams.Append("|MemberLastName|" & .LastName)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberLastName|NULL")   ' ----- Else no LastName exists
        End If

        If .MemberID <> String.Empty Then
          sbParams.Append("|MemberID|" & .MemberID)
        Else    ' ----- Else no MemberId exists
          ' This should always exist - but may not depending on SMS/Async Process
        End If

        If .Suburb <> String.Empty Then
          sbParams.Append("|MemberSuburb|" & .Suburb)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberSuburb|NULL") ' ----- Else no Suburb exists
        End If

        sbParams.Append("|MemberWishToReceiveEmail|" & IIf(.SendNewsletter, "Y", "N"))

        sbParams.Append("|MemberWishContactThirdParty|" & IIf(.ContactByThirdParty, "Y", "N"))

        sbParams.Append("|MemberWishToReceiveSMS|" & IIf(.WishToReceiveSMS, "Y", "N"))

        sbParams.Append("|MemberMailingFrequency|" & .MailingFrequency)

        If .PersonsInHousehold <> 0 Then
          sbParams.Append("|MemberHouseholdMembers|" & .PersonsInHousehold)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberHouseholdMembers|" & 0)
        End If

        If .HouseholdIncome <> 0 Then
          sbParams.Append("|MemberHouseholdIncome|" & .HouseholdIncome)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberHouseholdIncome|" & 0)
        End If

        ' 2010-09-07 Allow Pickup Complex to be set as NULL if nothing selected
        If .PickupComplex <> 0 Then
          sbParams.Append("|MemberPickUpComplexID|" & .PickupComplex)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberPickUpComplexID|" & 0)
        End If

        If .PreferredComplex <> 0 Then
          sbParams.Append("|MemberPreferredComplexID|" & .PreferredComplex)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberPreferredComplexID|" & 0)
        End If

        If .State <> String.Empty Then
          sbParams.Append("|MemberState|" & .State)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberState|NULL")
        End If

        If .EducationLevel <> 0 Then
          sbParams.Append("|MemberEducationLevel|" & .EducationLevel)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberEducationLevel|" & 0)
        End If

        If .MobilePhone <> String.Empty Then
          sbParams.Append("|MemberMobilePhone|" & .MobilePhone)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberMobilePhone|NULL")   ' ----- Else no MobilePhone exists
        End If

        If .ExternalID <> String.Empty Then
          sbParams.Append("|MemberExternalID|" & .ExternalID)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberExternalID|NULL")   ' ----- Else no ExternalId exists
        End If

        If Not String.IsNullOrEmpty(.NationalID) Then
          sbParams.AppendFormat("|MemberNationalID|{0}", .NationalID)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberNationalID|NULL")
        End If

        If .ZipCode <> String.Empty Then
          sbParams.Append("|MemberPostCode|" & .ZipCode)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberPostCode|NULL")   ' ----- Else no PostCode (ZipCode) exists
        End If

        If Not String.IsNullOrEmpty(.BadEmail) AndAlso
         (.BadEmail = "Y" Or .BadEmail = "N") Then
          sbParams.AppendFormat("|MemberBadEmail|{0}", .BadEmail)
        End If

        If Not String.IsNullOrEmpty(.PostalAddressReference) Then
          sbParams.AppendFormat("|MemberPostalAddressReference|{0}", .PostalAddressReference)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberPostalAddressReference|NULL")   ' ----- Else no Postal Address Reference exists
        End If

        If .WorkZipCode <> String.Empty Then
          sbParams.Append("|MemberWorkPostCode|" & .WorkZipCode)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberWorkPostCode|NULL")
        End If

        If .FaxNumber <> String.Empty Then
          sbParams.Append("|MemberFaxPhone|" & .FaxNumber)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberFaxPhone|NULL")
        End If

        If .MaritalStatus <> String.Empty Then
          sbParams.Append("|MemberMaritalStatus|" & .MaritalStatus)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberMaritalStatus|NULL")   ' ----- Else no Marital Status exists
        End If

        If .OccupationId <> String.Empty Then
          sbParams.Append("|MemberOccupationID|" & .OccupationId)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberOccupationID|NULL")
        End If

        sbParams.Append("|MemberLockedFromKiosk|" & IIf(.MemberLockedFromKiosk, "Y", "N"))

        If .MinutesLockedFromKiosk <> 0 Then
          sbParams.Append("|MemberMinsLocked|" & .MinutesLockedFromKiosk)
        ElseIf Not CreateMode Then
          sbParams.Append("|MemberMinsLocked|NULL")
        End If

        If .Password <> String.Empty Then
          sbParams.Append("|MemberPassword|" & .Password)
        End If

        If .UserName <> String.Empty Then
          sbParams.Append("|MemberUsername|" & .UserName)
        End If

        If .RecalculateMember Then
          sbParams.Append("|RecalculateMember|Y")
        End If

        If (Not String.IsNullOrEmpty(.MemberItemId)) Then
          sbParams.Append("|MemberItemID|" & .MemberItemId)
        End If

        'if the PushToken is Empty do not updates the member pushAllowed flag
        If .PushToken = String.Empty Then
          sbParams.Append("|PushAllowed|N")
        ElseIf Not .PushToken Is Nothing Then
          sbParams.Append("|PushToken|").Append(.PushToken)
          If Not .PushPlatform Is Nothing Then
            sbParams.Append("|PushPlatform|").Append(.PushPlatform)
          End If
        End If

        sbParams.Append("|AnonymousMembership|").Append(If(.IsAnonymous, "Y", "N"))
      End With

      If (Not String.IsNullOrEmpty(CustomerLanguageTag)) Then
        sbParams.Append("|LangIETFCode|").Append(CustomerLanguageTag)
      End If

      If sbParams.Length > 0 Then sbParams.Append("|")

      mstrRequestDelimParams = sbParams.ToString()


    End Sub
    ''' <summary>
    ''' Build the request to activate or de-activate an existing loyalty member
    ''' </summary>
    ''' <param name="MembershipId"></param>
    ''' <param name="IsActivated"></param>
    Public Sub BuildActivateMember(ByVal MembershipId As String, ByVal IsActivated As Boolean, Optional ByVal CustomerLanguageTag As String = Nothing)
      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "ACTIVATEMEMBERSHIP"

      sbParams.Append("|MembershipID|" & MembershipId)
      sbParams.Append("|Activated|" & IsActivated)

      If (Not String.IsNullOrEmpty(CustomerLanguageTag)) Then
        sbParams.Append("|LangIETFCode|").Append(CustomerLanguageTag)
      End If

      sbParams.Append("|")
      mstrRequestDelimParams = sbParams.ToString
    End Sub

    ''' <summary>
    ''' Build the request to validate a loyalty membership
    ''' </summary>
    ''' <param name="Member">The loyalty member</param>
    ''' <param name="SalesChannel">The Sales Channel</param>
    ''' <param name="Mode">A String defining the Mode of Use: Create</param>
    Public Sub BuildValidateMembership(ByVal Member As LoyaltyMember, ByVal SalesChannel As String, ByVal UserId As String, Optional ByVal Mode As String = Nothing, Optional ByVal CustomerLanguageTag As String = Nothing)
      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "VALIDATEMEMBERSHIP"
      If Not Member Is Nothing Then

        sbParams.AppendFormat("|POSType|")
        If (Not String.IsNullOrEmpty(UserId)) Then
          sbParams.AppendFormat("|UserID|{0}", UserId)
        End If
        sbParams.AppendFormat("|SalesChannel|{0}", SalesChannel)
        sbParams.AppendFormat("|MemberFirstName|{0}", Member.FirstName)
        sbParams.AppendFormat("|MemberMiddleInitial|{0}", Member.MiddleName)
        sbParams.AppendFormat("|MemberLastName|{0}", Member.LastName)
        sbParams.AppendFormat("|MemberEmail|{0}", Member.Email)
        sbParams.AppendFormat("|MemberID|{0}", Member.MemberID)
        sbParams.AppendFormat("|CardNumber|{0}", Member.CardNumber)
        sbParams.AppendFormat("|ClubID|{0}", Member.ClubID)
        sbParams.AppendFormat("|MemberUsername|{0}", Member.UserName)
        sbParams.AppendFormat("|MemberPassword|{0}", Member.Password)
        sbParams.AppendFormat("|MemberPickUpComplexID|{0}", Member.PickupComplex)
        sbParams.AppendFormat("|MemberExternalID|{0}", Member.ExternalID)
        sbParams.AppendFormat("|MemberItemID|{0}", Member.MemberItemId)
        sbParams.AppendFormat("|Mode|{0}", Mode)
        If (Not String.IsNullOrEmpty(CustomerLanguageTag)) Then
          sbParams.AppendFormat("|LangIETFCode|{0}", CustomerLanguageTag)
        End If
        sbParams.Append("|")
      End If

      mstrRequestDelimParams = sbParams.ToString
    End Sub

    ''' <summary>
    ''' Build the Activate Member Sub Nodes for Favourites, Complexes etc...
    ''' </summary>
    ''' <param name="Member">The LoyaltyMember</param>
    Public Sub BuildActivateMemberSubNodes(ByVal Member As LoyaltyMember)
      Dim aryItem As Microsoft.VisualBasic.Collection
      Dim strw As System.IO.StringWriter
      Dim xmlw As System.Xml.XmlTextWriter

      ' Set the Member Data Node
      mstbRequestDataItemNodes = New System.Text.StringBuilder
      strw = New System.IO.StringWriter(mstbRequestDataItemNodes)
      xmlw = New System.Xml.XmlTextWriter(strw)

      xmlw.WriteStartElement("CalrevelDataNode")

      ' Cycle through the Genres
      For Each gen As Favourite In Member.GenreList
        aryItem = New Microsoft.VisualBasic.Collection()
        aryItem.Add("GenreID")
        aryItem.Add(gen.FavouriteID)
        _xmlConstructor.BuildDataItem("MemberPreferredGenres", aryItem, xmlw)
      Next

      ' Cycle through the Preferences
      For Each pref As Favourite In Member.PreferenceList
        aryItem = New Microsoft.VisualBasic.Collection()
        aryItem.Add("PreferenceID")
        aryItem.Add(pref.FavouriteID)
        _xmlConstructor.BuildDataItem("MemberPreferredPreferences", aryItem, xmlw)
      Next

      ' Cycle through the Complexes
      For Each pc As PreferredComplex In Member.PreferredComplexList
        aryItem = New Microsoft.VisualBasic.Collection()
        aryItem.Add("ComplexID")
        aryItem.Add(pc.ComplexID)
        _xmlConstructor.BuildDataItem("MemberPreferredComplexes", aryItem, xmlw)
      Next

      xmlw.WriteEndElement()


    End Sub

    ''' <summary>
    ''' Build the Activate Member Sub Nodes for Favourites, Complexes etc...
    ''' </summary>
    ''' <param name="Member">The LoyaltyMember</param>
    Public Sub BuildActivateMemberSubNodes(ByVal Member As LoyaltyMember, ByVal BuildGenres As Boolean, ByVal BuildPreferences As Boolean, ByVal BuildComplexes As Boolean)
      Dim aryColl() As Microsoft.VisualBasic.Collection = Nothing
      Dim coll As Microsoft.VisualBasic.Collection
      Dim intCount As Integer
      Dim strw As System.IO.StringWriter
      Dim xmlw As System.Xml.XmlTextWriter

      ' Set the Member Data Node
      mstbRequestDataItemNodes = New System.Text.StringBuilder
      strw = New System.IO.StringWriter(mstbRequestDataItemNodes)
      xmlw = New System.Xml.XmlTextWriter(strw)

      xmlw.WriteStartElement("CalrevelDataNode")

      If Member IsNot Nothing Then
        If BuildGenres Then
          aryColl = Nothing
          ' Cycle through the Genres
          If Not Member.GenreList Is Nothing AndAlso Member.GenreList.Count > 0 Then
            ReDim aryColl(Member.GenreList.Count - 1)
            ' Cycle through the Genres
            For intCount = 0 To Member.GenreList.Count - 1
              coll = New Microsoft.VisualBasic.Collection
              coll.Add("GenreID")
              coll.Add(Member.GenreList.Item(intCount).FavouriteID)

              aryColl(intCount) = coll
            Next
          End If
          _xmlConstructor.BuildDataItem("MemberPreferredGenres", aryColl, xmlw)
        End If

        If BuildPreferences Then
          aryColl = Nothing
          ' Cycle through the Preferences
          If Not Member.PreferenceList Is Nothing AndAlso Member.PreferenceList.Count > 0 Then
            ReDim aryColl(Member.PreferenceList.Count - 1)
            ' Cycle through the Preferences
            For intCount = 0 To Member.PreferenceList.Count - 1
              coll = New Microsoft.VisualBasic.Collection
              coll.Add("PreferenceID")
              coll.Add(Member.PreferenceList.Item(intCount).FavouriteID)
              aryColl(intCount) = coll
            Next
          End If
          _xmlConstructor.BuildDataItem("MemberPreferredPreferences", aryColl, xmlw)
        End If

        If BuildComplexes Then
          aryColl = Nothing
          ' Cycle through the Complexes
          If Not Member.PreferredComplexList Is Nothing AndAlso Member.PreferredComplexList.Count > 0 Then
            ReDim aryColl(Member.PreferredComplexList.Count - 1)
            ' Cycle through the Complexes
            For intCount = 0 To Member.PreferredComplexList.Count - 1
              coll = New Microsoft.VisualBasic.Collection
              coll.Add("ComplexID")
              coll.Add(CType(Member.PreferredComplexList.Item(intCount), PreferredComplex).ComplexID)

              aryColl(intCount) = coll
            Next
          End If
          _xmlConstructor.BuildDataItem("MemberPreferredComplexes", aryColl, xmlw)

        End If

      End If
      xmlw.WriteEndElement()
    End Sub

#Region " BUILD RETURN MEMBER "

    ''' <summary>
    ''' Builds the Return Member Request for a supplied Card Number
    ''' </summary>
    ''' <param name="CardNumber"></param>
    <Obsolete("Deprecated. Use BuildReturnMember(ByVal Mode As String, ByVal Params() As String, ByVal SalesChannel As String)")>
    Public Sub BuildReturnMember(ByVal CardNumber As String)
      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "RETURNMBR"

      sbParams.Append("|CardNumber|" & CardNumber & "|")

      mstrRequestDelimParams = sbParams.ToString

    End Sub

    ''' <summary>
    ''' Builds the Return Member Request for the supplied Username/Password
    ''' </summary>
    ''' <param name="UserName"></param>
    ''' <param name="Password"></param>
    <Obsolete("Deprecated. Use BuildReturnMember(ByVal Mode As String, ByVal Params() As String, ByVal SalesChannel As String)")>
    Public Sub BuildReturnMember(ByVal UserName As String, ByVal Password As String)
      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "RETURNMBR"

      ' Check for the Password - If the checking has been passed from step 1
      ' then there will be none
      sbParams.Append("|username|" & UserName & "|")
      If Not Password = "" Then
        sbParams.Append("password|" & Password & "|")
      End If

      mstrRequestDelimParams = sbParams.ToString

    End Sub

    ''' <summary>
    ''' Builds the Return Member Request according to given Mode and Given Params
    ''' </summary>
    ''' <param name="Mode"></param>
    ''' <param name="Params"></param>
    Public Function BuildReturnMember(ByVal Mode As String, ByVal Params() As String, ByVal SalesChannel As String) As Boolean
      Dim sbParams As New System.Text.StringBuilder
      mstrRequestType = "RETURNMBR"

      Select Case UCase(Mode)
        Case "MEMBERID" ' Build Mode
          If Params.Length >= 1 Then
            For intCount As Integer = 0 To Params.Length - 1
              Select Case intCount
                Case 0
                  sbParams.AppendFormat("|MemberID|{0}|", Params(intCount))
                Case 1
                  sbParams.AppendFormat("ClubID|{0}|", Params(intCount))
                Case Else
              End Select
            Next
            If Not String.IsNullOrEmpty(SalesChannel) Then
              sbParams.AppendFormat("SalesChannel|{0}|", SalesChannel)
            End If
            mstrRequestDelimParams = sbParams.ToString
          Else
            Return False
          End If

        Case "CARDNUMBER" ' Build Mode
          If Params.Length >= 1 Then
            For intCount As Integer = 0 To Params.Length - 1
              Select Case intCount
                Case 0
                  sbParams.AppendFormat("|CardNumber|{0}|", Params(intCount))
                Case 1
                  If Not String.IsNullOrEmpty(Params(intCount)) Then
                    sbParams.AppendFormat("ClubID|{0}|", Params(intCount))
                  End If
                Case 2
                  If Not String.IsNullOrEmpty(Params(intCount)) Then
                    sbParams.AppendFormat("LangIETFCode|{0}|", Params(intCount))
                  End If
                Case Else
              End Select
            Next
            If Not String.IsNullOrEmpty(SalesChannel) Then
              sbParams.AppendFormat("SalesChannel|{0}|", SalesChannel)
            End If
            mstrRequestDelimParams = sbParams.ToString
          Else
            Return False
          End If

        Case "USERNAME", "EMAIL" ' Build Mode
          If Params.Length >= 2 Then
            For intCount As Integer = 0 To Params.Length - 1
              If Params(intCount) <> "" Then
                If sbParams.Length = 0 Then
                  sbParams.Append("|")
                End If
                Select Case intCount
                  Case 0 ' Email/Username
                    sbParams.AppendFormat("{0}|{1}|", Mode.ToLower(), Params(intCount))
                  Case 1 '  Password
                    sbParams.AppendFormat("password|{0}|", Params(intCount))
                  Case 2 '  ClubId
                    sbParams.AppendFormat("ClubID|{0}|", Params(intCount))
                  Case 3 '  Language Code
                    sbParams.AppendFormat("LangIETFCode|{0}|", Params(intCount))
                  Case Else
                End Select
              End If
            Next
            If Not String.IsNullOrEmpty(SalesChannel) Then
              sbParams.AppendFormat("SalesChannel|{0}|", SalesChannel)
            End If
            mstrRequestDelimParams = sbParams.ToString
          Else
            Return False
          End If
      End Select
      Return True
    End Function

    ''' <summary>
    ''' UnSupported BuildReturnMember method.
    ''' </summary>
    ''' <param name="Mode"></param>
    ''' <param name="Params"></param>
    <Obsolete("Deprecated. Use BuildReturnMember(ByVal Mode As String, ByVal Params() As String, ByVal SalesChannel As String)")>
    Public Function BuildReturnMember(ByVal Mode As String, ByVal Params() As String) As Boolean
      ' Build the request with No Sales Channel
      Return Me.BuildReturnMember(Mode, Params, Nothing)
    End Function

    ''' <summary>
    ''' Unsupported BuildReturnMember method. Please use ValidateMembership() or CreateMembership() instead.
    ''' </summary>
    ''' <param name="Member"></param>
    <Obsolete("Deprecated. Use BuildReturnMember(ByVal Mode As String, ByVal Params() As String, ByVal SalesChannel As String)")>
    Public Sub BuildReturnMember(ByVal Member As LoyaltyMember)

      Me.BuildReturnMember(Member, "")

    End Sub

    ''' <summary>
    ''' Unsupported BuildReturnMember method. Please use ValidateMembership() or CreateMembership() instead.
    ''' </summary>
    ''' <param name="Member"></param>
    ''' <param name="SalesChannel"></param>
    <Obsolete("Deprecated. Use BuildReturnMember(ByVal parameters As ReturnMemberRequestParameters)")>
    Public Sub BuildReturnMember(ByVal Member As LoyaltyMember, ByVal SalesChannel As String)

      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "RETURNMBR"

      If Not String.IsNullOrEmpty(Member.MemberID) Then
        sbParams.AppendFormat("|MemberID|{0}", Member.MemberID)
      End If

      If Not String.IsNullOrEmpty(Member.ClubID) Then
        sbParams.AppendFormat("|ClubID|{0}", Member.ClubID)
      End If

      If Not String.IsNullOrEmpty(Member.CardNumber) Then
        sbParams.AppendFormat("|CardNumber|{0}", Member.CardNumber)
      End If

      If Not String.IsNullOrEmpty(Member.UserName) Then
        sbParams.AppendFormat("|username|{0}", Member.UserName)
      End If

      If Not String.IsNullOrEmpty(Member.Password) Then
        sbParams.AppendFormat("|password|{0}", Member.Password)
      End If

      If Not String.IsNullOrEmpty(SalesChannel) Then
        sbParams.AppendFormat("|SalesChannel|{0}", SalesChannel)
      End If

      If Not String.IsNullOrEmpty(Member.Email) Then
        sbParams.AppendFormat("|email|{0}", Member.Email)
      End If

      If sbParams.Length > 0 Then sbParams.Append("|")

      mstrRequestDelimParams = sbParams.ToString

    End Sub

    ''' <summary>
    ''' Builds the Return Member Request from the supplied parameters
    ''' </summary>
    ''' <param name="parameters">The Return Member Request Parameters Object</param>
    Public Sub BuildReturnMember(ByVal parameters As ReturnMemberRequestParameters)
      mstrRequestType = parameters.RequestType
      mstrRequestDelimParams = parameters.BuildParameterString()
    End Sub


    ''' <summary>
    ''' Build the request for fetching Ratings from Base Loyalty enquiry data xml file.  
    ''' </summary>
    Public Sub BuildReturnReferenceData()
      mstrRequestType = "RTNBASEDATA"
      mstrRequestDelimParams = String.Empty
    End Sub

    ''' <summary>
    ''' Build the request for fetching Ratings from Base Loyalty enquiry data xml file.
    ''' </summary>
    ''' <param name="salesChannel">The Sales Channel being used</param>
    ''' <param name="posType">The Point Of Sale type</param>
    Public Sub BuildReturnReferenceData(ByVal salesChannel As String, Optional posType As String = Nothing, Optional ByVal customerLanguageTag As String = Nothing, Optional ByVal extraData As LoyaltyReferenceDataExtraData = Nothing)
      BuildReturnReferenceData()
      Dim sbParams As New System.Text.StringBuilder

      If Not String.IsNullOrEmpty(salesChannel) Then
        sbParams.AppendFormat("|SalesChannel|{0}|", salesChannel)
      End If
      If Not String.IsNullOrEmpty(posType) Then
        If sbParams.Length = 0 Then
          sbParams.Append("|")
        End If
        sbParams.AppendFormat("POSType|{0}|", posType)
      End If

      If Not String.IsNullOrEmpty(customerLanguageTag) Then
        If sbParams.Length = 0 Then
          sbParams.Append("|")
        End If
        sbParams.AppendFormat("customerLanguageTag|{0}|", customerLanguageTag)
      End If

      mstrRequestDelimParams = sbParams.ToString

      Dim extraReferenceData As List(Of String) = New List(Of String)()

      If (Not extraData Is Nothing AndAlso extraData.CustomerRatings) Then
        extraReferenceData.Add("CustomerRating")
      End If

      If extraReferenceData.Any() Then
        MsgParamListParameters.Add("ExtraData", String.Join("|", extraReferenceData.ToArray()))
      End If

    End Sub

#End Region

    ''' <summary>Unsupported BuildReturnTransactions method. Please use overload BuildReturnTransactions(ByVal parameters As ReturnMemberTransactionsParameters) Method instead.</summary>
    ''' <param name="MemberID"></param>
    <Obsolete("Deprecated. Use BuildReturnTransactions(ByVal parameters As ReturnMemberTransactionsParameters)")>
    Public Sub BuildReturnTransactions(ByVal MemberID As String)
      BuildReturnTransactions(MemberID, "")
    End Sub

    ''' <summary>Unsupported BuildReturnTransactions method. Please use overload BuildReturnTransactions(ByVal parameters As ReturnMemberTransactionsParameters) Method instead.</summary>
    ''' <param name="MemberID"></param>
    ''' <param name="Mode"></param>
    <Obsolete("Deprecated. Use BuildReturnTransactions(ByVal parameters As ReturnMemberTransactionsParameters)")>
    Public Sub BuildReturnTransactions(ByVal MemberID As String, ByVal Mode As String)
      ' Use a default 20 transactions
      BuildReturnTransactions(MemberID, Mode, 20, New Date, New Date, "")

    End Sub

    <Obsolete("Deprecated. Use BuildReturnTransactions(ByVal parameters As ReturnMemberTransactionsParameters)")>
    Public Sub BuildReturnTransactions(ByVal MemberID As String, ByVal Mode As String, ByVal NumOfTransactions As Integer, ByVal DateFrom As Date, ByVal DateTo As Date, Optional customerLanguageTag As String = "")

      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "RETURNMBRTRANS"

      sbParams.AppendFormat("|MembershipID|{0}|", MemberID)
      sbParams.AppendFormat("Quantity|{0}|", NumOfTransactions)
      If Not String.IsNullOrEmpty(Mode) Then
        sbParams.AppendFormat("mode|{0}|", Mode)
      End If
      If DateFrom <> New Date Then
        sbParams.AppendFormat("datefrom|{0}|", DateFrom.ToString(LTY_DATE_FORMAT))
      End If
      If DateTo <> New Date Then
        sbParams.AppendFormat("dateto|{0}|", DateTo.ToString(LTY_DATE_FORMAT))
      End If
      If Not String.IsNullOrEmpty(customerLanguageTag) Then
        sbParams.AppendFormat("LangIETFCode|{0}|", customerLanguageTag)
      End If
      mstrRequestDelimParams = sbParams.ToString

    End Sub

    Public Sub BuildReturnTransactions(ByVal parameters As ReturnMemberTransactionsParameters)
      mstrRequestType = parameters.RequestType
      mstrRequestDelimParams = parameters.BuildParameterString()
    End Sub

    ''' <summary>
    ''' Build the Manual Recognition Member Request
    ''' </summary>
    ''' <param name="MemberID"></param>
    Public Sub BuildManualRecognitionWithId(ByVal MemberID As String)

      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "MANUALRECOGNITION"

      sbParams.Append("|MembershipID|" & MemberID & "|")

      mstrRequestDelimParams = sbParams.ToString

    End Sub

    '''<summary>
    ''' Build the Manual Recognition Member Request
    ''' </summary>
    ''' <param name="Cardnumber"></param>
    Public Sub BuildManualRecognitionWithCardNumber(ByVal CardNumber As String)

      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "MANUALRECOGNITION"

      sbParams.Append("|CardNumber|" & CardNumber & "|")

      mstrRequestDelimParams = sbParams.ToString

    End Sub

    ''' <summary>
    ''' Builds the Redeem Manual Recognition Items Request
    ''' </summary>
    ''' <param name="MemberID">Member Id</param>
    ''' <param name="CardNumber">Card Number</param>
    ''' <param name="ItemGroup">Group Id</param>
    ''' <param name="ItemClass">Class Id</param>
    ''' <param name="ItemCode">Item Code</param>
    ''' <param name="Qty">Quantity</param>
    ''' <param name="RecognitionId">Recognition Id</param>
    ''' <param name="ComplexId">CompleX Id</param>
    Public Sub BuildRedeemManualRecognition(ByVal MemberID As String, _
                                            ByVal CardNumber As String, _
                                            ByVal ItemGroup As String, _
                                            ByVal ItemClass As String, _
                                            ByVal ItemCode As String, _
                                            ByVal Qty As Integer, _
                                            ByVal RecognitionId As String, _
                                            ByVal ComplexId As String)

      Dim sbParams As New System.Text.StringBuilder
      Dim aryItemValues As Microsoft.VisualBasic.Collection
      Dim strw As System.IO.StringWriter
      Dim xmlw As System.Xml.XmlTextWriter

      mstrRequestType = "REDEEMMANUALRECOGNITION"

      If Not MemberID Is Nothing AndAlso MemberID <> "" Then
        sbParams.Append("|MembershipID|" & MemberID & "|")
      End If
      If Not CardNumber Is Nothing AndAlso CardNumber <> "" Then
        sbParams.Append("|CardNumber|" & CardNumber & "|")
      End If

      mstrRequestDelimParams = sbParams.ToString

      aryItemValues = New Microsoft.VisualBasic.Collection
      aryItemValues.Add("ItemGroup")
      If Not ItemGroup Is Nothing Then
        aryItemValues.Add(ItemGroup)
      Else
        aryItemValues.Add(String.Empty)
      End If

      aryItemValues.Add("ItemClass")
      If Not ItemClass Is Nothing Then
        aryItemValues.Add(ItemClass)
      Else
        aryItemValues.Add(String.Empty)
      End If

      aryItemValues.Add("ItemCode")
      If Not ItemCode Is Nothing Then
        aryItemValues.Add(ItemCode)
      Else
        aryItemValues.Add(String.Empty)
      End If

      aryItemValues.Add("Qty")
      If Qty <> 0 Then
        aryItemValues.Add(Qty)
      Else
        aryItemValues.Add(String.Empty)
      End If

      aryItemValues.Add("RecognitionId")
      If RecognitionId IsNot Nothing Then
        aryItemValues.Add(RecognitionId)
      Else
        aryItemValues.Add(String.Empty)
      End If

      aryItemValues.Add("ComplexId")
      If ComplexId IsNot Nothing Then
        aryItemValues.Add(ComplexId)
      Else
        aryItemValues.Add(String.Empty)
      End If

      mstbRequestDataItemNodes = New System.Text.StringBuilder
      strw = New System.IO.StringWriter(mstbRequestDataItemNodes)
      xmlw = New System.Xml.XmlTextWriter(strw)

      xmlw.WriteStartElement("CalrevelDataNode")

      _xmlConstructor.BuildDataItem("Item", aryItemValues, xmlw)

      xmlw.WriteEndElement()

    End Sub

#Region ".: Member Rating :."

    ''' <summary>
    ''' Build the request for Member Rating
    ''' </summary>
    ''' <param name="parameters">Member Rating Request Parameters Object</param>
    Public Sub BuildMemberRating(parameters As MemberRatingRequestParameters)
      mstrRequestType = parameters.RequestType
      mstrRequestDelimParams = parameters.BuildParameterString()
    End Sub
#End Region

    ''' <summary>
    ''' Build the Member Transfer Request between Clubs
    ''' </summary>
    ''' <param name="MemberID">The Member Id to be Transfered</param>
    ''' <param name="NewClubID">The Club Id to transfer the Member to</param>
    ''' <param name="NewCardNumber">The new Card Number for the Member under the new Club</param>
    Public Sub BuildTransferMember(ByVal MemberID As String, ByVal NewClubID As String, ByVal NewCardNumber As String, Optional ByVal CustomerLanguageTag As String = "")
      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "TRANSFERMEMBER"

      sbParams.Append("|MemberID|" & MemberID)
      sbParams.Append("|NewClubID|" & NewClubID)
      sbParams.Append("|NewCardNumber|" & NewCardNumber)

      If (Not String.IsNullOrEmpty(CustomerLanguageTag)) Then
        sbParams.Append("|LangIETFCode|" & CustomerLanguageTag)
      End If

      sbParams.Append("|")
      mstrRequestDelimParams = sbParams.ToString

    End Sub
    ''' <summary>
    ''' UnSupported BuildTransPts method. Please use the overload PointsTransactionRequestParameters .
    ''' To build the request with No reason and No VouchersIDs.
    ''' </summary>
    ''' <param name="MemberID"></param>
    ''' <param name="MemberCardNumber"></param>
    ''' <param name="TransactionDate"></param>
    ''' <param name="LocationCode"></param>
    ''' <param name="TransNo"></param>
    ''' <param name="PointID"></param>
    ''' <param name="PointTypeCode"></param>
    ''' <param name="PointSourceCode"></param>
    ''' <param name="PointReportingTypeCode"></param>
    ''' <param name="PointMetaDataCode"></param>
    ''' <param name="Points"></param>
    ''' <param name="CheckAlreadyGiven"></param>
    ''' <param name="BalanceTypeId"></param>
    <Obsolete("Deprecated. Please use BuildTransPts(ByVal parameters As PointsTransactionRequestParameters)")>
    Public Sub BuildTransPts(ByVal MemberID As String, ByVal MemberCardNumber As String, ByVal TransactionDate As Date, ByVal LocationCode As String, ByVal TransNo As String, ByVal PointID As String, ByVal PointTypeCode As String, ByVal PointSourceCode As String, ByVal PointReportingTypeCode As String, ByVal PointMetaDataCode As String, ByVal Points As String, ByVal CheckAlreadyGiven As Boolean, Optional ByVal BalanceTypeId As Integer? = Nothing, Optional ByVal CustomerLanguageTag As String = "")

      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "TRANSPTS"

      sbParams.Append("|MemberID|" & MemberID)
      sbParams.Append("|MemberCardNumber|" & MemberCardNumber)

      If TransactionDate <> New Date Then
        sbParams.Append("|TransactionDate|" & TransactionDate.ToString(LTY_DATE_FORMAT))
      End If

      If LocationCode IsNot Nothing AndAlso LocationCode <> "" Then
        sbParams.Append("|LocationCode|" & LocationCode)
      End If

      If TransNo IsNot Nothing AndAlso TransNo <> "" Then
        sbParams.Append("|TransNo|" & TransNo)
      End If

      If PointID IsNot Nothing AndAlso PointID <> "" Then
        sbParams.Append("|PointID|" & PointID)
      End If

      If PointTypeCode IsNot Nothing AndAlso PointTypeCode <> "" Then
        sbParams.Append("|PointTypeCode|" & PointTypeCode)
      End If

      If PointSourceCode IsNot Nothing AndAlso PointSourceCode <> "" Then
        sbParams.Append("|PointSourceCode|" & PointSourceCode)
      End If

      If PointReportingTypeCode IsNot Nothing AndAlso PointReportingTypeCode <> "" Then
        sbParams.Append("|PointReportingTypeCode|" & PointReportingTypeCode)
      End If

      If PointMetaDataCode IsNot Nothing AndAlso PointMetaDataCode <> "" Then
        sbParams.Append("|PointMetaDataCode|" & PointMetaDataCode)
      End If

      sbParams.Append("|Points|" & Points)

      sbParams.Append("|CheckAlreadyGiven|" & IIf(CheckAlreadyGiven, "YES", "NO"))

      If BalanceTypeId.HasValue Then
        sbParams.Append("|BalanceTypeID|" & BalanceTypeId.Value)
      End If

      If (Not String.IsNullOrEmpty(CustomerLanguageTag)) Then
        sbParams.Append("|LangIETFCode|" + CustomerLanguageTag)
      End If

      sbParams.Append("|")
      mstrRequestDelimParams = sbParams.ToString

    End Sub

    ''' <summary>
    ''' Transfer Points to a Loyalty Member
    ''' </summary>
    ''' <param name="parameters">The PointsTransactionRequestParameters Object</param>
    Public Sub BuildTransPts(ByVal parameters As PointsTransactionRequestParameters)
      mstrRequestType = parameters.RequestType
      mstrRequestDelimParams = parameters.BuildParameterString()
    End Sub

    ''' <summary>
    ''' Build's the Request for getting next card number
    ''' </summary>
    Public Sub BuildGetNextCardNumber()
      ' Set the Request Type
      mstrRequestType = "GETNEXTCARDNUMBER"
      mstrRequestDelimParams = String.Empty
    End Sub

    ''' <summary>
    ''' You pass in the parameter settings from the Next Card Number request
    ''' </summary>
    ''' <param name="getNextCardNumberRequestParameters">The getNextCardNumberTransactionRequestParameters object</param>
    Public Sub BuildGetNextCardNumber(getNextCardNumberRequestParameters As GetNextCardNumberRequestParameters)
      mstrRequestType = getNextCardNumberRequestParameters.RequestType
      mstrRequestDelimParams = getNextCardNumberRequestParameters.BuildParameterString()
    End Sub

    Public Sub BuildValidateRecognition(ByVal CardNumber As String, _
                                        ByVal TransNo As Integer, _
                                        ByVal RecognitionID As Integer, _
                                        ByVal QtyRequested As Integer, _
                                        ByVal ValueRequested As Integer, _
                                        ByVal ItemNumber As String, _
                                        ByVal ItemGroup As String, _
                                        ByVal ItemClass As String, _
                                        ByVal MovieID As String, _
                                        ByVal MovieName As String, _
                                        ByVal SessionTime As Date, _
                                        ByVal SessionEndTime As Date)

      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "VALIDATERECOGNITION"


      sbParams.Append("|CardNumber|" & CardNumber)

      sbParams.Append("|TransNo|" & TransNo)

      sbParams.Append("|RecognitionID|" & RecognitionID)

      sbParams.Append("|QuantityRequested|" & QtyRequested)

      sbParams.Append("|ValueRequested|" & ValueRequested)

      sbParams.Append("|ItemNumber|" & ItemNumber)

      If String.IsNullOrEmpty(ItemGroup) = False Then
        sbParams.Append("|ItemGroup|" & ItemGroup)
      End If

      If String.IsNullOrEmpty(ItemClass) = False Then
        sbParams.Append("|ItemClass|" & ItemClass)
      End If


      If String.IsNullOrEmpty(MovieID) = False Then
        sbParams.Append("|MovieId|" & MovieID)
      End If

      If String.IsNullOrEmpty(MovieName) = False Then
        sbParams.Append("|MovieName|" & MovieName)
      End If

      ' SNT-174 Track screening time to validate extended hours tickets
      If SessionTime <> New Date Then
        sbParams.Append("|SessionTime|" & SessionTime.ToString(LTY_DATE_FORMAT))
      End If

      If SessionEndTime <> New Date Then
        sbParams.Append("|SessionEndTime|" & SessionEndTime.ToString(LTY_DATE_FORMAT))
      End If


      sbParams.Append("|")
      mstrRequestDelimParams = sbParams.ToString

    End Sub

    Public Sub BuildVoidRecognition(ByVal LtyTransNo As Integer)

      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "VOIDRECOGNITION"

      sbParams.Append("|LoyaltyTransNo|" & LtyTransNo)

      sbParams.Append("|")
      mstrRequestDelimParams = sbParams.ToString

    End Sub

#Region " VOUCHER PRINT "

    ''' <summary>
    ''' Notify Calrevel that Voucher Print Failed for All
    ''' </summary>
    ''' <param name="TransNo">The TOM Transaction Number</param>
    Public Sub BuildVoucherPrintFailedAll(ByVal TransNo As Integer)

      Dim sbParams As New System.Text.StringBuilder
      mstrRequestType = "NOTIFYVOUCHERPRINTFAILED"

      sbParams.Append("|TransNo|" & TransNo)
      sbParams.Append("|Barcodes|ALL")
      sbParams.Append("|")
      mstrRequestDelimParams = sbParams.ToString

    End Sub

#End Region

    ''' <summary>
    ''' Builds the Loyalty Transaction Update
    ''' </summary>
    ''' <param name="LtyTrans"></param>
    Public Sub BuildTransUpdate(ByVal LtyTrans As LoyaltyTransaction)

      Dim sbParams As New System.Text.StringBuilder
      Dim aryItem As Microsoft.VisualBasic.Collection
      Dim Ltt As LoyaltyTransactionTicket

      With LtyTrans

        mstrRequestType = "TRANSUPD"

        sbParams.Append("|MembershipID|" & .MembershipID)
        sbParams.Append("|CardNumber|" & .CardNumber)
        sbParams.Append("|TransNo|" & .TransactionNo)

        sbParams.Append("|TransStartTime|" & .TransactionTime.ToString(LTY_DATE_FORMAT))
        sbParams.Append("|TransFinishTime|" & .TransactionTime.ToString(LTY_DATE_FORMAT))

        ' Calculate the Transaction Tickets, Concessions and Prod Counts
        ' and Their values

        ' Get the TotalTicket Value
        sbParams.Append("|TotalTicketValue|" & .TicketValue.ToString(Globalization.CultureInfo.InvariantCulture))
        sbParams.Append("|TotalTicketTaxValue|" & .TicketTaxValue.ToString(Globalization.CultureInfo.InvariantCulture))

        ' Get the Concession Value
        sbParams.Append("|TotalConcValue|" & .ConcValue.ToString(Globalization.CultureInfo.InvariantCulture))
        sbParams.Append("|TotalConcTaxValue|" & .ConcTaxValue.ToString(Globalization.CultureInfo.InvariantCulture))

        ' Get the Ticket count
        sbParams.Append("|TotalTicketCount|" & .TicketCount)
        sbParams.Append("|TotalConcCount|" & .ConcCount)

        sbParams.Append("|AllowDuplicateNo|" & IIf(.AllowDuplicateNo, "Y", "N"))
        sbParams.Append("|BookingId|" & .BookingId)
        sbParams.Append("|")
        mstrRequestDelimParams = sbParams.ToString

        mstbRequestDataItemNodes = New System.Text.StringBuilder
        Using strw As New System.IO.StringWriter(mstbRequestDataItemNodes)
          Using xmlw As New System.Xml.XmlTextWriter(strw)

            xmlw.WriteStartElement("CalrevelDataNode")

            ' Build the Transaction Items
            For Each lti As LoyaltyTransactionItem In .TransItems

              aryItem = New Microsoft.VisualBasic.Collection()
              aryItem.Add("ItemGroup")
              If lti.ItemGroup IsNot Nothing Then
                aryItem.Add(lti.ItemGroup)
              Else
                aryItem.Add(String.Empty)
              End If

              aryItem.Add("ItemCode")
              If lti.ItemCode IsNot Nothing Then
                aryItem.Add(lti.ItemCode)
              Else
                aryItem.Add(String.Empty)
              End If

              aryItem.Add("Qty")
              If lti.QtyTaken > 0 Then
                aryItem.Add(lti.QtyTaken)
              Else
                aryItem.Add(String.Empty)
              End If

              aryItem.Add("RecognitionId")
              If lti.RecognitionID > 0 Then
                aryItem.Add(lti.RecognitionID)
              Else
                aryItem.Add(String.Empty)
              End If

              ' FILM INSERTION
              If TypeOf lti Is LoyaltyTransactionTicket Then
                Ltt = CType(lti, LoyaltyTransactionTicket)

                aryItem.Add("FilmID")
                If Ltt.FilmID IsNot Nothing Then
                  aryItem.Add(Ltt.FilmID)
                Else
                  aryItem.Add(String.Empty)
                End If

                aryItem.Add("FilmFormat")
                If Ltt.FilmFormat <> Nothing Then
                  aryItem.Add(Ltt.FilmFormat)
                Else
                  aryItem.Add(String.Empty)
                End If

                aryItem.Add("SessionShowTime")
                If Ltt.Showtime <> New Date Then
                  aryItem.Add(Ltt.Showtime.ToString(LTY_DATE_FORMAT))
                Else
                  aryItem.Add(String.Empty)
                End If

                aryItem.Add("SessionEndTime")
                If Ltt.SessionEndTime <> New Date Then
                  aryItem.Add(Ltt.SessionEndTime.ToString(LTY_DATE_FORMAT))
                Else
                  aryItem.Add(String.Empty)
                End If

              End If

              ' Build DataItemNodes
              _xmlConstructor.BuildDataItem("Item", aryItem, xmlw)
            Next

            xmlw.WriteEndElement()
          End Using
        End Using

      End With

    End Sub
    ''' <summary>
    ''' Build the Member Delete Request 
    ''' </summary>
    ''' <param name="Member">The Loyalty Member object to use</param>
    Public Sub BuildDeleteMember(ByVal Member As LoyaltyMember)
      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "DELETEMEMBER"

      With Member
        If .MemberID <> String.Empty Then
          sbParams.Append("|MembershipID|" & .MemberID)
          sbParams.Append("|UserID|" & .MemberID)
        End If
      End With

      If sbParams.Length > 0 Then sbParams.Append("|")

      mstrRequestDelimParams = sbParams.ToString

    End Sub
    ''' <summary>
    ''' Build the Member Delete Request 
    ''' </summary>
    ''' <param name="MemberID">The Member ID</param>
    Public Sub BuildDeleteMember(ByVal MemberID As String, ByVal UserID As String)
      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "DELETEMEMBER"

      If MemberID <> String.Empty Then
        sbParams.Append("|MembershipID|" & MemberID)
        ' The member ID stands in for a user ID that is not given.
        If UserID = String.Empty Then sbParams.Append("|UserID|" & MemberID)
      End If

      If UserID <> String.Empty Then
        sbParams.Append("|UserID|" & UserID)
      End If


      If sbParams.Length > 0 Then sbParams.Append("|")

      mstrRequestDelimParams = sbParams.ToString

    End Sub
    ''' <summary>
    ''' Build the Replace Card Request - Calrevel Batch
    ''' </summary>
    ''' <param name="Member">The Member Object (for the existing card number)</param>
    ''' <param name="NewCardNumber">The New Card Number</param>
    Public Sub BuildReplaceCard(ByVal Member As LoyaltyMember, ByVal NewCardNumber As String, Optional ByVal CustomerLanguageTag As String = "")
      Dim sbParams As New System.Text.StringBuilder

      mstrRequestType = "REPLACECARD"

      With Member
        If Not String.IsNullOrEmpty(.MemberID) Then sbParams.Append("|MembershipID|" & .MemberID)
        If Not String.IsNullOrEmpty(.CardNumber) Then sbParams.Append("|OldCardNumber|" & .CardNumber)
        If Not String.IsNullOrEmpty(NewCardNumber) Then sbParams.Append("|NewCardNumber|" & NewCardNumber)
        If (Not String.IsNullOrEmpty(CustomerLanguageTag)) Then
          sbParams.Append("|LangIETFCode|" & CustomerLanguageTag)
        End If
      End With

      If sbParams.Length > 0 Then sbParams.Append("|")

      mstrRequestDelimParams = sbParams.ToString

    End Sub

    ''' <summary>
    ''' Build the Message Response Request
    ''' </summary>
    ''' <param name="membershipId">The Membership ID</param>
    ''' <param name="recognitionId">The Recognition ID</param>
    ''' <param name="messageId">The Message ID</param>
    ''' <param name="messageData">The Message Data to pass</param>
    Public Sub BuildMessageResponse(ByVal membershipId As String, ByVal recognitionId As Integer?, ByVal messageId As Integer?, ByVal messageData As String)
      Dim sbParams As New StringBuilder()

      mstrRequestType = "MSGRESP"

      If Not String.IsNullOrEmpty(membershipId) Then
        sbParams.Append("|MembershipID|" & membershipId)
      End If

      If recognitionId.HasValue Then
        sbParams.Append("|RecogID|" & recognitionId)
      End If

      If messageId.HasValue Then
        sbParams.Append("|MessageID|" & messageId)
      End If

      sbParams.Append("|MessageData|" & messageData)

      If sbParams.Length > 0 Then sbParams.Append("|")

      mstrRequestDelimParams = sbParams.ToString()
    End Sub

    Private Shared Function UserActivityTrackingEntryToCollection(ByVal entry As UserActivityTrackingEntry) As Microsoft.VisualBasic.Collection
      Dim item As New Microsoft.VisualBasic.Collection

      If (entry.MembershipId IsNot Nothing) Then
        item.Add("MembershipId")
        item.Add(entry.MembershipId)
      End If
      item.Add("MessageId")
      item.Add(entry.MessageId)
      item.Add("ActivityTimeLocal")
      item.Add(entry.ActivityTimeLocal.ToString(LTY_DATE_FORMAT))
      item.Add("ActivityTimeUtc")
      item.Add(entry.ActivityTimeUtc.ToString(LTY_DATE_FORMAT))
      If (entry.Status IsNot Nothing) Then
        item.Add("Status")
        item.Add(entry.Status)
      End If
      If (entry.Text IsNot Nothing) Then
        item.Add("Text")
        item.Add(entry.Text)
      End If
      If (entry.Source IsNot Nothing) Then
        item.Add("Source")
        item.Add(entry.Source)
      End If
      If (entry.Action IsNot Nothing) Then
        item.Add("Action")
        item.Add(entry.Action)
      End If
      If (entry.ActionArg IsNot Nothing) Then
        item.Add("ActionArg")
        item.Add(entry.ActionArg)
      End If

      Return item
    End Function

    ''' <summary>
    ''' Builds the TRACKUSERACTIVITY request. 
    ''' The method expects activityItems != null and has at least one item.
    ''' </summary>
    ''' <param name="activityItems">Items must be non-null</param>
    Public Sub BuildTrackUserActivity(ByVal activityItems As ICollection(Of UserActivityTrackingEntry))

      If activityItems Is Nothing Then
        Throw New ArgumentNullException("activityItems")
      End If
      If activityItems.Count = 0 Then
        Throw New ArgumentOutOfRangeException("activityItems", "Must have items")
      End If

      mstrRequestType = "TRACKUSERACTIVITY"
      mstrRequestDelimParams = String.Empty

      ' Set the Member Data Node
      mstbRequestDataItemNodes = New System.Text.StringBuilder
      Dim strw As New System.IO.StringWriter(mstbRequestDataItemNodes)
      Dim xmlw As New System.Xml.XmlTextWriter(strw)

      xmlw.WriteStartElement("CalrevelDataNode")

      ' Cycle through the Items
      For Each item As UserActivityTrackingEntry In activityItems
        _xmlConstructor.BuildDataItem("UserActivity", UserActivityTrackingEntryToCollection(item), xmlw)
      Next

      xmlw.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Build the Mark Message As Read Request
    ''' </summary>
    ''' <param name="membershipId">The Membership ID</param>
    ''' <param name="recognitionId">The Recognition ID</param>
    ''' <param name="messageId">The Message ID</param>
    Public Sub BuildMarkMessageAsRead(ByVal membershipId As String, ByVal recognitionId As Integer?, ByVal messageId As Integer?)
      Dim sbParams As New StringBuilder()

      mstrRequestType = "MSGREAD"

      If Not String.IsNullOrEmpty(membershipId) Then
        sbParams.Append("|MembershipID|" & membershipId)
      End If

      If recognitionId.HasValue Then
        sbParams.Append("|RecogID|" & recognitionId)
      End If

      If messageId.HasValue Then
        sbParams.Append("|MessageID|" & messageId)
      End If

      If sbParams.Length > 0 Then sbParams.Append("|")

      mstrRequestDelimParams = sbParams.ToString()
    End Sub

  End Class
End Namespace
