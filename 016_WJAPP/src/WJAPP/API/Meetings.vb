' Serves a read-only JSON endpoint that returns one meeting's details, looked up by an encrypted
' calendar key. The GET handler decrypts the key and calls LoadAPIDetail, then maps its status:
' Allowed returns the meeting record, AccessDenied returns 403, and any other status returns 404.
' POST, PUT and DELETE all answer 405. LoadAPIDetail asks the Today user module's initMeeting for
' the raw meeting and rejects failed, denied and report-linked results. buildMeeting then reshapes
' the raw fields into a camel-cased record with encrypted key fields, and adds attendees, the
' caller's own response, personal calendars and attachments.
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports GALTEVIO

Namespace WJAPP.API
	Public Class Meetings
		Inherits APIBase

		Public Sub New(ByVal path As String)
			Me.path = path
		End Sub

		Public Overrides Sub getHandler()
			Dim calendarKey As String = u.OverrideBlank(request.QueryString("calendarKey"))
			Dim key As Long

			' tryDecryptKey fails for an empty, undecryptable, non-numeric, zero or negative key,
			' so each of these ends in 400 before the module is ever called.
			If Not tryDecryptKey(calendarKey, key) Then
				appendError("calendarKey is required and must be a valid encrypted key.", "", 0L, APIBase.StatusCodes.BAD_REQUEST)
				APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
				Exit Sub
			End If

			Dim detail As APIEntityDetailResult = LoadAPIDetail(key)
			If detail.Status = APIEntityDetailStatus.Allowed Then
				' The record is stored under "meeting" in the shared response data, which this
				' code treats as a Hashtable.
				CType(data, Hashtable)("meeting") = detail.Record
			ElseIf detail.Status = APIEntityDetailStatus.AccessDenied Then
				appendError("The meeting is not available to this user.", "", 0L, APIBase.StatusCodes.FORBIDDEN)
				APIBase.setupResponse(context, APIBase.StatusCodes.FORBIDDEN, 0, "application/json")
			Else
				' This branch covers NotFound and every other status except Allowed and
				' AccessDenied, so an unexpected status also becomes 404.
				appendError("The meeting was not found or is not available to this user.", "", 0L, APIBase.StatusCodes.NOT_FOUND)
				APIBase.setupResponse(context, APIBase.StatusCodes.NOT_FOUND, 0, "application/json")
			End If
		End Sub

		''' <summary>
		''' Meetings cannot be changed through this endpoint; these handlers only set the 405 status
		''' and add no error text.
		''' </summary>
		Public Overrides Sub postHandler()
			APIBase.setupResponse(context, APIBase.StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
		End Sub

		Public Overrides Sub putHandler()
			APIBase.setupResponse(context, APIBase.StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
		End Sub

		Public Overrides Sub deleteHandler()
			APIBase.setupResponse(context, APIBase.StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
		End Sub

		''' <summary>
		''' Returns Allowed only when the module call succeeds without an accessDenied flag and
		''' yields a meeting with a positive CalendarKey and no report link; otherwise it returns
		''' NotFound or Denied.
		''' </summary>
		Friend Function LoadAPIDetail(ByVal calendarKey As Long) As APIEntityDetailResult
			Dim request As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
			request.addParam("loaded", True)
			request.addParam("CalendarKey", calendarKey)
			request.addParam("CMFolderKey", 0)

			Dim response As ASObject = (New Modules.User.Today).initMeeting(request)
			' A null response or reported errors are shown as not-found rather than as a server
			' error, so the caller receives 404.
			If response Is Nothing OrElse GALTEVIO.Framework.RemoteObjectRequest.responseErrorsExist(response) Then
				Return APIEntityDetailResult.NotFoundResult("meetings", calendarKey)
			End If

			' This check comes before the data is read, so a denied meeting returns 403 even when
			' meeting data is present.
			If u.OverrideBlank(response("accessDenied"), False, "") Then
				Return APIEntityDetailResult.DeniedResult("meetings", calendarKey)
			End If

			Dim responseData As ASObject = TryCast(response("data"), ASObject)
			Dim meeting As ASObject = If(responseData Is Nothing, Nothing, TryCast(responseData("meeting"), ASObject))
			' A row with a positive ReportKey or a non-empty ReportID counts as not found, so a
			' meeting with ReportKey 7 gives 404 and only plain calendar meetings are served.
			If meeting Is Nothing OrElse u.OverrideBlank(meeting("CalendarKey"), 0L, "") <= 0 OrElse u.OverrideBlank(meeting("ReportKey"), 0L, "") > 0 OrElse u.OverrideBlank(meeting("ReportID")).Length > 0 Then
				Return APIEntityDetailResult.NotFoundResult("meetings", calendarKey)
			End If

			Return APIEntityDetailResult.AllowedResult("meetings", calendarKey, buildMeeting(meeting, responseData, calendarKey))
		End Function

		''' <summary>
		''' Most fields go through copyField, which leaves out absent or null source fields, so
		''' those names are missing from the record rather than set to null.
		''' </summary>
		Private Function buildMeeting(ByVal meeting As ASObject, ByVal responseData As ASObject, ByVal calendarKey As Long) As ASObject
			Dim record As New ASObject

			record("calendarKey") = APIBase.Encrypt(calendarKey.ToString())
			copyField(record, meeting, "Subject", "subject")
			copyField(record, meeting, "EventStart", "eventStart")
			copyField(record, meeting, "EventEnd", "eventEnd")
			copyField(record, meeting, "TimeZoneIndex", "timeZoneIndex")
			' AllDayEvent and Recurring become Booleans that are true only for the value 1; for
			' example, 2 gives false.
			record("allDayEvent") = (u.OverrideBlank(meeting("AllDayEvent"), 0L, "") = 1)
			copyField(record, meeting, "Location", "location")
			record("descriptionHtml") = u.OverrideBlank(meeting("Description"))
			record("description") = u.OverrideBlank(meeting("DescriptionNoFormat"), u.StripHTML(u.OverrideBlank(meeting("Description")), True, True))
			record("notesHtml") = u.OverrideBlank(meeting("Notes"))
			record("notes") = u.StripHTML(u.OverrideBlank(meeting("Notes")), True, True)
			copyField(record, meeting, "DateCreated", "dateCreated")
			record("recurring") = (u.OverrideBlank(meeting("Recurring"), 0L, "") = 1)
			copyField(record, meeting, "RecurrenceDescription", "recurrenceDescription")
			' CalendarTypeKey is copied with encryption, so it appears only when it is positive,
			' and then in encrypted form.
			copyField(record, meeting, "CalendarTypeKey", "calendarTypeKey", True)
			copyField(record, meeting, "TypeName", "calendarTypeName")

			' The web URL carries the plain numeric key in its k parameter, unlike the encrypted
			' calendarKey field.
			record("webUrl") = buildWebUrl(calendarKey)
			' Each related record is Nothing when its key field is not positive. Contact and
			' company both output "phone", but each takes it from a different source field.
			record("project") = buildRelatedRecord(meeting, "ProjectKey", "projectKey", New KeyValuePair(Of String, String)() {
				New KeyValuePair(Of String, String)("ProjectNumber", "projectNumber"),
				New KeyValuePair(Of String, String)("ProjectName", "projectName")
			})
			record("contact") = buildRelatedRecord(meeting, "ContactUserKey", "contactUserKey", New KeyValuePair(Of String, String)() {
				New KeyValuePair(Of String, String)("ContactName", "contactName"),
				New KeyValuePair(Of String, String)("ContactPhone1", "phone"),
				New KeyValuePair(Of String, String)("Email", "email")
			})
			record("company") = buildRelatedRecord(meeting, "ContactCompanyKey", "contactCompanyKey", New KeyValuePair(Of String, String)() {
				New KeyValuePair(Of String, String)("CompanyName", "companyName"),
				New KeyValuePair(Of String, String)("CompanyPhone", "phone")
			})

			' getArray turns a missing or unexpected value into an empty array, so the loop then
			' runs zero times.
			Dim attendees As Array = getArray(responseData("attendees"))
			Dim attendeesList As New ArrayList
			Dim organizer As ASObject = Nothing
			Dim currentUserResponse As ASObject = Nothing
			For Each currentData As Object In attendees
				Dim attendee As ASObject = TryCast(currentData, ASObject)
				If attendee Is Nothing Then Continue For

				Dim builtAttendee As New ASObject
				Dim entityKey As Long = u.OverrideBlank(attendee("EntityKey"), 0L, "")
				Dim entityType As String = u.OverrideBlank(attendee("Entity"))
				builtAttendee("entity") = entityType
				If entityKey > 0 Then builtAttendee("userKey") = APIBase.Encrypt(entityKey.ToString())
				builtAttendee("userName") = u.OverrideBlank(attendee("UserName"))
				builtAttendee("status") = u.OverrideBlank(attendee("Status"), 0L, "")
				builtAttendee("statusName") = attendanceStatusName(CInt(u.OverrideBlank(attendee("Status"), 0L, "")))

				' The organizer is kept apart, and the last Organizer entry wins. Entries of any
				' other type, not just "Attendee", go into the attendee list.
				If entityType = "Organizer" Then
					organizer = builtAttendee
				Else
					attendeesList.Add(builtAttendee)
				End If

				' The caller's response is built only from an Attendee entry whose EntityKey
				' equals userKey, so an organizer never gets one. A later match overwrites an
				' earlier one.
				If entityType = "Attendee" AndAlso entityKey = userKey Then
					currentUserResponse = New ASObject
					currentUserResponse("status") = u.OverrideBlank(attendee("Status"), 0L, "")
					currentUserResponse("statusName") = attendanceStatusName(CInt(u.OverrideBlank(attendee("Status"), 0L, "")))
					currentUserResponse("comments") = u.OverrideBlank(attendee("Comments"))
					Dim currentUserCMFolderKey As Long = u.OverrideBlank(meeting("UserCMFolderKey"), u.OverrideBlank(attendee("CMFolderKey"), 0L, ""), "")
					' The folder key is exposed, encrypted, only when it is positive.
					If currentUserCMFolderKey > 0 Then currentUserResponse("userCMFolderKey") = APIBase.Encrypt(currentUserCMFolderKey.ToString())
					currentUserResponse("canUpdate") = True
				End If
			Next

			record("organizer") = organizer
			record("attendees") = attendeesList.ToArray()
			' When no attendee entry matches the caller, an object with canUpdate False is still
			' sent, so clients can always read that flag.
			If currentUserResponse Is Nothing Then
				currentUserResponse = New ASObject
				currentUserResponse("canUpdate") = False
			End If
			record("currentUserResponse") = currentUserResponse

			Dim personalCalendars As New ArrayList
			For Each calendarData As Object In getArray(responseData("userCalendars"))
				Dim calendar As ASObject = TryCast(calendarData, ASObject)
				If calendar Is Nothing Then Continue For

				' Calendar entries use the short keys k and l, and entries without a positive k
				' are dropped.
				Dim calendarFolderKey As Long = u.OverrideBlank(calendar("k"), 0L, "")
				If calendarFolderKey <= 0 Then Continue For

				Dim personalCalendar As New ASObject
				personalCalendar("userCMFolderKey") = APIBase.Encrypt(calendarFolderKey.ToString())
				personalCalendar("folderName") = u.OverrideBlank(calendar("l"))
				personalCalendars.Add(personalCalendar)
			Next
			record("personalCalendars") = personalCalendars.ToArray()

			Dim attachments As New ArrayList
			For Each attachmentData As Object In getArray(responseData("attachments"))
				Dim attachment As ASObject = TryCast(attachmentData, ASObject)
				If attachment Is Nothing Then Continue For

				Dim attachmentKey As Long = u.OverrideBlank(attachment("AttachmentKey"), 0L, "")
				' Attachments without a positive key are skipped, so the output holds only entries
				' that carry an encrypted key.
				If attachmentKey <= 0 Then Continue For

				Dim builtAttachment As New ASObject
				builtAttachment("attachmentKey") = APIBase.Encrypt(attachmentKey.ToString())
				builtAttachment("fileName") = u.OverrideBlank(attachment("FileName"))
				attachments.Add(builtAttachment)
			Next
			record("attachments") = attachments.ToArray()

			Return record
		End Function

		''' <summary>
		''' Copies only when the source holds the name with a non-null, non-DBNull value. With
		''' encryptKey set, a non-positive key leaves the destination untouched.
		''' </summary>
		Private Sub copyField(ByVal destination As ASObject, ByVal source As ASObject, ByVal sourceName As String, ByVal destinationName As String, Optional ByVal encryptKey As Boolean = False)
			If source IsNot Nothing AndAlso source.ContainsKey(sourceName) AndAlso source(sourceName) IsNot Nothing AndAlso Not Convert.IsDBNull(source(sourceName)) Then
				If encryptKey Then
					Dim key As Long = u.OverrideBlank(source(sourceName), 0L, "")
					If key > 0 Then destination(destinationName) = APIBase.Encrypt(key.ToString())
				Else
					destination(destinationName) = source(sourceName)
				End If
			End If
		End Sub

		Private Function buildRelatedRecord(ByVal source As ASObject, ByVal keyField As String, ByVal outputKeyField As String, ByVal fields As IEnumerable(Of KeyValuePair(Of String, String))) As ASObject
			Dim key As Long = u.OverrideBlank(source(keyField), 0L, "")
			If key <= 0 Then Return Nothing

			Dim record As New ASObject
			record(outputKeyField) = APIBase.Encrypt(key.ToString())
			For Each field As KeyValuePair(Of String, String) In fields
				copyField(record, source, field.Key, field.Value)
			Next

			Return record
		End Function

		''' <summary>
		''' Accepts an Array or an ArrayList. Anything else, including Nothing, yields an empty
		''' Object array.
		''' </summary>
		Private Function getArray(ByVal value As Object) As Array
			If TypeOf value Is Array Then Return CType(value, Array)
			If TypeOf value Is ArrayList Then Return CType(value, ArrayList).ToArray()

			Return New ArrayList().ToArray()
		End Function

		Private Function tryDecryptKey(ByVal encryptedKey As String, ByRef key As Long) As Boolean
			' The key is reset first so that a failed attempt never leaves an earlier value in the
			' caller's variable.
			key = 0

			If encryptedKey.Length = 0 Then Return False

			Try
				key = Convert.ToInt64(APIBase.Decrypt(encryptedKey))
			Catch ex As Exception
				Return False
			End Try

			Return key > 0
		End Function

		''' <summary>
		''' Maps attendance codes 1 to 3 to labels. Code 0 or any unknown code gives an empty label,
		''' while the numeric status is still sent alongside it.
		''' </summary>
		Private Function attendanceStatusName(ByVal status As Integer) As String
			Select Case status
				Case 1
					Return "Tentative"
				Case 2
					Return "Will Attend"
				Case 3
					Return "Will Not Attend"
				Case Else
					Return ""
			End Select
		End Function

		Private Function buildWebUrl(ByVal calendarKey As Long) As String
			Return u.AppUrl() & "?aid=user.meeting&k=" & calendarKey.ToString()
		End Function
	End Class
End Namespace
