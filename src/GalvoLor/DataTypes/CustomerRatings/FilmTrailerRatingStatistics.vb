' Aggregate trailer reaction counts: the total number of ratings and how many of those were likes.
Imports System

Namespace GalvoLor.DataTypes.CustomerRatings

    Public Class FilmTrailerRatingStatistics

#Region "Public Properties"
	
		Private _RatingCount As Int32
		Public Property RatingCount() As Int32
			Get
				Return _RatingCount
			End Get
			Set(ByVal value As Int32)
				_RatingCount = value
			End Set
		End Property
		
		''' <summary>
		''' Both counts start at 0, and nothing keeps RatingCountLiked at or below RatingCount.
		''' </summary>
		Private _RatingCountLiked As Int32
		Public Property RatingCountLiked() As Int32
			Get
				Return _RatingCountLiked
			End Get
			Set(ByVal value As Int32)
				_RatingCountLiked = value
			End Set
		End Property
		
#End Region

    End Class

End Namespace
