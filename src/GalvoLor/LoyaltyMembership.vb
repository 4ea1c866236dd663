' Describes one club membership held by a loyalty member: an id, the club's id and two names, a
' card number and an expiry date, each a plain stored value. LoyaltyMember keeps these in its
' Memberships list.
Namespace GalvoLor
''' <summary>
''' Serializable marks the class for .NET runtime serialization, which copies its private fields.
''' </summary>
<Serializable()> Public Class LoyaltyMembership

    Private _Id As String

    Private _ClubId As String
    Private _ClubName As String
    Private _ClubNameAlt As String

    Private _CardNumber As String
    ''' <summary>
    ''' Holds Date.MinValue when unset and is independent of LoyaltyMember.ExpiryDate.
    ''' </summary>
    Private _ExpiryDate As Date

    Public Property Id() As String
        Get
            Return Me._Id
        End Get
        Set(ByVal value As String)
            Me._Id = value
        End Set
    End Property

    Public Property ClubId() As String
        Get
            Return Me._ClubId
        End Get
        Set(ByVal value As String)
            Me._ClubId = value
        End Set
    End Property

    Public Property ClubName() As String
        Get
            Return Me._ClubName
        End Get
        Set(ByVal value As String)
            Me._ClubName = value
        End Set
    End Property

    Public Property ClubNameAlt() As String
        Get
            Return Me._ClubNameAlt
        End Get
        Set(ByVal value As String)
            Me._ClubNameAlt = value
        End Set
    End Property

    Public Property CardNumber() As String
        Get
            Return Me._CardNumber
        End Get
        Set(ByVal value As String)
            Me._CardNumber = value
        End Set
    End Property

    Public Property ExpiryDate() As Date
        Get
            Return Me._ExpiryDate
        End Get
        Set(ByVal value As Date)
            Me._ExpiryDate = value
        End Set
    End Property

End Class
End Namespace
