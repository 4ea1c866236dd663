' ArrayList of MemberDetails whose Overloads give a typed Add, Insert, Remove and indexer. The
' inherited Object-typed members stay callable, so the indexer's cast throws InvalidCastException
' if any other kind of object was stored.
Namespace GalvoLor
Public Class MemberDetailsList
    Inherits ArrayList

	''' <summary>
    ''' Add a new member details 
	''' </summary>
	''' <param name="Value"></param>
	''' <returns></returns>
	''' <remarks></remarks> 
    Overloads Function Add(ByVal Value As MemberDetails) As MemberDetails
        ' Returns the same instance it was given, so callers can add an item and keep a reference
        ' in one step.
        MyBase.Add(Value)
        Return Value
    End Function

    Overloads Sub Insert(ByVal Index As Integer, ByVal Value As MemberDetails)
		MyBase.Insert(Index, Value)
	End Sub

	Overloads Sub Remove(ByVal Value As MemberDetails)
		MyBase.Remove(Value)
	End Sub

	Default Overloads Property Item(ByVal index As Integer) As MemberDetails
		Get
            Return CType(MyBase.Item(index), MemberDetails)
        End Get
        Set(ByVal Value As MemberDetails)
			MyBase.Item(index) = Value
		End Set
	End Property

End Class
End Namespace
