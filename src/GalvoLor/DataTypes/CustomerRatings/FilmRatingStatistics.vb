' Aggregate figures for film ratings: how many there are and their average score.
Imports System

Namespace GalvoLor.DataTypes.CustomerRatings

    Public Class FilmRatingStatistics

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
		''' Nullable so that a film with RatingCount 0 can report no average instead of a misleading
		''' 0.
		''' </summary>
		Private _AverageScore As Nullable(Of Decimal)
		Public Property AverageScore() As Nullable(Of Decimal)
			Get
				Return _AverageScore
			End Get
			Set(ByVal value As Nullable(Of Decimal))
				_AverageScore = value
			End Set
		End Property
		
#End Region

    End Class

End Namespace
