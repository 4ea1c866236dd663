' Search criteria for member lookups: string fields that start as empty strings, plus GroupId and
' CustomerLanguageTag, which start as Nothing. ReturnFormat and ReturnFormatOption read and write
' the same backing string, so a value set through either one can be read back through the other.
' The enum view turns an empty value into DEFAULTFORMAT and parses any other text by member name.
Namespace GalvoLor
Public Class MemberSearchDetails
    Private mstrFirstName As String = ""
    Private mstrLastName As String = ""
    Private mstrClubId As String = ""
    Private mstrHomePhone As String = ""
    Private mstrMobilePhone As String = ""
    Private mstrEmail As String = ""
    Private mstrAddress1 As String = ""
    Private mstrUserName As String = ""
    Private mstrPassword As String = ""
    Private mstrCardNumber As String = ""
    ''' <summary>
    ''' Backing string shared by ReturnFormat and ReturnFormatOption; an empty string and Nothing
    ''' both mean DEFAULTFORMAT.
    ''' </summary>
    Private mstrReturnFormat As String = ""

    Property FirstName() As String
        Get
            Return mstrFirstName
        End Get
        Set(ByVal Value As String)
            mstrFirstName = Value
        End Set
    End Property

    Property LastName() As String
        Get
            Return mstrLastName
        End Get
        Set(ByVal Value As String)
            mstrLastName = Value
        End Set
    End Property

    Property ClubId() As String
        Get
            Return mstrClubId
        End Get
        Set(ByVal Value As String)
            mstrClubId = Value
        End Set
    End Property

    Property HomePhone() As String
        Get
            Return mstrHomePhone
        End Get
        Set(ByVal Value As String)
            mstrHomePhone = Value
        End Set
    End Property

    Property MobilePhone() As String
        Get
            Return mstrMobilePhone
        End Get
        Set(ByVal Value As String)
            mstrMobilePhone = Value
        End Set
    End Property

    Property Address1() As String
        Get
            Return mstrAddress1
        End Get
        Set(ByVal Value As String)
            mstrAddress1 = Value
        End Set
    End Property

    Property Email() As String
        Get
            Return mstrEmail
        End Get
        Set(ByVal Value As String)
            mstrEmail = Value
        End Set
    End Property

    Property UserName() As String
        Get
            Return mstrUserName
        End Get
        Set(ByVal Value As String)
            mstrUserName = Value
        End Set
    End Property

    Property Password() As String
        Get
            Return mstrPassword
        End Get
        Set(ByVal Value As String)
            mstrPassword = Value
        End Set
    End Property

    Property CardNumber() As String
        Get
            Return mstrCardNumber
        End Get
        Set(ByVal Value As String)
            mstrCardNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Input return format as a string, a string value of the MemberSearchReturnFormat enumeration is expected
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use ReturnFormatOption enumeration instead")>
    Property ReturnFormat() As String
        Get
            Return mstrReturnFormat
        End Get
        Set(ByVal Value As String)
            mstrReturnFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Input return format as a MemberSearchReturnFormat enumeration element.  
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ReturnFormatOption As MemberSearchReturnFormat
        Get
            ' Nothing and "" both give DEFAULTFORMAT, so a newly created object reads as
            ' DEFAULTFORMAT.
            If String.IsNullOrEmpty(mstrReturnFormat) Then
                Return MemberSearchReturnFormat.DEFAULTFORMAT
            Else
                ' Enum.Parse is case-sensitive here. It throws ArgumentException for text that is
                ' neither a member name nor a number, such as a ReturnFormat with different
                ' casing. A numeric string parses even if no member has that value.
                Return CType(System.Enum.Parse(GetType(MemberSearchReturnFormat), mstrReturnFormat), MemberSearchReturnFormat)
            End If
        End Get
        Set(ByVal Value As MemberSearchReturnFormat)
            ' DEFAULTFORMAT is stored as Nothing rather than as its name, so afterwards
            ' ReturnFormat returns Nothing. Any other value is stored as its member name, which
            ' Enum.Parse turns back into the same value.
            If Value = MemberSearchReturnFormat.DEFAULTFORMAT Then
                mstrReturnFormat = Nothing
            Else
                mstrReturnFormat = Value.ToString()
            End If
        End Set
    End Property

    ''' <summary>
    ''' User group for the current user
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property GroupId As String

    Public Property CustomerLanguageTag As String

End Class
End Namespace
