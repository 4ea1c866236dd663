Imports System

Namespace GalvoLor.DataTypes

    ''' <summary>
    ''' Holds names only, with no code or ItemGroupType.
    ''' </summary>
    Public Class ItemGroup

#Region "Public Properties"
	
		Private _Name As String
		''' <summary>
		''' Plain read-write property with no validation, so Nothing or empty text is stored and
		''' returned unchanged.
		''' </summary>
		Public Property Name() As String
			Get
				Return _Name
			End Get
			Set(ByVal value As String)
				_Name = value
			End Set
		End Property
		
		Private _NameAlt As String
		''' <summary>
		''' Stored apart from Name; setting either property never changes the other.
		''' </summary>
		Public Property NameAlt() As String
			Get
				Return _NameAlt
			End Get
			Set(ByVal value As String)
				_NameAlt = value
			End Set
		End Property
		
#End Region

    End Class

End Namespace
