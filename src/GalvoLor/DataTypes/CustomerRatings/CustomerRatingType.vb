' Describes a rating kind by its code and three switches: whether it is active, and whether it
' accepts a score or a comment.
Imports System

Namespace GalvoLor.DataTypes.CustomerRatings

    Public Class CustomerRatingType

#Region "Public Properties"
	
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
		''' All three Boolean switches default to False, so a new instance is inactive and allows
		''' neither a score nor a comment until they are set.
		''' </summary>
		Private _IsActive As Boolean
		Public Property IsActive() As Boolean
			Get
				Return _IsActive
			End Get
			Set(ByVal value As Boolean)
				_IsActive = value
			End Set
		End Property
		
		Private _AllowScoreRating As Boolean
		Public Property AllowScoreRating() As Boolean
			Get
				Return _AllowScoreRating
			End Get
			Set(ByVal value As Boolean)
				_AllowScoreRating = value
			End Set
		End Property
		
		Private _AllowComment As Boolean
		Public Property AllowComment() As Boolean
			Get
				Return _AllowComment
			End Get
			Set(ByVal value As Boolean)
				_AllowComment = value
			End Set
		End Property
		
#End Region

    End Class

End Namespace
