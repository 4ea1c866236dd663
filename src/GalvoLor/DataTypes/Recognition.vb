' Describes a recognition tied to a balance type: its availability window, stock counts,
' per-member limit and collection details. It only carries data and contains no logic.
Namespace GalvoLor.DataTypes
Public Class Recognition

    Public Property Id As Integer
    Public Property BalanceTypeId As Integer
    Public Property Name As String
    Public Property NameAlt As String
    Public Property RecognitionTypeName As String
    Public Property CollectionInstructions As String
    Public Property CollectionInstructionsAlt As String
    ''' <summary>
    ''' This property and LimitPerMember and DaysToCollect are nullable, so Nothing stays distinct
    ''' from zero.
    ''' </summary>
    Public Property QuantityToTake As Integer?
    Public Property QuantityEarned As Integer?
    Public Property PointsCost As Decimal

    Public Property ImageName As String
    Public Property Description As String
    Public Property DescriptionAlt As String

    Public Property PosMessage As String
    Public Property PosMessageAlt As String

    Public Property DisplayRecognition As Boolean
    Public Property EarliestDateTimeAvailable As Date?
    Public Property LatestAvailableDate As Date?

    Public Property TotalAvailable As Integer
    Public Property TotalTaken As Integer


    Public Property LimitPerMember As Integer?
    Public Property IsCollected As Boolean
    Public Property IsUnlimitedReward As Boolean

    Public Property DaysToCollect As Integer?

    ''' <summary>
    ''' Item is a public field rather than a property, and each Recognition starts with a new Item
    ''' instead of Nothing.
    ''' </summary>
    Public Item As New Item

End Class
End Namespace
