' Holds a recognition type's Name and NameAlt.
Namespace GalvoLor.DataTypes
Public Class RecognitionType

    Public Property Name As String
    Public Property NameAlt As String

End Class
End Namespace
