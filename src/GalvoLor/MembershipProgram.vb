Namespace GalvoLor
''' <summary>
''' Plain holder of a program definition; nothing here checks that RenewalPeriodUnit is MONTHS or
''' YEARS, or that RenewalPeriod is set when a unit is.
''' </summary>
Public Class MembershipProgram
    ''' <summary>
    ''' Nothing here enforces that Id is unique within Programs.
    ''' </summary>
    Public Property Id As String

    Public Property Name As String

    Public Property ClubId As String

    ''' <summary>
    ''' Id of the assigned level automatically assigned to the membership program
    ''' </summary>
    ''' <remarks></remarks>
    Public Property LevelId As String

    ''' <summary>
    ''' Item Id to activate membership after payment (use item definition to figure out item name and price)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ActivateItemId As String

    ''' <summary>
    ''' Item Id to renew membership after payment (use item definition to figure out item name and price)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property RenewItemId As String

    ''' <summary>
    ''' Membership renewal period
    ''' </summary>
    ''' <remarks></remarks>
    Public Property RenewalPeriod As Integer?

    ''' <summary>
    ''' Membership renewal period unit, possible values: MONTHS, YEARS
    ''' </summary>
    ''' <remarks></remarks>
    Public Property RenewalPeriodUnit As String
End Class
End Namespace
