' Builds the fields of a meeting or activity reminder email from the emailData payload. Page_Load
' reads the meeting row, the entity type, the attendee and resource arrays, two time-zone indexes
' and the start and end dates. It then chooses the heading, time label and attendee header by
' entity and formats eventTime. Everything it computes is kept in protected fields.
Namespace WJAPP.EmailDesigns
Public Class TM_calendar_reminders
	Inherits EmailBase

#Region "Variable Declarations"

	''' <summary>
	''' The numeric values are what emailData("entity") is compared against; a blank entity falls
	''' back to CalendarEvent.
	''' </summary>
	Protected Enum ReminderEntities As Integer
		CalendarEvent = 1
		Activity = 2
	End Enum

#End Region


#Region "Page Attributes"

	Protected entity As ReminderEntities
	Protected attendeeList As Array
	Protected resourceList As Array
	''' <summary>
	''' Both indexes fall back to 35 when the payload leaves them blank.
	''' </summary>
	Protected organizerTimeZoneIndex, attendeeTimeZoneIndex As Integer
	Protected dteEventStart, dteEventEnd As Date
	Protected timeLabel As String = ""
	Protected eventTime As String = ""
	Protected attendeeHeader As String = ""

#End Region

#Region "Page Events"

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not initRequest() Then setResponseAccessDenied()

		row = emailData("meeting")
		If row Is Nothing Then responseEnd()

		entity = u.OverrideBlank(emailData("entity"), ReminderEntities.CalendarEvent, "")

		attendeeList = emailData("attendeeList")
		resourceList = emailData("resourceList")

		organizerTimeZoneIndex = u.OverrideBlank(emailData("organizerTimeZoneIndex"), 35, "")
		attendeeTimeZoneIndex = u.OverrideBlank(emailData("attendeeTimeZoneIndex"), 35, "")

		dteEventStart = CDate(emailData("dteEventStart"))
		dteEventEnd = CDate(emailData("dteEventEnd"))

		' An entity value other than 1 or 2 matches no case, so emailHeading keeps whatever it
		' already held and timeLabel and attendeeHeader stay empty.
		Select Case entity
			Case ReminderEntities.CalendarEvent
				emailHeading = "|37148|Meeting Reminder|"
				timeLabel = "|37149|All Day Meeting|"
				attendeeHeader = "|37150|Attendees|"
			Case ReminderEntities.Activity
				emailHeading = "|37151|Activity Reminder|"
				timeLabel = "|37152|All Day Activity|"
				attendeeHeader = "|37153|Assigned To|"
		End Select


		' For all-day items only dates are shown. Start and end are compared after applying the
		' organizer's zone to both. An end later than the start gives a "start to end" range, and
		' anything else shows the start date alone.
		If u.OverrideBlank(row("AllDayEvent"), 0, "") = 1 Then
			If u.ToLocalTime(dteEventStart, organizerTimeZoneIndex, , DateSerial(1900, 1, 1)) < u.ToLocalTime(dteEventEnd, organizerTimeZoneIndex, , DateSerial(1900, 1, 1)) Then
				eventTime = formatDate(dteEventStart, DateFormat.ShortFormat) & "|37154| to |" & formatDate(dteEventEnd, DateFormat.ShortFormat)
			Else
				eventTime = formatDate(dteEventStart, DateFormat.ShortFormat)
			End If
		Else
			' Timed items replace the entity's all-day label. Each end of the range passes through
			' u.ToLocalTime with both the attendee and organizer zone indexes, is formatted with
			' its time, and the two are joined by a dash.
			timeLabel = "|37155|Date/Time|"
			eventTime = formatDateTime(u.ToLocalTime(dteEventStart, attendeeTimeZoneIndex, organizerTimeZoneIndex, DateSerial(1900, 1, 1))) & " - " & formatDateTime(u.ToLocalTime(dteEventEnd, attendeeTimeZoneIndex, organizerTimeZoneIndex, DateSerial(1900, 1, 1)))
		End If

	End Sub

#End Region

End Class
End Namespace
