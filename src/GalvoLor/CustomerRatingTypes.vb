' Shared uppercase string codes for rating kinds; note that ExperienceFood holds "FOOD", not its
' own name.
Namespace GalvoLor
    Public Class CustomerRatingTypes
        Public Const Film As String = "FILM"
        Public Const Trailer As String = "TRAILER"
        Public Const ExperienceFood As String = "FOOD"
        Public Const ExperienceOverall As String = "EXPERIENCE"
    End Class

End Namespace
