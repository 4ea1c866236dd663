''' <summary>
''' Builds replies in the service's shape: a root element with MsgType and DataItem children that
''' hold Param elements.
''' </summary>
Friend Module Replies

    Function Reply(msgType As String, ParamArray items As XElement()) As String
        Return New XElement("LoyaltyMessage", New XElement("MsgType", msgType), items).ToString()
    End Function

    Function Item(dataItemType As String, ParamArray namesAndValues As String()) As XElement
        Dim element As New XElement("DataItem", New XAttribute("DataItemType", dataItemType))
        For index = 0 To namesAndValues.Length - 1 Step 2
            element.Add(New XElement("Param", New XAttribute("Name", namesAndValues(index)), namesAndValues(index + 1)))
        Next
        Return element
    End Function

    ''' <summary>Runs the action under a culture whose decimal separator is a comma.</summary>
    Sub UnderCommaCulture(action As Action)
        Dim culture = Globalization.CultureInfo.CurrentCulture
        Dim comma = CType(Globalization.CultureInfo.InvariantCulture.Clone(), Globalization.CultureInfo)
        comma.NumberFormat.NumberDecimalSeparator = ","
        Globalization.CultureInfo.CurrentCulture = comma
        Try
            action()
        Finally
            Globalization.CultureInfo.CurrentCulture = culture
        End Try
    End Sub

    Function Params(dataNode As String, dataItemType As String) As IEnumerable(Of String)
        Return XElement.Parse(dataNode).Elements("DataItem").Where(Function(i) i.@DataItemType = dataItemType).
            Select(Function(i) String.Join(",", i.Elements("Param").Select(Function(p) p.@Name & "=" & p.Value)))
    End Function

End Module
