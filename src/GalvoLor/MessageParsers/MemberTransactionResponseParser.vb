' Rebuilds member transactions from a flat XML response in which each MBRTRANS DataItem is one
' row, and related rows repeat a transaction_id. GetMemberTransactions groups rows by that id,
' then helpers split each group. Rows sharing a transactionItem_lineItemCount become one line
' item, rows lacking that Param become transaction-level points adjustments, and the first
' TotalPoints per balance type forms the balance totals. Header and line-item fields come from the
' first row of each group. The LINQ queries are deferred, so each helper re-scans the row set when
' it enumerates it.
Imports Calrevel.GalvoLor.DataTypes


Namespace GalvoLor.MessageParsers
Public Class MemberTransactionResponseParser
    Implements IMemberTransactionResponseParser

    ''' <summary>
    ''' This one parser is reused for every Param read across all calls on the instance.
    ''' </summary>
    Private ReadOnly _paramParser As New ParamParser()

    Public Function GetMemberTransactions(ByVal xml As String) As IEnumerable(Of DataTypes.MemberTransaction) Implements IMemberTransactionResponseParser.GetMemberTransactions

        Dim xdoc As XDocument = XDocument.Parse(xml)

        ' Reading .Value directly means a DataItem without a DataItemType attribute throws
        ' NullReferenceException when this query is enumerated, rather than being skipped.
        Dim dataItemNodes = _
            From el In xdoc.Descendants("DataItem") _
            Where el.Attribute("DataItemType").Value.Equals("MBRTRANS")

        ' This yields the distinct integer ids in first-appearance order, and each id becomes at
        ' most one MemberTransaction. A Param lacking a Name attribute also throws here on .Value.
        Dim distinctTransactionIds = _
            (From paramElement In dataItemNodes.Elements("Param") _
            Where paramElement.Attribute("Name").Value = "transaction_id" _
            Select _paramParser.GetParamAsInteger(paramElement, "transaction_id")).Distinct()

        Dim transactions As New List(Of DataTypes.MemberTransaction)

        For Each transactionId In distinctTransactionIds

            ' The copy gives the deferred query below a value fixed for this iteration.
            Dim currentTransactionId = transactionId

            ' Rows are matched as text against the id's ToString form, so only rows whose
            ' transaction_id text reads exactly that way (e.g. "42") join the group. Parent steps
            ' back from the Param to its DataItem row.
            Dim transactionElements = _
                From transactionElement In dataItemNodes.Elements("Param") _
                Where (transactionElement.Attribute("Name").Value = "transaction_id") AndAlso _
                      (transactionElement.Value = currentTransactionId.ToString) _
            Select transactionElement.Parent

            Dim transactionLineItems = GetTransactionLineItems(transactionElements)
            Dim transactionPointsAdjustments = GetTransactionPointsAdjustments(transactionElements)
            Dim totalPointsBalanceByBalanceType = GetTotalPointsBalanceByBalanceType(transactionElements)

            ' Header fields come from the first row only. Later rows of the same transaction
            ' contribute only line items, adjustments and totals.
            Dim firstTransactionElement As XElement = transactionElements.FirstOrDefault()

            ' If the textual match above finds no row for an id, that id is dropped without error.
            If firstTransactionElement Is Nothing Then
                Continue For
            End If

            transactions.Add(BuildMemberTransaction(currentTransactionId, firstTransactionElement, transactionLineItems, transactionPointsAdjustments, totalPointsBalanceByBalanceType))

        Next

        Return transactions

    End Function

    Private Function BuildMemberTransaction(ByVal transactionId As Integer, ByVal transactionElement As XElement, ByVal transactionLineItems As IEnumerable(Of MemberTransactionLineItem), ByVal transactionPointsAdjustments As IEnumerable(Of MemberTransactionPointsAdjustment), ByVal totalPointsBalanceByBalanceType As IDictionary(Of Integer, Decimal)) As DataTypes.MemberTransaction
        ' The external id and complex id use nullable reads and may be absent, while
        ' transaction_dateTime uses the non-nullable reader.
        Return New DataTypes.MemberTransaction(transactionId, _paramParser.GetParamAsIntegerNullable(transactionElement, "transaction_calrevelTransactionId"), transactionLineItems, _paramParser.GetParamAsDateTime(transactionElement, "transaction_dateTime"), _
                                     _paramParser.GetParamAsIntegerNullable(transactionElement, "transaction_complexid"), _paramParser.GetParamAsString(transactionElement, "complex_name"), _paramParser.GetParamAsString(transactionElement, "complex_nameAltLang"), _paramParser.GetParamAsString(transactionElement, "transaction_bookingId"), _
                                     transactionPointsAdjustments, totalPointsBalanceByBalanceType)
    End Function

    Private Function GetTotalPointsBalanceByBalanceType(ByVal transactionElements As IEnumerable(Of XElement)) As IDictionary(Of Integer, Decimal)

        Dim totalPointsByBalanceType As IDictionary(Of Integer, Decimal) = New Dictionary(Of Integer, Decimal)
        For Each transactionElement In transactionElements
            Dim balanceTypeId = _paramParser.GetParamAsIntegerNullable(transactionElement, "transactionMembershipBalance_balanceType_id")
            Dim totalPoints = _paramParser.GetParamAsDecimalNullable(transactionElement, "TotalPoints")

            ' The first value wins for each balance type. Rows (48, 120), (48, 130), (50, 10) give
            ' {48: 120, 50: 10}, and rows missing either Param add nothing.
            If balanceTypeId.HasValue AndAlso totalPoints.HasValue AndAlso Not totalPointsByBalanceType.ContainsKey(balanceTypeId.Value) Then
                totalPointsByBalanceType.Add(New KeyValuePair(Of Integer, Decimal)(balanceTypeId.Value, totalPoints.Value))
            End If
        Next

        Return totalPointsByBalanceType

    End Function

    Private Function GetTransactionLineItems(ByVal transactionElements As IEnumerable(Of XElement)) As IEnumerable(Of MemberTransactionLineItem)

        ' Within one transaction, rows are grouped by transactionItem_lineItemCount, which serves
        ' as the line-item id.
        Dim distinctTransactionLineItemIds = _
            (From transactionElement In transactionElements.Elements("Param") _
            Where transactionElement.Attribute("Name").Value = "transactionItem_lineItemCount" _
            Select _paramParser.GetParamAsInteger(transactionElement, "transactionItem_lineItemCount")).Distinct

        Dim transactionLineItems As New List(Of MemberTransactionLineItem)

        For Each transactionLineItemId In distinctTransactionLineItemIds

            Dim currentLineItemId As Integer = transactionLineItemId

            Dim transactionLineItemElements = (From transactionElement In transactionElements.Elements("Param") _
            Where transactionElement.Attribute("Name").Value = "transactionItem_lineItemCount" AndAlso _
                  transactionElement.Value = currentLineItemId.ToString() _
            Select transactionElement.Parent)

            ' Every row of this line item that has a balance type yields an adjustment, so a line
            ' item spread over three balance rows gets three adjustments.
            Dim pointsAdjustmentsForLineItem = GetTransactionLineItemPointsAdjustments(transactionLineItemElements)

            Dim firstTransactionLineItemElement As XElement = transactionLineItemElements.FirstOrDefault

            If firstTransactionLineItemElement Is Nothing Then
                Continue For
            End If

            transactionLineItems.Add(BuildMemberTransactionLineItem(currentLineItemId, firstTransactionLineItemElement, pointsAdjustmentsForLineItem))

        Next

        Return transactionLineItems

    End Function

    Private Function BuildMemberTransactionLineItem(ByVal transactionLineItemId As Integer, ByVal transactionLineItemElement As XElement, ByVal pointsAdjustmentsForLineItem As IEnumerable(Of MemberTransactionPointsAdjustment)) As MemberTransactionLineItem

        Dim item As New Item()
        item.Name = _paramParser.GetParamAsString(transactionLineItemElement, "item_name")
        item.NameAlt = _paramParser.GetParamAsString(transactionLineItemElement, "item_nameAltLang")
        ' The group name is passed through ItemGroupTypeResolver rather than stored as text.
        item.ItemGroupType = ItemGroupTypeResolver.Resolve(_paramParser.GetParamAsString(transactionLineItemElement, "itemGroup_name"))

        ' BoxOfficeValue and ConcessionsValue use the non-nullable decimal reader, whereas the
        ' session time may be Nothing.
        Return New MemberTransactionLineItem(transactionLineItemId, item, _paramParser.GetParamAsString(transactionLineItemElement, "movie_code"), _paramParser.GetParamAsString(transactionLineItemElement, "movie_name"), _paramParser.GetParamAsString(transactionLineItemElement, "movie_nameAltLang"), _paramParser.GetParamAsDateTimeNullable(transactionLineItemElement, "transactionItem_sessionTime"), pointsAdjustmentsForLineItem, _paramParser.GetParamAsDecimal(transactionLineItemElement, "BoxOfficeValue"), _paramParser.GetParamAsDecimal(transactionLineItemElement, "ConcessionsValue"))
    End Function

    Private Function GetTransactionPointsAdjustments(ByVal transactionElements As IEnumerable(Of XElement)) As IEnumerable(Of MemberTransactionPointsAdjustment)

        Dim pointsAdjustmentElements As IList(Of XElement) = New List(Of XElement)

        For Each el In transactionElements
            ' A row counts as transaction-level only if it has no transactionItem_lineItemCount
            ' Param at all. Line-item rows therefore never also appear in the transaction's own
            ' adjustments.
            If Not (From pointsAdjustmentElement In el.Elements("Param") Where pointsAdjustmentElement.Attribute("Name").Value = "transactionItem_lineItemCount").Any Then
                pointsAdjustmentElements.Add(el)
            End If

        Next

        Return GetPointsAdjustments(pointsAdjustmentElements)

    End Function

    Private Function GetTransactionLineItemPointsAdjustments(ByVal transactionElements As IEnumerable(Of XElement)) As IEnumerable(Of MemberTransactionPointsAdjustment)
        Return GetPointsAdjustments(transactionElements)

    End Function

    Private Function GetPointsAdjustments(ByVal transactionElements As IEnumerable(Of XElement)) As IEnumerable(Of MemberTransactionPointsAdjustment)
        ' Rows without a balance type id are dropped. ToList runs the query once, so the returned
        ' adjustments do not re-scan the XML each time they are enumerated.
        Return (From transactionElement In transactionElements _
                Let balanceTypeId = _paramParser.GetParamAsIntegerNullable(transactionElement, "transactionMembershipBalance_balanceType_id") _
                Where balanceTypeId.HasValue _
                Select BuildMemberTransactionPointsAdjustment(balanceTypeId.Value, transactionElement)).ToList()
    End Function

    Private Function BuildMemberTransactionPointsAdjustment(ByVal balanceTypeId As Integer, ByVal transactionElement As XElement) As MemberTransactionPointsAdjustment
        ' Only the balance type and the earned and redeemed points are copied from the row.
        ' PointsEarned and PointsRedeemed use the non-nullable decimal reader.
        Dim memberTransactionPointsAdjustment As New MemberTransactionPointsAdjustment
        memberTransactionPointsAdjustment.BalanceTypeId = balanceTypeId
        memberTransactionPointsAdjustment.BalanceTypeName = _paramParser.GetParamAsString(transactionElement, "balanceType_name")
        memberTransactionPointsAdjustment.BalanceTypeNameAlt = _paramParser.GetParamAsString(transactionElement, "balanceType_nameAltLang")

        memberTransactionPointsAdjustment.PointsEarned = _paramParser.GetParamAsDecimal(transactionElement, "PointsEarned")
        memberTransactionPointsAdjustment.PointsRedeemed = _paramParser.GetParamAsDecimal(transactionElement, "PointsRedeemed")

        Return memberTransactionPointsAdjustment
    End Function

End Class

End Namespace
