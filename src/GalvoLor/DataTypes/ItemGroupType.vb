' Lists the item group categories: box office, concessions, discount, unknown.
Namespace GalvoLor.DataTypes
Public Enum ItemGroupType
    BoxOffice
    Concessions
    Discount
    Unknown
End Enum
End Namespace
