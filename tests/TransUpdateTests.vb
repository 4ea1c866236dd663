Public Class TransUpdateTests

    <Fact>
    Public Sub BuildTransUpdate_WritesEveryItemInOneDataNode()
        Dim trans As New LoyaltyTransaction With {.MembershipID = "M1", .CardNumber = "C1", .TransactionNo = 7}
        trans.TransItems.Add(New LoyaltyTransactionTicket With {.ItemCode = "T1", .QtyTaken = 2, .FilmID = "F1", .ItemValue = 25D})
        trans.TransItems.Add(New LoyaltyTransactionConc With {.ItemCode = "P1", .QtyTaken = 1, .ItemValue = 4.5D})
        Dim builder As New MsgBuilder
        builder.BuildTransUpdate(trans)

        Assert.Equal("TRANSUPD", builder.RequestType)
        Assert.Contains("|TotalTicketValue|25|", builder.RequestDelimParams)
        Assert.Contains("|TotalTicketCount|2|TotalConcCount|1|", builder.RequestDelimParams)
        Dim node = XElement.Parse(builder.RequestDataItemNodes)
        Dim codes = node.Elements("DataItem").Select(Function(i) i.Elements("Param").First(Function(p) p.@Name = "ItemCode").Value)
        Assert.Equal({"T1", "P1"}, codes)
        Assert.Equal("F1", node.Elements("DataItem").First().Elements("Param").First(Function(p) p.@Name = "FilmID").Value)
    End Sub

End Class
