''' <summary>
''' A caller's part: builds the RETURNMBR request that its TCP client would send, then reads the
''' member reply that the loyalty service sent back (here, from a file).
''' </summary>
Module Program

    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: Example <card number> <member reply file>")
            Return 2
        End If

        Dim builder As New MsgBuilder
        builder.BuildReturnMember(ReturnMemberRequestParameters.FromCardNumberFactory(args(0), Nothing, "WWW"))
        Console.WriteLine("Request: " & builder.RequestType & " " & builder.RequestDelimParams)

        Dim code As Integer
        Dim message As String = ""
        Dim member = MsgReader.LoadMemberData(IO.File.ReadAllText(args(1)), code, message)
        If member Is Nothing Then
            Console.Error.WriteLine("Reply not loaded: " & message)
            Return 1
        End If

        Console.WriteLine("Response: " & code & " " & message)
        Console.WriteLine("Member: " & member.FullName)
        For Each balance As BalanceType In member.BalanceList
            Console.WriteLine("Balance " & balance.Name & ": " & balance.PointsRemaining & " points")
        Next
        For Each ticket As TicketType In member.GetTicketTypeListForMember(Date.Now, Date.Now, "", "", "", "", LoyaltyMember.SortType.None)
            Console.WriteLine("Ticket type on offer: " & ticket.Name & " (" & ticket.CalrevelID & ")")
        Next
        Return 0
    End Function

End Module
