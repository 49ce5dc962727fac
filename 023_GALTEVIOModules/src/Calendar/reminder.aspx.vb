' Shows a reminder for one calendar meeting or activity and records whether the user dismissed or
' snoozed it. On first load it reads the event's identifiers and display text from the query
' string. On postback it reads the same values from posted form fields, calls
' sptCalendarReminderUpdate with the chosen action, and queues scripts that update the opener's
' reminder list and close the window. Every path ends by writing all values back as hidden fields,
' because each postback reads them from those fields.
Imports System.Data
Namespace Calendar
Partial Class reminder
	Inherits GALTEVIO.Framework.Page

	Const ENTITY_CALENDAR As String = "tCalendar"
	Const ENTITY_ACTIVITY As String = "tActivity"
	Protected entity As String = ""
	Protected entityKey As Long
	Protected uid As String = ""
	Protected userKey As Long
	Protected subject As String = ""
	Protected startTime As String = ""
	Protected location As String = ""
	''' <summary>
	''' Filled from the OverrideBlank results, so the posted text must convert to a Short.
	''' </summary>
	Protected eventMonth, eventDay, eventYear As Short
	Protected type As String = "Meeting"
	Protected openAction As String = ""

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim iDismissed As Short
		Dim iSnooze As Long
		InitPage()
		If Not IsPostBack Then
			entityKey = u.OverrideBlank(QS("EntityKey"))
			entity = u.OverrideBlank(QS("entity"), "tCalendar")
			userKey = u.OverrideBlank(QS("userKey"))
			uid = u.OverrideBlank(QS("uid"))
			' Subject and location go through u.ToHTML only on first load; the postback branch
			' reads them back from the hidden fields as posted.
			subject = u.ToHTML(u.OverrideBlank(QS("subject")), Server)
			startTime = u.OverrideBlank(QS("startTime"))
			location = u.ToHTML(u.OverrideBlank(QS("location")), Server)
			eventMonth = u.OverrideBlank(QS("eventMonth"))
			eventDay = u.OverrideBlank(QS("eventDay"))
			eventYear = u.OverrideBlank(QS("eventYear"))
		Else
			GetButton("Save")
			entityKey = u.OverrideBlank(Request.Form("EntityKey"))
			entity = u.OverrideBlank(Request.Form("entity"), "tCalendar")
			userKey = u.OverrideBlank(Request.Form("userKey"))
			uid = u.OverrideBlank(Request.Form("uid"))
			subject = u.OverrideBlank(Request.Form("subject"))
			startTime = u.OverrideBlank(Request.Form("startTime"))
			location = u.OverrideBlank(Request.Form("location"))
			eventMonth = u.OverrideBlank(Request.Form("eventMonth"))
			eventDay = u.OverrideBlank(Request.Form("eventDay"))
			eventYear = u.OverrideBlank(Request.Form("eventYear"))
			' A postback from any other button leaves both values at 0, and the update below still
			' runs with them.
			Select Case msCommandButton
				Case "Dismiss"
					'dismiss
					iDismissed = 1
					' Dismiss sends -1 as the snooze value, so the list script receives
					' "uid|1|-1".
					iSnooze = -1
				Case "Snooze"
					'snooze
					iDismissed = 0
					' The posted snooze value is a minute count from the reminderDD options, so
					' choosing 15 minutes gives "uid|0|15".
					iSnooze = u.OverrideBlank(Request.Form("snooze"))
			End Select
			d.RemoveParameters()
			d.AddParameter("@Entity", entity)
			d.AddParameter("@EntityKey", entityKey)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@EventMonth", eventMonth)
			d.AddParameter("@EventDay", eventDay)
			d.AddParameter("@EventYear", eventYear)
			d.AddParameter("@Dismissed", iDismissed)
			d.AddParameter("@Snooze", iSnooze)
			d.ExecNonQuery("sptCalendarReminderUpdate")
			' The payload is uid, dismissed flag and snooze minutes joined by "|", in that order.
			AddListItemChangeScript("mainCalendarReminder", uid & "|" & iDismissed.ToString & "|" & iSnooze.ToString)
			AddCloseScript()
		End If
		ctlFormButtons.AddButton("Dismiss")
		ctlFormButtons2.AddButton("Snooze")
		' An entity other than these two keeps the default type "Meeting" and an empty openAction.
		Select Case entity
			Case "tCalendar"
				type = "Meeting"
				openAction = "mainCalendarEdit|" & entityKey
			Case "tActivity"
				type = "Activity"
				openAction = "cmActivityEdit|" & entityKey
		End Select
		' These hidden field names must match the Request.Form keys read in the postback branch,
		' or the values are lost on the next submit.
		AddField("entity", entity)
		AddField("EntityKey", entityKey.ToString)
		AddField("userKey", userKey.ToString)
		AddField("uid", uid)
		AddField("subject", subject)
		AddField("startTime", startTime)
		AddField("location", location)
		AddField("eventMonth", eventMonth.ToString)
		AddField("eventDay", eventDay.ToString)
		AddField("eventYear", eventYear.ToString)
	End Sub
	
	''' <summary>
	''' Builds the snooze options, where each option value is a number of minutes; for example 1440
	''' = 24 × 60 is shown as 1 day and 720 as 0.5 days.
	''' </summary>
	Protected Function reminderDD() As String
		Dim s As String = ""
		s &= "<option value='5'>5 minutes</option>"
		s &= "<option value='10'>10 minutes</option>"
		s &= "<option value='15'>15 minutes</option>"
		s &= "<option value='30'>30 minutes</option>"
		s &= "<option value='60'>1 hour</option>"
		s &= "<option value='120'>2 hours</option>"
		s &= "<option value='180'>3 hours</option>"
		s &= "<option value='240'>4 hours</option>"
		s &= "<option value='300'>5 hours</option>"
		s &= "<option value='360'>6 hours</option>"
		s &= "<option value='420'>7 hours</option>"
		s &= "<option value='480'>8 hours</option>"
		s &= "<option value='540'>9 hours</option>"
		s &= "<option value='600'>10 hours</option>"
		s &= "<option value='660'>11 hours</option>"
		s &= "<option value='720'>0.5 days</option>"
		s &= "<option value='1080'>18 hours</option>"
		s &= "<option value='1440'>1 day</option>"
		s &= "<option value='2880'>2 days</option>"
		s &= "<option value='4320'>3 days</option>"
		s &= "<option value='5760'>4 days</option>"
		s &= "<option value='7200'>5 days</option>"
		s &= "<option value='8640'>6 days</option>"
		s &= "<option value='10080'>1 week</option>"
		s &= "<option value='20160'>2 weeks</option>"
		Return s
	End Function
End Class
End Namespace
