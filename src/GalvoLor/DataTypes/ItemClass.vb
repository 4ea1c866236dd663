' Plain data holder for an item class: a code, two names and a group name, each stored and
' returned unchanged.
Imports System


Namespace GalvoLor.DataTypes

    Public Class ItemClass

#Region "Public Properties"
	
		Private _Code As String
		Public Property Code() As String
			Get
				Return _Code
			End Get
			Set(ByVal value As String)
				_Code = value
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
		
		''' <summary>
		''' The group is a free-form name string, not the ItemGroupType value that Item uses, so no
		''' conversion or check links the two.
		''' </summary>
		Private _ItemGroupName As String
		Public Property ItemGroupName() As String
			Get
				Return _ItemGroupName
			End Get
			Set(ByVal value As String)
				_ItemGroupName = value
			End Set
		End Property
		
#End Region

    End Class

End Namespace
