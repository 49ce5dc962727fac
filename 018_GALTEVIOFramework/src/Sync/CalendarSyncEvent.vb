' Wraps one calendar entry, activity, form, task or published event taken from a service response
' and renders it as iCalendar text. A constructor picks fields out of either an ASObject response
' or a DataRow, chosen by the event type, and fills eventData, eventDataRow, the key, UID and
' editLevel before marking the event loaded. icsText then hands eventDataRow to an ICS builder
' whose build method is chosen by the same event type, so the type given at construction must
' match the data passed in. getEventData reads single fields from eventData with a fallback.
Imports GALTEVIO.Framework.Sync
Imports com.TheSilentGroup.Fluorine

Namespace Sync

    Public Class CalendarSyncEvent
        ''' <summary>
        ''' Compared with the event's OrganizerKey to decide whether the caller may keep a full edit
        ''' level.
        ''' </summary>
        Private userKey As Long
        Private u As New Utilities
        Public eventType As enEventType = enEventType.calendar
        Public calendarKey As Long
        Public UID As String = ""
        ''' <summary>
        ''' Activities, forms and tasks always get 2; calendar and published events take the
        ''' response's value, capped at 1 when the user is not the organizer.
        ''' </summary>
        Public editLevel As Integer
        Public eventDataRow As DataRow
        Public errors As String = ""
        Public manageList As DataTable
        Public attendees As DataTable
        Public isPublic As Short
        Public actualFolderName As String = ""
        Public userCMFolderKey As Long
        Public userFolderName As String = ""
        Public attendeeStatus As Short
        Public organizerCalendars As DataTable
        Public userCalendars As DataTable
        Public actualFolderKey As Long

        ''' <summary>
        ''' A Nothing response leaves every field at its default and eventLoaded False. The forms
        ''' and tasks types match no case here, so they also stay unloaded.
        ''' </summary>
        Public Sub New(getEventResponse As ASObject, userKey As Long, Optional eventType As enEventType = enEventType.calendar, Optional dataRow As DataRow = Nothing)
            Me.userKey = userKey
            Me.eventType = eventType

            If getEventResponse IsNot Nothing Then
                Select Case eventType
                    Case enEventType.activity
                        eventData = u.getASObjectFromFirstRow(getEventResponse, "activity")
                        eventDataRow = u.getDataRow(getEventResponse, "activity")
                        errors = u.getResponseErrorMessage(getEventResponse)
                        editLevel = 2
                        calendarKey = u.OverrideBlank(eventData("ActivityKey"), 0)
                        UID = u.OverrideBlank(eventData("UID"))
                        _eventLoaded = True

                    Case enEventType.calendar, enEventType.publish

                        ' A published event arrives as the record itself with its row supplied by
                        ' the caller, so errors, manageList, attendees and the calendar tables
                        ' stay unset.
                        If eventType = enEventType.publish Then
                            eventData = getEventResponse
                            eventDataRow = dataRow
                        Else
                            ' A calendar response wraps the event as the first row of its "table"
                            ' element, alongside the related tables read below.
                            eventData = u.getASObjectFromFirstRow(getEventResponse, "table")
                            eventDataRow = u.getDataRow(getEventResponse, "table")
                            errors = u.getResponseErrorMessage(getEventResponse)
                            manageList = u.getDataTable(getEventResponse, "manageList")
                            attendees = u.getDataTable(getEventResponse, "attendees")
                            organizerCalendars = u.getDataTable(getEventResponse, "organizerCalendars")
                            userCalendars = u.getDataTable(getEventResponse, "userCalendars")
                        End If

                        editLevel = u.OverrideBlank(getEventResponse("editLevel"), 0)
                        ' Example: response editLevel 2, OrganizerKey 15, userKey 7 gives
                        ' Math.Min(2, 1) = 1; with OrganizerKey 7 it stays 2, and a level of 0
                        ' stays 0 either way.
                        If u.OverrideBlank(eventData("OrganizerKey"), 0) <> userKey Then editLevel = Math.Min(editLevel, 1)
                        calendarKey = u.OverrideBlank(eventData("CalendarKey"), 0)
                        UID = u.OverrideBlank(eventData("UID"))
                        ' These come from the response wrapper, whereas ActualFolderKey below is
                        ' read from the event record.
                        isPublic = u.OverrideBlank(getEventResponse("isPublic"), 0)
                        actualFolderName = u.OverrideBlank(getEventResponse("actualFolderName"))
                        userCMFolderKey = u.OverrideBlank(getEventResponse("userCMFolderKey"), 0)
                        actualFolderKey = u.OverrideBlank(eventData("ActualFolderKey"), 0)
                        userFolderName = u.OverrideBlank(getEventResponse("userFolderName"))
                        attendeeStatus = u.OverrideBlank(getEventResponse("attendeeStatus"), 0)
                        _eventLoaded = True

                End Select
            End If
        End Sub

        ''' <summary>
        ''' Only forms and tasks are handled here, so with the default calendar type nothing is
        ''' loaded; calendarKey holds the form or task key instead.
        ''' </summary>
        Public Sub New(getEventResponse As DataRow, userKey As Long, Optional eventType As enEventType = enEventType.calendar)
            Me.userKey = userKey
            Me.eventType = eventType
            If getEventResponse IsNot Nothing Then
                Select Case eventType
                    Case enEventType.forms
                        eventDataRow = getEventResponse
                        editLevel = 2
                        calendarKey = u.OverrideBlank(eventDataRow("FormKey"), 0)
                        UID = u.OverrideBlank(eventData("UID"))
                        _eventLoaded = True


                    Case enEventType.tasks
                        eventDataRow = getEventResponse
                        editLevel = 2
                        calendarKey = u.OverrideBlank(eventDataRow("TaskKey"), 0)
                        UID = u.OverrideBlank(eventData("UID"))
                        _eventLoaded = True

                End Select
            End If
        End Sub

        Private _eventData As ASObject
        Public Property eventData As ASObject
            Get
                ' Returning a fresh empty ASObject when unset lets field lookups run without a
                ' Nothing check, but anything written into that returned object is lost on the
                ' next read.
                If _eventData Is Nothing Then
                    Return New ASObject
                Else
                    Return _eventData
                End If
            End Get
            Set(value As ASObject)
                _eventData = value
            End Set
        End Property

        ''' <summary>
        ''' Converted again on every read; Nothing for published, activity, form and task events,
        ''' because only the calendar path sets attendees.
        ''' </summary>
        Public ReadOnly Property attendeesArray As Array
            Get
                If attendees Is Nothing Then
                    Return Nothing
                Else
                    Return u.getArrayFromDataTable(attendees)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Set only at the end of a matched case, so an unmatched type or a Nothing input leaves it
        ''' False.
        ''' </summary>
        Private _eventLoaded As Boolean
        Public ReadOnly Property eventLoaded As Boolean
            Get
                Return _eventLoaded
            End Get
        End Property


        Public Function icsText(d As DAL, systemEmail As String, Optional ByVal beginTag As Boolean = True, Optional ByVal endTag As Boolean = True, _
                Optional includeRecurrenceID As Boolean = True, Optional appendKeyToUID As Boolean = False, Optional CMFolderKey As Long = -1, _
                Optional ByRef parentEvent As CalendarSyncEvent = Nothing, Optional RequestSource As String = "", _
                Optional forceICSTimeZone As Boolean = False, _
                Optional noTimeZoneBlock As Boolean = False, _
                Optional includeAttendees As Boolean = True, _
                Optional includeReminderTime As Boolean = True, _
                Optional calendarFeed As Boolean = False, _
                Optional noTZID As Boolean = False, _
                Optional includeDescription As Boolean = False) As String
            ' Only includeRecurrenceID and appendKeyToUID configure the builder itself. Activity,
            ' form and task output uses just beginTag and endTag; every other option reaches only
            ' BuildICS.
            If eventDataRow Is Nothing Then Return ""
            Dim ics As New ICS(d, systemEmail)
            With ics
                .includeRecurrenceID = includeRecurrenceID
                .appendKeyToUID = appendKeyToUID

            End With


            Select Case eventType
                Case enEventType.activity
                    Return ics.BuildActivityICS(eventDataRow, beginTag, endTag)
                Case enEventType.forms
                    Return ics.BuildFormICS(eventDataRow, beginTag, endTag)
                Case enEventType.tasks
                    Return ics.BuildTaskICS(eventDataRow, beginTag, endTag)
                Case Else
                    ' Without a parent event the set start defaults to 1/1/1900; otherwise the
                    ' parent's EventStart is used. parentEvent is passed ByRef but only read.
                    Dim currSetStartDate As Date = #1/1/1900#
                    If parentEvent IsNot Nothing Then currSetStartDate = parentEvent.eventData("EventStart")
                    'this ICS includes recurring events, if this event is one (parent or child) it includes all instances.
                    'No need to resync recurring event children
                    Return ics.BuildICS(eventDataRow, beginTag, endTag, -1, CMFolderKey, currSetStartDate, RequestSource, forceICSTimeZone, noTimeZoneBlock, includeAttendees, includeReminderTime, calendarFeed, noTZID, includeDescription)

            End Select
        End Function

        ''' <summary>
        ''' The overload is picked by the fallback's type: this one needs an explicit Long fallback,
        ''' while the String one defaults to an empty string.
        ''' </summary>
        Public Function getEventData(fieldName As String, overrideValue As Long) As Long
            Return u.OverrideBlank(eventData(fieldName), overrideValue)
        End Function

        Public Function getEventData(fieldName As String, Optional overrideValue As String = "") As String
            Return u.OverrideBlank(eventData(fieldName), overrideValue)
        End Function

        ''' <summary>
        ''' calendar is the default for both constructors; publish is handled only by the ASObject
        ''' constructor and shares the calendar build path.
        ''' </summary>
        Public Enum enEventType
            calendar = 1
            activity = 2
            forms = 3
            tasks = 4
            publish = 5
        End Enum


    End Class
End Namespace
