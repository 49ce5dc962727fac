' Serves the admin meeting-request setup screen with calendar meeting types for the current
' company. Each handler initializes the request, checks access to adminsetup_meetingrequest and
' runs package setup when the loaded flag is not set. It then fills data from a stored procedure
' and returns the response.
Imports System.Collections.Generic
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Admin
Public Class MeetingRequest : Inherits RemoteObjectHandler

  Public Function loadMeetingTypes(ByVal request As ASObject) As ASObject

    If initRequest(request, True, False) = False Then Return response
    If checkAccess("", 0, "adminsetup_meetingrequest", True, False, False, "") = False Then Return setResponseAccessDenied()

    If loaded("loaded") = False Then packageSetup(data, "", "", "", "", "")

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", companyKey, 0, 0)
    d.AddParameter("@InitFieldSetKeys", 1L, 0, 0)
    d.AddParameter("@UseApprovalOnly", 1L, 0, 0)
    addTable(d.ExecuteDataTable("sptCalendarTypeGetList"), "list", "")

    Return setResponse()

  End Function

  Public Function getMeetingType(ByVal request As ASObject) As ASObject

    If initRequest(request, True, False) = False Then Return response
    ' calendarTypeKey defaults to 0 when blank and is used both for the record-level access check
    ' against tCalendarType and as the procedure argument.
    If checkAccess("tCalendarType", u.OverrideBlank(parms("calendarTypeKey"), 0L, ""), "adminsetup_meetingrequest", True, False, False, "") = False Then Return setResponseAccessDenied()

    If loaded("loaded") = False Then packageSetup(data, "", "", "", "", "")

    d.RemoveParameters(False)
    d.AddParameter("@CalendarTypeKey", u.OverrideBlank(parms("calendarTypeKey"), 0L, ""), 0, 0)
    data("calendarType") = d.ExecuteASObject("sptCalendarTypeGet")

    Return setResponse()

  End Function

End Class
End Namespace
