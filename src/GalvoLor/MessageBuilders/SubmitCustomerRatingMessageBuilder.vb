' Turns a CustomerRating into a CUSTOMERRATING request, adding a parameter only for each field
' that has a value, so unset fields are omitted rather than sent blank.
Namespace GalvoLor.MessageBuilders
    Public Class SubmitCustomerRatingMessageBuilder

        Private Const RequestType As String = "CUSTOMERRATING"

        ''' <summary>
        ''' customerRating itself must not be Nothing, since every step reads its members.
        ''' </summary>
        Public Function Build(ByVal customerRating As DataTypes.CustomerRatings.CustomerRating) As MsgBuilder
            Dim rv As New MsgBuilder
            rv.RequestType = RequestType

            rv.MsgParamListParameters = New Dictionary(Of String, String)

            If Not String.IsNullOrEmpty(customerRating.MembershipId) Then
                rv.MsgParamListParameters.Add("MembershipID", customerRating.MembershipId)
            End If

            If Not String.IsNullOrEmpty(customerRating.FilmCode) Then
                rv.MsgParamListParameters.Add("FilmCode", customerRating.FilmCode)
            End If

            If Not String.IsNullOrEmpty(customerRating.RatingType) Then
                rv.MsgParamListParameters.Add("RatingType", customerRating.RatingType)
            End If

            If Not String.IsNullOrEmpty(customerRating.CalrevelTransactionNumber) Then
                ' The transaction number travels under the key TransNo and the loyalty cinema
                ' under CinemaID, the same keys RatingsParser reads back.
                rv.MsgParamListParameters.Add("TransNo", customerRating.CalrevelTransactionNumber)
            End If

            If Not String.IsNullOrEmpty(customerRating.TrailerCode) Then
                rv.MsgParamListParameters.Add("TrailerCode", customerRating.TrailerCode)
            End If

            If customerRating.LoyaltyCinemaId.HasValue Then
                rv.MsgParamListParameters.Add("CinemaID", customerRating.LoyaltyCinemaId.Value.ToString)
            End If

            If customerRating.SessionTime.HasValue Then
                ' SessionTime uses LTY_DATE_FORMAT, matching the retrieval builder.
                rv.MsgParamListParameters.Add("SessionTime", customerRating.SessionTime.Value.ToString(MsgBuilder.LTY_DATE_FORMAT))
            End If

            If customerRating.Score.HasValue Then
                ' Score.ToString on the nullable gives the plain number text, for example 4
                ' becomes "4".
                rv.MsgParamListParameters.Add("Rating", customerRating.Score.ToString)
            End If

            If customerRating.Liked.HasValue Then
                ' Liked is sent as "Y" for True and "N" for False; IIf returns Object, hence the
                ' CStr.
                rv.MsgParamListParameters.Add("Liked", CStr(IIf(customerRating.Liked.Value, "Y", "N")))
            End If

            If Not String.IsNullOrEmpty(customerRating.Comment) Then
                rv.MsgParamListParameters.Add("Comment", customerRating.Comment)
            End If

            Return rv
        End Function

    End Class
End Namespace
