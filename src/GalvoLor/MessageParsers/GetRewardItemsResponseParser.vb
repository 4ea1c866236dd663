' Turns a reward-items XML response into lists of domain objects. GetRecognitions builds one
' Recognition per row, and three other methods build de-duplicated item classes, item groups and
' recognition types. Each public method loads the whole string into its own XmlDocument. It then
' walks every DataItem element in document order and keeps only those whose DataItemType attribute
' is "Recognition". Values are read by Param name through a ParamParser created inside each call,
' so the methods share no state and can be called in any order. Each call parses the same response
' again, and malformed XML makes LoadXml throw before any list is built.
Imports System.Xml
Imports Calrevel.GalvoLor.DataTypes

Namespace GalvoLor.MessageParsers
Public Class GetRewardItemsResponseParser

    '<DataItem DataItemType="Recognition"> 
    '    <Param Name="UnlimitedReward" Type="bool">0</Param>
    '    <Param Name="DisplayRecognition" Type="bool">0</Param>
    '    <Param Name="recognition_rewardCollected" Type="bool">0</Param>
    '    <Param Name="recognition_daysToCollectReward" Type="int">10</Param>
    '    <Param Name="RecogID" Type="int">3021</Param>
    '    <Param Name="recognition_totalAvailable" Type="int">3</Param>
    '    <Param Name="BalanceTypeID" Type="int">48</Param>
    '    <Param Name="recognition_name" Type="str">Laptay</Param>
    '    <Param Name="recognition_nameAltLang" Type="str">Laptay_alt</Param>
    '    <Param Name="recognition_description" Type="str"></Param>
    '    <Param Name="recognition_descriptionAltLang" Type="str"></Param>
    '    <Param Name="Message" Type="str">Your reward is ready to collection</Param>
    '    <Param Name="MessageAltLang" Type="str">koineZIsthn outlet xondrikhs syntagoypolhs</Param>
    '    <Param Name="RecogType" Type="str">Tickets</Param>
    '    <Param Name="PointsCost" Type="decimal">50.00</Param>
    '    <Param Name="recognition_offerCreateDate" Type="utc_iso8601">2009-09-28T13:42:53.533</Param>
    '    <Param Name="ItemNumber" Type="str">TC0204</Param>
    '    <Param Name="ItemName" Type="str">Guns Ticket</Param>
    '    <Param Name="ItemNameAltLang" Type="str">B taseis ola apo mena</Param>
    '    <Param Name="ItemClass" Type="str">TICKETS</Param>
    Public Function GetRecognitions(ByVal xmlString As String) As IList(Of Recognition)

        Dim _paramParser As New ParamParser()

        Dim xmlDoc As New XmlDocument()
        xmlDoc.LoadXml(xmlString)

        Dim recognitions As New List(Of Recognition)


        ' GetElementsByTagName matches DataItem elements at any nesting depth, so the wrapper
        ' elements around them do not matter, and items of other types are passed over without
        ' error.
        For Each dataItem As XmlNode In xmlDoc.GetElementsByTagName("DataItem")

            Dim dataItemTypeAttributeValue As XmlAttribute = dataItem.Attributes("DataItemType")
            ' An item with no DataItemType attribute is skipped rather than failing, because
            ' AndAlso short-circuits before .Value is read.
            If dataItemTypeAttributeValue IsNot Nothing AndAlso dataItemTypeAttributeValue.Value = "Recognition" Then

                Dim recognition As New Recognition()

                ' Each property is read by Param name from this DataItem alone. Some of these
                ' names, such as recognition_collectionInstructions and recognition_imagePath, do
                ' not appear in the sample above, so their values depend on how ParamParser treats
                ' an absent Param.
                recognition.Id = _paramParser.GetParamAsInteger(dataItem, "RecogID")
                recognition.BalanceTypeId = _paramParser.GetParamAsInteger(dataItem, "BalanceTypeID")
                recognition.Name = _paramParser.GetParamAsString(dataItem, "recognition_name")
                recognition.NameAlt = _paramParser.GetParamAsString(dataItem, "recognition_nameAltLang")
                recognition.Description = _paramParser.GetParamAsString(dataItem, "recognition_description")
                recognition.DescriptionAlt = _paramParser.GetParamAsString(dataItem, "recognition_descriptionAltLang")
                recognition.PosMessage = _paramParser.GetParamAsString(dataItem, "Message")
                recognition.PosMessageAlt = _paramParser.GetParamAsString(dataItem, "MessageAltLang")
                recognition.IsUnlimitedReward = _paramParser.GetParamAsBoolean(dataItem, "UnlimitedReward")
                recognition.DisplayRecognition = _paramParser.GetParamAsBoolean(dataItem, "DisplayRecognition")
                recognition.IsCollected = _paramParser.GetParamAsBoolean(dataItem, "recognition_rewardCollected")
                recognition.DaysToCollect = _paramParser.GetParamAsInteger(dataItem, "recognition_daysToCollectReward")
                recognition.CollectionInstructions = _paramParser.GetParamAsString(dataItem, "recognition_collectionInstructions")
                recognition.CollectionInstructionsAlt = _paramParser.GetParamAsString(dataItem, "recognition_collectionInstructionsAltLang")
                recognition.ImageName = _paramParser.GetParamAsString(dataItem, "recognition_imagePath")

                ' The nullable read turns a value the parser reports as absent into 0 instead of
                ' leaving TotalAvailable unset. For example, the sample's "3" gives 3 and a
                ' missing Param gives 0.
                Dim totalAvailable = _paramParser.GetParamAsIntegerNullable(dataItem, "recognition_totalAvailable")

                If Not totalAvailable.HasValue Then
                    recognition.TotalAvailable = 0
                Else
                    recognition.TotalAvailable = totalAvailable.Value
                End If

                recognition.RecognitionTypeName = _paramParser.GetParamAsString(dataItem, "RecogType")

                ' Cost gets the same defaulting: the sample's "50.00" yields 50.00D, and an absent
                ' value yields 0.
                Dim pointsCost = _paramParser.GetParamAsDecimalNullable(dataItem, "PointsCost")

                If Not pointsCost.HasValue Then
                    recognition.PointsCost = 0
                Else
                    recognition.PointsCost = pointsCost.Value
                End If

                ' Unlike the count and cost above, these two dates stay Nothing when absent, so
                ' consumers must handle Nothing.
                recognition.EarliestDateTimeAvailable = _paramParser.GetParamAsDateTimeNullable(dataItem, "EarliestDateTimeAvailable")
                recognition.LatestAvailableDate = _paramParser.GetParamAsDateTimeNullable(dataItem, "LatestDateTimeAvailable")

                ' QuantityToTake and QuantityEarned are assigned only when a value exists.
                ' Otherwise they keep whatever the new Recognition already holds.
                Dim qtyToTake = _paramParser.GetParamAsDecimalNullable(dataItem, "QtyToTake")
                If (qtyToTake.HasValue) Then
                    recognition.QuantityToTake = qtyToTake
                End If

                Dim qtyEarned = _paramParser.GetParamAsDecimalNullable(dataItem, "QtyEarned")
                If (qtyEarned.HasValue) Then
                    recognition.QuantityEarned = qtyEarned
                End If

                ' This must stay after the QtyToTake block, because LimitPerMember copies
                ' QuantityToTake as it stands now. For example, QtyToTake 2 gives a limit of 2,
                ' while an absent QtyToTake passes on the Recognition's initial value.
                recognition.LimitPerMember = recognition.QuantityToTake


                ' These lines write into the Item object exposed by the new Recognition, and would
                ' throw NullReferenceException if that property were Nothing.
                recognition.Item.Code = _paramParser.GetParamAsString(dataItem, "ItemNumber")
                recognition.Item.Name = _paramParser.GetParamAsString(dataItem, "ItemName")
                recognition.Item.NameAlt = _paramParser.GetParamAsString(dataItem, "ItemNameAltLang")
                recognition.Item.ItemClassCode = _paramParser.GetParamAsString(dataItem, "ItemClass")

                ' Each matching DataItem yields one Recognition, in document order, with no
                ' de-duplication. A response with no matching items returns an empty list, never
                ' Nothing.
                recognitions.Add(recognition)

            End If

        Next

        Return recognitions
    End Function

    '<DataItem DataItemType="Recognition" Status="1" StatusMessage="Success">
    '    <Param Name="ItemClass" Type="str">AVOD</Param>
    '    <Param Name="ItemClassName" Type="str">AVOD on demand</Param>
    '    <Param Name="ItemClassNameAltLang" Type="str">AVOD on demand_Name Alt Lang</Param>
    '    <Param Name="ItemGroup" Type="str">Item Group</Param>
    Public Function GetItemClasses(ByVal xmlString As String) As IList(Of ItemClass)

        Dim itemClasses As New List(Of ItemClass)

        Dim _paramParser As New ParamParser()

        Dim xmlDoc As New XmlDocument()
        xmlDoc.LoadXml(xmlString)

        ' The dictionary is keyed by item class code, so only the first DataItem carrying a code
        ' supplies its name, alternate name and group, and later duplicates are ignored even if
        ' their names differ. For example, codes TICKETS, AVOD, TICKETS produce two ItemClass
        ' objects in that first-appearance order.
        Dim distinctItemClasses As New Dictionary(Of String, ItemClass)

        For Each dataItem As XmlNode In xmlDoc.GetElementsByTagName("DataItem")

            Dim dataItemTypeAttributeValue As XmlAttribute = dataItem.Attributes("DataItemType")
            If dataItemTypeAttributeValue IsNot Nothing AndAlso dataItemTypeAttributeValue.Value = "Recognition" Then

                Dim itemClassCode As String = _paramParser.GetParamAsString(dataItem, "ItemClass")

                ' ContainsKey throws ArgumentNullException if the code read back is Nothing, so
                ' every Recognition item is expected to yield a non-null ItemClass value.
                If Not distinctItemClasses.ContainsKey(itemClassCode) Then

                    Dim itemClass As New ItemClass()
                    itemClass.Code = itemClassCode
                    itemClass.Name = _paramParser.GetParamAsString(dataItem, "ItemClassName")
                    itemClass.NameAlt = _paramParser.GetParamAsString(dataItem, "ItemClassNameAltLang")
                    itemClass.ItemGroupName = _paramParser.GetParamAsString(dataItem, "ItemGroup")

                    distinctItemClasses.Add(itemClass.Code, itemClass)
                    ' The list, not the dictionary, is returned, because the list keeps
                    ' first-appearance order.
                    itemClasses.Add(itemClass)

                End If

            End If

        Next

        Return itemClasses
    End Function


    Public Function GetItemGroups(ByVal xmlString As String) As IList(Of ItemGroup)

        Dim itemGroups As New List(Of ItemGroup)

        Dim _paramParser As New ParamParser()

        Dim xmlDoc As New XmlDocument()
        xmlDoc.LoadXml(xmlString)

        Dim distinct As New Dictionary(Of String, ItemGroup)

        For Each dataItem As XmlNode In xmlDoc.GetElementsByTagName("DataItem")

            Dim dataItemTypeAttributeValue As XmlAttribute = dataItem.Attributes("DataItemType")
            If dataItemTypeAttributeValue IsNot Nothing AndAlso dataItemTypeAttributeValue.Value = "Recognition" Then

                ' Groups use the same first-wins de-duplication, keyed on the group name. The
                ' alternate name comes from the first DataItem that names the group.
                Dim itemGroupName As String = _paramParser.GetParamAsString(dataItem, "ItemGroup")

                If Not distinct.ContainsKey(itemGroupName) Then

                    Dim itemGroup As New ItemGroup()
                    itemGroup.Name = itemGroupName
                    itemGroup.NameAlt = _paramParser.GetParamAsString(dataItem, "ItemGroupAltLang")

                    distinct.Add(itemGroup.Name, itemGroup)
                    itemGroups.Add(itemGroup)

                End If

            End If

        Next

        Return itemGroups
    End Function


    '<DataItem DataItemType="Recognition" Status="1" StatusMessage="Success">
    '    <Param Name="RewardType" Type="str">Tickets</Param>
    '    <Param Name="RewardTypeAltLang" Type="str">Bhtho_Name</Param>
    Public Function GetRecognitionTypes(ByVal xmlString As String) As IList(Of RecognitionType)

        Dim recognitionTypes As New List(Of RecognitionType)
        Dim _paramParser As New ParamParser()

        Dim xmlDoc As New XmlDocument()
        xmlDoc.LoadXml(xmlString)

        Dim distinct As New Dictionary(Of String, RecognitionType)

        For Each dataItem As XmlNode In xmlDoc.GetElementsByTagName("DataItem")

            Dim dataItemTypeAttributeValue As XmlAttribute = dataItem.Attributes("DataItemType")
            If dataItemTypeAttributeValue IsNot Nothing AndAlso dataItemTypeAttributeValue.Value = "Recognition" Then

                ' Types are keyed on RecogType, the same Param GetRecognitions stores as
                ' RecognitionTypeName. For the same response, each Recognition's type name
                ' therefore has a matching entry here.
                Dim recognitionType = _paramParser.GetParamAsString(dataItem, "RecogType")

                If Not distinct.ContainsKey(recognitionType) Then

                    Dim recognitionTypeItem As New RecognitionType()
                    recognitionTypeItem.Name = recognitionType
                    recognitionTypeItem.NameAlt = _paramParser.GetParamAsString(dataItem, "RecogTypeAltLang")

                    distinct.Add(recognitionTypeItem.Name, recognitionTypeItem)
                    recognitionTypes.Add(recognitionTypeItem)

                End If

            End If

        Next

        Return recognitionTypes
    End Function

End Class
End Namespace
