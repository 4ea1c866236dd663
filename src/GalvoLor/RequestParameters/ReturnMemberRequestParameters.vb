Imports System.Text

Namespace GalvoLor.RequestParameters
''' <summary>
''' Builds the RETURNMBR parameter string. Each factory fills one way of identifying the member and
''' leaves the other identifiers Nothing. Those identifiers are then left out.
''' </summary>
Public Class ReturnMemberRequestParameters

    ''' <summary>
    ''' Identifies the member by username and password. The optional mode arguments default to
    ''' DefaultMode and no list, which gives a single "|Mode|DefaultMode" segment.
    ''' </summary>
    Public Shared Function FromUserNamePasswordFactory(ByVal userName As String, ByVal password As String, ByVal clubId As String, ByVal salesChannel As String, Optional returnMemberMode As ReturnMemberMode = ReturnMemberMode.DefaultMode, Optional ByVal returnMemberModes As IEnumerable(Of ReturnMemberMode) = Nothing, Optional customerLanguageTag As String = Nothing) As ReturnMemberRequestParameters
        Return New ReturnMemberRequestParameters(userName, Nothing, password, Nothing, Nothing, clubId, salesChannel, returnMemberMode, returnMemberModes, customerLanguageTag)
    End Function

    ''' <summary>
    ''' Same as the username factory, with email written in place of username.
    ''' </summary>
    Public Shared Function FromEmailPasswordFactory(ByVal email As String, ByVal password As String, ByVal clubId As String, ByVal salesChannel As String, Optional returnMemberMode As ReturnMemberMode = ReturnMemberMode.DefaultMode, Optional ByVal returnMemberModes As IEnumerable(Of ReturnMemberMode) = Nothing, Optional customerLanguageTag As String = Nothing) As ReturnMemberRequestParameters
        Return New ReturnMemberRequestParameters(Nothing, email, password, Nothing, Nothing, clubId, salesChannel, returnMemberMode, returnMemberModes, customerLanguageTag)
    End Function

    ''' <summary>
    ''' Identifies the member by ID alone, so no password segment is written.
    ''' </summary>
    Public Shared Function FromMemberIdFactory(ByVal memberId As String, ByVal clubId As String, ByVal salesChannel As String, Optional returnMemberMode As ReturnMemberMode = ReturnMemberMode.DefaultMode, Optional ByVal returnMemberModes As IEnumerable(Of ReturnMemberMode) = Nothing, Optional customerLanguageTag As String = Nothing) As ReturnMemberRequestParameters
        Return New ReturnMemberRequestParameters(Nothing, Nothing, Nothing, memberId, Nothing, clubId, salesChannel, returnMemberMode, returnMemberModes, customerLanguageTag)
    End Function

    ''' <summary>
    ''' Identifies the member by card alone; it is written under the key CardNumber.
    ''' </summary>
    Public Shared Function FromCardNumberFactory(ByVal cardNumber As String, ByVal clubId As String, ByVal salesChannel As String, Optional returnMemberMode As ReturnMemberMode = ReturnMemberMode.DefaultMode, Optional ByVal returnMemberModes As IEnumerable(Of ReturnMemberMode) = Nothing, Optional customerLanguageTag As String = Nothing) As ReturnMemberRequestParameters
        Return New ReturnMemberRequestParameters(Nothing, Nothing, Nothing, Nothing, cardNumber, clubId, salesChannel, returnMemberMode, returnMemberModes, customerLanguageTag)
    End Function

    ''' <summary>
    ''' Private, so the four factories are the only way to build an instance. The modes sequence is
    ''' stored as given and is read only when BuildParameterString runs, first by Any and then by
    ''' the loop.
    ''' </summary>
    Private Sub New(ByVal userName As String, ByVal email As String, ByVal password As String, ByVal memberId As String, ByVal cardNumber As String, ByVal clubId As String, ByVal salesChannel As String, returnMemberMode As ReturnMemberMode, Optional ByVal returnMemberModes As IEnumerable(Of ReturnMemberMode) = Nothing, Optional customerLanguageTag As String = Nothing)
        Me.UserName = userName
        Me.Email = email
        Me.Password = password
        Me.MemberId = memberId
        Me.CardNumber = cardNumber
        Me.ClubId = clubId
        Me.SalesChannel = salesChannel
        Me.ReturnMemberMode = returnMemberMode
        Me.ReturnMemberModes = returnMemberModes
        Me.CustomerLanguageTag = customerLanguageTag
    End Sub

    ''' <summary>
    ''' Constant name of the request; it is not part of the built string.
    ''' </summary>
    Public ReadOnly Property RequestType As String
        Get
            Return "RETURNMBR"
        End Get
    End Property

    Public Property UserName As String
    Public Property Email As String
    Public Property Password As String
    Public Property MemberId As String
    Public Property CardNumber As String
    Public Property ClubId As String
    Public Property SalesChannel As String
    Public Property ReturnMemberMode As ReturnMemberMode
    Public Property ReturnMemberModes As IEnumerable(Of ReturnMemberMode)
    Public Property CustomerLanguageTag As String

    ''' <summary>
    ''' Every non-empty field is written in the fixed order below. Each segment starts with its own
    ''' pipe.
    ''' </summary>
    Public Function BuildParameterString() As String
        ' No segment is written unconditionally, so the builder can stay empty.
        Dim sbParams As New StringBuilder()

        ' If both UserName and Email are set after construction, both are written, username first;
        ' each factory sets only one of them.
        If Not String.IsNullOrEmpty(UserName) Then
            sbParams.AppendFormat("|username|{0}", UserName)
        End If

        If Not String.IsNullOrEmpty(Email) Then
            sbParams.AppendFormat("|email|{0}", Email)
        End If

        ' Written only when non-empty; the member ID and card factories pass Nothing, so it is
        ' left out there.
        If Not String.IsNullOrEmpty(Password) Then
            sbParams.AppendFormat("|password|{0}", Password)
        End If

        If Not String.IsNullOrEmpty(MemberId) Then
            sbParams.AppendFormat("|MemberID|{0}", MemberId)
        End If

        If Not String.IsNullOrEmpty(CardNumber) Then
            sbParams.AppendFormat("|CardNumber|{0}", CardNumber)
        End If

        If Not String.IsNullOrEmpty(ClubId) Then
            sbParams.AppendFormat("|ClubID|{0}", ClubId)
        End If

        If Not String.IsNullOrEmpty(SalesChannel) Then
            sbParams.AppendFormat("|SalesChannel|{0}", SalesChannel)
        End If

        ' A non-empty ReturnMemberModes list takes priority over the single ReturnMemberMode. The
        ' mode names are joined with "^~^", so {NameOnly, AdvanceBooking} gives
        ' "|Mode|NameOnly^~^AdvanceBooking".
        If Me.ReturnMemberModes IsNot Nothing AndAlso ReturnMemberModes.Any() Then
            ' The separator is added before every name except the first, so a one-item list such
            ' as {NameOnly} gives just "NameOnly".
            Dim TotalMode As String = ""
            ' Names follow the sequence's enumeration order, and duplicates are written each time
            ' they appear.
            For Each Mode In Me.ReturnMemberModes
                TotalMode += If(TotalMode = "", "", "^~^") & Mode.ToString
            Next

            sbParams.AppendFormat("|Mode|{0}", TotalMode)
        ElseIf Not String.IsNullOrEmpty(Me.ReturnMemberMode) Then
            ' Reached when the list is Nothing or empty. AppendFormat writes the enum by its name,
            ' as the DefaultMode example below shows.
            sbParams.AppendFormat("|Mode|{0}", Me.ReturnMemberMode)

        End If

        ' The tag is sent as given under the key LangIETFCode, and only when non-empty.
        If Not String.IsNullOrEmpty(Me.CustomerLanguageTag) Then
            sbParams.AppendFormat("|LangIETFCode|{0}", CustomerLanguageTag)
        End If

        ' The closing pipe is added only when something was written. With all fields empty the
        ' result is "". FromMemberIdFactory("42", "7", "W") gives
        ' "|MemberID|42|ClubID|7|SalesChannel|W|Mode|DefaultMode|".
        If sbParams.Length > 0 Then
            sbParams.Append("|")
        End If


        ' An empty string means no field was set.
        Return sbParams.ToString()

    End Function
End Class
End Namespace
