' Plain data holder for a club's identity, names and language code. Every property passes straight
' through to its backing field without checks, and all start as Nothing.
Imports System
Imports System.Collections.Generic


Namespace GalvoLor.DataTypes

    Public Class Club

#Region "Public Properties"
	
	Private _Id As String
	Public Property Id() As String
		Get
			Return _Id
		End Get
		Set(ByVal value As String)
			_Id = value
		End Set
	End Property
		
	Private _Name As String
	Public Property Name() As String
		Get
			Return _Name
		End Get
		Set(ByVal value As String)
			_Name = value
		End Set
	End Property
		
	Private _NameAlt As String
	Public Property NameAlt() As String
		Get
			Return _NameAlt
		End Get
		Set(ByVal value As String)
			_NameAlt = value
		End Set
	End Property
		
	Private _PrimaryLanguageCode As String
	Public Property PrimaryLanguageCode() As String
		Get
			Return _PrimaryLanguageCode
		End Get
		Set(ByVal value As String)
			_PrimaryLanguageCode = value
		End Set
	End Property
		
	''' <summary>
	''' The setter stores the sequence reference as given, without copying, so changes to the
	''' underlying collection show through and a lazy query re-runs on each enumeration.
	''' </summary>
	Private _NameTranslations As IEnumerable(Of Translation)
	Public Property NameTranslations() As IEnumerable(Of Translation)
		Get
			Return _NameTranslations
		End Get
		Set(ByVal value As IEnumerable(Of Translation))
			_NameTranslations = value
		End Set
	End Property
		
#End Region

    End Class

End Namespace
