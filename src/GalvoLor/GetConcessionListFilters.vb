' Groups the criteria for requesting a concession list: sale time, site, operator and sort order.
Namespace GalvoLor
Public Class GetConcessionListFilters

#Region " Filter Properties "

    Public Property SaleDateTime As Date
    Public Property CinemaSite As String
    Public Property CinemaOperator As String
    Public Property Sort As LoyaltyMember.SortType

#End Region

End Class
End Namespace
