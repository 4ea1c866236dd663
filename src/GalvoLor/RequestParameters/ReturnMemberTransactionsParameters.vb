' Builds the pipe-delimited parameter string for a RETURNMBRTRANS request for one membership ID,
' with an optional date range, result mode, line limit and language tag. Instances come from the
' shared date-range factory, which wraps the private constructor. BuildParameterString writes
' name|value| pairs in a fixed order and calls the private resolver to turn the mode enum into its
' one-letter code. Dates are formatted with LoyaltyDateFormat.
Imports System.Text

Namespace GalvoLor.RequestParameters
Public Class ReturnMemberTransactionsParameters
    ''' <summary>
    ''' Fourteen digits, year down to second with 24-hour hours and no separators, so the
    ''' fixed-width strings sort in time order.
    ''' </summary>
    Private Const LoyaltyDateFormat As String = "yyyyMMddHHmmss"

    Public Shared Function FromDateRangeFactory(ByVal membershipId As String, ByVal dateFrom? As DateTime, ByVal dateTo? As DateTime, Optional ByVal mode As ReturnMemberTransactionsMode = ReturnMemberTransactionsMode.DefaultMode, Optional ByVal maximumNumberOfTransactionLines As Int32 = 0, Optional ByVal customerLanguageTag As String = "") As ReturnMemberTransactionsParameters
        Return New ReturnMemberTransactionsParameters(membershipId, dateFrom, dateTo, mode, maximumNumberOfTransactionLines, customerLanguageTag)
    End Function

    Private Sub New(ByVal membershipId As String, ByVal dateFrom? As DateTime, ByVal dateTo? As DateTime, ByVal mode As ReturnMemberTransactionsMode, ByVal maximumNumberOfTransactionLines As Int32, ByVal customerLanguageTag As String)
        Me.MembershipId = membershipId
        Me.DateFrom = dateFrom
        Me.DateTo = dateTo
        Me.Mode = mode
        Me.MaximumNumberOfTransactionLines = maximumNumberOfTransactionLines
        Me.CustomerLanguageTag = customerLanguageTag
    End Sub


    Public ReadOnly Property RequestType As String
        Get
            Return "RETURNMBRTRANS"
        End Get
    End Property

    Public Property MembershipId As String
    Public Property DateFrom As DateTime?
    Public Property DateTo As DateTime?
    Public Property Mode As ReturnMemberTransactionsMode
    Public Property MaximumNumberOfTransactionLines As Int32
    Public Property CustomerLanguageTag As String

    Public Function BuildParameterString() As String
        Dim sbParams As New StringBuilder()
        ' MembershipID is written on every call, even when null or empty, which yields
        ' |MembershipID|| and keeps the leading pipe in place for the following pairs.
        sbParams.AppendFormat("|MembershipID|{0}|", MembershipId)

        ' The default limit of 0 is still sent as Quantity|0| rather than omitted.
        sbParams.AppendFormat("Quantity|{0}|", Me.MaximumNumberOfTransactionLines)

        ' DefaultMode resolves to an empty string, so no mode pair is written; a mode value
        ' outside the listed cases makes the resolver throw, and the build fails.
        Dim modeParam = ReturnMemberTransactionsModeResolver(Me.Mode)

        If Not String.IsNullOrEmpty(modeParam) Then
            sbParams.AppendFormat("mode|{0}|", modeParam)
        End If


        ' Each bound is optional and independent, so a range can be left open at either end by
        ' leaving that date null.
        If Me.DateFrom.HasValue() Then
            sbParams.AppendFormat("datefrom|{0}|", Me.DateFrom.Value.ToString(LoyaltyDateFormat))
        End If

        If Me.DateTo.HasValue() Then
            sbParams.AppendFormat("dateto|{0}|", Me.DateTo.Value.ToString(LoyaltyDateFormat))
        End If

        If Not String.IsNullOrEmpty(CustomerLanguageTag) Then
            sbParams.AppendFormat("LangIETFCode|{0}|", CustomerLanguageTag)
        End If


        Return sbParams.ToString()
    End Function

    ''' <summary>
    ''' Maps each mode to the single letter sent in the mode pair; for example, TransactionDetail
    ''' gives M, producing mode|M|.
    ''' </summary>
    Private Function ReturnMemberTransactionsModeResolver(ByVal sourceMode As ReturnMemberTransactionsMode) As String
        Select Case sourceMode
            Case ReturnMemberTransactionsMode.DefaultMode
                Return String.Empty

            Case ReturnMemberTransactionsMode.RedemptionHistory
                Return "R"

            Case ReturnMemberTransactionsMode.SummaryHistory
                Return "S"

            Case ReturnMemberTransactionsMode.PointsEarned
                Return "B"

            Case ReturnMemberTransactionsMode.TransactionDetail
                Return "M"

            Case ReturnMemberTransactionsMode.TransactionDetailWithPointsPromotion
                Return "V"

            Case Else
                ' Reached for any value not listed above, such as an integer cast to the enum.
                Throw New Exception("Unknow mode supplied to return member transactions.")
        End Select
    End Function
End Class
End Namespace
