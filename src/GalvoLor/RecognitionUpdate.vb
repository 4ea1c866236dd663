' Flat record of a recognition's status for a member's card, with each name and message paired
' with an AltLang counterpart.
Namespace GalvoLor
Public Class RecognitionUpdate

    Public Property RecognitionName As String
    Public Property RecognitionNameAltLang As String
    Public Property Message As String
    Public Property MessageAltLang As String
    Public Property QtyToTake As Integer
    ''' <summary>
    ''' Not nullable, so an unset value reads as DateTime.MinValue.
    ''' </summary>
    Public Property RecognitionExpires As System.DateTime
    Public Property RecognitionStatus As String
    Public Property CardNumber As String
    Public Property MemberID As String
    Public Property MemberFullName As String
    Public Property ClubName As String
    Public Property Barcode As String

End Class
End Namespace
