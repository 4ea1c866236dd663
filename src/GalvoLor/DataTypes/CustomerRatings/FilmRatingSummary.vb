' Groups one film code with its film-score statistics and its trailer-like statistics, so both
' aggregates travel together.
Imports System

Namespace GalvoLor.DataTypes.CustomerRatings

    Public Class FilmRatingSummary

#Region "Public Properties"
	
		Private _FilmCode As String
		Public Property FilmCode() As String
			Get
				Return _FilmCode
			End Get
			Set(ByVal value As String)
				_FilmCode = value
			End Set
		End Property
		
		''' <summary>
		''' Both statistics references start as Nothing and are never created here, so readers must
		''' check for Nothing before reading RatingCount or AverageScore.
		''' </summary>
		Private _FilmRatingStatistics As FilmRatingStatistics
		Public Property FilmRatingStatistics() As FilmRatingStatistics
			Get
				Return _FilmRatingStatistics
			End Get
			Set(ByVal value As FilmRatingStatistics)
				_FilmRatingStatistics = value
			End Set
		End Property
		
		Private _FilmTrailerRatingStatistics As FilmTrailerRatingStatistics
		Public Property FilmTrailerRatingStatistics() As FilmTrailerRatingStatistics
			Get
				Return _FilmTrailerRatingStatistics
			End Get
			Set(ByVal value As FilmTrailerRatingStatistics)
				_FilmTrailerRatingStatistics = value
			End Set
		End Property
		
#End Region

    End Class

End Namespace
