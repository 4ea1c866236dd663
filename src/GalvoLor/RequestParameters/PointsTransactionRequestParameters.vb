Imports System.Text

Namespace GalvoLor.RequestParameters
''' <summary>
''' Builds the TRANSPTS parameter string. Empty optional fields are left out.
''' </summary>
Public Class PointsTransactionRequestParameters

    ''' <summary>
    ''' Custom format with a 24-hour clock and no separators, giving 14 digits down to the second;
    ''' milliseconds are dropped.
    ''' </summary>
    Private Const LoyaltyDateFormat As String = "yyyyMMddHHmmss"

    ''' <summary>
    ''' Passes every argument to the private constructor in the same order, with no checks. It is
    ''' the only factory that can set CardNumber, LocationCode, TransactionNumber or PointId, or
    ''' turn CheckAlreadyGiven to YES. Passing Nothing for balanceTypeId leaves the BalanceTypeID
    ''' segment out.
    ''' </summary>
    Public Shared Function FromDefaultFactory(ByVal membershipId As String,
                                              ByVal cardNumber As String,
                                              ByVal transactionDate As DateTime,
                                              ByVal locationCode As String,
                                              ByVal transactionNumber As String,
                                              ByVal pointId As String,
                                              ByVal pointTypeCode As String,
                                              ByVal pointSourceCode As String,
                                              ByVal pointReportingTypeCode As String,
                                              ByVal pointMetaDataCode As String,
                                              ByVal points As Decimal,
                                              ByVal checkAlreadyGiven As Boolean,
                                              ByVal balanceTypeId As Int32?,
                                              ByVal reason As String) As PointsTransactionRequestParameters
        Return New PointsTransactionRequestParameters(membershipId, cardNumber, transactionDate, locationCode, transactionNumber, pointId, pointTypeCode, pointSourceCode, pointReportingTypeCode, pointMetaDataCode, points, checkAlreadyGiven, balanceTypeId, reason)
    End Function

    ''' <summary>
    ''' This factory leaves the card number, location, transaction number and point ID empty, so
    ''' those segments are never written. CheckAlreadyGiven is always NO.
    ''' </summary>
    Public Shared Function FromBalanceTypeFactory(ByVal membershipId As String,
                                                  ByVal balanceTypeId As Int32,
                                                  ByVal transactionDate As DateTime,
                                                  ByVal points As Decimal,
                                                  ByVal pointTypeCode As String,
                                                  ByVal pointSourceCode As String,
                                                  ByVal pointReportingTypeCode As String,
                                                  ByVal pointMetaDataCode As String,
                                                  ByVal reason As String) As PointsTransactionRequestParameters
        ' The Int32 balanceTypeId widens to Int32? here and always has a value, so strings built
        ' from this factory always carry a BalanceTypeID segment.
        Return New PointsTransactionRequestParameters(membershipId, Nothing, transactionDate, Nothing, Nothing, Nothing, pointTypeCode, pointSourceCode, pointReportingTypeCode, pointMetaDataCode, points, False, balanceTypeId, reason)
    End Function

    ''' <summary>
    ''' Private, so instances come only from the two factories. The properties stay publicly
    ''' settable, and BuildParameterString reads their values when it is called, so changes made
    ''' after construction show up in the string.
    ''' </summary>
    Private Sub New(ByVal membershipId As String,
                    ByVal cardNumber As String,
                    ByVal transactionDate As DateTime,
                    ByVal locationCode As String,
                    ByVal transactionNumber As String,
                    ByVal pointId As String,
                    ByVal pointTypeCode As String,
                    ByVal pointSourceCode As String,
                    ByVal pointReportingTypeCode As String,
                    ByVal pointMetaDataCode As String,
                    ByVal points As Decimal,
                    ByVal checkAlreadyGiven As Boolean,
                    ByVal balanceTypeId As Int32?,
                    ByVal reason As String)

        Me.MembershipId = membershipId
        Me.CardNumber = cardNumber
        Me.TransactionDate = transactionDate
        Me.LocationCode = locationCode
        Me.TransactionNumber = transactionNumber
        Me.PointId = pointId
        Me.PointTypeCode = pointTypeCode
        Me.PointSourceCode = pointSourceCode
        Me.PointReportingTypeCode = pointReportingTypeCode
        Me.PointMetaDataCode = pointMetaDataCode
        Me.Points = points
        Me.CheckAlreadyGiven = checkAlreadyGiven
        Me.BalanceTypeId = balanceTypeId
        Me.Reason = reason
    End Sub


    ''' <summary>
    ''' Constant name of the request kept alongside the parameters; BuildParameterString does not
    ''' write it into the string.
    ''' </summary>
    Public ReadOnly Property RequestType As String
        Get
            Return "TRANSPTS"
        End Get
    End Property

    Public Property MembershipId As String
    Public Property CardNumber As String
    Public Property TransactionDate As DateTime
    Public Property LocationCode As String
    Public Property TransactionNumber As String
    Public Property PointId As String
    Public Property PointTypeCode As String
    Public Property PointSourceCode As String
    Public Property PointReportingTypeCode As String
    Public Property PointMetaDataCode As String
    Public Property Points As Decimal
    Public Property CheckAlreadyGiven As Boolean
    Public Property BalanceTypeId As Int32?
    Public Property Reason As String

    ''' <summary>
    ''' Segments come out in a fixed order: MemberID, then the optional card, date, location,
    ''' transaction number and the four point codes, then Points and CheckAlreadyGiven, which are
    ''' always written, then the optional BalanceTypeID and ManualNote. Values are appended as
    ''' given, without escaping.
    ''' </summary>
    Public Function BuildParameterString() As String
        Dim sbParameters As New StringBuilder()
        ' Here each segment starts with its pipe and one closing pipe is added at the end.
        ' MemberID is always written, and Nothing gives "|MemberID|" with an empty value.
        sbParameters.Append("|MemberID|" + MembershipId)

        ' Nothing and "" both drop the segment, but a value made only of spaces is still written.
        If Not String.IsNullOrEmpty(CardNumber) Then
            sbParameters.Append("|MemberCardNumber|" + CardNumber)
        End If

        ' A DateTime compared with Nothing tests against DateTime.MinValue, so an unset date is
        ' left out.
        If TransactionDate <> Nothing Then
            ' The format string holds only digit fields, so the result has no culture-dependent
            ' separators.
            sbParameters.Append("|TransactionDate|" + TransactionDate.ToString(LoyaltyDateFormat))   'yyyyMMddHHmmss is the date that the service expects
        End If

        ' Optional; filled only through FromDefaultFactory.
        If Not String.IsNullOrEmpty(LocationCode) Then
            sbParameters.Append("|LocationCode|" + LocationCode)
        End If

        If Not String.IsNullOrEmpty(TransactionNumber) Then
            sbParameters.Append("|TransNo|" + TransactionNumber)
        End If

        ' Same effect as the String.IsNullOrEmpty checks around it.
        If Not PointId Is Nothing AndAlso PointId <> "" Then
            sbParameters.Append("|PointID|" + PointId)
        End If

        If Not PointTypeCode Is Nothing AndAlso PointTypeCode <> "" Then
            sbParameters.Append("|PointTypeCode|" + PointTypeCode)
        End If

        If Not PointSourceCode Is Nothing AndAlso PointSourceCode <> "" Then
            sbParameters.Append("|PointSourceCode|" + PointSourceCode)
        End If

        If Not PointReportingTypeCode Is Nothing AndAlso PointReportingTypeCode <> "" Then
            sbParameters.Append("|PointReportingTypeCode|" + PointReportingTypeCode)
        End If

        If Not PointMetaDataCode Is Nothing AndAlso PointMetaDataCode <> "" Then
            sbParameters.Append("|PointMetaDataCode|" + PointMetaDataCode)
        End If

        ' Points is always written, zero included, with a dot as the decimal separator whatever
        ' the thread culture.
        sbParameters.Append("|Points|" + Points.ToString(Globalization.CultureInfo.InvariantCulture))
        ' IIf returns Object, so ToString is needed to concatenate.
        sbParameters.Append("|CheckAlreadyGiven|" + IIf(CheckAlreadyGiven, "YES", "NO").ToString())

        ' Only Nothing drops this segment; zero is a value, so a BalanceTypeId of 0 writes
        ' "|BalanceTypeID|0".
        If BalanceTypeId.HasValue Then
            ' The & operator turns the integer into text.
            sbParameters.Append("|BalanceTypeID|" & BalanceTypeId.Value)
        End If

        ' Reason is sent under the key ManualNote, not under its own name.
        If Not String.IsNullOrEmpty(Reason) Then
            sbParameters.Append("|ManualNote|" + Reason)
        End If

        ' FromBalanceTypeFactory("M1", 2, Nothing, 10, "T", "", "", "", "") gives
        ' "|MemberID|M1|PointTypeCode|T|Points|10|CheckAlreadyGiven|NO|BalanceTypeID|2|".
        sbParameters.Append("|")

        ' MemberID, Points and CheckAlreadyGiven are always written, so the result is never empty
        ' and always starts and ends with a pipe.
        Return sbParameters.ToString()
    End Function
End Class
End Namespace
