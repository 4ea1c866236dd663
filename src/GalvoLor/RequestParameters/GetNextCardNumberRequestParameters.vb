' Builds the pipe-delimited parameter string for a GETNEXTCARDNUMBER request from an optional club
' ID, activation item code and language tag. Callers get an instance through the shared factory,
' which wraps the private constructor, then read RequestType and call BuildParameterString. Each
' present value becomes a name|value| pair in a fixed order, and only the first pair written also
' gets a leading pipe.
Imports System.Text

Namespace GalvoLor.RequestParameters
Public Class GetNextCardNumberRequestParameters

    Public Shared Function FromDefaultFactory(ByVal clubId As Int32?, ByVal activateItemCode As String, Optional customerLanguageCode As String = Nothing) As GetNextCardNumberRequestParameters
        Return New GetNextCardNumberRequestParameters(clubId, activateItemCode, customerLanguageCode)
    End Function

    Private Sub New(ByVal clubId As Int32?, ByVal activateItemCode As String, Optional customerLanguageCode As String = Nothing)
        Me.ClubId = clubId
        Me.ActivateItemCode = activateItemCode
        Me.CustomerLanguageCode = customerLanguageCode
    End Sub

    Public ReadOnly Property RequestType As String
        Get
            Return "GETNEXTCARDNUMBER"
        End Get
    End Property

    Public Property ClubId As Int32?
    Public Property ActivateItemCode As String
    Public Property CustomerLanguageCode As String

    ''' <summary>
    ''' With ClubId 5 and ActivateItemCode A1 the result is |ClubID|5|ActivateItemCode|A1|, and with
    ''' all three values null or empty it is an empty string.
    ''' </summary>
    Public Function BuildParameterString() As String
        Dim sbParams As New StringBuilder

        If ClubId.HasValue Then
            ' Each segment ends with a pipe. Whichever segment comes first also starts with one.
            sbParams.AppendFormat("|ClubID|{0}|", Me.ClubId)
        End If

        If Not String.IsNullOrEmpty(Me.ActivateItemCode) Then
            ' Adds the leading pipe when the ActivateItemCode segment is the first one written.
            If sbParams.Length < 1 Then
                sbParams.Append("|")
            End If
            sbParams.AppendFormat("ActivateItemCode|{0}|", Me.ActivateItemCode)
        End If

        If Not String.IsNullOrEmpty(Me.CustomerLanguageCode) Then
            If sbParams.Length < 1 Then
                sbParams.Append("|")
            End If
            sbParams.AppendFormat("LangIETFCode|{0}|", Me.CustomerLanguageCode)
        End If

        Return sbParams.ToString()

    End Function
End Class
End Namespace
