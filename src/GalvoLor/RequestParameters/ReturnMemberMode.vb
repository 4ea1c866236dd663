' Lists member return modes: default, name only, advance booking, advance seating.
Namespace GalvoLor.RequestParameters
Public Enum ReturnMemberMode
  DefaultMode
  NameOnly
  AdvanceBooking
  AdvanceSeating
End Enum
End Namespace
