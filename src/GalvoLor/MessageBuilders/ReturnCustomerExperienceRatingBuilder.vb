' Builds a RETURNCUSTOMERRATING request for one member's ratings of a specific cinema transaction
' and session.
Namespace GalvoLor.MessageBuilders
    Public Class ReturnCustomerExperienceRatingBuilder

        Private Const RequestType As String = "RETURNCUSTOMERRATING"

        Public Function Build(ByVal membershipId As String, ByVal cinemaId As Integer, ByVal transNo As Integer, ByVal sessionTime As DateTime, ByVal ratingTypes As List(Of String), ietfLanguageCode As String) As MsgBuilder
            Dim rv As New MsgBuilder
            rv.RequestType = RequestType


            rv.MsgParamListParameters = New Dictionary(Of String, String)
            rv.MsgParamListParameters.Add("MembershipID", membershipId)
            rv.MsgParamListParameters.Add("CinemaId", cinemaId.ToString)
            rv.MsgParamListParameters.Add("TransNo", transNo.ToString)
            ' SessionTime is formatted with MsgBuilder.LTY_DATE_FORMAT, the same pattern
            ' SubmitCustomerRatingMessageBuilder uses for its SessionTime.
            rv.MsgParamListParameters.Add("SessionTime", sessionTime.ToString(MsgBuilder.LTY_DATE_FORMAT))
            ' Unlike the other filters, ratingTypes is not checked here, so it must be
            ' non-Nothing; an empty list yields an empty RatingType value rather than an omitted
            ' key.
            rv.MsgParamListParameters.Add("RatingType", String.Join("|", ratingTypes.ToArray))


            If Not String.IsNullOrEmpty(ietfLanguageCode) Then
                rv.MsgParamListParameters.Add("LanguageIETFCode", ietfLanguageCode)
            End If

            Return rv
        End Function

    End Class
End Namespace
