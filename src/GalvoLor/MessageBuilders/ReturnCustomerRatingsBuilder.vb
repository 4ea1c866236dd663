' Builds a RETURNCUSTOMERRATING request for one member, optionally narrowed by film codes and
' rating types and tagged with a language code.
Imports System.Linq

Namespace GalvoLor.MessageBuilders
    Public Class ReturnCustomerRatingsBuilder

        ''' <summary>
        ''' Same request type string as ReturnCustomerExperienceRatingBuilder; the two differ only
        ''' in which parameters they send.
        ''' </summary>
        Private Const RequestType As String = "RETURNCUSTOMERRATING"

        Public Function Build(ByVal membershipId As String, ByVal filmCodes As List(Of String), ByVal ratingTypes As List(Of String), ietfLanguageCode As String) As MsgBuilder
            Dim rv As New MsgBuilder
            rv.RequestType = RequestType


            rv.MsgParamListParameters = New Dictionary(Of String, String)
            ' MembershipID is always added, even when membershipId is Nothing or empty, while the
            ' filters and language code are omitted when absent.
            rv.MsgParamListParameters.Add("MembershipID", membershipId)

            If filmCodes IsNot Nothing AndAlso filmCodes.Any Then
                rv.MsgParamListParameters.Add("FilmCodes", String.Join("|", filmCodes.ToArray))
            End If

            If ratingTypes IsNot Nothing AndAlso ratingTypes.Any Then
                rv.MsgParamListParameters.Add("RatingType", String.Join("|", ratingTypes.ToArray))
            End If


            If Not String.IsNullOrEmpty(ietfLanguageCode) Then
                rv.MsgParamListParameters.Add("LanguageIETFCode", ietfLanguageCode)
            End If

            Return rv
        End Function

    End Class
End Namespace
