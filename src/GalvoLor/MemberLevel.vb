' Member level code, name and club. A ClubId of "0" makes IsAvailableForAllClubs True; any other
' value, including Nothing, makes it False.
Namespace GalvoLor
Public Class MemberLevel

    ''' <summary>
    ''' The level's code
    ''' </summary>
    '''
    ''' <remarks></remarks>
    Public Property LevelId As String

    Public Property Name As String

    Public Property ClubId As String

    Public ReadOnly Property IsAvailableForAllClubs As Boolean
        Get
            Return ClubId = "0"
        End Get
    End Property

End Class
End Namespace
