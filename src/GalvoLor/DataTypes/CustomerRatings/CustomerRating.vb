' Holds one customer's rating as a flat record with room for every rating kind: a nullable numeric
' Score, a three-state Liked, a free-text Comment, and optional film, trailer, session and cinema
' references. Nothing here ties which fields are filled to RatingType, so a caller can set both
' Score and Liked, or neither. Keeping them consistent is up to whoever builds or reads the
' object.
Imports System

Namespace GalvoLor.DataTypes.CustomerRatings

    Public Class CustomerRating

#Region "Public Properties"
	
		Private _MembershipId As String
		Public Property MembershipId() As String
			Get
				Return _MembershipId
			End Get
			Set(ByVal value As String)
				_MembershipId = value
			End Set
		End Property
		
		Private _FilmCode As String
		Public Property FilmCode() As String
			Get
				Return _FilmCode
			End Get
			Set(ByVal value As String)
				_FilmCode = value
			End Set
		End Property
		
		Private _RatingType As String
		Public Property RatingType() As String
			Get
				Return _RatingType
			End Get
			Set(ByVal value As String)
				_RatingType = value
			End Set
		End Property
		
		''' <summary>
		''' Nothing means no session time is recorded, which is distinct from any real DateTime
		''' value.
		''' </summary>
		Private _SessionTime As Nullable(Of DateTime)
		Public Property SessionTime() As Nullable(Of DateTime)
			Get
				Return _SessionTime
			End Get
			Set(ByVal value As Nullable(Of DateTime))
				_SessionTime = value
			End Set
		End Property
		
		Private _TrailerCode As String
		Public Property TrailerCode() As String
			Get
				Return _TrailerCode
			End Get
			Set(ByVal value As String)
				_TrailerCode = value
			End Set
		End Property
		
		Private _LoyaltyCinemaId As Nullable(Of Int32)
		Public Property LoyaltyCinemaId() As Nullable(Of Int32)
			Get
				Return _LoyaltyCinemaId
			End Get
			Set(ByVal value As Nullable(Of Int32))
				_LoyaltyCinemaId = value
			End Set
		End Property
		
		Private _CalrevelTransactionNumber As String
		Public Property CalrevelTransactionNumber() As String
			Get
				Return _CalrevelTransactionNumber
			End Get
			Set(ByVal value As String)
				_CalrevelTransactionNumber = value
			End Set
		End Property
		
		''' <summary>
		''' Nullable so that an absent score differs from a score of 0; no range is enforced.
		''' </summary>
		Private _Score As Nullable(Of Int32)
		Public Property Score() As Nullable(Of Int32)
			Get
				Return _Score
			End Get
			Set(ByVal value As Nullable(Of Int32))
				_Score = value
			End Set
		End Property
		
		''' <summary>
		''' Has three states: True, False, or Nothing when no like or dislike was given.
		''' </summary>
		Private _Liked As Nullable(Of Boolean)
		Public Property Liked() As Nullable(Of Boolean)
			Get
				Return _Liked
			End Get
			Set(ByVal value As Nullable(Of Boolean))
				_Liked = value
			End Set
		End Property
		
		Private _Comment As String
		Public Property Comment() As String
			Get
				Return _Comment
			End Get
			Set(ByVal value As String)
				_Comment = value
			End Set
		End Property
		
#End Region

    End Class

End Namespace
