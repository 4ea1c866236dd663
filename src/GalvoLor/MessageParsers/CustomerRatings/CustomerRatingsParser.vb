' Reads one rating type's name-value parameters into a CustomerRatingType marked active and
' appends it to the reference data.
Imports System.Xml

Namespace GalvoLor.MessageParsers.CustomerRatings
    Public Class CustomerRatingsParser

        Public Sub ParseCustomerRatingType(ByVal ltyData As LoyaltyReferenceData, ByVal xParamList As XmlNodeList)

            Dim customerRatingType As New DataTypes.CustomerRatings.CustomerRatingType()
            customerRatingType.IsActive = True

            For Each node As XmlElement In xParamList
                If node.NodeType = XmlNodeType.Element Then

                    ' Parameter names match regardless of case; names other than the three below
                    ' are ignored.
                    Select Case node.GetAttribute("Name").ToLower

                        Case "type"
                            customerRatingType.RatingType = node.InnerText

                        Case "allowstarratings"
                            ' Only the exact texts "True" or "Y" give 1; anything else, including
                            ' "true" or "yes", gives 0.
                            customerRatingType.AllowScoreRating = If(node.InnerText = "True" OrElse node.InnerText = "Y", 1, 0)

                        Case "allowcomments"
                            customerRatingType.AllowComment = If(node.InnerText = "True" OrElse node.InnerText = "Y", 1, 0)

                    End Select

                End If


            Next

            ' Each call appends one entry, so calling twice for the same type leaves a duplicate.
            ltyData.CustomerRatingTypes.Add(customerRatingType)

        End Sub

    End Class
End Namespace
