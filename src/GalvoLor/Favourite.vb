' Wraps a favourite identifier and makes equality depend on that identifier alone.
Namespace GalvoLor
Public Class Favourite

#Region "Private Member Variables"

    Private mstrFavouriteId As String

#End Region

#Region "Properties"

    Public Property FavouriteID() As String
        Get
            Return mstrFavouriteId
        End Get
        Set(ByVal Value As String)
            mstrFavouriteId = Value
        End Set
    End Property
#End Region

#Region "Function"

    ''' <summary>
    ''' Two Favourites are equal when their FavouriteID strings match in a case-sensitive ordinal
    ''' comparison. Nothing matches only Nothing, and a null or non-Favourite argument gives False.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim strFavouriteID As String = String.Empty

        If Not obj Is Nothing AndAlso TypeOf obj Is Favourite Then
            strFavouriteID = CType(obj, Favourite).FavouriteID
        Else
            Return False
        End If
        Return String.Equals(mstrFavouriteId, strFavouriteID)
    End Function

#End Region

End Class
End Namespace
