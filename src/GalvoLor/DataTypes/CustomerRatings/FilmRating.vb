' A minimal film rating: a film code with an optional numeric score and a free-text comment,
' without the member, session or cinema fields that CustomerRating carries.
Imports System

Namespace GalvoLor.DataTypes.CustomerRatings

    Public Class FilmRating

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
		''' Nothing marks a missing score, kept apart from an actual 0.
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
