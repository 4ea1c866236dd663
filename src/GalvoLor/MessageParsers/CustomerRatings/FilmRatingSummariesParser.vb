' Collects per-film rating summaries from a response's DataItem elements, merging FilmRating and
' TrailerRating items for the same film code into one summary. GetFilmRatingSummaries parses the
' stored XML and routes each item to the matching handler, and the handlers share the _summaries
' dictionary through GetSummary, which creates a summary the first time a code is seen. The
' dictionary is rebuilt on every call, so repeated calls return fresh objects rather than
' accumulating.
Imports System.Linq
Imports System.Xml
Imports Calrevel.GalvoLor.MessageParsers

Namespace GalvoLor.MessageParsers.CustomerRatings
    Public Class FilmRatingSummariesParser

        Private ReadOnly _xml As String
        Private ReadOnly _paramParser As ParamParser = New ParamParser
        ''' <summary>
        ''' Keyed by film code; holds only the state of the current GetFilmRatingSummaries call.
        ''' </summary>
        Private _summaries As New Dictionary(Of String, DataTypes.CustomerRatings.FilmRatingSummary)

        Public Sub New(ByVal xml As String)
            _xml = xml
        End Sub

        Public Function GetFilmRatingSummaries() As List(Of DataTypes.CustomerRatings.FilmRatingSummary)
            _summaries = New Dictionary(Of String, DataTypes.CustomerRatings.FilmRatingSummary)

            Dim xDoc As XmlDocument = New XmlDocument()
            xDoc.LoadXml(_xml)
            Dim xNode As XmlNode

            For Each xNode In xDoc.GetElementsByTagName("DataItem")

                ' Each DataItem must carry a DataItemType attribute; items of any other type are
                ' skipped.
                If xNode.Attributes("DataItemType").Value = "FilmRating" Then
                    AddMovieRating(xNode)

                End If

                If xNode.Attributes("DataItemType").Value = "TrailerRating" Then
                    AddTrailerRating(xNode)

                End If

            Next

            Return _summaries.Values.ToList
        End Function

        Private Sub AddMovieRating(ByVal node As XmlNode)
            Dim filmCode As String

            filmCode = _paramParser.GetParamAsString(node, "FilmCode")

            Dim film As DataTypes.CustomerRatings.FilmRatingSummary
            film = GetSummary(filmCode)

            ' Statistics are created on first use; a second FilmRating item for the same code
            ' overwrites the counts instead of adding to them.
            If film.FilmRatingStatistics Is Nothing Then
                film.FilmRatingStatistics = New DataTypes.CustomerRatings.FilmRatingStatistics()
            End If
            film.FilmRatingStatistics.RatingCount = _paramParser.GetParamAsInteger(node, "RatingsCount")
            film.FilmRatingStatistics.AverageScore = _paramParser.GetParamAsDecimalNullable(node, "AverageRating")

        End Sub

        Private Sub AddTrailerRating(ByVal node As XmlNode)
            Dim filmCode As String
            filmCode = _paramParser.GetParamAsString(node, "FilmCode")

            Dim filmTrailerCode As String
            filmTrailerCode = _paramParser.GetParamAsString(node, "TrailerCode")
            'This identifies the trailer rating as for and actual usher initiated trailer versus a movie trailer versus
            'a  tailer and provided by the cinema complex.
            If Not String.IsNullOrEmpty(filmTrailerCode) Then
                'if film tarilerCode is empty that is when an external film trailer rating is returned from the database.
                Exit Sub
            End If

            Dim film As DataTypes.CustomerRatings.FilmRatingSummary
            film = GetSummary(filmCode)
            If film.FilmTrailerRatingStatistics Is Nothing Then
                film.FilmTrailerRatingStatistics = New DataTypes.CustomerRatings.FilmTrailerRatingStatistics()
            End If
            film.FilmTrailerRatingStatistics.RatingCount = _paramParser.GetParamAsInteger(node, "RatingsCount")
            ' Only RatingsCount and LikesCount are read here, so a film with just trailer items
            ' keeps FilmRatingStatistics as Nothing.
            film.FilmTrailerRatingStatistics.RatingCountLiked = _paramParser.GetParamAsInteger(node, "LikesCount")

        End Sub

        ''' <summary>
        ''' Example: a FilmRating and a TrailerRating both with FilmCode "A" resolve to the same
        ''' summary, which ends up with both statistics set.
        ''' </summary>
        Private Function GetSummary(ByVal filmCode As String) As DataTypes.CustomerRatings.FilmRatingSummary
            Dim rv As DataTypes.CustomerRatings.FilmRatingSummary = Nothing
            If Not _summaries.TryGetValue(filmCode, rv) Then
                rv = New DataTypes.CustomerRatings.FilmRatingSummary()
                rv.FilmCode = filmCode
                _summaries.Add(filmCode, rv)
            End If
            Return rv
        End Function

    End Class
End Namespace
