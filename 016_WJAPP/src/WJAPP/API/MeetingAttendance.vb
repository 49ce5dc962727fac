' Serves PUT requests that set the authenticated user's attendance status and comments for a
' calendar meeting, and optionally the personal calendar folder that meeting is filed in. The
' handler reads one JSON object, decrypts its keys, loads the meeting through the Today module and
' then checks folder ownership and attendee membership against the loaded data before any write.
' The calendar routing update runs first, followed by the attendance update, always recorded for
' the caller's own user key. Every rejection appends an error, sets the HTTP status and returns;
' the helpers that fail on their own set the response themselves and return Nothing.
Imports System.Collections
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API

    Public Class MeetingAttendance
        Inherits APIBase

        Public Sub New(ByVal path As String)
            Me.path = path
        End Sub

        ''' <summary>
        ''' Only PUT is served; GET, POST and DELETE all answer 405 without reading the request.
        ''' </summary>
        Public Overrides Sub getHandler()
            setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
        End Sub

        Public Overrides Sub postHandler()
            setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
        End Sub

        Public Overrides Sub putHandler()
            ' getSingleBodyItem has already written the 400 response when it returns Nothing.
            Dim item As ASObject = getSingleBodyItem()
            If item Is Nothing Then
                Return
            End If

            Dim calendarKey As Long
            ' A missing, undecryptable, non-numeric or non-positive key all land here as 400.
            If Not tryDecryptKey(u.OverrideBlank(item("calendarKey")), calendarKey) Then
                appendError("calendarKey is required and must be a valid encrypted key.", "", 0, StatusCodes.BAD_REQUEST)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Return
            End If

            Dim status As Integer = CInt(u.OverrideBlank(item("status"), 0L, ""))
            ' Only 1, 2 and 3 are accepted, the same values attendanceStatusName maps to names;
            ' e.g. 0 or 4 give 400.
            If status < 1 OrElse status > 3 Then
                appendError("status must be 1 (Tentative), 2 (Will Attend), or 3 (Will Not Attend).", "", 0, StatusCodes.BAD_REQUEST)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Return
            End If

            ' Comments longer than 300 characters are cut to the first 300, not rejected.
            Dim comments As String = Strings.Left(u.OverrideBlank(item("comments")), 300)

            ' loadMeeting sets the 404 response itself when the meeting is unavailable.
            Dim meetingData As ASObject = loadMeeting(calendarKey)
            If meetingData Is Nothing Then
                Return
            End If

            Dim folderKey As Long = 0
            ' A key that is present but blank counts as absent, so no calendar routing change is
            ' made.
            Dim hasFolderKey As Boolean = item.ContainsKey("userCMFolderKey") _
                AndAlso u.OverrideBlank(item("userCMFolderKey")).Length > 0
            If hasFolderKey Then
                ' The folder must decrypt to a positive key and also appear among the meeting
                ' data's userCalendars, otherwise 400.
                If Not tryDecryptKey(u.OverrideBlank(item("userCMFolderKey")), folderKey) _
                    OrElse Not userOwnsCalendar(meetingData, folderKey) Then
                    appendError("userCMFolderKey is not a valid personal calendar for this user.", "", 0, StatusCodes.BAD_REQUEST)
                    setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                    Return
                End If
            End If

            ' Calendar routing belongs to the meeting's attendee list, not to the
            ' caller's Today panel. Because the endpoint remains limited to attendees,
            ' this check preserves the web app's authority boundary for calendar-less
            ' and private meetings while reusing Today only for meeting loading.
            If Not isCurrentUserAttendee(meetingData) Then
                appendError("The authenticated user is not an attendee of this meeting.", "", 0, StatusCodes.FORBIDDEN)
                setupResponse(context, StatusCodes.FORBIDDEN, 0, "application/json")
                Return
            End If

            ' Reached only after every check has passed, so no write happens for a rejected
            ' request.
            If hasFolderKey Then
                Dim manager As GALTEVIO.Framework.MobileCalendarManager
                manager = New GALTEVIO.Framework.MobileCalendarManager(companyKey, userKey, _
                    HttpContext.Current.Application, "API_MeetingAttendance", 0L, 1033, False, "#CCC", "#CCC", True)
                manager.updateUserCalendar(calendarKey, folderKey)
            End If

            Dim attendanceRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            attendanceRequest.addParam("CalendarKey", calendarKey)
            attendanceRequest.addParam("Status", status)
            attendanceRequest.addParam("Comments", comments)
            ' Metadata is not authority on the main choke point. Force the record to
            ' the authenticated user after the attendee-list authorization above.
            attendanceRequest.addParam("attendeeUserKey", userKey)

            ' Module errors are passed back as the message, and the response becomes 400.
            Dim response As ASObject = New WJAPP.Modules.CM.Meeting().updateAttendance(attendanceRequest)
            If GALTEVIO.Framework.RemoteObjectRequest.responseErrorsExist(response) Then
                appendError(GALTEVIO.Framework.RemoteObjectRequest.getResponseErrorMessage(response), "", 0, CType(0, StatusCodes))
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Return
            End If

            ' Keys are echoed in their encrypted form, matching how the client sent them.
            Dim result As New ASObject()
            result("calendarKey") = Encrypt(calendarKey.ToString())
            If hasFolderKey Then
                result("userCMFolderKey") = Encrypt(folderKey.ToString())
            End If
            result("status") = status
            result("statusName") = attendanceStatusName(status)
            result("comments") = comments
            success.Add(result)
        End Sub

        Public Overrides Sub deleteHandler()
            setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
        End Sub

        ''' <summary>
        ''' Returns the "data" object rather than the meeting itself because the caller also reads
        ''' its "attendees" and "userCalendars" lists.
        ''' </summary>
        Private Function loadMeeting(ByVal calendarKey As Long) As ASObject
            Dim request As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            request.addParam("loaded", True)
            request.addParam("CalendarKey", calendarKey)
            request.addParam("CMFolderKey", 0)

            Dim response As ASObject = New WJAPP.Modules.User.Today().initMeeting(request)
            ' A response flagged accessDenied is treated the same as a missing meeting, so callers
            ' cannot tell the two apart.
            If GALTEVIO.Framework.RemoteObjectRequest.responseErrorsExist(response) _
                OrElse u.OverrideBlank(response("accessDenied"), False, "") Then
                appendError("The meeting was not found or is not available to this user.", "", 0, StatusCodes.NOT_FOUND)
                setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
                Return Nothing
            End If

            Dim data As ASObject = TryCast(response("data"), ASObject)
            Dim meeting As ASObject = If(data Is Nothing, Nothing, TryCast(data("meeting"), ASObject))
            ' Rejects unless a meeting exists with a positive CalendarKey and no positive
            ' ReportKey, and also rejects any meeting with a non-empty ReportID; the OrElse
            ' short-circuit means ReportID is never read when meeting is Nothing.
            If Not (meeting IsNot Nothing _
                    AndAlso u.OverrideBlank(meeting("CalendarKey"), 0L, "") > 0L _
                    AndAlso u.OverrideBlank(meeting("ReportKey"), 0L, "") <= 0L) _
                OrElse u.OverrideBlank(meeting("ReportID")).Length > 0 Then
                appendError("The meeting was not found or is not available to this user.", "", 0, StatusCodes.NOT_FOUND)
                setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
                Return Nothing
            End If

            Return data
        End Function

        ''' <summary>
        ''' Only entries whose Entity is "Attendee" and whose EntityKey equals the caller's userKey
        ''' count; other entity types in the list are skipped.
        ''' </summary>
        Private Function isCurrentUserAttendee(ByVal meetingData As ASObject) As Boolean
            For Each item As Object In getArray(meetingData("attendees"))
                Dim attendee As ASObject = TryCast(item, ASObject)
                If attendee IsNot Nothing _
                    AndAlso u.OverrideBlank(attendee("Entity")) = "Attendee" _
                    AndAlso u.OverrideBlank(attendee("EntityKey"), 0L, "") = userKey Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Ownership is decided solely by the folder key appearing as "k" in the userCalendars list
        ''' that the meeting load returned for this user.
        ''' </summary>
        Private Function userOwnsCalendar(ByVal meetingData As ASObject, ByVal folderKey As Long) As Boolean
            For Each item As Object In getArray(meetingData("userCalendars"))
                Dim calendar As ASObject = TryCast(item, ASObject)
                If calendar IsNot Nothing AndAlso u.OverrideBlank(calendar("k"), 0L, "") = folderKey Then
                    Return True
                End If
            Next
            Return False
        End Function

        Private Function getSingleBodyItem() As ASObject
            ' Requires the parsed body's "array" to hold exactly one element and that element to
            ' be an object; empty bodies and batches of two or more are both rejected.
            If Not (parms IsNot Nothing AndAlso parms.Contains("array")) OrElse parms("array").Length <> 1 _
                OrElse TryCast(parms("array")(0), ASObject) Is Nothing Then
                appendError("The request body must contain exactly one object.", "", 0, StatusCodes.BAD_REQUEST)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Return Nothing
            End If

            Return TryCast(parms("array")(0), ASObject)
        End Function

        ''' <summary>
        ''' Lets callers loop without null checks: arrays pass through, ArrayLists are copied to an
        ''' array and anything else, including Nothing, becomes an empty array.
        ''' </summary>
        Private Function getArray(ByVal value As Object) As Array
            Dim array As Array = TryCast(value, Array)
            If array IsNot Nothing Then
                Return array
            End If
            Dim list As ArrayList = TryCast(value, ArrayList)
            If list IsNot Nothing Then
                Return list.ToArray()
            End If
            Return New ArrayList().ToArray()
        End Function

        ''' <summary>
        ''' key is reset first; on any failure the method returns False, and callers stop before
        ''' using key.
        ''' </summary>
        Private Function tryDecryptKey(ByVal encryptedKey As String, ByRef key As Long) As Boolean
            key = 0
            If encryptedKey.Length = 0 Then Return False
            Try
                key = Convert.ToInt64(Decrypt(encryptedKey))
            Catch
                Return False
            End Try
            Return key > 0
        End Function

        Private Function attendanceStatusName(ByVal status As Integer) As String
            Select Case status
                Case 1 : Return "Tentative"
                Case 2 : Return "Will Attend"
                Case 3 : Return "Will Not Attend"
                Case Else : Return ""
            End Select
        End Function

    End Class

End Namespace
