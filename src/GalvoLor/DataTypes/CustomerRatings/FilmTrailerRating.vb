' A trailer reaction for a film code: a like flag and a free-text comment, without the numeric
' score that FilmRating uses.
Imports System

Namespace GalvoLor.DataTypes.CustomerRatings

    Public Class FilmTrailerRating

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
		''' Has three states: True for liked, False for disliked, and Nothing when unanswered.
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
