' Orders loyalty items ascending by latest available date, putting items whose date is
' MsgReader.NullDate last and breaking equal dates by sequence number. Arguments that are not
' LoyaltyItem objects make the casts throw.
Namespace GalvoLor
Friend Class LoyaltyItemExpirySort
    Implements System.Collections.IComparer

    Public Function Compare(ByVal item1 As Object, ByVal item2 As Object) As Integer Implements IComparer.Compare
        Dim li1 As LoyaltyItem = DirectCast(item1, LoyaltyItem)
        Dim li2 As LoyaltyItem = DirectCast(item2, LoyaltyItem)

        If li1.LatestDateAvail = li2.LatestDateAvail Then
            Return li1.SequenceNumber.CompareTo(li2.SequenceNumber)
        Else
            ' Equal dates were handled above, so only one side can be NullDate here.
            If li1.LatestDateAvail = MsgReader.NullDate Then
                Return 1
            ElseIf li2.LatestDateAvail = MsgReader.NullDate Then
                Return -1
            Else
                Return li1.LatestDateAvail.CompareTo(li2.LatestDateAvail)
            End If
        End If
    End Function

End Class
End Namespace
