' Holds a loyalty card number as a string, so leading zeros and non-digit characters are kept as
' entered.
Namespace GalvoLor
Public Class LoyaltyCard

#Region "Private Member Variables"

    Private mstrCardNumber As String

#End Region

#Region "Properties"

    Public Property CardNumber() As String
        Get
            Return mstrCardNumber
        End Get
        Set(ByVal Value As String)
            mstrCardNumber = Value
        End Set
    End Property

#End Region

End Class
End Namespace
