' Plain data holder describing an item by code, names, description, class code and group type.
' Every property passes straight through to its backing field.
Namespace GalvoLor.DataTypes

    Public Class Item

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

        Private _Description As String
        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
            End Set
        End Property

        ''' <summary>
        ''' Only a code string is kept, not an ItemClass object, so nothing here checks that it
        ''' matches any ItemClass.Code or loads that class's names.
        ''' </summary>
        Private _ItemClassCode As String
        Public Property ItemClassCode() As String
            Get
                Return _ItemClassCode
            End Get
            Set(ByVal value As String)
                _ItemClassCode = value
            End Set
        End Property

        ''' <summary>
        ''' The property shares its name with its type. The group is held here as an ItemGroupType
        ''' value, while ItemClass carries a group only as a name string.
        ''' </summary>
        Private _ItemGroupType As ItemGroupType
        Public Property ItemGroupType() As ItemGroupType
            Get
                Return _ItemGroupType
            End Get
            Set(ByVal value As ItemGroupType)
                _ItemGroupType = value
            End Set
        End Property

#End Region

    End Class

End Namespace
