' IComparer that orders MemberDetails by "LastName FirstName" using culture-sensitive
' String.Compare; both arguments must be MemberDetails, or CType throws.
Namespace GalvoLor
Friend Class MemberDetailsSort
    Implements IComparer
    Public Function Compare(ByVal info1 As Object, ByVal info2 As Object) As Integer Implements IComparer.Compare
        Dim oInfo1 As MemberDetails = CType(info1, MemberDetails)
        Dim oInfo2 As MemberDetails = CType(info2, MemberDetails)
        Return String.Compare(oInfo1.LastName & " " & oInfo1.FirstName, oInfo2.LastName & " " & oInfo2.FirstName)
    End Function
End Class
End Namespace
