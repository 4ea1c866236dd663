' Extends LoyaltyItem with one whole-number minute count, stored and returned unchanged.
Namespace GalvoLor
Public Class AdvanceSeating
    Inherits LoyaltyItem

#Region "Private Members"

    Private _AdvanceSeatingTimeInMinutes As Integer

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Defaults to 0 until set, and the setter accepts any Integer, negatives included.
    ''' </summary>
    Public Property AdvanceSeatingTimeInMinutes() As Integer
        Get
            Return _AdvanceSeatingTimeInMinutes
        End Get
        Set(ByVal value As Integer)
            _AdvanceSeatingTimeInMinutes = value
        End Set
    End Property

#End Region


End Class
End Namespace
