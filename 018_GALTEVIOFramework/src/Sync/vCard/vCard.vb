' Enumerations for vCard phone, label and home/work types; only PhoneTypes is declared as a
' combinable bit-flag set.
Namespace Sync.vCard
    <Flags>
    Public Enum PhoneTypes
        None = 0
        VOICE = 1
        FAX = 2
        MSG = 4
        CELL = 8
        ''' <summary>
        ''' Combined value 9 (8 Or 1), so a bitwise test is needed to find either bit.
        ''' </summary>
        VOICE_OR_CELL = CELL Or VOICE
        PAGER = 16
    End Enum

    Public Enum LabelTypes
        DOM
        INTL
        POSTAL
        PARCEL
    End Enum

    Public Enum HomeWorkTypes
        None
        HOME
        WORK
        Unspecified = None
    End Enum
End Namespace
