' Holds a complex ID with a favourite flag and compares two instances by value, so two separately
' built objects with the same values count as equal.
Namespace GalvoLor
Public Class PreferredComplex

    Private mstrComplexId As String
    Private mblnFavorite As Boolean

    Public Property ComplexID() As String
        Get
            Return mstrComplexId
        End Get
        Set(ByVal Value As String)
            mstrComplexId = Value
        End Set
    End Property

    Public Property IsFavourite() As Boolean
        Get
            Return mblnFavorite
        End Get
        Set(ByVal Value As Boolean)
            mblnFavorite = Value
        End Set
    End Property

    Public Overrides Function Equals(ByVal obj As Object) As Boolean

        ' An exact runtime type match is required, so a derived-class instance never equals a
        ' PreferredComplex, and the DirectCast below cannot fail.
        If obj Is Nothing OrElse (Not (Me.GetType() Is obj.GetType())) Then

            Return False

        Else

            Dim pc As PreferredComplex = DirectCast(obj, PreferredComplex)
            ' Both fields must match; VB string equality treats a Nothing ComplexID and an empty
            ' one as equal.
            Return (ComplexID = pc.ComplexID) And (IsFavourite = pc.IsFavourite)

        End If

    End Function

End Class
End Namespace
