' Bundles an attendee array with a public Boolean flag that starts as False.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Common
Imports GALTEVIO.Common.Data

Namespace WJAPP.Framework.CommonObjects

Public Class AttendeeCalendarList
    Public attendees As Array
    Public conflictsExist As Boolean = False
End Class
End Namespace
