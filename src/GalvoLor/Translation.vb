' Pairs a language code with text in that language.
Namespace GalvoLor
Public Class Translation
    Public Property LanguageCode As String
    Public Property Text As String
End Class
End Namespace
