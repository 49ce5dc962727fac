' Flattens one parsed calendar event, from either DDay.iCal or the PDI library, into public fields
' for times, reminder, free/busy, privacy, recurrence, exception dates and attendees, and carries
' the ISyncItem bookkeeping properties. The constructor stores the time-zone index and the
' pullCalendar and VSACustomization flags first, then casts the event by parser component and
' calls the matching loadProperties overload, which reads those flags. Both overloads reduce the
' first recurrence rule to freq, interval, end type, position fields and weekday flags set through
' setDayOfWeek. Attendees sit in a hashtable keyed by email, so repeated addresses collapse to one
' entry.
Imports EWSoftware.PDI
Imports EWSoftware.PDI.Objects
Imports EWSoftware.PDI.Parser
Imports EWSoftware.PDI.Properties
Imports DDay.iCal
Imports DDay.iCal.DataTypes
Imports DDay.iCal.Components
Imports DDay.iCal.Serialization

Imports GALTEVIO.Framework.Sync

Namespace Sync
Public Class icsParserEventProperties
	Implements ISyncItem

	Private u As New Utilities
	''' <summary>
	''' Index handed to the Utilities time conversions; 35 is used when the caller supplies none.
	''' </summary>
	Private timeZoneIndex As Integer = 35
	Private pullCalendar As Boolean = False
	Private VSACustomization As Boolean = False

	Public eventStart As Date
	Public eventEnd As Date
	Public allDay As Short
	Public location As String = ""
	Public subject As String = ""
	Public UID As String = ""				'	iCalendar UID
	Public GoogleUID As String = ""			'	Google Calendar UID
	Public reminderAction As String = ""
	''' <summary>
	''' Minutes before eventStart at which the first alarm fires.
	''' </summary>
	Public reminderTime As Long				'	In minutes
	Public recurring As Short
	Public recurringCount As Integer
	Public recurringEndType As String = ""
	''' <summary>
	''' Left untyped, so it stays Nothing unless a rule has an end date.
	''' </summary>
	Public recurringEndDate
	Public freq As String = ""				'	DAILY | WEEKLY | MONTHLY | YEARLY
	Public interval As Integer
	Public bySetPos As Integer
	Public byMonth As Integer
	Public byMonthDay As Integer
	''' <summary>
	''' Weekday flags su through sa are set to 1 by setDayOfWeek and never reset to 0.
	''' </summary>
	Public su As Short
	Public mo As Short
	Public tu As Short
	Public we As Short
	Public th As Short
	Public fr As Short
	Public sa As Short
	Public originalStart
	Public originalEnd
	Public sequence As Integer
	Public description As String = ""
	''' <summary>
	''' 1 means free and 3 means busy; it stays 0 when the DDay transparency matches neither case.
	''' </summary>
	Public showTimeAs As Short
	Public parentApplicationItemKey As Long = 0
	Public lastModified As Date
	Public dateCreated As Date
	Public deleted As Integer
	Public isPrivate As Integer = 0			'	For Google Contacts
	''' <summary>
	''' exDate is a pipe-joined string filled only from PDI events, while exDateList is filled only
	''' from DDay events.
	''' </summary>
	Public exDate As String = ""			'	For Google Contacts
	Public exDateList As Array
	Public blockOutOnSchedule As Integer = 0
	Public organizerTimeZoneIndex As Integer
	Public isAttendee As Integer = 0		'	Used for Google Calendar
	Public organizerKey As Integer = 0		'	Used for Google Calendar
	Public organizerEmail As String = ""
	Public existingAttendees As Array
	Public userCMFolderKey As Long = 0		'	Used for Google Calendar secondary calendars (UserCMCalendars)
	Public attendeeStatus As Integer = 2
	Public modifiedOccurrences As Integer = 0
	Public deletedOccurrences As Integer = 0
	Private _attendees As Hashtable = New Hashtable

	Private _ApplicationItemKey As Long = 0
	Private _dataStoreItemID As String = ""
	Private _itemAction As String = ""
	Private _lastSync As Date
	Private _exchangeInstanceType As Integer = 0

	' **********************************************************************************
	'   Procedure:	Class_Initialize
	'   Purpose:	What should this Class Do when it get created
	' **********************************************************************************
	Sub New()

	End Sub

	' **********************************************************************************
	'   Procedure:	Class_Initialize
	'   Purpose:	What should this Class Do when it get created
	' **********************************************************************************
	Sub New(ByRef calEvent As Object, Optional ByVal component As icsParser.PARSER_COMPONENT = icsParser.PARSER_COMPONENT.DDAY, Optional ByVal timeZoneIndex As Integer = 35, Optional ByVal pullCalendar As Boolean = False, Optional ByVal VSACustomization As Boolean = False)
		' These must be stored before loadProperties runs, because it reads all three.
		Me.timeZoneIndex = timeZoneIndex
		Me.pullCalendar = pullCalendar
		Me.VSACustomization = VSACustomization
		If component = icsParser.PARSER_COMPONENT.DDAY Then
			' calEvent must be the type that matches component; otherwise this conversion throws
			' InvalidCastException.
			Dim iCalEvent As [Event] = calEvent
			loadProperties(iCalEvent)
		Else
			Dim vCalEvent As VEvent = calEvent
			loadProperties(vCalEvent)
		End If
	End Sub

	' **********************************************************************************
	'   Property:	attendees
	'   Purpose:	Returns an array of attendees in the event
	' **********************************************************************************
	Public ReadOnly Property attendees As Array
		Get
			Dim myArray As New ArrayList
			' Hashtable enumeration order is unspecified, so attendees need not come back in the
			' order they were added.
			Dim i As IDictionaryEnumerator = _attendees.GetEnumerator()
			Do While i.MoveNext()
				Dim tempItem As DictionaryEntry = i.Current
				myArray.Add(tempItem.Value)
			Loop
			Return myArray.ToArray
		End Get
	End Property

#Region " Attendee Property "

	' **********************************************************************************
	'   Sub:	addAttendee
	' **********************************************************************************
	Public Sub addAttendee(ByVal email As String)
		' The key lookup is case-sensitive, so addresses that differ only in case are both kept.
		If Not _attendees.Contains(email) Then
			_attendees.Add(email, email)
		End If
	End Sub

	' **********************************************************************************
	'   Sub:	removeAttendee
	' **********************************************************************************
	Public Sub removeAttendee(ByVal email As String)
		If _attendees.Contains(email) Then
			_attendees.Remove(email)
		End If
	End Sub

#End Region


#Region " ISyncItem Implementation "

	Public Property applicationItemKey As Long Implements ISyncItem.applicationItemKey
		Set(value As Long)
			_ApplicationItemKey = value
		End Set
		Get
			Return _ApplicationItemKey
		End Get
	End Property

	Public Property dataStoreItemID As String Implements ISyncItem.dataStoreItemID
		Set(value As String)
			_dataStoreItemID = value
		End Set
		Get
			Return _dataStoreItemID
		End Get
	End Property

	Public Property itemAction As String Implements ISyncItem.itemAction
		Set(value As String)
			_itemAction = value
		End Set
		Get
			Return _itemAction
		End Get
	End Property

	Public Property lastSync As Date Implements ISyncItem.lastSync
		Set(value As Date)
			_lastSync = value
		End Set
		Get
			Return _lastSync
		End Get
	End Property

	Public Property exchangeInstanceType As Integer Implements ISyncItem.exchangeInstanceType
		Set(value As Integer)
			_exchangeInstanceType = value
		End Set
		Get
			Return _exchangeInstanceType
		End Get
	End Property

#End Region

	' **********************************************************************************
	'   Sub:		loadProperties
	' **********************************************************************************
	Private Sub loadProperties(ByRef iCalEvent As [Event])
		Dim vEvent As [Event]
		vEvent = iCalEvent
		With vEvent
			subject = u.OverrideBlank(.Summary)
			If pullCalendar = True Then
				Try
					' Any failure while reading the class, such as a missing CLASS property,
					' leaves isPrivate at 0.
					isPrivate = setPrivate(iCalEvent.Class.Value)
				Catch ex As Exception

				End Try
				' Replace is case-sensitive here, so only a lower-case "mailto:" prefix is removed
				' from the organizer.
				If VSACustomization = True AndAlso iCalEvent.Organizer IsNot Nothing Then organizerEmail = u.OverrideBlank(iCalEvent.Organizer.Value).Replace("mailto:", "")
			End If
			If .Duration IsNot Nothing Then
				' An event lasting one day or more becomes all-day. Both ends are taken at
				' midnight and converted to UTC, and the end is pulled back one minute, so a 3
				' June event ending at midnight on 4 June ends at 23:59 on 3 June before
				' conversion.
				If .Duration.Value.Days >= 1 Then
					allDay = 1
					eventStart = u.ToUTCTime(.DTStart.Date, timeZoneIndex)
					eventEnd = u.ToUTCTime(.DTEnd.Date, timeZoneIndex)
					eventEnd = eventEnd.AddMinutes(-1)
				End If
			End If
			' Both branches on the trailing Z do the same thing; under pullCalendar only, a DTEnd
			' that cannot be read gives a zero-length event.
			If allDay <> 1 Then
				If pullCalendar = True Then
					If u.OverrideBlank(iCalEvent.DTStart.ContentLine.Value).EndsWith("Z") Then
						eventStart = .DTStart.UTC
						Try
							eventEnd = .DTEnd.UTC
						Catch ex As Exception
							eventEnd = eventStart
						End Try
					Else
						eventStart = .DTStart.UTC
						Try
							eventEnd = .DTEnd.UTC
						Catch ex As Exception
							eventEnd = eventStart
						End Try
					End If
				Else
					eventStart = .DTStart.UTC
					eventEnd = .DTEnd.UTC
				End If
			End If
			location = u.OverrideBlank(.Location)
			Select Case .Transp
				Case Transparency.Opaque
					showTimeAs = 3 ' VBusy
				Case Transparency.Transparent
					showTimeAs = 1	'	VFree
			End Select
			If Not .UID Is Nothing Then UID = .UID.ToString
			sequence = .Sequence
			If Not .Description Is Nothing Then description = .Description.ToString
			If .Alarms.Count > 0 Then
				Dim t As Trigger = .Alarms(0).Trigger
				If Not t Is Nothing Then
					reminderAction = .Alarms(0).Action
					' The trigger offset is negated into positive minutes. A trigger of -PT15M
					' gives -9,000,000,000 ticks / 600,000,000 = -15, stored as 15.
					reminderTime = (CType(t.Duration, TimeSpan).Ticks / Math.Max(TimeSpan.TicksPerMinute, 1)) * -1
				End If
			End If
			If Not .Recurrence_ID Is Nothing Then originalStart = .Recurrence_ID.UTC
			' A missing Created or Last_Modified keeps its own default; each is read separately.
			Try
				dateCreated = .Created.Date
			Catch ex As Exception

			End Try
			Try
				lastModified = .Last_Modified.Date
			Catch ex As Exception

			End Try
			' Only the first RRULE is used; any further rules are ignored.
			If .RRule IsNot Nothing Then
				If .RRule.Length > 0 Then
					Dim r As RecurrencePattern = .RRule(0)
					If Not r Is Nothing Then
						Select Case r.Frequency
							Case FrequencyType.Daily
								freq = "DAILY"
							Case FrequencyType.Weekly
								freq = "WEEKLY"
							Case FrequencyType.Monthly
								freq = "MONTHLY"
							Case FrequencyType.Yearly
								freq = "YEARLY"
						End Select
						' Frequencies other than these four leave freq empty, so recurring stays 0
						' and the rest of the rule is skipped.
						If freq.Length > 0 Then
							recurring = 1
							' COUNT takes precedence over UNTIL when both are present.
							If r.Count > 0 Then
								recurringCount = r.Count
								recurringEndType = "Occurence"
							Else
								If Not r.Until Is Nothing Then
									If pullCalendar = True Then
										Dim cLine As String = u.OverrideBlank(r.ContentLine.Value)
										Dim mLoc As Integer = cLine.ToUpper.IndexOf("UNTIL")
										' A "T" found after the six characters of "UNTIL=" marks
										' an end value with a time. For UNTIL=20240630T120000Z the
										' end is converted to local time with timeZoneIndex, and
										' DateValue then drops the time part.
										If cLine.IndexOf("T", mLoc + 6) > -1 Then
											'	Date has a time in it, so convert it to local time
											Try
												' The Z test covers the whole rule line, not just
												' the UNTIL value.
												If cLine.Contains("Z") Then
													recurringEndDate = DateValue(u.ToLocalTime(r.Until.UTC, timeZoneIndex, -1, #1/1/1900#, False))
												Else
													recurringEndDate = DateValue(u.ToLocalTime(r.Until.Date, timeZoneIndex, -1, #1/1/1900#, False))
												End If
											Catch ex As Exception
												recurringEndDate = r.Until.Date
											End Try
										Else
											recurringEndDate = r.Until.Date
										End If
									Else
										recurringEndDate = r.Until.Date
									End If
									recurringEndType = "Date"
								Else
									recurringEndType = "NoEndDate"
								End If
							End If
							interval = r.Interval
							Select Case r.Frequency
								Case FrequencyType.Weekly
									' eventStart is already UTC, so this fallback takes the
									' weekday of the UTC start.
									If r.ByDay.Count > 0 Then
										For h As Integer = 0 To r.ByDay.Count - 1
											setDayOfWeek(r.ByDay(h).DayOfWeek)
										Next
									Else
										setDayOfWeek(eventStart.DayOfWeek)
									End If
								Case FrequencyType.Monthly
									' BYMONTHDAY wins. Otherwise the position comes from BYSETPOS
									' or from the number in front of BYDAY: BYDAY=2TU gives
									' bySetPos 2 and tu 1, while BYDAY=TU;BYSETPOS=-1 gives -1.
									If r.ByMonthDay.Count > 0 Then
										byMonthDay = r.ByMonthDay(0)
									Else
										If r.ByDay.Count > 0 Then
											'	http://www.ietf.org/rfc/rfc2445.txt
											If r.BySetPos.Count > 0 Then
												bySetPos = r.BySetPos(0)
											Else
												bySetPos = r.ByDay(0).Num
											End If
											For h As Integer = 0 To r.ByDay.Count - 1
												setDayOfWeek(r.ByDay(h).DayOfWeek)
											Next
										Else
											' BYSETPOS without BYDAY takes its weekday from the
											' start date.
											If r.BySetPos.Count > 0 Then
												bySetPos = r.BySetPos(0)
												setDayOfWeek(eventStart.DayOfWeek)
											End If
										End If
									End If
								Case FrequencyType.Yearly
									If r.ByDay.Count > 0 Then
										If r.BySetPos.Count > 0 Then
											bySetPos = r.BySetPos(0)
										Else
											bySetPos = r.ByDay(0).Num
										End If
										For h As Integer = 0 To r.ByDay.Count - 1
											setDayOfWeek(r.ByDay(h).DayOfWeek)
										Next
										If r.ByMonth.Count > 0 Then byMonth = r.ByMonth(0)
									Else
										' A plain yearly rule falls back to the start's month and
										' day, so a rule with no BY parts, starting 14 March,
										' gives byMonth 3 and byMonthDay 14.
										If r.ByMonth.Count > 0 Then
											byMonth = r.ByMonth(0)
										Else
											byMonth = eventStart.Month
										End If
										If r.ByMonthDay.Count > 0 Then
											byMonthDay = r.ByMonthDay(0)
										Else
											byMonthDay = eventStart.Day
										End If
									End If
							End Select
						End If
					End If
				End If
			End If

			If Not .ExDate Is Nothing Then
				If .ExDate.Length > 0 Then
					Dim tempArray As New ArrayList
					For i As Integer = 0 To .ExDate.Length - 1
						Dim r As RecurrenceDates
						r = .ExDate(i)
						If Not r.Periods Is Nothing Then
							If r.Periods.Count > 0 Then
								' Only the first period of each EXDATE property is kept, so
								' several dates listed in one property yield a single entry.
								tempArray.Add(r.Periods(0).StartTime.UTC)
							End If
						End If
					Next
					exDateList = tempArray.ToArray
				End If
			End If

			If Not .Attendee Is Nothing Then
				If .Attendee.Length > 0 Then
					For h As Integer = 0 To .Attendee.Length - 1
						Dim item As String = u.OverrideBlank(.Attendee(h).Value)
						If item.Length > 7 Then
							If item.ToUpper.Substring(0, 7) = "MAILTO:" Then
								item = item.Substring(7)
							End If
							If item.Length > 0 Then addAttendee(item)
						End If
					Next
				End If
			End If

		End With
	End Sub

	' **********************************************************************************
	'   Sub:		loadProperties
	' **********************************************************************************
	Private Sub loadProperties(ByRef vCalEvent As VEvent)
		Dim vEvent As VEvent
		vEvent = vCalEvent
		With vEvent
			subject = u.OverrideBlank(.Summary.Value)
			eventStart = .StartDateTime.UtcDateTime
			eventEnd = .EndDateTime.UtcDateTime
			lastModified = .LastModified.UtcDateTime
			' DateDiff counts hour boundaries crossed, so 00:00 to 00:00 the next day gives 24 and
			' the end becomes 23:59. Unlike the DDay overload, times are not reset to midnight,
			' and any span of 24 hours or more counts.
			If DateDiff(DateInterval.Hour, eventStart, eventEnd) >= 24 Then
				allDay = 1
				eventEnd = eventEnd.AddMinutes(-1)
			End If
			location = u.OverrideBlank(.Location.Value)
			If .Transparency.IsTransparent = True Then
				showTimeAs = 1	'	VFree
			Else
				showTimeAs = 3 	' VBusy
			End If
			If Not .UniqueId Is Nothing Then UID = .UniqueId.Value
			isPrivate = setPrivate(.Classification.Value)
			' Each UTC date is converted to text and joined with "|", giving for example "d1|d2".
			For i As Integer = 0 To .ExceptionDates.Count - 1
				If i > 0 Then exDate &= "|"
				exDate &= .ExceptionDates(i).UtcDateTime
			Next
			sequence = .Sequence.Value
			description = .Description.Value
			If .Alarms.Count > 0 Then
				Dim t As TriggerProperty = .Alarms(0).Trigger
				If Not t Is Nothing Then
					' Minutes from trigger time to start: a trigger at 08:45 for a 09:00 start
					' gives 15. A negative result or a missing value becomes 0, and anything above
					' 20160 minutes (14 days) is capped there.
					reminderTime = DateDiff(DateInterval.Minute, t.UtcDateTime, eventStart)
					If (reminderTime < 0) Or (t.Value Is Nothing) Then
						reminderTime = 0
					ElseIf (reminderTime > 20160) Then
						reminderTime = 20160
					End If
				End If
			End If
			If Not .RecurrenceId.Value Is Nothing Then originalStart = .RecurrenceId.UtcDateTime
			If Not .RecurrenceRules Is Nothing Then
				If .RecurrenceRules.Count > 0 Then
					Dim r As Recurrence = .RecurrenceRules(0).Recurrence
					If Not r Is Nothing Then
						Select Case r.Frequency
							Case RecurFrequency.Daily
								freq = "DAILY"
							Case RecurFrequency.Weekly
								freq = "WEEKLY"
							Case RecurFrequency.Monthly
								freq = "MONTHLY"
							Case RecurFrequency.Yearly
								freq = "YEARLY"
						End Select
						If freq.Length > 0 Then
							recurring = 1
							' Unbounded rules report RecurUntil as Date.MaxValue, so that value
							' means no end date.
							If r.MaximumOccurrences > 0 Then
								recurringCount = r.MaximumOccurrences
								recurringEndType = "Occurence"
							Else
								If r.RecurUntil <> Date.MaxValue Then
									recurringEndDate = r.RecurUntil
									recurringEndType = "Date"
								Else
									recurringEndType = "NoEndDate"
								End If
							End If
							interval = r.Interval
							Select Case r.Frequency
								Case RecurFrequency.Weekly
									If r.ByDay.Count > 0 Then
										For h As Integer = 0 To r.ByDay.Count - 1
											setDayOfWeek(r.ByDay(h).DayOfWeek)
										Next
									Else
										setDayOfWeek(eventStart.DayOfWeek)
									End If
								Case RecurFrequency.Monthly
									If r.ByMonthDay.Count > 0 Then
										byMonthDay = r.ByMonthDay(0)
									Else
										If r.ByDay.Count > 0 Then
											' An ordinal-free BYDAY such as TU reports Instance 0,
											' which becomes 1. This overload never reads BYSETPOS
											' when BYDAY is present.
											bySetPos = r.ByDay(0).Instance
											If bySetPos = 0 Then bySetPos = 1
											For h As Integer = 0 To r.ByDay.Count - 1
												setDayOfWeek(r.ByDay(h).DayOfWeek)
											Next
										Else
											If r.BySetPos.Count > 0 Then
												bySetPos = r.BySetPos(0)
												setDayOfWeek(eventStart.DayOfWeek)
											End If
										End If
									End If
								Case RecurFrequency.Yearly
									If r.ByDay.Count > 0 Then
										' The same rule as for monthly: a missing ordinal becomes
										' 1, and the month is set only when BYMONTH is present.
										bySetPos = r.ByDay(0).Instance
										If bySetPos = 0 Then bySetPos = 1
										For h As Integer = 0 To r.ByDay.Count - 1
											setDayOfWeek(r.ByDay(h).DayOfWeek)
										Next
										If r.ByMonth.Count > 0 Then byMonth = r.ByMonth(0)
									Else
										If r.ByMonth.Count > 0 Then
											byMonth = r.ByMonth(0)
										Else
											byMonth = eventStart.Month
										End If
										If r.ByMonthDay.Count > 0 Then
											byMonthDay = r.ByMonthDay(0)
										Else
											byMonthDay = eventStart.Day
										End If
									End If
							End Select
						End If
					End If
				End If
			End If
		End With
	End Sub

	' **********************************************************************************
	'   Function:	setDayOfWeek
	'   Purpose:	Flag true/false each day of the week
	' **********************************************************************************
	Private Sub setDayOfWeek(ByVal weekday As DayOfWeek)
		' Flags accumulate across calls, so a BYDAY of MO,WE,FR leaves mo, we and fr at 1.
		Select Case weekday
			Case DayOfWeek.Sunday
				su = 1
			Case DayOfWeek.Monday
				mo = 1
			Case DayOfWeek.Tuesday
				tu = 1
			Case DayOfWeek.Wednesday
				we = 1
			Case DayOfWeek.Thursday
				th = 1
			Case DayOfWeek.Friday
				fr = 1
			Case DayOfWeek.Saturday
				sa = 1
		End Select
	End Sub

	' **********************************************************************************
	'   Function:	setPrivate
	'   Purpose:	Flag true/false if field equal "private"
	' **********************************************************************************
	Private Function setPrivate(ByVal value As String) As Integer
		' The comparison ignores case: "PRIVATE" gives 1, while "CONFIDENTIAL" or "PUBLIC" gives
		' 0.
		If value.ToString.ToLower = "private" Then
			Return 1
		Else
			Return 0
		End If
	End Function

End Class
End Namespace
