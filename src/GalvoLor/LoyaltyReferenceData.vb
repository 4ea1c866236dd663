' Holds loyalty reference data: typed lists of programs, rating types, levels and clubs, plus a
' private collection of named data elements, each a group of seven-string fields. Callers feed
' rows through AddProperty, which creates an element the first time its name appears and appends
' every row to that element as a field. GetDataElement, GetDataItemsByType, GetTimeRangeList and
' the WebShowMembershipList and PointsValidityPeriod properties read that collection back by
' linear scan, so they see only what AddProperty stored before the call. Each of them returns a
' default (False, 0, Nothing or an empty list) when the element is absent.
Namespace GalvoLor
Public Class LoyaltyReferenceData

    ''' <summary>
    ''' Element objects in insertion order. Lookups compare DataElementName with VB's = operator and
    ''' scan from the start, so the first element with a name wins. Within this class body, only
    ''' AddProperty adds to it.
    ''' </summary>
    Private mcolDataElements As New Collection

    ''' <summary>
    ''' List of membership programs which can be allocated to a customer
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Programs As New List(Of MembershipProgram)

    ''' <summary>
    ''' List of customer rating types
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CustomerRatingTypes As New List(Of DataTypes.CustomerRatings.CustomerRatingType)

    ''' <summary>
    ''' List of MemberLevel objects
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Levels As New List(Of MemberLevel)

    ''' <summary>
    ''' List of Club objects
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Clubs As IList(Of DataTypes.Club)

    ''' <summary>
    ''' True only when the element "WebShowMembershipList" exists and its first field whose IDName
    ''' matches that name, ignoring case, has an IDValue of exactly "Y". A value of "y" or "Yes", a
    ''' missing element or no matching field all give False. The element name itself is matched
    ''' through GetDataElement, not case-insensitively.
    ''' </summary>
    Public ReadOnly Property WebShowMembershipList As Boolean
        Get
            Dim element = GetDataElement("WebShowMembershipList")

            If element Is Nothing Then
                Return False
            End If

            For Each field As LoyaltyReferenceDataElement.LoyaltyReferenceDataElementField In element.Fields
                If String.Equals(field.IDName, "WebShowMembershipList", StringComparison.OrdinalIgnoreCase) Then
                    Return field.IDValue = "Y"
                End If
            Next

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Reads the first field named "PointsValidityPeriod" (ignoring case) from the element of that
    ''' name and converts its IDValue with CInt, so "12" gives 12. A missing element or field
    ''' returns Nothing, which for Integer is 0, so callers cannot tell an absent value from zero.
    ''' Text that CInt cannot convert throws InvalidCastException.
    ''' </summary>
    Public ReadOnly Property PointsValidityPeriod As Integer
        Get
            Dim element = GetDataElement("PointsValidityPeriod")

            If element Is Nothing Then
                Return Nothing
            End If

            For Each field As LoyaltyReferenceDataElement.LoyaltyReferenceDataElementField In element.Fields
                If String.Equals(field.IDName, "PointsValidityPeriod", StringComparison.OrdinalIgnoreCase) Then
                    Return CInt(field.IDValue)
                End If
            Next

            Return Nothing
        End Get
    End Property

    Public Property PosType As String

    ''' <summary>
    ''' Named group of fields under one DataElementName. AddProperty creates it the first time a
    ''' name is used.
    ''' </summary>
    Public Class LoyaltyReferenceDataElement
        Private mcolFields As New Collection
        Private mstrDataElementName As String

        ''' <summary>
        ''' Leaves DataElementName as Nothing until it is set, so such an element matches no lookup
        ''' by a non-empty name.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByVal DataElementName As String)
            Me.mstrDataElementName = DataElementName
        End Sub

        ''' <summary>
        ''' Appends a new field without checking for duplicates, so repeated rows with the same
        ''' IDName are all kept and the readers above take the first.
        ''' </summary>
        Public Sub AddField(ByVal IDName As String, _
                            ByVal IDValue As String, _
                            ByVal TextName As String, _
                            ByVal TextValue As String, _
                            ByVal TextValueAlt As String, _
                            ByVal GroupIDName As String, _
                            ByVal GroupIDValue As String)

            mcolFields.Add(New LoyaltyReferenceDataElementField(IDName, _
                                                               IDValue, _
                                                               TextName, _
                                                               TextValue, _
                                                               TextValueAlt, _
                                                               GroupIDName, _
                                                               GroupIDValue))
        End Sub

        ''' <summary>
        ''' Returns the element's own Collection rather than a copy, so callers that change it alter
        ''' the element's fields.
        ''' </summary>
        ReadOnly Property Fields() As Collection
            Get
                Return mcolFields
            End Get
        End Property

        Public Property DataElementName() As String
            Get
                Return mstrDataElementName
            End Get
            Set(ByVal Value As String)
                mstrDataElementName = Value
            End Set
        End Property

        ''' <summary>
        ''' Plain holder for one row: the ID pair, the text triple and the group pair, each stored
        ''' exactly as passed, Nothing included.
        ''' </summary>
        Public Class LoyaltyReferenceDataElementField

            Private mstrIDName As String
            Private mstrIDValue As String
            Private mstrTextName As String
            Private mstrTextValue As String
            Private mstrTextValueAlt As String
            Private mstrGroupIDName As String
            Private mstrGroupIDValue As String

            Sub New(ByVal IDName As String, _
                    ByVal IDValue As String, _
                    ByVal TextName As String, _
                    ByVal TextValue As String, _
                    ByVal TextValueAlt As String, _
                    ByVal GroupIDName As String, _
                    ByVal GroupIDValue As String)

                Me.mstrIDName = IDName
                Me.mstrIDValue = IDValue
                Me.mstrTextName = TextName
                Me.mstrTextValue = TextValue
                Me.mstrTextValueAlt = TextValueAlt
                Me.mstrGroupIDName = GroupIDName
                Me.mstrGroupIDValue = GroupIDValue

            End Sub

            Public Property IDName() As String
                Get
                    Return mstrIDName
                End Get
                Set(ByVal Value As String)
                    mstrIDName = Value
                End Set
            End Property

            Public Property IDValue() As String
                Get
                    Return mstrIDValue
                End Get
                Set(ByVal Value As String)
                    mstrIDValue = Value
                End Set
            End Property

            Public Property TextName() As String
                Get
                    Return mstrTextName
                End Get
                Set(ByVal Value As String)
                    mstrTextName = Value
                End Set
            End Property

            Public Property TextValue() As String
                Get
                    Return mstrTextValue
                End Get
                Set(ByVal Value As String)
                    mstrTextValue = Value
                End Set
            End Property

            Public Property TextValueAlt() As String
                Get
                    Return mstrTextValueAlt
                End Get
                Set(ByVal Value As String)
                    mstrTextValueAlt = Value
                End Set
            End Property

            Public Property GroupIDName() As String
                Get
                    Return mstrGroupIDName
                End Get
                Set(ByVal Value As String)
                    mstrGroupIDName = Value
                End Set
            End Property

            Public Property GroupIDValue() As String
                Get
                    Return mstrGroupIDValue
                End Get
                Set(ByVal Value As String)
                    mstrGroupIDValue = Value
                End Set
            End Property
        End Class

    End Class

    ''' <summary>
    ''' Stores one row under the element named DataElement, creating that element if none has
    ''' exactly that name. Every call appends a field, so two calls with the same arguments yield
    ''' two identical fields.
    ''' </summary>
    Public Sub AddProperty(ByVal DataElement As String, _
                            ByVal PropertyIDName As String, _
                            ByVal PropertyIDValue As String, _
                            ByVal PropertyTextName As String, _
                            ByVal PropertyTextValue As String, _
                            ByVal PropertyTextValueAlt As String, _
                            ByVal PropertyGroupIDName As String, _
                            ByVal PropertyGroupIDValue As String)

        Dim blnFound As Boolean

		' Declared outside the loop so that after Exit For it still refers to the matched element.
		' When nothing matches, it is replaced by the new element below.
		Dim objPropertyDataElement As LoyaltyReferenceDataElement = Nothing

        For Each objPropertyDataElement In mcolDataElements
            If objPropertyDataElement.DataElementName = DataElement Then
                blnFound = True
                Exit For
            End If
        Next

        If Not blnFound Then
            'Data element not loaded yet
            objPropertyDataElement = New LoyaltyReferenceDataElement(DataElement)
			mcolDataElements.Add(objPropertyDataElement)
        End If

        objPropertyDataElement.AddField(PropertyIDName, _
                                        PropertyIDValue, _
                                        PropertyTextName, _
                                        PropertyTextValue, _
                                        PropertyTextValueAlt, _
                                        PropertyGroupIDName, _
                                        PropertyGroupIDValue)

    End Sub

    ''' <summary>
    ''' Return a loyalty reference data element
    ''' </summary>
    ''' <param name="DataElement"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDataElement(ByVal DataElement As String) As LoyaltyReferenceDataElement
        ' Returns the first element whose name equals DataElement, or Nothing, so callers must
        ' check for Nothing before reading Fields.
        For Each objPropertyDataElement As LoyaltyReferenceDataElement In mcolDataElements
            If objPropertyDataElement.DataElementName = DataElement Then
                Return objPropertyDataElement
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Return a list of Loyalty Reference Data elements of a given type
    ''' </summary>
    ''' <param name="dataItemType"></param>
    ''' <returns></returns>
    Public Function GetDataItemsByType(ByVal dataItemType As String) As List(Of LoyaltyReferenceDataElement)
        ' Builds a new list each call. Because AddProperty reuses the existing element for a name,
        ' elements added that way produce at most one match, and an unknown name gives an empty
        ' list rather than Nothing.
        Dim objDataItems = New List(Of LoyaltyReferenceDataElement)
        For Each objPropertyDataElement As LoyaltyReferenceDataElement In mcolDataElements
            If objPropertyDataElement IsNot Nothing AndAlso objPropertyDataElement.DataElementName = dataItemType Then
                objDataItems.Add(objPropertyDataElement)
            End If
        Next
        Return objDataItems
    End Function

    ''' <summary>
    ''' Finds the first field of the "TimeRange" element whose IDValue equals timeRangeId and splits
    ''' its TextValue on "|", so "10:00|14:00" gives two entries. A missing element or no matching
    ''' field returns an empty list. An empty TextValue gives one empty string, because VB's Split
    ''' returns a single-element array for zero-length input.
    ''' </summary>
    Public Function GetTimeRangeList(timeRangeId As String) As List(Of String)
        Dim outList As New List(Of String)
        Dim element = GetDataElement("TimeRange")

        If element Is Nothing Then
            Return outList
        End If

        For Each itm As LoyaltyReferenceDataElement.LoyaltyReferenceDataElementField In element.Fields
            If itm.IDValue = timeRangeId Then
                Dim items = Split(itm.TextValue, "|")

                For Each item In items
                    outList.Add(item)
                Next

                Return outList
            End If
        Next

        Return outList
    End Function

End Class
End Namespace
