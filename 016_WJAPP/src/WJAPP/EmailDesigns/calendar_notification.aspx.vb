' Builds the meeting notification email for the event in key. Page_Load loads the event through a
' MobileCalendarManager and denies access when editLevel is below 1. It picks a heading from
' approvalStatus, or else from the cancelled and new flags. It then fills HTML-encoded fields for
' the public calendar name, the contact details, the attendees and the resources, along with the
' attachment table and the view link. Attendees and resources are only queried when io carries no
' sendToList. Every d call clears parameters before binding its own.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.EmailDesigns
Public Class calendar_notification
    Inherits EmailBase

    Private calMgr As GALTEVIO.Framework.MobileCalendarManager

    Protected publicCalendarName As String = ""
    Protected projectNumberName As String = ""
    Protected meetingCancelled As Boolean
    Protected approvalStatus As Integer = 0
    Protected allDayEvent As Boolean
    Protected sUserEventStart As String = ""
    Protected sUserEventEnd As String = ""
    Protected companyName As String = ""
    Protected contactName As String = ""
    Protected phone As String = ""
    Protected email As String = ""
    Protected address As String = ""
    Protected dtAtt As DataTable
    Protected attendees As String = ""
    Protected resources As String = ""
    Protected approveLink As String = ""

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not initRequest(True) Then Call setResponseAccessDenied()

        ' The manager gets the company, user, time zone, culture and the company's UseMilitaryTime
        ' preference, converted by DBBool.
        calMgr = New GALTEVIO.Framework.MobileCalendarManager(companyKey, userKey, Application, "Platinum-SendNotifications", timeZoneIndex, Culture, u.DBBool(f.GetPreference(companyKey, "UseMilitaryTime")), , , True)

        Dim eventKey As Long = key
        Dim newCalendarEvent As Boolean = u.OverrideBlank(io("newCalendarEvent"), False)
        Dim sendToAll As Boolean = u.OverrideBlank(io("sendToAll"), False)
        ' sendToList is Nothing when io lacks it, which is what enables the attendee and resource
        ' lists below.
        Dim sendToList As String() = io("sendToList")
        Dim toUserKey As Long = u.OverrideBlank(io("toUserKey"), 0)
        sUserEventStart = u.OverrideBlank(io("sUserEventStart"))
        sUserEventEnd = u.OverrideBlank(io("sUserEventEnd"))
        meetingCancelled = u.OverrideBlank(io("meetingCancelled"), False)
        approvalStatus = u.OverrideBlank(io("approvalStatus"), 0)


        ' editLevel from this lookup gates the whole email: below 1 means access denied.
        row = calMgr.getEvent(eventKey, , , 0) 'security check
        If row("editLevel") < 1 Then
            Call setResponseAccessDenied()
        End If

        allDayEvent = (u.OverrideBlank(row("AllDayEvent"), 0) = 1)

        ' A blank RequireLoginToAcceptMeeting preference counts as 1, meaning login is required.
        Dim requireLoginToAcceptMeeting As Boolean = (u.OverrideBlank(f.GetPreference(companyKey, "RequireLoginToAcceptMeeting"), 1)) ' if true, need to login to see meeting document
        ' approvalStatus above 0 overrides the other flags; 2 to 4 set headings and others leave
        ' it unchanged. With status 0, not cancelled and newCalendarEvent True, the invitation
        ' heading is used.
        If approvalStatus > 0 Then
            Select Case approvalStatus
                Case 2
                    emailHeading = "|43489|The following meeting has been submitted for approval.|"
                Case 3
                    emailHeading = "|43490|The following meeting has been rejected.|"
                Case 4
                    emailHeading = "|43491|The following meeting has been approved.|"
            End Select
        Else
            If meetingCancelled Then
                emailHeading = "|35681|The following meeting has been cancelled.|"
            Else
                If newCalendarEvent Then
                    emailHeading = "|35682|You have been invited to the following meeting.|"
                Else
                    emailHeading = "|35683|The following meeting has been updated.|"
                End If
            End If
        End If

        'check if the calendar event is being saved on public calendar
        d.RemoveParameters()
        ' A blank ActualFolderKey is sent as 0; FolderOnly 1 asks for the folder row alone.
        d.AddParameter("@CMFolderKey", u.OverrideBlank(row("ActualFolderKey"), 0))
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@FolderOnly", 1)
        Dim rowFolder As DataRow = d.ExecuteDataRow("sptCMFolderGet")
        If Not rowFolder Is Nothing Then
            ' A folder whose UserKey is null or 0 counts as public, so its encoded name and a
            ' break are shown.
            If u.OverrideNull(rowFolder("UserKey"), 0) = 0 Then
                publicCalendarName = Server.HtmlEncode(Convert.ToString(u.OverrideNull(rowFolder("FolderName")))) & "<br>"
            End If
        End If

        'get contact info
        If u.OverrideBlank(row("ContactUserKey"), 0) > 0 Then
            Dim rowContact As DataRow = f.GetUserRow(row("ContactUserKey"))
            If Not rowContact Is Nothing Then
                companyName = Server.HtmlEncode(Convert.ToString(u.OverrideNull(rowContact("CompanyName"))))
                contactName = Server.HtmlEncode(Convert.ToString(u.OverrideNull(rowContact("UserName"))))
                phone = Server.HtmlEncode(Convert.ToString(u.OverrideNull(rowContact("Phone"))))
                ' The address is encoded once and used in both the mailto href and the link text;
                ' an empty address leaves email blank.
                Dim eml As String = u.OverrideNull(rowContact("Email"))
                If eml.Length > 0 Then
                    Dim emlEncoded As String = Server.HtmlEncode(eml)
                    email = "<a class='ul' href='mailto:" & emlEncoded & "'>" & emlEncoded & "</a>"
                End If
                address = u.FormatAddress(rowContact("Address1"), rowContact("Address2"), rowContact("Address3"), rowContact("City"), rowContact("State"), rowContact("PostalCode"), rowContact("Country"))
            End If
        End If


        'Return all attachments for this event
        d.RemoveParameters()
        d.AddParameter("@AssociatedEntity", "Calendar")
        d.AddParameter("@EntityKey", eventKey)
        dtAtt = d.ExecuteDataTable("sptAttachmentGetEntityList")

        If sendToList Is Nothing Then
            d.RemoveParameters()
            d.AddParameter("@CalendarKey", eventKey)
            Dim dvAttendees As DataView = d.ExecuteDataView("sptCalendarGetAttendees")
            ' Rows whose Entity is Organizer are dropped, so only invitees are listed, one per
            ' line.
            dvAttendees.RowFilter = " Entity <> 'Organizer' " 'only attendees, not organizer
            For Each drv As DataRowView In dvAttendees
                attendees &= Server.HtmlEncode(Convert.ToString(u.OverrideNull(drv("ContactName")))) & "<br>"
            Next

            'get resources
            d.RemoveParameters()
            d.AddParameter("@CalendarKey", eventKey)
            Dim dvResources As DataView = d.ExecuteDataView("sptCalendarGetAttendingResources")
            If dvResources.Count > 0 Then
                For Each drv As DataRowView In dvResources
                    resources &= Server.HtmlEncode(Convert.ToString(u.OverrideNull(drv("ResourceName")))) & "<br>"
                Next
            End If
        End If

        ' odirect carries the recipient's userKey as the link's io payload.
        Dim odirect As New ASObject
        odirect("userKey") = toUserKey

        ' When login is required, the link carries no login user or company; otherwise toUserKey
        ' and companyKey go into appLink's login user and company arguments.
        If requireLoginToAcceptMeeting Then
            approveLink = "<a href=""" & appLink("user.meeting", eventKey, odirect) & """>|35684|Click here to view this meeting.|</a>"
        Else
            approveLink = "<a href=""" & appLink("user.meeting", eventKey, odirect, toUserKey, companyKey) & """>|35684|Click here to view this meeting.|</a>"
        End If

    End Sub

End Class
End Namespace
