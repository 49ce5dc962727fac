' Builds an attendee's reply to a meeting invitation. Page_Load takes the reply status, comments
' and event row from emailData and picks a heading for status 1, 2 or 3. It converts the stored
' start and end to local time and formats them either as one date range or as separate start and
' end date/times. It then loads the contact user's company and row. The appLink overload defaults
' aid to user.meeting and passes its first seven arguments to the base version.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.EmailDesigns
Public Class calendar_attendance
    Inherits EmailBase

    Protected status As Integer
    Protected comments As String
    Protected startTimeLabel As String = ""
    Protected endTimeLabel As String = ""
    Protected startTime As String = ""
    Protected endTime As String = ""
    Protected contactCompanyName As String = ""
    Protected rowContact As ASObject
    Protected timeOnly As Boolean = True 'the markup shows the event's times

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not initRequest(True) Then Call setResponseAccessDenied()

        ' A blank status counts as 1; values other than 1 to 3 leave emailHeading unchanged.
        status = u.OverrideBlank(emailData("status"), 1)
        comments = u.OverrideBlank(emailData("comments"))
        row = emailData("eventDetail")
        If row Is Nothing Then Call responseEnd()

        Select Case status
            Case 3
                emailHeading = userName & " has declined your meeting invitation. "
            Case 1
                emailHeading = userName & " is not sure if they can attend this meeting. "
            Case 2
                emailHeading = userName & " has accepted your meeting invitation. "
        End Select

        ' The zone is the event's TimeZoneIndex, else the SystemTimeZoneIndex app setting, else
        ' 35; it also names the zone in the text.
        Dim timeZoneIndex As Integer = u.OverrideNull(u.OverrideBlank(row("TimeZoneIndex")), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35))
        Dim eventStart As Date = u.ToLocalTime(u.OverrideBlank(row("DBEventStart")), timeZoneIndex, u.OverrideBlank(row("TimeZoneIndex"), timeZoneIndex))
        Dim eventEnd As Date = u.ToLocalTime(u.OverrideBlank(row("DBEventEnd")), timeZoneIndex, u.OverrideBlank(row("TimeZoneIndex"), timeZoneIndex))


        Dim sUserEventStart, sUserEventEnd As String

        ' All-day events show long-format dates joined in startTime and leave endTime blank; other
        ' events show date/time plus zone name in separate start and end fields.
        If u.OverrideBlank(row("AllDayEvent"), 0) = 1 Then
            sUserEventStart = formatDate(eventStart, EmailBase.DateFormat.LongFormat)
            sUserEventEnd = formatDate(eventEnd, EmailBase.DateFormat.LongFormat)
            startTimeLabel = "|36908|Date|"
            startTime = sUserEventStart & "|36909| to |" & sUserEventEnd
        Else
            sUserEventStart = formatDateTime(eventStart) & " " & u.TimeZoneName(timeZoneIndex)
            sUserEventEnd = formatDateTime(eventEnd) & " " & u.TimeZoneName(timeZoneIndex)
            startTimeLabel = "|36910|Start Date/Time|"
            startTime = sUserEventStart
            endTimeLabel = "|36911|End Date/Time|"
            endTime = sUserEventEnd
        End If

        'get contact info
        If u.OverrideBlank(row("ContactUserKey"), 0) > 0 Then
            ' This local rowContact shadows the field, so Me.rowContact below writes the field.
            Dim rowContact As DataRow = f.GetUserRow(row("ContactUserKey"))
            If Not rowContact Is Nothing Then
                contactCompanyName = u.OverrideNull(rowContact("CompanyName"))
                Me.rowContact = u.getASObjectFromDataRow(rowContact)
            End If
        End If

        ' After this, rowContact is never Nothing: it is an empty ASObject when no contact was
        ' found.
        If Me.rowContact Is Nothing Then
            Me.rowContact = New ASObject
        End If

    End Sub

    ''' <summary>
    ''' The markup's link to the event, appLink(, key, , , , , , False): with the aid left out it opens the meeting, as
    ''' calendar_notification links it. The eighth argument (False) has no counterpart in EmailBase's appLink.
    ''' </summary>
    Protected Overloads Function appLink(Optional aid As String = "user.meeting", Optional key As Long = 0, Optional io As String = "", Optional loginUserKey As Long = -1, Optional loginCompanyKey As Long = 0, Optional loginLinkExpires As String = "", Optional loginLastPositionText As String = "", Optional unusedFlag As Boolean = False) As String
        Return MyBase.appLink(aid, key, io, loginUserKey, loginCompanyKey, loginLinkExpires, loginLastPositionText)
    End Function
End Class
End Namespace
