Namespace GALTEVIO.Common
    ''' <summary>
    ''' An attendee's reply to a meeting (AttendeeList counts them); the values are MobileCalendarManager's RESPONSE_* constants.
    ''' </summary>
    Public Enum SignUpStatus
        MAYBE_WILL_ATTEND = GALTEVIO.Framework.MobileCalendarManager.RESPONSE_TENTATIVE
        GOING = GALTEVIO.Framework.MobileCalendarManager.RESPONSE_WILL_ATTEND
        CANNOT_ATTEND = GALTEVIO.Framework.MobileCalendarManager.RESPONSE_CANNOT_ATTEND
    End Enum

    ''' <summary>
    ''' What MobileCalendarManager.getCalendarRights returns for a user on a calendar: 2 edit, 1 view, 0 none.
    ''' </summary>
    Public Enum CalendarRights
        NONE = 0
        CAN_VIEW = 1
        CAN_EDIT = 2
    End Enum
End Namespace
