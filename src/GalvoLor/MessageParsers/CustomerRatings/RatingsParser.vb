' Extracts individual customer ratings from a response's DataItem elements, with one method each
' for film ratings, trailer ratings and experience ratings. Each method reloads the stored XML on
' its own and returns a new list, so they can be called in any order and any number of times. The
' film and trailer readers filter by DataItemType, while the experience reader takes every item
' except the MsgParamList one.
Imports System.Xml
Imports Calrevel.GalvoLor.MessageParsers

Namespace GalvoLor.MessageParsers.CustomerRatings
    Public Class RatingsParser

        Private ReadOnly _xml As String
        Private ReadOnly _paramParser As ParamParser = New ParamParser

        Public Sub New(ByVal xml As String)
            _xml = xml
        End Sub

        ''' <summary>
        ''' Film ratings keep only the film code, score and comment; member, cinema and session
        ''' fields are not read.
        ''' </summary>
        Public Function GetFilmRatings() As List(Of DataTypes.CustomerRatings.FilmRating)
            Dim rv As New List(Of DataTypes.CustomerRatings.FilmRating)
            Dim xDoc As XmlDocument = New XmlDocument()
            xDoc.LoadXml(_xml)
            Dim xNode As XmlNode

            For Each xNode In xDoc.GetElementsByTagName("DataItem")

                If xNode.Attributes("DataItemType").Value = "FilmRating" Then

                    ' Only items with at least two child nodes become ratings; items with one or
                    ' none are dropped.
                    If xNode.ChildNodes.Count > 1 Then
                        Dim rating As New DataTypes.CustomerRatings.FilmRating()

                        rating.FilmCode = _paramParser.GetParamAsString(xNode, "FilmCode")
                        rating.Score = _paramParser.GetParamAsIntegerNullable(xNode, "Rating")
                        rating.Comment = _paramParser.GetParamAsString(xNode, "Comment")
                        rv.Add(rating)
                    End If

                End If

            Next

            Return rv
        End Function

        Public Function GetFilmTrailerRatings() As List(Of DataTypes.CustomerRatings.FilmTrailerRating)
            Dim rv As New List(Of DataTypes.CustomerRatings.FilmTrailerRating)
            Dim xDoc As XmlDocument = New XmlDocument()
            xDoc.LoadXml(_xml)
            Dim xNode As XmlNode

            For Each xNode In xDoc.GetElementsByTagName("DataItem")

                If xNode.Attributes("DataItemType").Value = "TrailerRating" Then

                    ' The same two-child minimum applies to trailer items before the trailer code
                    ' check.
                    If xNode.ChildNodes.Count > 1 Then
                        Dim filmTrailerCode As String
                        filmTrailerCode = _paramParser.GetParamAsString(xNode, "TrailerCode")
                        'This identifies the trailer rating as for and actual usher initiated trailer versus a movie trailer versus
                        'a  tailer and provided by the cinema complex.
                        If Not String.IsNullOrEmpty(filmTrailerCode) Then
                            'if film tarilerCode is empty that is when an external film trailer rating is returned from the database.
                            Continue For
                        End If
                        ' Trailer ratings record the film code, liked flag and comment only; no
                        ' score is read.
                        Dim rating As New DataTypes.CustomerRatings.FilmTrailerRating()

                        rating.FilmCode = _paramParser.GetParamAsString(xNode, "FilmCode")
                        rating.Liked = _paramParser.GetParamAsBooleanNullable(xNode, "Liked")
                        rating.Comment = _paramParser.GetParamAsString(xNode, "Comment")

                        rv.Add(rating)
                    End If

                End If

            Next

            Return rv
        End Function

        Public Function GetExperienceRatings() As List(Of DataTypes.CustomerRatings.CustomerRating)
            Dim xDoc As XmlDocument = New XmlDocument()
            xDoc.LoadXml(_xml)
            Dim rv As New List(Of DataTypes.CustomerRatings.CustomerRating)
            Dim xNode As XmlNode
            Dim dataItemType As String

            ' No DataItemType filter applies beyond MsgParamList, so FilmRating or TrailerRating
            ' items in the same response would also come back as CustomerRating entries.
            For Each xNode In xDoc.GetElementsByTagName("DataItem")
                dataItemType = xNode.Attributes("DataItemType").Value

                If dataItemType = "MsgParamList" Then
                    Continue For

                End If

                ' Here a single child node is enough, unlike the two-child minimum the film and
                ' trailer readers use.
                If xNode.ChildNodes.Count > 0 Then
                    Dim rating As New DataTypes.CustomerRatings.CustomerRating()

                    rating.MembershipId = _paramParser.GetParamAsString(xNode, "MembershipId")
                    rating.LoyaltyCinemaId = _paramParser.GetParamAsIntegerNullable(xNode, "CinemaID")
                    rating.CalrevelTransactionNumber = _paramParser.GetParamAsString(xNode, "TransNo")
                    ' CinemaID, TransNo and SessionTime are the same keys
                    ' SubmitCustomerRatingMessageBuilder sends, read back here.
                    rating.SessionTime = _paramParser.GetParamAsDateTimeNullable(xNode, "SessionTime")

                    rating.RatingType = _paramParser.GetParamAsString(xNode, "RatingType")

                    ' An explicit RatingType parameter wins; only when it is empty does the item
                    ' type decide, FoodRating giving ExperienceFood and ExperienceRating giving
                    ' ExperienceOverall, and any other type leaves RatingType as GetParamAsString
                    ' returned it.
                    If String.IsNullOrEmpty(rating.RatingType) Then
                        If dataItemType = "FoodRating" Then
                            rating.RatingType = CustomerRatingTypes.ExperienceFood

                        ElseIf dataItemType = "ExperienceRating" Then
                            rating.RatingType = CustomerRatingTypes.ExperienceOverall

                        End If

                    End If
                    rating.Score = _paramParser.GetParamAsIntegerNullable(xNode, "Rating")

                    rating.Comment = _paramParser.GetParamAsString(xNode, "Comment")
                    rv.Add(rating)

                End If

            Next

            Return rv
        End Function

    End Class
End Namespace
