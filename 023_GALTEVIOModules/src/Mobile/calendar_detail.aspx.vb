' Mobile page for viewing, creating, editing and deleting one calendar event, including single
' occurrences of a recurring series, its attendees and its attachments. On first load Page_Load
' either clears the form for a new event or calls GetData, which fetches the event through
' CalendarManager and stores the caller's edit level in the session. On postback ReadForm rebuilds
' every field from the posted form and the chosen command goes to Insert, Update, Delete or a
' redirect. Insert and Update both run ValidateForm, then send BuildASOEvent and
' CreateAttendeesArray to updateEvent and reload through GetData on success. State lives in the
' protected fields, which the markup reads and which travel between requests as hidden fields
' added at the end of Page_Load. Times are kept both as UTC values for storage and as local values
' for display.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Math
Imports System.Text
Imports System.IO
Imports System.Web.Mail

Imports com.TheSilentGroup.Fluorine


Namespace Mobile
Partial Public Class calendar_detail
    Inherits GALTEVIO.Framework.Page

    ''' <summary>
    ''' Set from s.CompanyKey in Page_Load and ReadForm, but GetData replaces it with the event
    ''' row's CompanyKey, and that value is what later remote requests carry.
    ''' </summary>
    Protected mlCompanyKey As Long
    ''' <summary>
    ''' Key of the event on screen; 0 means a new event. After a successful Insert or Update it
    ''' takes the key returned by the server, and Delete sets it from deleteEvent's result.
    ''' </summary>
    Protected mlCalendarKey As Long
    ''' <summary>
    ''' Folder the event is stored in; CheckPublicFolder filters the organizer's calendars by this
    ''' key to decide whether the event is public, and BuildASOEvent sends it as ActualFolderKey.
    ''' </summary>
    Protected miActualFolderKey As Long
    Protected msSubject As String
    Protected mlCalendarTypeKey As Long
    Protected mlProjectKey As Long
    Protected msLocation As String
    Protected msProjectNumber As String
    Protected msProjectName As String
    ''' <summary>
    ''' UTC start sent to the server as DBEventStart. ReadForm builds it from the posted local date
    ''' and hour/minute; GetData reads it from the event row or, for an occurrence, from rStartDate.
    ''' </summary>
    Protected mdteUTCEventStart As Date
    ''' <summary>
    ''' Local start shown on the form: ToLocalTime of the UTC start in GetData, or the posted date
    ''' in ReadForm.
    ''' </summary>
    Protected mdteEventStart As Date
    Protected msEventStart As String
    Protected msStartHour As String
    Protected msStartMinute As String
    ''' <summary>
    ''' UTC end. For a timed event ReadForm derives it as start plus duration; for an all-day event
    ''' it is 23:59 local on the last day, converted to UTC.
    ''' </summary>
    Protected mdteUTCEventEnd As Date
    Protected mdteEventEnd As Date
    Protected msRecurSettings As String
    Protected msEventEnd As String
    Protected msEndHour As String
    Protected msEndMinute As String
    ''' <summary>
    ''' 1 for an all-day event. It switches ReadForm and GetData between a day count and an
    ''' hours-plus-minutes duration.
    ''' </summary>
    Protected miAllDayEvent As Integer
    Protected miVisibility As Integer
    ''' <summary>
    ''' 1 marks a recurring series. ReadForm and GetData force it to 0 for occurrences, and
    ''' BuildASOEvent does the same for deleted exception records.
    ''' </summary>
    Protected miRecurring As Integer = 0
    Protected miSendReminder As Integer
    Protected mlReminderTime As Long
    ''' <summary>
    ''' Declared as String but assigned numbers; its values 1 to 4 match the ShowTimeAsDD options,
    ''' and ClearForm defaults it to 3.
    ''' </summary>
    Protected miShowTimeAs As String
    Protected msDescription As String
    Protected mlOrganizerKey As Long
    ''' <summary>
    ''' Key of the series an occurrence belongs to; 0 for a stand-alone event or a series master.
    ''' When it equals mlCalendarKey on postback, the Delete command removes only one occurrence.
    ''' </summary>
    Protected mlParentKey As Long
    Protected miRecurringInterval As Integer
    Protected mlRecurringNumber As Long
    Protected mlContactCompanyKey As Long
    Protected mlContactUserKey As Long
    Protected mlContactLeadKey As Long
    ''' <summary>
    ''' Organizer's time zone index, used to turn form times into UTC and back. It comes from the
    ''' event row, the posted TimeZoneIndex field, the session (ClearForm) or the ChangeOrganizer
    ''' command.
    ''' </summary>
    Protected mlTimeZoneIndex As Long
    ''' <summary>
    ''' Viewing user's own time zone index from the session. This value, not mlTimeZoneIndex, is
    ''' what BuildASOEvent sends as the event's TimeZoneIndex.
    ''' </summary>
    Protected mlViewerTimeZoneIndex As Integer
    Protected msTimeMode As String
    Protected msOrganizerName As String
    Protected mbManage As Boolean
    ''' <summary>
    ''' HTML option list of the selected attendees. GetSelectedDD rebuilds it from the database, and
    ''' ReloadSelected rebuilds it from the posted lists so a failed save keeps the user's choices.
    ''' </summary>
    Protected msSelectedDD As String = ""
    ''' <summary>
    ''' Option list of people who can be added, filled by GetAvailableDD for the chosen people group
    ''' on every request.
    ''' </summary>
    Protected msAvailableDD As String = ""
    Protected msCompanyInfo As String
    Protected msContactCompanyName As String
    Protected msContactName As String
    Protected msEmail As String
    Private mbRefreshMode As Boolean
    Protected mbShowAccept As Boolean = False
    Protected msContactUserName As String
    ''' <summary>
    ''' Viewer's attendance status from GetStatus: 1 no response, 2 accepted, 3 cannot attend. The
    ''' organizer entry in CreateAttendeesArray is written with 2.
    ''' </summary>
    Protected miStatus As Integer
    Protected msMeetingStatus As String
    Protected msComments As String
    ''' <summary>
    ''' Timed duration split into whole hours and the remaining minutes; for example 105 minutes
    ''' becomes 1 and 45.
    ''' </summary>
    Protected miHours As Integer
    Protected miMinutes As Integer
    ''' <summary>
    ''' Number of days an all-day event covers. ReadForm and ClearForm keep it at 1 or more.
    ''' </summary>
    Protected mlAllDayDays As Long
    Protected msCreatedBy As String
    Protected msDateCreated As String
    ''' <summary>
    ''' Time zone stored on the event itself, or -1 when absent. It is passed to ToLocalTime
    ''' together with the display zone, and ReadForm falls back to -1 when the hidden field is
    ''' blank.
    ''' </summary>
    Protected mlEventTimeZoneIndex As Integer
    ''' <summary>
    ''' One of the SEND_NOTIFICATIONS values. It is read from the session on first load and from the
    ''' posted field on postback.
    ''' </summary>
    Protected miSendNotifications As Integer
    Protected mbSendNotifications As Boolean
    ''' <summary>
    ''' Set only by CheckPublicFolder; BuildASOEvent sends miUserFolderKey only while this is true.
    ''' </summary>
    Protected mbIsPublic As Boolean
    Protected miUserFolderKey As Integer
    ''' <summary>
    ''' The recurrence pattern follows: interval, set position, month day, month, and one 0/1 flag
    ''' per weekday. They are copied unchanged between the event row, the hidden fields and the
    ''' event object sent to the server.
    ''' </summary>
    Protected mlInterval As Long
    Protected miBySetPos As Integer
    Protected miByMonthDay As Integer
    Protected miByMonth As Integer
    Protected miSu As Integer
    Protected miMo As Integer
    Protected miTu As Integer
    Protected miWe As Integer
    Protected miTh As Integer
    Protected miFr As Integer
    Protected miSa As Integer
    ''' <summary>
    ''' Occurrence start and end from the query string. A non-empty rStartDate means one occurrence
    ''' of a series is being edited and will be saved as a new child record.
    ''' </summary>
    Protected rStartDate As String
    Protected rEndDate As String
    Protected miOParentKey As Integer
    ''' <summary>
    ''' Frequency label for the series. GetData replaces it with "Edit Original" for any event that
    ''' has a parent, and it travels in the hidden Freq field.
    ''' </summary>
    Protected msFreq As String = "No Recurrence"
    ''' <summary>
    ''' True while one occurrence is edited as a new record. GetData then switches to add mode, and
    ''' Insert redirects to the listing page instead of reloading.
    ''' </summary>
    Protected mbNewEvent As Boolean = False
    Protected msParentLink As String
    ''' <summary>
    ''' Start of the series occurrence that a child record replaces. For events without a parent,
    ''' BuildASOEvent sends the UTC start as OriginalStart instead.
    ''' </summary>
    Protected mdteOriginalStart As Date
    ''' <summary>
    ''' Set to 1 only by the Delete command when removing one occurrence; the inserted record then
    ''' carries Deleted = 1.
    ''' </summary>
    Protected miDeleted As Integer
    Protected msPeopleGroup As String
    ''' <summary>
    ''' Day the page was opened for. New events default to it, and ToLocalTime receives it as the
    ''' reference date.
    ''' </summary>
    Protected dteCalendarDate As Date
    Protected miBlockOutOnSchedule As Integer = 0
    Protected mbHasAttachments As Boolean = False
    Dim mlAttachmentKey As Long

    Protected WarningBox As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Carried through the hidden TopEdit field and reset to 0 after a successful save.
    ''' </summary>
    Protected miTopEdit As Short = 0
    Protected mbShowContactCompanyDD As Boolean
    ''' <summary>
    ''' Company picked in the contact-company filter. When non-zero, GetNames passes it to limit the
    ''' contacts list.
    ''' </summary>
    Protected mlContactCompanyDDKey As Long
    ''' <summary>
    ''' Largest contacts list shown without a company filter; above it GetNames returns no options
    ''' and asks for a company instead.
    ''' </summary>
    Protected Const mkContactsLimit As Integer = 5000
    Dim miEventLevelChanged As Short = 0
    Dim miEditLevel As Short = 0
    ''' <summary>
    ''' Notification preferences. Update sends notifications itself only for ALWAYS, while Insert
    ''' passes the raw value to the server.
    ''' </summary>
    Public Const SEND_NOTIFICATIONS_ALWAYS As Integer = 0
    Public Const SEND_NOTIFICATIONS_ASK As Integer = 1
    Public Const SEND_NOTIFICATIONS_NEVER As Integer = 2

#Region " Web Form Designer Generated Code "

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request: it sets up the page, handles either first load or the posted command,
    ''' then builds buttons and hidden fields from the final field values. Response.Redirect ends
    ''' the request, so any branch that redirects skips the rest of this method.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        UsingCalendar = True
        ClientVendorAllowed = True

        InitPage("calUseCalendar|client_calendar")
        MobileHeader.s = s
        SetFocus("Organizer")

        DualModeQS = True

        ' A blank or missing CalendarKey becomes 0, which selects the new-event branch below.
        mlCalendarKey = u.OverrideBlank(QS("CalendarKey", False), 0, "")
        mlCompanyKey = s.CompanyKey

        mlContactCompanyKey = u.OverrideBlank(QS("ContactCompanyKey", False), 0, "")
        mlViewerTimeZoneIndex = s.TimeZoneIndex

        ' Fallback chain: the Date parameter, else rStartDate, else the current time. A link
        ' carrying only rStartDate therefore opens on the occurrence's day.
        dteCalendarDate = u.OverrideBlank(QS("Date", False), u.OverrideBlank(QS("rStartDate", False), Now, ""), "")

        msListingPage = "day.aspx"

        If Not IsPostBack Then

            ' On first load the notification choice comes from the session, where the postback
            ' branch stored it.
            miSendNotifications = CInt(s.Session("SendNotifications", 0))

            ' A new event needs the caladdmeetings right. The edit level is set to 2 directly
            ' because there is no event to ask the server about.
            If mlCalendarKey = 0 Then

                If s.Right("caladdmeetings") = False Then
                    Response.Redirect("day.aspx")
                End If

                ClearForm()
                mbAddMode = True

                s.SetValue("CalendarEventEditLevel", 2, False)

            Else

                ' With rStartDate present, the event is loaded as the series and then turned into
                ' a new child record. GetData sees mbNewEvent and uses the query dates as the
                ' occurrence's UTC times.
                rStartDate = u.OverrideBlank(QS("rStartDate", False), "")
                rEndDate = u.OverrideBlank(QS("rEndDate", False), "")
                If Len(rStartDate) > 0 Then
                    mbNewEvent = True
                    GetData()
                    ' Setting the parent key to the series key makes the later Insert create a
                    ' child of the series rather than a new event.
                    mlParentKey = mlCalendarKey
                    GetParentLink(mlCalendarKey)
                Else
                    ' The link add/remove actions run before GetData so the reloaded event already
                    ' shows the changed contact company.
                    If u.OverrideBlank(QS("Action", False)) = "ACL" Then AddLink()
                    If u.OverrideBlank(QS("Action", False)) = "RCL" Then RemoveLink()
                    GetData()
                    mbAddMode = False
                End If

            End If

        Else

            ' ReadForm must run before CheckPublicFolder, which needs the posted organizer,
            ' calendar and folder keys.
            GetButton("Save")
            ReadForm()

            CheckPublicFolder()

            ' Stores the posted notification choice in the session so the next first load starts
            ' with it.
            s.SetValue("SendNotifications", u.OverrideBlank(Request.Form("SendNotifications"), 0, ""), False)

            Select Case msCommandButton
                Case "Save"

                    ' mbAddMode comes back from the hidden AddMode field, so an occurrence loaded
                    ' by GetData in add mode is inserted, not updated.
                    If mbAddMode Then
                        Insert()
                    Else
                        Update()
                    End If

                    ' Attendee lists and the contact link are refreshed only after a successful
                    ' save, because only then is mlCalendarKey the saved event's key.
                    If u.ErrorCount = 0 Then

                        GetSelectedDD()
                        If mlContactUserKey > 0 Then AddCompanyContact(mlContactUserKey)
                        miTopEdit = 0

                    End If

                Case "ChangeOrganizer"

                    ' Loads the new organizer's time zone, falling back to the SystemTimeZoneIndex
                    ' setting, and puts both in the session where other calendar pages read them.
                    row = f.GetUserRow(mlOrganizerKey)
                    mlTimeZoneIndex = u.OverrideNull(row.Item("TimeZoneIndex"), u.GetAppSetting("SystemTimeZoneIndex"))
                    s.SetValue("CalendarUserKey", mlOrganizerKey, False)
                    s.SetValue("CalendarTimeZoneIndex", mlTimeZoneIndex, False)
                    s.Save()

                Case "New"
                    ClearForm()
                    mbAddMode = True

                Case "Cancel"
                    Cancel()

                Case "Delete"

                    ' ReadForm has already run in the postback branch; running it again re-reads
                    ' the same posted fields.
                    ReadForm()

                    ' Parent equal to calendar key means an occurrence opened from a series.
                    ' Instead of deleting the series, a child record marked deleted is inserted,
                    ' and the listing page is shown on success.
                    If mlParentKey = mlCalendarKey Then

                        'prompt if we are deleting all then just set event to deleted
                        mbNewEvent = True
                        miDeleted = 1
                        Insert()
                        If u.ErrorCount = 0 Then
                            Response.Redirect(msListingPage)
                        End If

                    Else

                        ' Any other event, including an existing child, goes through Delete, which
                        ' chooses deleteRecurring from mlParentKey.
                        Delete()

                    End If

                Case "AllDay"

                ' Block-out defaults: all-day, at least one day, private. ValidateForm later
                ' refuses a block-out event that is also recurring.
                Case "BlockOutOnSchedule"

                    'SET DEFAULTS HERE  
                    miAllDayEvent = 1
                    If mlAllDayDays = 0 Then mlAllDayDays = 1
                    miVisibility = 1

                ' The attachment key comes from the posted AttachmentKey field.
                Case "DeleteAttachment"
                    DeleteAttachment()

                Case "Recurrence Settings"
                    ' Recurrence editing happens on its own page, which receives both the event
                    ' key and the parent key.
                    Response.Redirect(u.BuildLink("Pattern.aspx", "CalendarKey=" & mlCalendarKey & "&ParentKey=" & mlParentKey))

            End Select

        End If

        ' Runs after the command dispatch so the list reflects the final people group, organizer
        ' and contact-company filter.
        GetAvailableDD()

        ' Edit level 1 or attendee=1 means the user may only respond, so the approvals page takes
        ' over.
        If s.Session("CalendarEventEditLevel", 0) = 1 Or u.OverrideBlank(QS("attendee", False), 0, "") = 1 Then
            Response.Redirect(u.BuildLink("calendar_approvals.aspx", "CalendarKey=" & mlCalendarKey & "&Date=" & dteCalendarDate))
        End If

        ' Edit level 2 is full edit access. Delete and New appear only for saved events, and
        ' Recurrence Settings only for events that are not in add mode.
        If s.Session("CalendarEventEditLevel", 0) = 2 Then
            With ctlFormButtons
                .AddButton(" Save ")
                .AddButton("Cancel")
                If mbAddMode = False Then
                    If s.Right("caladdmeetings") = True Then .AddButton(" New ")
                    .AddButton("Delete")
                End If
                ' Occurrences opened from a series are in add mode, so Delete is added here to let
                ' the user remove just that occurrence.
                If mbNewEvent And s.Session("CalendarEventEditLevel", 0) = 2 Then
                    .AddButton("Delete")
                End If
                If mbAddMode = False And s.Session("CalendarEventEditLevel", 0) = 2 Then
                    .AddButton("Recurrence Settings")
                End If

            End With
            AddSecondButton()
        Else ' READONLY CASE
            ' Without edit rights, the viewer's own attendance status is loaded for display.
            AddSecondButton()
            GetStatus()
        End If

        ' Builds the link back to the series for child records and for occurrences.
        If mlParentKey > 0 Then
            GetParentLink(mlParentKey)
        End If

        If mbAddMode = False Then
            GetAttachments()
        End If

        ' Hidden fields carry the state back to ReadForm on the next postback. They are written
        ' last so they hold the values after any save, reload or command.
        AddField("AddMode", mbAddMode)
        AddField("CalendarKey", mlCalendarKey)
        AddField("ContactCompanyKey", mlContactCompanyKey)
        AddField("AttachmentKey", mlAttachmentKey)
        AddField("OrganizerName", msOrganizerName)
        AddField("TimeZoneIndex", mlTimeZoneIndex)
        AddField("Recurring", miRecurring)
        AddField("OriginalStartDate", mdteOriginalStart)
        AddField("ParentKey", mlParentKey)
        AddField("TopEdit", CStr(miTopEdit))
        AddField("CreatedBy", msCreatedBy)
        AddField("DateCreated", msDateCreated)
        AddField("EventTimeZoneIndex", mlEventTimeZoneIndex)
        AddField("Freq", msFreq)
        AddField("Interval", mlInterval)
        AddField("BySetPos", miBySetPos)
        AddField("ByMonthDay", miByMonthDay)
        AddField("ByMonth", miByMonth)
        AddField("Su", miSu)
        AddField("Mo", miMo)
        AddField("Tu", miTu)
        AddField("We", miWe)
        AddField("Th", miTh)
        AddField("Fr", miFr)
        AddField("Sa", miSa)
    End Sub

#Region "DB Fill Routines"

    ''' <summary>
    ''' Resets every field to the defaults for a new event: 8:00 on the page's day for 30 minutes,
    ''' the current user as organizer and creator, and the user's time zone.
    ''' </summary>
    Protected Sub ClearForm()

        mlCalendarKey = 0
        msLocation = Nothing
        msSubject = Nothing
        mlCalendarTypeKey = 0
        mlProjectKey = 0
        msDescription = Nothing
        mlProjectKey = 0
        msProjectNumber = ""
        miVisibility = 0
        miRecurring = 0
        mlParentKey = 0
        mlReminderTime = 0
        ' On first load the contact company from the query string is kept, so a new event opened
        ' from a company page starts linked to it.
        If IsPostBack Then mlContactCompanyKey = 0

        mlContactUserKey = 0
        mlContactLeadKey = 0
        mdteEventStart = dteCalendarDate
        msStartHour = "8"
        msStartMinute = "00"
        mdteEventEnd = dteCalendarDate
        msEndHour = "8"
        msEndMinute = "30"
        miHours = 0
        miMinutes = 30
        msOrganizerName = Nothing
        ' Reminder defaults to the logged-in user's session preference, or 0 (no reminder).
        mlReminderTime = s.Session("LoggedDefaultReminderTime", 0)
        miShowTimeAs = 3
        msPeopleGroup = "Staff"
        mlAllDayDays = 1
        msSelectedDD = ""
        miAllDayEvent = 0
        msCreatedBy = s.UserName
        ' The creation date shown for a new event is the page's day.
        msDateCreated = dteCalendarDate
        mlOrganizerKey = s.UserKey
        mlTimeZoneIndex = s.TimeZoneIndex
        miBlockOutOnSchedule = 0
        miTopEdit = 0

        ' A new event takes the organizer's zone as its own stored zone.
        mlEventTimeZoneIndex = mlTimeZoneIndex

    End Sub

    ''' <summary>
    ''' Adds errors for a missing subject, an end before the start, or a block-out event marked
    ''' recurring. It returns False whenever the error count is non-zero, so errors already raised
    ''' by ReadForm, such as a bad date, also stop the save.
    ''' </summary>
    Protected Function ValidateForm() As Boolean

        u.Required(msSubject, "A Subject is required")
        ' Compares the UTC times, so an all-day event (start of first day to 23:59 of last) always
        ' passes.
        If mdteUTCEventStart > mdteUTCEventEnd Then u.ErrorAdd("The event end time must be greater than the event start time")
        If Len(Trim(miVisibility)) = 0 Then miVisibility = 0
        If miBlockOutOnSchedule = 1 Then If miRecurring = 1 Then AppendError("An event cannot be recurring if Block Out On Schedule is checked")

        If u.ErrorCount > 0 Then Return False

        Return True

    End Function

    Protected Sub Cancel()

        Response.Redirect(msListingPage)

    End Sub

#End Region

#Region "Read Form Routines"

    ''' <summary>
    ''' Rebuilds all state from the posted form and the hidden fields from the previous response,
    ''' then derives the UTC start and end from the local date, hour, minute and duration fields.
    ''' </summary>
    Protected Sub ReadForm()

        GetButton("Save")
        mlCompanyKey = s.CompanyKey

        ' ParentKey has no fallback, so a missing hidden field makes the event stand-alone.
        mlParentKey = u.OverrideBlank(Request.Form("ParentKey"), 0, "")
        ' CalendarKey keeps the query string value when the hidden field is blank.
        mlCalendarKey = u.OverrideBlank(Request.Form("CalendarKey"), mlCalendarKey, "")
        ' A missing OriginalStartDate falls back to the current time.
        mdteOriginalStart = u.OverrideBlank(Request.Form("OriginalStartDate"), Date.Now, "")
        mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")

        ' The organizer's zone comes only from the hidden field; 0 is used when it is missing.
        mlTimeZoneIndex = u.OverrideBlank(Request.Form("TimeZoneIndex"), 0, "")
        mlOrganizerKey = u.OverrideBlank(Request.Form("OrganizerKey"), 0, "")

        miActualFolderKey = u.OverrideBlank(Request.Form("ActualFolderKey"), 0, "")
        miUserFolderKey = u.OverrideBlank(Request.Form("UserFolderKey"), 0, "")

        mlCalendarTypeKey = u.OverrideBlank(Request.Form("CalendarType"), 0, "")
        msSubject = u.OverrideBlank(Request.Form("Subject"), "")
        msLocation = u.OverrideBlank(Request.Form("Location"), "")
        msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"), "")
        miAllDayEvent = u.CheckBoxDBVal(Request.Form("AllDayEvent"))
        msPeopleGroup = u.OverrideBlank(Request.Form("PeopleGroup"))
        msStartHour = u.OverrideBlank(Request.Form("StartHour"))
        msStartMinute = u.OverrideBlank(Request.Form("StartMinute"))
        miRecurring = u.OverrideBlank(Request.Form("Recurring"), 0, "")
        miVisibility = u.CheckBoxDBVal(Request.Form("Visibility"))
        miSendReminder = u.CheckBoxDBVal(Request.Form("SendReminder"))
        mlReminderTime = u.OverrideBlank(Request.Form("ReminderTime"), 0, "")
        miShowTimeAs = u.OverrideBlank(Request.Form("Showtime"), 0, "")
        msDescription = u.OverrideBlank(Request.Form("Description"), "")
        mlContactCompanyKey = u.OverrideBlank(Request.Form("ContactCompanyKey"), 0, "")
        mlContactUserKey = u.OverrideBlank(Request.Form("ContactUserKey"), 0, "")
        mlContactLeadKey = u.OverrideBlank(Request.Form("ContactLeadKey"), 0, "")
        miBlockOutOnSchedule = u.CheckBoxDBVal(Request.Form("BlockOutOnSchedule"))
        miTopEdit = u.OverrideBlank(Request.Form("TopEdit"), 0, "")

        mlContactCompanyDDKey = u.OverrideBlank(Request.Form("ContactCompany"), 0, "")

        msCreatedBy = u.OverrideBlank(Request.Form("CreatedBy"))
        msDateCreated = u.OverrideBlank(Request.Form("DateCreated"))

        ' -1 marks an event with no stored zone, the same default GetData uses.
        mlEventTimeZoneIndex = u.OverrideBlank(Request.Form("EventTimeZoneIndex"), -1, "")

        msFreq = u.OverrideBlank(Request.Form("Freq"))
        mlInterval = u.OverrideBlank(Request.Form("Interval"), 0, "")
        miBySetPos = u.OverrideBlank(Request.Form("BySetPos"), 0, "")
        miByMonthDay = u.OverrideBlank(Request.Form("ByMonthDay"), 0, "")
        miByMonth = u.OverrideBlank(Request.Form("ByMonth"), 0, "")
        miSu = u.OverrideBlank(Request.Form("Su"), 0, "")
        miMo = u.OverrideBlank(Request.Form("Mo"), 0, "")
        miTu = u.OverrideBlank(Request.Form("Tu"), 0, "")
        miWe = u.OverrideBlank(Request.Form("We"), 0, "")
        miTh = u.OverrideBlank(Request.Form("Th"), 0, "")
        miFr = u.OverrideBlank(Request.Form("Fr"), 0, "")
        miSa = u.OverrideBlank(Request.Form("Sa"), 0, "")
        miSendNotifications = u.OverrideBlank(Request.Form("SendNotifications"), 0, "")

        ' The posted date is converted from the user's culture into the system format. An empty
        ' result means no date was entered, and the UTC times are then left unset.
        Dim msEventStartDBDate As String = u.ToSystemDate(Request.Form("EventStartDate"), "", s.Culture)
        If msEventStartDBDate.Length = 0 Then
            u.ErrorAdd("An event date is required")
        Else
            If Not u.ValidateDate(msEventStartDBDate, "") Then
                u.ErrorAdd("A valid  Event Start Date is required")
                ' An invalid date still gets a usable value (today) so the form can be redisplayed
                ' with the error.
                mdteEventStart = Now.ToShortDateString
            Else
                mdteEventStart = msEventStartDBDate
                If miAllDayEvent = 0 Then
                    ' The AllDay command is a toggle back to timed mode, so the time resets to
                    ' 8:00 for 30 minutes without computing UTC values.
                    If msCommandButton = "AllDay" Then
                        msStartHour = "8"
                        msStartMinute = "0"
                        miHours = 0
                        miMinutes = 30
                    Else
                        miMinutes = u.OverrideBlank(Request.Form("Minutes"), 0, "")
                        miHours = u.OverrideBlank(Request.Form("Hours"), 0, "")
                        ' The local start is the posted date plus hour and minute, converted with
                        ' the organizer's zone.
                        mdteUTCEventStart = ToUTCTime(Date.Parse(mdteEventStart.ToShortDateString & " " & msStartHour & ":" & msStartMinute), mlTimeZoneIndex)
                        ' End is start plus duration; for example Hours 1 and Minutes 15 put the
                        ' end 75 minutes after the start.
                        mdteUTCEventEnd = mdteUTCEventStart.AddMinutes(miHours * 60 + miMinutes)
                    End If
                Else
                    'all day event just check the number of days that were entered
                    mlAllDayDays = u.OverrideBlank(Request.Form("AllDayDays"), 1, "The number of days for this all day event is not numeric")
                    ' A day count below 1 becomes 1 and an error is reported, so the date range
                    ' stays valid.
                    If mlAllDayDays < 1 Then
                        mlAllDayDays = 1
                        u.ErrorAdd("The number of days for an all day event must be greater than 0")
                    End If
                    ' The last day is start plus days minus one: 3 days from day D ends on D+2.
                    mdteEventEnd = mdteEventStart.AddDays(mlAllDayDays - 1)
                    ' All-day events run from midnight of the first local day to 23:59 of the
                    ' last, each converted with the organizer's zone.
                    mdteUTCEventStart = ToUTCTime(Date.Parse(mdteEventStart.ToShortDateString), mlTimeZoneIndex)

                    mdteUTCEventEnd = ToUTCTime(Date.Parse(mdteEventEnd.ToShortDateString & " 23:59"), mlTimeZoneIndex)
                End If

            End If
        End If

        ' Rebuilds the selected-attendee list from the posted values so it survives validation
        ' errors.
        ReloadSelected()

        ' A child record of a series is never itself recurring.
        If mlParentKey > 0 Then miRecurring = 0

    End Sub
#End Region

#Region "DB Access Routines"

    ''' <summary>
    ''' Fetches the event through CalendarManager.getEvent, records the caller's edit level in the
    ''' session, and fills every field from the returned row. If no row comes back, it clears the
    ''' form instead.
    ''' </summary>
    Protected Sub GetData()

        Dim mlCreatedBy As Long

        Dim oRequest As New RemoteObjectRequest(mlCompanyKey, s.UserKey)
        oRequest.addParam("calendarKey", mlCalendarKey)

        Dim oCalendarManager As New CalendarManager
        Dim oResult As ASObject = oCalendarManager.getEvent(oRequest)

        Dim row As DataRow = RemoteObjectRequest.getDataRow(oResult, "table")

        ' Edit level 0 sends the user to the day view, 1 to the approvals page, and 2 lets loading
        ' continue.
        s.SetValue("CalendarEventEditLevel", u.OverrideBlank(oResult("editLevel"), 0, ""), False)

        Select Case s.Session("CalendarEventEditLevel", 0)
            Case 0
                Response.Redirect("day.aspx")
            Case 1
                Response.Redirect("calendar_approvals.aspx?CalendarKey=" & mlCalendarKey)
            Case 2
        End Select

        If Not row Is Nothing Then
            ' A null zone falls back to the SystemTimeZoneIndex setting, or 35 when that setting
            ' is blank.
            mlTimeZoneIndex = u.OverrideNull(row.Item("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35))
            mlParentKey = u.OverrideNull(row.Item("ParentKey"), 0)
            ' For an occurrence, the UTC times come from the query string and the record becomes a
            ' new child of this series: not recurring, with OriginalStart set to the occurrence
            ' start, in add mode.
            If mbNewEvent = True Then
                mdteUTCEventStart = rStartDate
                mdteUTCEventEnd = rEndDate
                mdteOriginalStart = mdteUTCEventStart
                miRecurring = 0
                mlParentKey = mlCalendarKey
                mbAddMode = True


            Else
                ' Existing events use the row's stored UTC times.
                mdteUTCEventEnd = row.Item("EventEnd")
                mdteUTCEventStart = row.Item("EventStart")
                mlParentKey = u.OverrideNull(row.Item("ParentKey"), 0)
                miRecurring = u.OverrideNull(row.Item("Recurring"), 0)
                ' Child records keep the occurrence start they replace; other events use their own
                ' start as the original.
                If mlParentKey > 0 Then
                    mdteOriginalStart = row.Item("OriginalStart")
                Else
                    mdteOriginalStart = row.Item("EventStart")
                End If
                miAllDayEvent = u.OverrideNull(row.Item("AllDayEvent"), 0)
                miRecurring = u.OverrideNull(row.Item("Recurring"), 0)
                msRecurSettings = u.OverrideNull(row.Item("RecurringSettings"), "")
            End If
            mlCompanyKey = u.OverrideNull(row.Item("CompanyKey"), 0)
            mlCalendarTypeKey = u.OverrideNull(row.Item("CalendarTypeKey"), 0)
            miActualFolderKey = u.OverrideNull(row.Item("ActualFolderKey"), 0)
            miUserFolderKey = u.OverrideNull(oResult.Item("userCMFolderKey"), 0)
            msSubject = u.OverrideNull(row.Item("Subject"), "")
            msDescription = u.OverrideNull(row.Item("Description"), "")
            msLocation = u.OverrideNull(row.Item("Location"), "")
            mlEventTimeZoneIndex = u.OverrideNull(row.Item("TimeZoneIndex"), -1)

            ' Display times are the UTC times converted with the organizer's zone and the event's
            ' stored zone, with the page's day as the reference date.
            mdteEventStart = ToLocalTime(mdteUTCEventStart, mlTimeZoneIndex, mlEventTimeZoneIndex, dteCalendarDate)
            mdteEventEnd = ToLocalTime(mdteUTCEventEnd, mlTimeZoneIndex, mlEventTimeZoneIndex, dteCalendarDate)

            msStartHour = mdteEventStart.Hour.ToString
            msStartMinute = mdteEventStart.Minute.ToString

            If miAllDayEvent = 0 Then
                ' Duration in minutes split into hours and minutes: 9:00 to 10:45 is 105 minutes,
                ' so Floor(105/60) = 1 hour and 105 - 60 = 45 minutes.
                Dim liMinutes As Long = DateDiff(DateInterval.Minute, mdteEventStart, mdteEventEnd)
                miHours = Floor(liMinutes / 60)
                miMinutes = liMinutes - (miHours * 60)
            Else
                ' Days are counted inclusively: start on day D and end at 23:59 on D+2 gives 2 + 1
                ' = 3 days.
                mlAllDayDays = DateDiff(DateInterval.Day, mdteEventStart, mdteEventEnd) + 1
            End If

            mlProjectKey = u.OverrideNull(row.Item("ProjectKey"), 0)

            ' The project number is looked up from the key, since the row does not supply it.
            msProjectNumber = f.GetProjectNumber(mlProjectKey)
            miShowTimeAs = u.OverrideNull(row.Item("ShowTimeAs"), 0)
            miVisibility = u.OverrideNull(row.Item("Private"), 0)
            mlReminderTime = u.OverrideNull(row.Item("ReminderTime"), 0)

            mlContactCompanyKey = u.OverrideNull(row.Item("ContactCompanyKey"), 0)
            mlContactUserKey = u.OverrideNull(row.Item("ContactUserKey"), 0)
            mlContactLeadKey = u.OverrideNull(row.Item("ContactLeadKey"), 0)
            ' When the organizer is null, the current user is used.
            mlOrganizerKey = u.OverrideNull(row.Item("OrganizerKey"), s.UserKey)
            msOrganizerName = u.OverrideNull(row.Item("OrganizerName"))
            msEmail = u.OverrideNull(row.Item("Email"))
            msContactCompanyName = u.OverrideNull(row.Item("CompanyName"))
            msContactName = u.OverrideNull(row.Item("ContactName"))

            miBlockOutOnSchedule = u.OverrideNull(row.Item("BlockOutOnSchedule"), 0)

            mlCreatedBy = u.OverrideNull(row.Item("CreatedBy"), 0)
            ' The creator's name replaces the key only when a creator key exists; otherwise
            ' msCreatedBy keeps its earlier value.
            If mlCreatedBy > 0 Then msCreatedBy = f.GetUserName(mlCreatedBy)
            msDateCreated = u.OverrideNull(row.Item("DateCreated"))

            msFreq = u.OverrideNull(row.Item("Freq"))
            mlInterval = u.OverrideNull(row.Item("Interval"), 0)
            miBySetPos = u.OverrideNull(row.Item("BySetPos"), 0)
            miByMonthDay = u.OverrideNull(row.Item("ByMonthDay"), 0)
            miByMonth = u.OverrideNull(row.Item("ByMonth"), 0)
            miSu = u.OverrideNull(row.Item("Su"), 0)
            miMo = u.OverrideNull(row.Item("Mo"), 0)
            miTu = u.OverrideNull(row.Item("Tu"), 0)
            miWe = u.OverrideNull(row.Item("We"), 0)
            miTh = u.OverrideNull(row.Item("Th"), 0)
            miFr = u.OverrideNull(row.Item("Fr"), 0)
            miSa = u.OverrideNull(row.Item("Sa"), 0)

            ' Child records show "Edit Original" in place of their frequency and link back to
            ' their series.
            If mlParentKey > 0 Then msFreq = "Edit Original"
            If mlParentKey > 0 Then GetParentLink(mlParentKey)

            ' CheckPublicFolder runs after the folder and organizer keys are loaded, and
            ' GetSelectedDD after the calendar key is final.
            CheckPublicFolder()

            GetSelectedDD()
        Else
            ClearForm()
        End If

    End Sub

    ''' <summary>
    ''' Saves changes to an existing event with the same request shape as Insert. Only the ALWAYS
    ''' preference makes it call sendNotificationsByCalendarKey afterwards. On success it leaves add
    ''' mode and reloads through GetData.
    ''' </summary>
    Protected Sub Update()

        If ValidateForm() Then

            Dim aRequest As RemoteObjectRequest
            Dim oResult As ASObject
            Dim oWriteRight As ASObject

            aRequest = New RemoteObjectRequest(mlCompanyKey, s.UserKey)

            oResult = New ASObject
            oWriteRight = New ASObject

            Dim oCAM As New CalendarManager

            aRequest.addParam("event", BuildASOEvent())
            ' The attendee array replaces the event's attendee list as a whole.
            aRequest.addParam("attendees", CreateAttendeesArray)

            Dim insertedItems As Array

            oWriteRight.Add("insertedItems", insertedItems)
            aRequest.addParam("links", oWriteRight)

            If miSendNotifications = SEND_NOTIFICATIONS_ALWAYS Then
                mbSendNotifications = True
            Else
                mbSendNotifications = False
            End If

            aRequest.addParam("application", "Mobile")

            ' Insert and Update both call updateEvent; the event's CalendarKey and ParentKey
            ' decide the outcome on the server.
            oResult = oCAM.updateEvent(aRequest)

            ' Any errors list in the result keeps the page in add mode with a generic error.
            ' Otherwise the returned key is adopted.
            Dim oErrors As ArrayList = oResult("errors")
            If Not IsNothing(oErrors) Then
                u.ErrorAdd("This value could not be added")
                mbAddMode = True
            Else
                mlCalendarKey = oResult("calendarKey")

                ' Notifications are sent only after the save succeeded, for the key the server
                ' returned.
                If mbSendNotifications Then oCAM.sendNotificationsByCalendarKey(mlCalendarKey)

                mbAddMode = False
                ctlFormButtons.Updated()
                ' The reload refreshes every field from the stored record, including server-side
                ' changes.
                GetData()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Creates the event, or a child or deleted-occurrence record of a series. The notification
    ''' preference goes to the server. Occurrence edits then return to the listing page; other
    ''' inserts reload the new event.
    ''' </summary>
    Protected Sub Insert()

        If ValidateForm() Then

            Dim aRequest As RemoteObjectRequest
            Dim oResult As ASObject
            Dim oWriteRight As ASObject

            aRequest = New RemoteObjectRequest(mlCompanyKey, s.UserKey)

            oResult = New ASObject
            oWriteRight = New ASObject

            Dim oCAM As New CalendarManager

            aRequest.addParam("event", BuildASOEvent())
            aRequest.addParam("attendees", CreateAttendeesArray)

            Dim insertedItems As Array

            oWriteRight.Add("insertedItems", insertedItems)
            aRequest.addParam("links", oWriteRight)

            ' Insert passes the preference value to the server, while Update decides locally.
            aRequest.addParam("sendNotifications", miSendNotifications)

            aRequest.addParam("application", "Mobile")

            oResult = oCAM.updateEvent(aRequest)

            Dim oErrors As ArrayList = oResult("errors")
            If Not IsNothing(oErrors) Then
                u.ErrorAdd("This value could not be added")
                mbAddMode = True
            Else
                mlCalendarKey = oResult("calendarKey")
                mbAddMode = False
                ctlFormButtons.Added()
                ' Occurrence records are not reloaded, because the page was opened for the series.
                If mbNewEvent Then
                    Response.Redirect(msListingPage)
                Else
                    GetData()
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Deletes through CalendarManager.deleteEvent and sends the full event object along with the
    ''' key.
    ''' </summary>
    Protected Sub Delete()

        Dim aRequest As New RemoteObjectRequest(mlCompanyKey, s.UserKey)
        Dim oResult As New ASObject
        Dim oWriteRight As New ASObject

        Dim oCalendarManager As New CalendarManager
        aRequest.addParam("calendarKey", mlCalendarKey)
        ' deleteRecurring is true only for records that belong to a series.
        If mlParentKey = 0 Then
            aRequest.addParam("deleteRecurring", False)
        Else
            aRequest.addParam("deleteRecurring", True)
        End If
        aRequest.addParam("event", BuildASOEvent())

        aRequest.addParam("application", "Mobile")

        oResult = oCalendarManager.deleteEvent(aRequest)
        ' The returned key replaces mlCalendarKey, so later code in the request works with the
        ' server's value.
        mlCalendarKey = oResult("calendarKey")

    End Sub

    ''' <summary>
    ''' Builds the attendee list sent with a save. The organizer always comes first with status 2,
    ''' followed by one entry per pipe-separated key in SelectedKeys, each with status 1.
    ''' </summary>
    Function CreateAttendeesArray() As Array

        Dim sIDKey As String
        Dim lID As Long

        Dim oNamesDV As DataView
        Dim oNameRowView As DataRowView

        'first get the list of curent users to see if they are attending, if current user is no longer attending
        'calendar event then just change the status to cancel.
        Dim sTempKey As String = "0"
        Dim sTempKeyU As String = "0"
        Dim sTempKeyG As String = "0"
        Dim sSQL As String = ""
        Dim iCtr As Short
        Dim sUserList As String = "0,"
        Dim alUserArray As New ArrayList

        d.RemoveParameters()

        sSQL = "Select * from tCalendarAttendee Where CalendarKey = " & mlCalendarKey
        sSQL = sSQL & " and isnull(NoticeSent, 0) = 1 "
        sSQL = sSQL & " and Entity <> 'Group' "
        oNamesDV = d.ExecuteDataView(CommandType.Text, sSQL)
        For Each oNameRowView In oNamesDV
            sUserList = sUserList & u.OverrideNull(oNameRowView.Item("EntityKey"), 0) & ","
        Next

        sUserList = sUserList.Substring(0, sUserList.Length - 1)

        ' The organizer is added even when no attendees are selected, so the array is never empty.
        Dim oOrganizer As ASObject = New ASObject
        oOrganizer.Add("EntityKey", mlOrganizerKey)
        oOrganizer.Add("Status", 2)
        oOrganizer.Add("Entity", "Organizer")
        oOrganizer.Add("DisplaySent", 1)
        alUserArray.Add(oOrganizer)

        Dim oAttendees As ASObject

        ' Each key is a type letter followed by a number; for example "U12|G3|R7" gives attendee
        ' 12, group 3 and resource 7.
        If u.OverrideBlank(Request.Form("SelectedKeys")).Length > 0 Then
            Dim asIDs() As String = Split(Request.Form("SelectedKeys"), "|")

            For iCtr = 0 To UBound(asIDs)
                oAttendees = New ASObject
                sIDKey = asIDs(iCtr)
                ' The number after the first character becomes the entity key; CLng fails if it is
                ' not numeric.
                lID = CLng(sIDKey.Substring(1))

                ' The G, U and R prefixes map to Group, Attendee and Resource. A key with any
                ' other prefix gets only EntityKey and Status.
                If sIDKey.Substring(0, 1) = "G" Then
                    sTempKeyG = sTempKeyG & "," & lID
                    oAttendees.Add("Entity", "Group")
                    oAttendees.Add("DisplaySent", 1)
                End If

                If sIDKey.Substring(0, 1) = "U" Then
                    sTempKey = sTempKey & "," & lID
                    oAttendees.Add("Entity", "Attendee")
                    oAttendees.Add("DisplaySent", 1)
                End If

                If sIDKey.Substring(0, 1) = "R" Then
                    sTempKeyU = sTempKeyU & "," & lID
                    oAttendees.Add("Entity", "Resource")
                    oAttendees.Add("DisplaySent", 1)
                End If

                oAttendees.Add("EntityKey", lID)
                oAttendees.Add("Status", 1)
                alUserArray.Add(oAttendees)

            Next

        End If

        Return alUserArray.ToArray

    End Function

    ''' <summary>
    ''' Builds the link to the series page. The link uses the mlParentKey field; the argument is
    ''' only checked to be positive.
    ''' </summary>
    Protected Sub GetParentLink(ParentKey As Long)

        If ParentKey > 0 Then
            msParentLink = u.BuildLink("calendar_detail.aspx", "CalendarKey=" & mlParentKey)
        End If

    End Sub

    ''' <summary>
    ''' Returns True when sptCalendarGetUser returns a row for this event.
    ''' </summary>
    Protected Function GetAttendingUser() As Boolean

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", mlCalendarKey)
        Dim row As DataRow = d.ExecuteDataRow("sptCalendarGetUser")
        If d.Populated Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Records the viewer's response to the event, with the posted comments or a single space when
    ''' none were entered.
    ''' </summary>
    Protected Sub UpdateAttendee(iStatus As Integer)

        Dim aRequest As New RemoteObjectRequest(mlCompanyKey, s.UserKey)
        Dim oResult As New ASObject

        Dim oCalendarManager As New CalendarManager

        oResult.Add("CalendarKey", mlCalendarKey)
        aRequest.addParam("event", oResult)

        aRequest.addParam("comments", u.OverrideBlank(Request.Form("Comments"), " "))
        aRequest.addParam("status", iStatus)

        oCalendarManager.updateAttendance(aRequest)

    End Sub

    ''' <summary>
    ''' Reads the viewer's attendance row and turns its status into a label. With no row, or a null
    ''' status, the status is 1 (no response).
    ''' </summary>
    Protected Sub GetStatus()

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", mlCalendarKey)
        d.AddParameter("@UserKey", s.UserKey)
        Dim row As DataRow = d.ExecuteDataRow("sptCalendarGetAccepted")
        If d.Populated Then
            miStatus = u.OverrideNull(row.Item("Status"), 1)
            msComments = u.OverrideNull(row.Item("Comments"), "")
        Else
            miStatus = 1
        End If

        Select Case miStatus
            Case 1
                msMeetingStatus = "No response"
            Case 2
                msMeetingStatus = "Accepted"
            Case 3
                msMeetingStatus = "Cannot Attend"
        End Select

    End Sub

    ''' <summary>
    ''' Adds the event's contact user as an attendee with status 1. The parameter shadows the field
    ''' of the same name.
    ''' </summary>
    Protected Sub AddCompanyContact(mlContactUserKey As Long)

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", mlCalendarKey)
        d.AddParameter("@EntityKey", mlContactUserKey)
        d.AddParameter("@Entity", "Attendee")
        d.AddParameter("@Status", 1)
        d.ExecNonQuery("sptCalendarAttendeeInsert")

    End Sub

#End Region

#Region " Drop Downs "

    ''' <summary>
    ''' The four option values are the group names GetAvailableDD switches on.
    ''' </summary>
    Protected Function PeopleGroupDD() As String

        Dim sHTML As String = ""

        sHTML = "<option value='Staff'>Staff</option><option value='Contacts'>Contacts</option><option value='Resources'>Resources</option><option value='Distribution Groups'>Distribution Groups</option>"

        Return u.DDSetSelected(sHTML, msPeopleGroup)

    End Function

    ''' <summary>
    ''' Maps the people group to the list type GetNames expects: Contacts 2, Resources 3,
    ''' Distribution Groups 4, and anything else, including Staff, 1.
    ''' </summary>
    Protected Sub GetAvailableDD()

        Select Case msPeopleGroup
            Case "Contacts"
                msAvailableDD = GetNames(2)

            Case "Resources"
                msAvailableDD = GetNames(3)

            Case "Distribution Groups"
                msAvailableDD = GetNames(4)

            Case Else
                msAvailableDD = GetNames(1)
        End Select


    End Sub

    ''' <summary>
    ''' Rebuilds the selected-attendee options from the pipe-separated SelectedKeys and
    ''' SelectedNames. Keys and names are paired by position, and both are HTML-encoded.
    ''' </summary>
    Private Sub ReloadSelected()

        Dim lIndex As Long

        Dim sSelectedArray As String = Trim(u.OverrideBlank(Request.Form("SelectedKeys")))
        Dim sSelectedNamesArray As String = Trim(u.OverrideBlank(Request.Form("SelectedNames")))

        ' With no selection it leaves msSelectedDD unchanged.
        If Len(Trim(sSelectedArray)) = 0 Then Exit Sub

        Dim asIDs() As String = Split(sSelectedArray, "|")
        Dim asNames() As String = Split(sSelectedNamesArray, "|")

        Dim sHTML As String = Nothing

        ' The loop runs over the keys, so SelectedNames needs at least as many entries as
        ' SelectedKeys.
        For lIndex = 0 To UBound(asIDs)
            sHTML = sHTML & "<option value='" & Server.HtmlEncode(asIDs(lIndex)) & "'>"
            sHTML = sHTML & Server.HtmlEncode(asNames(lIndex)) & "</option>"
        Next

        msSelectedDD = sHTML

    End Sub

    ''' <summary>
    ''' Builds the selected list from the database as groups, then individual attendees, then
    ''' resources, each sorted by name, appended in that order.
    ''' </summary>
    Private Sub GetSelectedDD()

        Dim dv As DataView

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", mlCalendarKey)
        d.AddParameter("@Entity", "Group")

        dv = d.ExecuteDataView("sptCalendarAttendeeGetList")
        dv.Sort = "AttendeeName"
        msSelectedDD = u.DDBuildDropDown(dv, "AttendeeName", "EntityID")

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", mlCalendarKey)
        d.AddParameter("@Entity", "Attendee")

        dv = d.ExecuteDataView("sptCalendarAttendeeGetList")
        ' Distribution groups stored as attendees are left out of the attendee part.
        dv.RowFilter = "IsDistributionGroup <> 1"
        dv.Sort = "AttendeeName"
        msSelectedDD &= u.DDBuildDropDown(dv, "AttendeeName", "EntityID")

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", mlCalendarKey)
        d.AddParameter("@Entity", "Resource")

        dv = d.ExecuteDataView("sptCalendarAttendeeGetList")
        dv.Sort = "AttendeeName"
        msSelectedDD &= u.DDBuildDropDown(dv, "AttendeeName", "EntityID")

    End Sub

    ''' <summary>
    ''' Returns the option list of people of the given type available to the organizer. For contacts
    ''' it may instead ask for a company filter.
    ''' </summary>
    Private Function GetNames(lType As Short) As String

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"))
        d.AddParameter("@UserKey", mlOrganizerKey)
        d.AddParameter("@Type", lType)
        ' A zero company filter is passed as the database value for "none".
        d.AddParameter("@ContactCompanyKey", u.DBValue(mlContactCompanyDDKey, 0))
        Dim dv As DataView = d.ExecuteDataView("sptCalendarGetAvailableList")

        ' Contacts: with no company chosen and more than mkContactsLimit rows, an empty list is
        ' returned and the company filter is shown. Once a company is chosen the filter stays
        ' visible.
        If lType = 2 Then

            If mlContactCompanyDDKey = 0 Then

                If dv.Count > mkContactsLimit Then
                    mbShowContactCompanyDD = True
                    Return ""
                End If

            Else
                mbShowContactCompanyDD = True
            End If

        End If

        Return u.DDBuildDropDown(dv, "AttendeeName", "EntityID")

    End Function

    ''' <summary>
    ''' Builds the event object sent to CalendarManager from the current fields, choosing ParentKey,
    ''' Recurring, OriginalStart and UserFolderKey according to whether this is a saved event, a
    ''' child or public.
    ''' </summary>
    Private Function BuildASOEvent() As ASObject

        Dim oEvent As ASObject = New ASObject

        ' A deleted-occurrence record is never sent as recurring.
        If miDeleted = 1 Then miRecurring = 0

        oEvent.Add("CalendarKey", mlCalendarKey)
        oEvent.Add("Subject", msSubject)
        oEvent.Add("Description", msDescription)
        oEvent.Add("Location", msLocation)
        oEvent.Add("DBEventStart", mdteUTCEventStart)
        oEvent.Add("DBEventEnd", mdteUTCEventEnd)
        ' The viewer's time zone is sent, not the organizer's zone used to compute the UTC times.
        oEvent.Add("TimeZoneIndex", mlViewerTimeZoneIndex)
        oEvent.Add("ProjectKey", mlProjectKey)
        oEvent.Add("CompanyKey", mlCompanyKey)
        oEvent.Add("ShowTimeAs", miShowTimeAs)
        oEvent.Add("Visibility", miVisibility)
        oEvent.Add("Private", miVisibility)

        ' With a non-zero key, the key itself is sent as ParentKey and Recurring as 0; only new
        ' events send the form's parent key and recurring flag.
        If mlCalendarKey > 0 Then
            oEvent.Add("ParentKey", mlCalendarKey)
            oEvent.Add("Recurring", 0)
        Else
            oEvent.Add("ParentKey", mlParentKey)
            oEvent.Add("Recurring", miRecurring)
        End If

        oEvent.Add("ReminderTime", mlReminderTime)
        oEvent.Add("ContactCompanyKey", mlContactCompanyKey)
        oEvent.Add("ContactUserKey", mlContactUserKey)
        oEvent.Add("ContactLeadKey", mlContactLeadKey)
        oEvent.Add("CalendarTypeKey", mlCalendarTypeKey)
        oEvent.Add("OrganizerKey", mlOrganizerKey)
        oEvent.Add("AllDayEvent", miAllDayEvent)
        oEvent.Add("BlockOutOnSchedule", miBlockOutOnSchedule)

        oEvent.Add("Freq", msFreq)
        oEvent.Add("Interval", mlInterval)
        oEvent.Add("BySetPos", miBySetPos)
        oEvent.Add("ByMonthDay", miByMonthDay)
        oEvent.Add("ByMonth", miByMonth)
        oEvent.Add("Su", miSu)
        oEvent.Add("Mo", miMo)
        oEvent.Add("Tu", miTu)
        oEvent.Add("We", miWe)
        oEvent.Add("Th", miTh)
        oEvent.Add("Fr", miFr)
        oEvent.Add("Sa", miSa)
        ' Child records keep the occurrence start they replace; other events send their UTC start.
        If mlParentKey > 0 Then
            oEvent.Add("OriginalStart", mdteOriginalStart)
        Else
            oEvent.Add("OriginalStart", mdteUTCEventStart)
        End If

        oEvent.Add("Deleted", miDeleted)
        oEvent.Add("CreatedBy", s.UserKey)

        oEvent.Add("UID", "")
        oEvent.Add("ActualFolderKey", miActualFolderKey)
        ' The user folder is sent only for public calendars; otherwise an empty value goes out.
        If mbIsPublic Then
            oEvent.Add("UserFolderKey", miUserFolderKey)
        Else
            oEvent.Add("UserFolderKey", "")
        End If

        Return oEvent

    End Function

    ''' <summary>
    ''' Asks for the organizer's calendars and sets mbIsPublic when the event's folder is among them
    ''' with IsPublic = 1. When it is not public, miUserFolderKey is cleared so no user folder is
    ''' kept.
    ''' </summary>
    Protected Sub CheckPublicFolder()

        Dim oDV As DataView

        mbIsPublic = False

        Dim oRequest As New RemoteObjectRequest(mlCompanyKey, s.UserKey)
        oRequest.addParam("organizerKey", mlOrganizerKey)
        oRequest.addParam("calendarKey", mlCalendarKey)

        Dim oCalendarManager As New CalendarManager
        Dim dt As DataTable = RemoteObjectRequest.getDataTable(oCalendarManager.getOrganizerCalendars(oRequest), "organizerCalendars")

        If Not dt Is Nothing Then
            oDV = dt.DefaultView
            If Not oDV Is Nothing Then
                ' Only rows for the event's current folder count.
                oDV.RowFilter = "CMFolderKey = " & miActualFolderKey
                For Each orv As DataRowView In oDV
                    If u.OverrideNull(orv.Item("IsPublic")) = 1 Then mbIsPublic = True
                Next
            End If

        End If

        If mbIsPublic = False Then
            miUserFolderKey = 0
        End If

    End Sub

    ''' <summary>
    ''' Option list of the organizer's calendars, with the event's folder selected.
    ''' </summary>
    Protected Function ActualFolderDD() As String

        Dim sDD As String = ""
        Dim oDV As DataView

        Dim oRequest As New RemoteObjectRequest(mlCompanyKey, s.UserKey)
        oRequest.addParam("organizerKey", mlOrganizerKey)
        oRequest.addParam("calendarKey", mlCalendarKey)

        Dim oCalendarManager As New CalendarManager
        Dim dt As DataTable = RemoteObjectRequest.getDataTable(oCalendarManager.getOrganizerCalendars(oRequest), "organizerCalendars")

        If Not dt Is Nothing Then
            oDV = dt.DefaultView
            If Not oDV Is Nothing Then
                sDD = u.DDBuildDropDown(oDV, "FolderName", "CMFolderKey", True)
            End If

        End If

        Return u.DDSetSelected(sDD, miActualFolderKey)

    End Function

    ''' <summary>
    ''' Option list of the current user's calendars, with miUserFolderKey selected.
    ''' </summary>
    Protected Function UserFolderDD() As String

        Dim sDD As String = ""
        Dim oDV As DataView

        Dim oRequest As New RemoteObjectRequest(mlCompanyKey, s.UserKey)

        Dim oCalendarManager As New CalendarManager
        Dim dt As DataTable = RemoteObjectRequest.getDataTable(oCalendarManager.getUserCalendars(oRequest), "userCalendars")

        If Not dt Is Nothing Then
            oDV = dt.DefaultView
            If Not oDV Is Nothing Then
                sDD = u.DDBuildDropDown(oDV, "FolderName", "CMFolderKey", True)
            End If

        End If

        Return u.DDSetSelected(sDD, miUserFolderKey)

    End Function

    ''' <summary>
    ''' Option list of active companies owned by the current company, headed by a prompt option and
    ''' with the contact-company filter selected.
    ''' </summary>
    Protected Function ContactCompanyDD() As String

        Dim sSQL As String = ""
        Dim sHTML As String = ""

        sSQL = "SELECT CompanyKey, CompanyName FROM tCompany (NOLOCK) WHERE Active = 1 AND OwnerCompanyKey = " & s.CompanyKey & " ORDER BY CompanyName "

        d.RemoveParameters()
        Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sSQL)
        sHTML = u.DDBuildDropDown(dv, "CompanyName", "CompanyKey", "Select a company for the Contacts")

        Return u.DDSetSelected(sHTML, mlContactCompanyDDKey)

    End Function

    ''' <summary>
    ''' Returns the Sunday on or before the event's start, or before today when the start is not a
    ''' valid date.
    ''' </summary>
    Protected Function WeekStart() As String

        Dim dteStart As Date

        If u.ValidateDate(mdteEventStart, "") Then
            ' Weekday counts Sunday as 1, so a Wednesday (4) moves back 1 - 4 = -3 days to Sunday.
            dteStart = DateAdd("d", 1 - Weekday(mdteEventStart, FirstDayOfWeek.Sunday), mdteEventStart)
            Return dteStart.ToShortDateString
        Else
            dteStart = DateAdd("d", 1 - Weekday(Today, FirstDayOfWeek.Sunday), Today)
            Return dteStart.ToShortDateString
        End If

    End Function

    ''' <summary>
    ''' Hour options 0 to 23 with 12-hour labels. The selected value is the start or end hour, as
    ''' plain numbers without padding, matching GetData's Hour.ToString.
    ''' </summary>
    Protected Function HoursDD(ByVal sTimeType As String) As String

        Dim sHTML As String

        Dim oSB As New StringBuilder
        With oSB
            .Append("<option value='0'>12 AM</option>")
            .Append("<option value='1'>1 AM</option>")
            .Append("<option value='2'>2 AM</option>")
            .Append("<option value='3'>3 AM</option>")
            .Append("<option value='4'>4 AM</option>")
            .Append("<option value='5'>5 AM</option>")
            .Append("<option value='6'>6 AM</option>")
            .Append("<option value='7'>7 AM</option>")
            .Append("<option value='8'>8 AM</option>")
            .Append("<option value='9'>9 AM</option>")
            .Append("<option value='10'>10 AM</option>")
            .Append("<option value='11'>11 AM</option>")
            .Append("<option value='12'>12 PM</option>")
            .Append("<option value='13'>1 PM</option>")
            .Append("<option value='14'>2 PM</option>")
            .Append("<option value='15'>3 PM</option>")
            .Append("<option value='16'>4 PM</option>")
            .Append("<option value='17'>5 PM</option>")
            .Append("<option value='18'>6 PM</option>")
            .Append("<option value='19'>7 PM</option>")
            .Append("<option value='20'>8 PM</option>")
            .Append("<option value='21'>9 PM</option>")
            .Append("<option value='22'>10 PM</option>")
            .Append("<option value='23'>11 PM</option>")
        End With
        sHTML = oSB.ToString
        oSB = Nothing

        If sTimeType = "Start" Then
            Return u.DDSetSelected(sHTML, msStartHour)
        Else
            Return u.DDSetSelected(sHTML, msEndHour)
        End If

    End Function

    ''' <summary>
    ''' Quarter-hour options with two-digit values, selected from the start or end minute string.
    ''' </summary>
    Protected Function MinsDD(ByVal sTimeType As String) As String

        Dim sHTML As String

        sHTML = "<option value='00'>:00 </option>" & _
                "<option value='15'>:15 </option>" & _
                "<option value='30'>:30 </option>" & _
                "<option value='45'>:45 </option>"

        If sTimeType = "Start" Then
            Return u.DDSetSelected(sHTML, msStartMinute)
        Else
            Return u.DDSetSelected(sHTML, msEndMinute)
        End If

    End Function

    ''' <summary>
    ''' Duration hours from 0 to 12, selected from miHours.
    ''' </summary>
    Protected Function DurationHrsDD() As String

        Dim sHTML As String

        sHTML = "<option value='0'> 0 </option>" & _
                "<option value='1'> 1 </option>" & _
                "<option value='2'> 2 </option>" & _
                "<option value='3'> 3 </option>" & _
                "<option value='4'> 4 </option>" & _
                "<option value='5'> 5 </option>" & _
                "<option value='6'> 6 </option>" & _
                "<option value='7'> 7 </option>" & _
                "<option value='8'> 8 </option>" & _
                "<option value='9'> 9 </option>" & _
                "<option value='10'> 10 </option>" & _
                "<option value='11'> 11 </option>" & _
                "<option value='12'> 12 </option>"

        Return u.DDSetSelected(sHTML, miHours)

    End Function

    ''' <summary>
    ''' Duration minutes in quarter hours, selected from miMinutes.
    ''' </summary>
    Protected Function DurationMinsDD() As String

        Dim sHTML As String

        sHTML = "<option value='0'> 00 </option>" & _
                "<option value='15'> 15 </option>" & _
                "<option value='30'> 30 </option>" & _
                "<option value='45'> 45 </option>"

        Return u.DDSetSelected(sHTML, miMinutes)

    End Function


    ''' <summary>
    ''' Recurrence interval options 1 to 4, selected from miRecurringInterval.
    ''' </summary>
    Protected Function RecurringIntervalDD() As String

        Dim sHTML As String

        Dim oSB As New StringBuilder
        With oSB
            .Append("<option value='1'>Every day</option>")
            .Append("<option value='2'>Every week</option>")
            .Append("<option value='3'>Every month</option>")
            .Append("<option value='4'>Every year</option>")
        End With
        sHTML = oSB.ToString
        oSB = Nothing

        Return u.DDSetSelected(sHTML, miRecurringInterval)

    End Function

    ''' <summary>
    ''' Reminder lead times in minutes (1440 is one day); 0 means no reminder, and mlReminderTime
    ''' picks the selected option.
    ''' </summary>
    Protected Function ReminderDD() As String

        Dim sHTML As String

        Dim oSB As New StringBuilder
        With oSB
            .Append("<option value='0'>No Reminder</option>")
            .Append("<option value='5'>5 Minutes Before</option>")
            .Append("<option value='10'>10 Minutes Before</option>")
            .Append("<option value='15'>15 Minutes Before</option>")
            .Append("<option value='30'>30 Minutes Before</option>")
            .Append("<option value='60'>1 Hour Before</option>")
            .Append("<option value='120'>2 Hours Before</option>")
            .Append("<option value='180'>3 Hours Before</option>")
            .Append("<option value='240'>4 Hours Before</option>")
            .Append("<option value='300'>5 Hours Before</option>")
            .Append("<option value='360'>6 Hours Before</option>")
            .Append("<option value='420'>7 Hours Before</option>")
            .Append("<option value='480'>8 Hours Before</option>")
            .Append("<option value='540'>9 Hours Before</option>")
            .Append("<option value='600'>10 Hours Before</option>")
            .Append("<option value='660'>11 Hours Before</option>")
            .Append("<option value='720'>0.5 Days Before</option>")
            .Append("<option value='1080'>18 Hours Before</option>")
            .Append("<option value='1440'>1 Day Before</option>")
            .Append("<option value='2880'>2 Days Before</option>")
            .Append("<option value='4320'>3 Days Before</option>")
            .Append("<option value='5760'>4 Days Before</option>")
            .Append("<option value='7200'>5 Days Before</option>")
            .Append("<option value='8640'>6 Days Before</option>")
            .Append("<option value='10080'>1 Week Before</option>")
            .Append("<option value='20160'>2 Weeks Before</option>")
        End With
        sHTML = oSB.ToString
        oSB = Nothing

        Return u.DDSetSelected(sHTML, mlReminderTime)

    End Function

    ''' <summary>
    ''' Event types for the logged-in company, with the current type selected.
    ''' </summary>
    Protected Function CalendarTypeKeyDD() As String

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey", 0))
        Dim dv As DataView = d.ExecuteDataView("sptCalendarTypeGetList")
        Return u.DDSetSelected(u.DDBuildDropDown(dv, "TypeName", "CalendarTypeKey", "", ""), mlCalendarTypeKey)
    End Function

#End Region

#Region "Building Permissions"

    ''' <summary>
    ''' Links the event to the contact company from the query string; runs for Action=ACL before
    ''' GetData.
    ''' </summary>
    Private Sub AddLink()

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", mlCalendarKey)
        d.AddParameter("@ContactCompanyKey", mlContactCompanyKey)
        d.AddParameter("@UserKey", s.UserKey)
        d.AddParameter("@Application", "Mobile")
        d.ExecNonQuery("sptCalendarUpdateContactLink")

    End Sub

    ''' <summary>
    ''' Same procedure as AddLink with a null company, which removes the contact company link.
    ''' </summary>
    Private Sub RemoveLink()

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", mlCalendarKey)
        d.AddParameter("@ContactCompanyKey", DBNull.Value)
        d.AddParameter("@UserKey", s.UserKey)
        d.AddParameter("@Application", "Mobile")
        d.ExecNonQuery("sptCalendarUpdateContactLink")

    End Sub

    ''' <summary>
    ''' Name of the calendar user stored in the session by ChangeOrganizer, or of the current user
    ''' when none is stored.
    ''' </summary>
    Protected Function GetUserName() As String

        Return f.UserName(s.Session("CalendarUserKey", s.UserKey))

    End Function

    Protected Function GetCompanyName() As String

        Return f.CompanyName(mlContactCompanyKey)

    End Function

#End Region

#Region " Read Only Data Binding Routines "

    ''' <summary>
    ''' Leads of the event's contact company, with the event's lead selected.
    ''' </summary>
    Protected Function LeadListDD() As String

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", mlContactCompanyKey)
        Dim dv As DataView = d.ExecuteDataView("sptLeadGetList")
        Return u.DDSetSelected(u.DDBuildDropDown(dv, "Subject", "LeadKey", "", ""), mlContactLeadKey)

    End Function

    ''' <summary>
    ''' Users of the contact company, with the event's contact selected.
    ''' </summary>
    Protected Function ContactsDD() As String

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", mlContactCompanyKey)
        d.AddParameter("@UserKey", mlContactUserKey)
        Dim dv As DataView = d.ExecuteDataView("spUserGetForCompany")
        Return u.DDSetSelected(u.DDBuildDropDown(dv, "UserName", "UserKey", "", ""), mlContactUserKey)

    End Function

    ''' <summary>
    ''' The logged-in user is always the first option, followed by the users they can manage for
    ''' this event, with the organizer selected.
    ''' </summary>
    Protected Function OrganizerDD() As String

        Dim sHTML As String

        d.RemoveParameters()
        sHTML = "<option value='" & s.Session("LoggedUserKey") & "'>" & s.Session("LoggedFirstName") & " " & s.Session("LoggedLastName") & "</option>"
        d.AddParameter("@UserKey", s.Session("LoggedUserKey", 0))
        d.AddParameter("@CalendarKey", mlCalendarKey)
        Dim dv As DataView = d.ExecuteDataView("spCalendarManagerGetManageUsers")
        If d.Populated Then
            sHTML = sHTML & u.DDBuildDropDown(dv, "UserName", "UserKey", True)
        End If

        Return u.DDSetSelected(sHTML, mlOrganizerKey)

    End Function

    ''' <summary>
    ''' Values 1 to 4 label Free to Out of Office. GetAttendeeConflicts treats 1 (Free) as no
    ''' conflict for attendees.
    ''' </summary>
    Protected Function ShowTimeAsDD() As String

        Dim sHTML As String

        Dim oSB As New StringBuilder
        With oSB
            .Append("<option value='1'>Free</option>")
            .Append("<option value='2'>Tentative</option>")
            .Append("<option value='3'>Busy</option>")
            .Append("<option value='4'>Out of Office</option>")
        End With
        sHTML = oSB.ToString
        oSB = Nothing

        Return u.DDSetSelected(sHTML, miShowTimeAs)

    End Function

    ''' <summary>
    ''' Binds the event's attachments to AttList and sets mbHasAttachments when any rows come back.
    ''' </summary>
    Private Sub GetAttachments()

        d.RemoveParameters()
        d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, "Calendar")
        d.AddParameter("@EntityKey", SqlDbType.Int, 16, mlCalendarKey)
        AttList.Theme = mlTheme
        AttList.DataSource = d.ExecuteDataView("sptAttachmentGetEntityList")
        AttList.DataBind()
        If d.Populated Then mbHasAttachments = True

    End Sub

    ''' <summary>
    ''' Emits a delete icon that calls the client-side DeleteAttachment function with the row's
    ''' attachment key.
    ''' </summary>
    Protected Function FormatDeleteAttachmentLink(row As DataRowView) As String

        Return "<a href=""javascript:DeleteAttachment(" & row("AttachmentKey") & ");"">" & _
        "<img src=""../images/" & mlTheme & "/icon_delete.gif"" border=0 align=absmiddle>" & _
        "</a>"

    End Function

    ''' <summary>
    ''' Deletes the attachment named in the posted AttachmentKey field. The key is kept in
    ''' mlAttachmentKey and written back to the hidden field.
    ''' </summary>
    Private Function DeleteAttachment() As Boolean

        mlAttachmentKey = u.OverrideBlank(Request.Form("AttachmentKey"), 0, "")
        f.DeleteAttachment(mlAttachmentKey, s.CompanyKey, s.UserKey)

    End Function

#End Region

#Region " Attendee Calendars "

    ''' <summary>
    ''' Collects attendees and resources that already have overlapping events and shows them in
    ''' WarningBox. An event overlaps when it starts before this one ends and ends after this one
    ''' starts. Recurring events are not checked.
    ''' </summary>
    Protected Sub GetAttendeeConflicts()

        'See if the attendee is free/busy during the scheduled meeting time
        'Return all attendees who are busy

        If miRecurring = 1 Then Exit Sub

        Dim dv As DataView
        Dim sTemp As String = ""

        Dim sConflictList As String = ""
        Dim drv As DataRowView
        Dim lUserKey As Long
        Dim row As DataRow
        Dim sTempName As String
        Dim lTempUserTimeZoneIndex As Long

        Dim oCalendar As GALTEVIO.Framework.Calendar.Calendar

        Dim lResourceKey As Long
        Dim sResourceName As String

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", mlCalendarKey)
        dv = d.ExecuteDataView("sptCalendarGetAttendees")

        ' Each attendee's events are built in that attendee's own zone, so the comparison times
        ' are converted into the same zone.
        For Each drv In dv

            lUserKey = u.OverrideNull(drv.Item("EntityKey"), 0)
            ' Attendees with no user row are skipped.
            row = f.GetUserRow(lUserKey)
            If Not row Is Nothing Then

                sTempName = u.OverrideNull(row.Item("FirstName"), "") & " " & u.OverrideNull(row.Item("LastName"), "")
                lTempUserTimeZoneIndex = u.OverrideNull(row.Item("TimeZoneIndex"), u.GetAppSetting("SystemTimeZoneIndex"))

                oCalendar = GetAttendeeCalendar(lUserKey, lTempUserTimeZoneIndex)

                If Not oCalendar Is Nothing Then
                    ' The filter works on a copy, so the calendar's own table is unchanged.
                    Dim dv2 As DataView = oCalendar.moRSEvents.Table.Copy.DefaultView
                    If Not dv2 Is Nothing Then
                        ' Excludes this event itself; for example an existing 9:00–10:00 event
                        ' conflicts with a new 9:30–11:00 one, while one ending exactly at 9:30
                        ' does not, since EndTime > start is false.
                        sTemp = "Key <> " & mlCalendarKey
                        sTemp &= " And StartTime < '" & ToLocalTime(mdteUTCEventEnd, lTempUserTimeZoneIndex, mlEventTimeZoneIndex, dteCalendarDate)
                        sTemp &= "' And EndTime > '" & ToLocalTime(mdteUTCEventStart, lTempUserTimeZoneIndex, mlEventTimeZoneIndex, dteCalendarDate) & "' "
                        ' Events marked Free never count as attendee conflicts.
                        sTemp &= " And ShowTimeAs <> 1 "
                        dv2.RowFilter = sTemp
                        If dv2.Count > 0 Then
                            If sConflictList.Length = 0 Then
                                sConflictList = sTempName
                            Else
                                sConflictList = sConflictList & "<br>" & sTempName
                            End If
                        End If
                    End If
                End If

            End If

        Next

        dv.Dispose()

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", mlCalendarKey)
        d.AddParameter("@Entity", SqlDbType.VarChar, 50, "Resource")
        dv = d.ExecuteDataView("sptCalendarAttendeeGetList")

        ' Resources use the organizer's zone and have no Free exclusion, so any overlapping event
        ' conflicts.
        For Each drv In dv
            lResourceKey = u.OverrideNull(drv.Item("EntityKey"), 0)
            sResourceName = u.OverrideNull(drv.Item("AttendeeName"), "")

            Dim oResourceCal As GALTEVIO.Framework.Calendar.Calendar = GetResourceCalendar(lResourceKey, mlTimeZoneIndex)

            If Not oResourceCal Is Nothing Then
                Dim dv2 As DataView = oResourceCal.moRSEvents.Table.Copy.DefaultView
                If Not dv2 Is Nothing Then

                    sTemp = "Key <> " & mlCalendarKey
                    sTemp &= " And StartTime < '" & ToLocalTime(mdteUTCEventEnd, mlTimeZoneIndex, mlEventTimeZoneIndex, dteCalendarDate)
                    sTemp &= "' And EndTime > '" & ToLocalTime(mdteUTCEventStart, mlTimeZoneIndex, mlEventTimeZoneIndex, dteCalendarDate) & "' "

                    dv2.RowFilter = sTemp

                    If dv2.Count > 0 Then
                        If sConflictList.Length = 0 Then
                            sConflictList = sResourceName
                        Else
                            sConflictList = sConflictList & "<br>" & sResourceName
                        End If
                    End If
                End If
            End If
        Next

        ' The names are joined with HTML line breaks and inserted into the warning as HTML.
        If sConflictList.Length > 0 Then
            sConflictList = "Conflicts have been detected for:<br>" & sConflictList
            WarningBox.InnerHtml = RenderWarning(sConflictList)
        End If

    End Sub

    ''' <summary>
    ''' Builds a calendar of the attendee's events between this event's start and end days, in the
    ''' attendee's zone. Recurring events are expanded into occurrences; deleted events and those
    ''' the user is not attending are skipped.
    ''' </summary>
    Protected Function GetAttendeeCalendar(ByVal lUserKey As Long, ByVal lUserTimeZoneIndex As Long) As GALTEVIO.Framework.Calendar.Calendar

        'Return current view worth of events
        Dim dv As DataView
        Dim drv As DataRowView
        Dim bIsAttendee As Boolean

        Dim iEventWithinPeriod As Integer = 1
        Dim bMultiDayEvents As Integer = 1
        Dim bAllDayEvents As Integer = 1

        Dim oCal As New GALTEVIO.Framework.Calendar.Calendar
        Dim oRecurrence As GALTEVIO.Framework.Calendar.Recurrence

        ' The calendar's range is the local start and end days of the event being edited.
        oCal.StartDate = ToLocalTime(mdteUTCEventStart, lUserTimeZoneIndex, mlEventTimeZoneIndex, dteCalendarDate).ToShortDateString
        oCal.EndDate = ToLocalTime(mdteUTCEventEnd, lUserTimeZoneIndex, mlEventTimeZoneIndex, dteCalendarDate).ToShortDateString

        d.RemoveParameters()
        d.AddParameter("@UserKey", lUserKey)
        d.AddParameter("@CompanyKey", mlCompanyKey)
        d.AddParameter("@ProjectKey", 0)
        ' The database query uses the UTC times, while AddEvent below receives local times.
        d.AddParameter("@StartDate", mdteUTCEventStart)
        d.AddParameter("@EndDate", mdteUTCEventEnd)
        d.AddParameter("@LoggedUserKey", s.UserKey)
        dv = d.ExecuteDataView("sptCalendarGetEvents")

        oRecurrence = New GALTEVIO.Framework.Calendar.Recurrence

        If d.Populated Then

            oRecurrence.mdvEvents = dv.Table.Copy.DefaultView
            oRecurrence.mlTimeZoneIndex = lUserTimeZoneIndex

            For Each drv In dv

                Dim lUserEventTimeZoneIndex As Long
                ' All-day events are converted with their own stored zone (default from the
                ' setting, or 35), and timed events with the attendee's zone.
                If u.OverrideNull(drv.Item("AllDayEvent"), 0) = 1 Then
                    lUserEventTimeZoneIndex = u.OverrideNull(drv.Item("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35))
                Else
                    lUserEventTimeZoneIndex = lUserTimeZoneIndex
                End If

                bIsAttendee = u.DBBool(drv.Item("IsAttendee"))
                ' Deleted events are skipped as if the user did not attend them.
                If drv.Item("Deleted") = 1 Then
                    bIsAttendee = False
                End If

                If bIsAttendee Then
                    iEventWithinPeriod = 1
                    Dim sParentLink As String = ""
                    Dim sIconString As String = ""

                    ' A recurring event adds one entry per occurrence that Recurrence finds in the
                    ' range.
                    If drv.Item("Recurring") = 1 Then
                        oRecurrence.dteStartDate = oCal.StartDate
                        ' The end is one day past the calendar's end date, so occurrences on the
                        ' last day are included.
                        oRecurrence.dteEndDate = oCal.EndDate.AddDays(1)
                        oRecurrence.GetEvents(drv)
                        For Each row As DataRow In oRecurrence.dtResult.Rows
                            oCal.AddEvent(iEventWithinPeriod, _
                                        drv.Item("CalendarKey"), _
                                        u.OverrideNull(drv.Item("Subject")), _
                                        sIconString, _
                                        u.OverrideNull(drv.Item("Location")), _
                                        ToLocalTime(row.Item("EventStart"), lUserEventTimeZoneIndex, u.OverrideNull(drv.Item("TimeZoneIndex"), -1), oCal.StartDate), _
                                        ToLocalTime(row.Item("EventEnd"), lUserEventTimeZoneIndex, u.OverrideNull(drv.Item("TimeZoneIndex"), -1), oCal.EndDate), _
                                        u.OverrideNull(drv.Item("TypeColor"), "#cccccc"), _
                                        sParentLink, _
                                        iEventWithinPeriod, , _
                                        drv.Item("ShowTimeAs"))
                        Next
                        ' Recurrence is cleared after each series so its results do not carry into
                        ' the next event.
                        oRecurrence.Clear()

                    Else
                        oCal.AddEvent(iEventWithinPeriod, _
                                    drv.Item("CalendarKey"), _
                                    u.OverrideNull(drv.Item("Subject")), _
                                    sIconString, _
                                    u.OverrideNull(drv.Item("Location")), _
                                    ToLocalTime(drv.Item("EventStart"), lUserEventTimeZoneIndex, u.OverrideNull(drv.Item("TimeZoneIndex"), -1), oCal.StartDate), _
                                    ToLocalTime(drv.Item("EventEnd"), lUserEventTimeZoneIndex, u.OverrideNull(drv.Item("TimeZoneIndex"), -1), oCal.EndDate), _
                                    u.OverrideNull(drv.Item("TypeColor"), "#cccccc"), _
                                    sParentLink, _
                                    iEventWithinPeriod, , _
                                    drv.Item("ShowTimeAs"))
                    End If
                End If

            Next
        End If

        Return oCal

    End Function

    ''' <summary>
    ''' Same construction as GetAttendeeCalendar for a resource's events, except every non-deleted
    ''' event counts and all entries get the default colour.
    ''' </summary>
    Protected Function GetResourceCalendar(ByVal lCalendarResourceKey As Long, ByVal lUserTimeZoneIndex As Long) As GALTEVIO.Framework.Calendar.Calendar

        'Return current view worth of events
        Dim dv As DataView
        Dim drv As DataRowView
        Dim bIsAttendee As Boolean

        Dim iEventWithinPeriod As Integer = 1
        Dim bMultiDayEvents As Integer = 1
        Dim bAllDayEvents As Integer = 1

        Dim oCal As New GALTEVIO.Framework.Calendar.Calendar
        Dim oRecurrence As GALTEVIO.Framework.Calendar.Recurrence

        ' This call passes only the time and zone to ToLocalTime.
        oCal.StartDate = ToLocalTime(mdteUTCEventStart, lUserTimeZoneIndex).ToShortDateString
        oCal.EndDate = ToLocalTime(mdteUTCEventEnd, lUserTimeZoneIndex).ToShortDateString

        d.RemoveParameters()
        d.AddParameter("@CalendarResourceKey", lCalendarResourceKey)
        d.AddParameter("@CompanyKey", mlCompanyKey)
        d.AddParameter("@StartDate", mdteUTCEventStart)
        d.AddParameter("@EndDate", mdteUTCEventEnd)
        dv = d.ExecuteDataView("sptCalendarGetResourceEventList")

        oRecurrence = New GALTEVIO.Framework.Calendar.Recurrence

        If d.Populated Then

            oRecurrence.mdvEvents = dv.Table.Copy.DefaultView
            oRecurrence.mlTimeZoneIndex = lUserTimeZoneIndex

            For Each drv In dv

                Dim lUserEventTimeZoneIndex As Long
                If u.OverrideNull(drv.Item("AllDayEvent"), 0) = 1 Then
                    lUserEventTimeZoneIndex = u.OverrideNull(drv.Item("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35))
                Else
                    lUserEventTimeZoneIndex = lUserTimeZoneIndex
                End If

                ' Resources have no attendance flag, so only the Deleted check excludes an event.
                bIsAttendee = True
                If drv.Item("Deleted") = 1 Then
                    bIsAttendee = False
                End If

                If bIsAttendee Then
                    iEventWithinPeriod = 1
                    Dim sParentLink As String = ""
                    Dim sIconString As String = ""

                    If drv.Item("Recurring") = 1 Then
                        oRecurrence.dteStartDate = oCal.StartDate
                        oRecurrence.dteEndDate = oCal.EndDate.AddDays(1)
                        oRecurrence.GetEvents(drv)
                        For Each row As DataRow In oRecurrence.dtResult.Rows
                            oCal.AddEvent(iEventWithinPeriod, _
                                        drv.Item("CalendarKey"), _
                                        u.OverrideNull(drv.Item("Subject")), _
                                        sIconString, _
                                        u.OverrideNull(drv.Item("Location")), _
                                        ToLocalTime(row.Item("EventStart"), lUserEventTimeZoneIndex, u.OverrideNull(drv.Item("TimeZoneIndex"), -1), oCal.StartDate), _
                                        ToLocalTime(row.Item("EventEnd"), lUserEventTimeZoneIndex, u.OverrideNull(drv.Item("TimeZoneIndex"), -1), oCal.EndDate), _
                                        "#cccccc", _
                                        sParentLink, _
                                        iEventWithinPeriod, , _
                                        drv.Item("ShowTimeAs"))
                        Next
                        oRecurrence.Clear()
                    Else
                        oCal.AddEvent(iEventWithinPeriod, _
                                    drv.Item("CalendarKey"), _
                                    u.OverrideNull(drv.Item("Subject")), _
                                    sIconString, _
                                    u.OverrideNull(drv.Item("Location")), _
                                    ToLocalTime(drv.Item("EventStart"), lUserEventTimeZoneIndex, u.OverrideNull(drv.Item("TimeZoneIndex"), -1), oCal.StartDate), _
                                    ToLocalTime(drv.Item("EventEnd"), lUserEventTimeZoneIndex, u.OverrideNull(drv.Item("TimeZoneIndex"), -1), oCal.EndDate), _
                                    "#cccccc", _
                                    sParentLink, _
                                    iEventWithinPeriod, , _
                                    drv.Item("ShowTimeAs"))
                    End If
                End If

            Next
        End If

        Return oCal

    End Function

    ''' <summary>
    ''' Wraps the message in the warning table with the theme's error image. The message is inserted
    ''' as HTML.
    ''' </summary>
    Protected Function RenderWarning(ByVal sWarningString As String) As String

        Dim sHTML As String

        sHTML = "<table border=0 cellpadding=0 cellspacing=0 width=""100%"" >"
        sHTML &= "<tr>"
        sHTML &= "<td rowspan=2 class=""ErrorBox"" valign=top><image class=""clearpng"" src=""../images/" & mlTheme & "/error.png""></td>"
        sHTML &= "<td class=""ErrorHeader"" width=""100%"">Warning</td>"
        sHTML &= "</tr><tr>"
        sHTML &= "<td class=""ErrorBox"" width=""100%"">" & sWarningString & "</td>"
        sHTML &= "</tr></table>"

        Return sHTML

    End Function

#End Region

    ''' <summary>
    ''' Emails each attendee about an inserted, updated or deleted event. It builds one HTML body,
    ''' fills in the date in each recipient's zone, attaches an ICS file, and finally marks every
    ''' non-organizer, non-group attendee as notified.
    ''' </summary>
    Public Sub SendEmail(ByVal CalendarKey As Long, ByVal sType As String)

        Dim oSMTP = New SMTP(s, Nothing)

        Dim sHTML As String
        Dim lCalendarKey As Long = CalendarKey
        Dim dr As DataRow

        Dim sSubject As String
        Dim sLocation As String
        Dim sDescription As String
        Dim iAllDayEvent As Integer
        Dim sCompany As String
        Dim lOrganizerKey As Long
        Dim dteStartDate As Date
        Dim dteEndDate As Date
        Dim sEmail As String
        Dim sContactName As String
        Dim sContactData As String
        Dim sProjectName As String
        Dim sProjectNumber As String
        Dim sDuration As String
        Dim sHours As String
        Dim sMinutes As String

        Dim ci As System.Globalization.CultureInfo = u.ci(s.Culture)

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", SqlDbType.Int, 16, lCalendarKey)
        dr = d.ExecuteDataRow("sptCalendarGet")

        ' No event row means nothing is sent.
        If Not d.Populated Then Return

        sSubject = u.OverrideNull(dr.Item("Subject"), "")
        sLocation = u.OverrideNull(dr.Item("Location"), "")
        sDescription = u.OverrideNull(dr.Item("Description"), "")

        iAllDayEvent = u.OverrideNull(dr.Item("AllDayEvent"), 0)
        sCompany = u.OverrideNull(dr.Item("CompanyName"), "")

        lOrganizerKey = u.OverrideNull(dr.Item("OrganizerKey"), 0)
        dteStartDate = dr.Item("EventStart")
        dteEndDate = dr.Item("EventEnd")

        sProjectName = u.OverrideNull(dr.Item("ProjectName"))
        sProjectNumber = u.OverrideNull(dr.Item("ProjectNumber"))

        ' Duration is taken from the stored start and end.
        Dim lMinutes As Long = DateDiff(DateInterval.Minute, dteStartDate, dteEndDate)
        Dim lDiff As TimeSpan = dteEndDate.Subtract(dteStartDate)

        ' Spans of more than 775 minutes are counted in days (calendar days between plus one); the
        ' hour/minute strings then hold fixed values.
        If lMinutes > 775 Then
            sDuration = DateDiff(DateInterval.Day, dteStartDate, dteEndDate) + 1
            sHours = "08"
            sMinutes = ":00"
            sHours = "1"
            sMinutes = "00"
        Else
            ' Shorter spans take hours and minutes from the TimeSpan, with minutes padded to two
            ' digits, so 1 hour 5 minutes reads "1 hours 05 minutes".
            sDuration = 1
            sHours = Format(dteStartDate, "HH")
            sMinutes = Format(dteStartDate, "mm")
            sHours = lDiff.Hours
            sMinutes = lDiff.Minutes
            If Len(sMinutes) = 1 Then
                sMinutes = "0" & sMinutes
            End If
        End If

        sHTML = "<body>" & _
                "<style>" & _
                "body{FONT: 10pt Verdana, Geneva, Arial, Helvetica, sans-serif}" & _
                "</style>"

        Select Case sType
            Case "Insert"
                sHTML &= "You have been invited to the following meeting. "
                sHTML &= "<br><br>"

            Case "Update"
                sHTML &= "The following meeting has been modified. "
                sHTML &= "<br><br>"

            Case "Delete"
                sHTML &= "The following meeting has been cancelled. "
                sHTML &= "<br><br>"
        End Select

        sHTML &= "<b>Subject:</b>  " & sSubject & "<br>"
        If Len(sLocation) > 0 Then sHTML &= "<b>Location: </b> " & sLocation & "<br>"
        If Len(sDescription) > 0 Then sHTML &= "<b>Description: </b> " & sDescription & "<br>"
        If Len(sProjectNumber) > 0 Then sHTML &= "<b>Project: </b> " & sProjectNumber & " - " & sProjectName & "<br>"

        ' Placeholder replaced for each recipient with the date in that recipient's zone.
        sHTML &= "[!EVENTTIME!]"

        If sType <> "Delete" Then
            If iAllDayEvent = 1 Then
                sHTML &= "<b>Duration: </b> All Day Event"
                sHTML &= "<br>"
            Else
                sHTML &= "<b>Duration: </b> " & sHours & " hours " & sMinutes & " minutes"
                sHTML &= "<br>"
            End If
        End If

        ' Contact details appear only when the company name is longer than one character.
        If Len(sCompany) > 1 Then
            sHTML &= "<b>Contact Information:</b><br>"
            sHTML &= "Company: " & sCompany & "<BR>"
            If Len(sContactName) > 0 Then
                sHTML &= "Contact: " & sContactName & "<BR>"
            End If
            If Len(sContactData) > 0 Then sHTML &= sContactData
        End If

        sHTML &= "<br><b>Attendees: </b><br>"
        Dim atv As DataView
        d.RemoveParameters()
        d.AddParameter("@CalendarKey", lCalendarKey)
        atv = d.ExecuteDataView("sptCalendarGetAttendees")
        ' The attendee list in the body leaves out the organizer.
        atv.RowFilter = " Entity <> 'Organizer' "
        For Each atv2 As DataRowView In atv
            sHTML &= u.OverrideNull(atv2.Item("ContactName")) & "<br>"
        Next

        If sType <> "Delete" Then
            sHTML &= "<br><a href=" & u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "calendar/calendar_approvals.aspx", "CalendarKey=" & lCalendarKey & "&Date=" & dteStartDate) & ">Click here to respond to this invitation.</a>"
        End If
        sHTML &= "<br><br>The attached ICS file can be used to import this event into your calendar software if it supports ICS file types."
        sHTML &= "</body>"

        ' The sender is the user's email, or the system address when the user has none.
        oSMTP.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))

        ' Cancellations go only to attendees already notified; other types go only to attendees
        ' not yet notified, excluding the organizer and groups.
        If sType = "Delete" Then
            atv.RowFilter = " Isnull(NoticeSent, 0) = 1 "

        Else

            atv.RowFilter = " Entity NOT IN ( 'Organizer', 'Group' ) AND  Isnull(NoticeSent, 0) = 0"

        End If

        Dim iTimeZoneIndex As Integer

        For Each dv2 As DataRowView In atv

            ' One message object is reused, so recipients and attachments are cleared for each
            ' attendee.
            oSMTP.Recipients.Clear()
            oSMTP.DropAttachments()

            sEmail = u.OverrideNull(dv2.Item("Email"))
            sContactName = u.OverrideNull(dv2.Item("ContactName"))

            ' A missing attendee zone falls back to the setting, or 35 when it is blank.
            iTimeZoneIndex = u.OverrideNull(dv2.Item("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35))

            Dim dte As Date = ToLocalTime(dteStartDate, iTimeZoneIndex, mlEventTimeZoneIndex, dteCalendarDate)

            Dim sDate As String
            ' All-day events show only the long date; timed events show the full date and time
            ' with the zone name.
            If iAllDayEvent = 1 Then
                sDate = Format(dte, ci.DateTimeFormat.LongDatePattern)
            Else
                sDate = Format(dte, ci.DateTimeFormat.FullDateTimePattern) & " " & TimeZoneName(iTimeZoneIndex)
            End If

            ' Attendees without a valid email address are skipped but still marked as notified
            ' below.
            If u.ValidateEMail(sEmail, "") Then

                With oSMTP

                    .AddTo(sEmail)

                    If iAllDayEvent = 1 Then
                        .SetHTMLBody(Replace(sHTML, "[!EVENTTIME!]", "<b>Date: </b> " & sDate & "<br>"))
                    Else
                        .SetHTMLBody(Replace(sHTML, "[!EVENTTIME!]", "<b>Date/Time: </b> " & sDate & "<br>"))

                    End If

                    .Subject = "Calendar Event Notification: " & sSubject & " " & sDate

                    Dim oICS As New GALTEVIO.Framework.Sync.ICS(d, s.SystemEmail("system@mail.example"), False)

                    ' The ICS file is built for this attendee's entity, and attached only when it
                    ' was built.
                    oICS.BuildICS(lCalendarKey, u.OverrideNull(dv2.Item("Entity")), u.OverrideNull(dv2.Item("EntityKey")), True, True)
                    If oICS.FileBuilt Then
                        .AddDataAttachment("Event" & lCalendarKey & ".ics", oICS.ICSData)
                    End If

                    .SendMail()

                End With

            End If

        Next

        ' Runs after the loop for every attendee except organizer and group rows, so the next
        ' update or cancellation selects recipients correctly.
        Dim sSQL2 As String = "UPDATE tCalendarAttendee SET NoticeSent = 1 WHERE CalendarKey = " & lCalendarKey
        sSQL2 &= " AND Entity NOT IN ( 'Organizer', 'Group' ) "
        d.RemoveParameters()

        d.ExecNonQuery(CommandType.Text, sSQL2, True)

    End Sub

    ''' <summary>
    ''' Joins the address lines with HTML breaks, skipping empty second and third lines, and ends
    ''' with "City, State PostalCode". It returns an empty string when the first line is empty.
    ''' </summary>
    Private Function FormatAddress(row As DataRow)

        If u.OverrideNull(row.Item("Address1")).Length = 0 Then
            Return ""
        End If

        Dim sHTML As Object = u.OverrideNull(row.Item("Address1"))
        If Len(u.OverrideNull(row.Item("Address2"))) > 0 Then
            sHTML &= "<br>" & u.OverrideNull(row.Item("Address2"))
        End If
        If Len(u.OverrideNull(row.Item("Address3"))) > 0 Then
            sHTML &= "<br>" & u.OverrideNull(row.Item("Address3"))
        End If
        sHTML &= "<br>" & u.OverrideNull(row.Item("City")) & ", " & u.OverrideNull(row.Item("State")) & " " & u.OverrideNull(row.Item("PostalCode"))

        Return sHTML

    End Function

End Class
End Namespace
