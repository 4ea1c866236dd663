Imports System

Namespace GalvoLor.DataTypes

    ''' <summary>
    ''' Holds no state, so Resolve is called on the class without creating an instance.
    ''' </summary>
    Public Class ItemGroupTypeResolver

        Public Shared Function Resolve(ByVal groupType As String) As ItemGroupType
            ' Any text not listed, including Nothing, returns Unknown rather than throwing.
            Select Case groupType
                ' The whole string is compared, so "BOX OFFICE " with a trailing space falls
                ' through to Unknown.
                Case "BOX OFFICE"
                    Return ItemGroupType.BoxOffice
                Case "CONCESSIONS"
                    Return ItemGroupType.Concessions
                Case "DISCOUNT"
                    Return ItemGroupType.Discount
                ' For example, "REFUND" also returns Unknown.
                Case Else
                    Return ItemGroupType.Unknown
            End Select
        End Function

    End Class

End Namespace
