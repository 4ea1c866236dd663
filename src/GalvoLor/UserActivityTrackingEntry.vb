Namespace GalvoLor
''' <summary>
''' Container class to hold information to be tracked on the server.
''' </summary>
Public Class UserActivityTrackingEntry
    Public Property MembershipId As String
    Public Property MessageId As Integer
    ''' <summary>
    ''' Local and UTC times are set separately. Nothing in this class keeps the two consistent.
    ''' </summary>
    Public Property ActivityTimeLocal As DateTime
    Public Property ActivityTimeUtc As DateTime
    Public Property Status As String
    Public Property Text As String
    Public Property Source As String
    Public Property Action As String
    Public Property ActionArg As String
End Class
End Namespace
