' Builds a RETURNAVGCUSTOMERRATING request whose parameters carry optional film-code and
' rating-type filters.
Imports System.Linq

Namespace GalvoLor.MessageBuilders
    Public Class ReturnAverageCustomerRatingsBuilder

        Private Const RequestType As String = "RETURNAVGCUSTOMERRATING"

        Public Function Build(ByVal filmCodes As List(Of String), ByVal ratingTypes As List(Of String)) As MsgBuilder
            Dim rv As New MsgBuilder
            rv.RequestType = RequestType

            rv.MsgParamListParameters = New Dictionary(Of String, String)

            ' A Nothing or empty list leaves the key out entirely; otherwise codes are
            ' pipe-joined, so {"A","B"} becomes "A|B".
            If filmCodes IsNot Nothing AndAlso filmCodes.Any Then
                rv.MsgParamListParameters.Add("FilmCodes", String.Join("|", filmCodes.ToArray))
            End If

            ' With both lists absent the request carries an empty parameter dictionary.
            If ratingTypes IsNot Nothing AndAlso ratingTypes.Any Then
                rv.MsgParamListParameters.Add("RatingType", String.Join("|", ratingTypes.ToArray))
            End If

            Return rv
        End Function

    End Class
End Namespace
