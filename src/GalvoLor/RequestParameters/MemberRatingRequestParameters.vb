' Builds the pipe-delimited parameter string for a MEMBERRATING request that rates a movie for one
' member. The two shared factories identify the member either by membership ID or by card number
' and pass Nothing for the other, so a factory-built instance carries one identifier.
' BuildParameterString writes each present value as |name|value and closes the string with a
' single trailing pipe.
Imports System.Text

Namespace GalvoLor.RequestParameters
Public Class MemberRatingRequestParameters
    Public Shared Function FromMembershipIdFactory(ByVal membershipId As String, ByVal movieId As String, ByVal movieRating As Int32?, ByVal facebookLiked As Boolean, ByVal tweeted As Boolean) As MemberRatingRequestParameters
        Return New MemberRatingRequestParameters(membershipId, Nothing, movieId, movieRating, facebookLiked, tweeted)
    End Function

    Public Shared Function FromCardNumberFactory(ByVal cardNumber As String, ByVal movieId As String, ByVal movieRating As Int32?, ByVal facebookLiked As Boolean, ByVal tweeted As Boolean) As MemberRatingRequestParameters
        Return New MemberRatingRequestParameters(Nothing, cardNumber, movieId, movieRating, facebookLiked, tweeted)
    End Function

    Private Sub New(ByVal membershipId As String, ByVal cardNumber As String, ByVal movieId As String, ByVal movieRating As Int32?, ByVal facebookLiked As Boolean, ByVal tweeted As Boolean)
        Me.MembershipId = membershipId
        Me.CardNumber = cardNumber
        Me.MovieId = movieId
        Me.MovieRating = movieRating
        Me.FacebookLiked = facebookLiked
        Me.Tweeted = tweeted
    End Sub

    Public ReadOnly Property RequestType As String
        Get
            Return "MEMBERRATING"
        End Get
    End Property

    Public Property MembershipId As String
    Public Property CardNumber As String
    Public Property MovieId As String
    Public Property MovieRating As Int32?
    Public Property FacebookLiked As Boolean
    Public Property Tweeted As Boolean

    ''' <summary>
    ''' For membership ID M1, movie 42, rating 4, liked and not tweeted, the result is
    ''' |MembershipID|M1|MovieID|42|MovieRating|4|FacebookLiked|Y|Tweeted|N|; if both identifiers
    ''' are later set through the properties, both pairs are written.
    ''' </summary>
    Public Function BuildParameterString() As String
        Dim sbParams As New StringBuilder()

        If Not String.IsNullOrEmpty(MembershipId) Then
            sbParams.AppendFormat("|MembershipID|{0}", MembershipId)
        End If

        If Not String.IsNullOrEmpty(CardNumber) Then
            sbParams.AppendFormat("|CardNumber|{0}", CardNumber)
        End If

        If Not String.IsNullOrEmpty(MovieId) Then
            sbParams.AppendFormat("|MovieID|{0}", MovieId)
        End If

        ' A null rating is left out entirely rather than sent as zero.
        If MovieRating.HasValue Then
            sbParams.AppendFormat("|MovieRating|{0}", MovieRating.ToString())
        End If

        ' The two flags are written on every call, as Y or N, so the string is never empty and
        ' always receives the closing pipe below.
        sbParams.AppendFormat("|FacebookLiked|{0}", IIf(FacebookLiked, "Y", "N"))
        sbParams.AppendFormat("|Tweeted|{0}", IIf(Tweeted, "Y", "N"))

        If sbParams.Length > 0 Then
            sbParams.Append("|")
        End If


        Return sbParams.ToString()
    End Function
End Class
End Namespace
