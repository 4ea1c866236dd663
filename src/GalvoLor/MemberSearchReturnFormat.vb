' Defines member search return formats with fixed integer values 0 through 4.
Namespace GalvoLor
Public Enum MemberSearchReturnFormat
    DEFAULTFORMAT = 0
    POSSUMMARY = 1
    WEB = 2
    PERSONIDONLY = 3
    PERSONSUMMARY = 4
End Enum
End Namespace
