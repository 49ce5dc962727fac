''' <summary>
''' Exercises the calendar code end to end: the ICS writer and parser on hand-built DataTable rows,
''' the New York zone conversions in Utilities, weekly recurrence expansion across a daylight
''' change, day rendering under a day-first culture, and two contact-sync field transfers reached
''' through reflection. Tests that touch application state open it with WebContext.Begin and clear
''' the keys they set with WebContext.End in Finally. The shared xUnit collection keeps these tests
''' from running in parallel with other classes that use the same context. Event times in the rows
''' are UTC, and each expected local value comes from subtracting the New York offset.
''' </summary>
<Collection("web context")>
Public Class CalendarTests

    ''' <summary>The position of America/New_York among the system zones, which is its index here.</summary>
    Private Shared Function NewYorkIndex() As Integer
        ' FindIndex returns -1 when the host has no zone with this id, and the assertion turns
        ' that into a readable failure instead of a later out-of-range index.
        Dim index As Integer = TimeZoneInfo.GetSystemTimeZones().ToList().FindIndex(Function(z) z.Id = "America/New_York")
        Assert.True(index >= 0, "no tzdata for America/New_York")
        Return index
    End Function

    <Fact>
    Public Sub IcsWriter_WritesEventRowAsUtcVEvent()
        ' Only the columns the writer reads are added, and integer columns left unset stay DBNull,
        ' so this test also covers a row whose TimeZoneIndex, ParentKey and ReminderTime are null.
        Dim table As New DataTable()
        For Each name As String In {"CalendarKey", "TimeZoneIndex", "Recurring", "AllDayEvent", "ParentKey", "Sequence", "ShowTimeAs", "ReminderTime", "ByMonth", "ByMonthDay", "Interval"}
            table.Columns.Add(name, GetType(Integer))
        Next
        For Each name As String In {"EventStart", "EventEnd", "DateCreated", "LastModified", "OriginalStart"}
            table.Columns.Add(name, GetType(DateTime))
        Next
        For Each name As String In {"Location", "Subject", "Description", "UID", "Freq"}
            table.Columns.Add(name, GetType(String))
        Next
        Dim row As DataRow = table.NewRow()
        row("CalendarKey") = 7 : row("Recurring") = 0 : row("AllDayEvent") = 0 : row("Sequence") = 2 : row("ShowTimeAs") = 1
        row("EventStart") = New DateTime(2024, 3, 5, 14, 30, 0) : row("EventEnd") = New DateTime(2024, 3, 5, 15, 30, 0)
        row("DateCreated") = New DateTime(2024, 3, 1) : row("LastModified") = New DateTime(2024, 3, 2, 8, 0, 0)
        row("Subject") = "Planning" : row("Location") = "Room 4" : row("UID") = "ev-7"
        table.Rows.Add(row)

        Dim ics As New ICS(New DAL, "system@127.0.0.1")
        ' With noTZID set, the stored times are written as they stand with a Z suffix, so 14:30 in
        ' the row becomes 143000Z rather than a zone-shifted local time.
        Dim text As String = ics.BuildICS(row, includeAttendees:=False, noTZID:=True)
        Assert.Contains("BEGIN:VEVENT" & vbCrLf, text)
        Assert.Contains("DTSTART:20240305T143000Z" & vbCrLf, text)
        Assert.Contains("DTEND:20240305T153000Z" & vbCrLf, text)
        Assert.Contains("SUMMARY:Planning" & vbCrLf, text)
        Assert.Contains("LOCATION:Room 4" & vbCrLf, text)
        Assert.Contains("UID:ev-7" & vbCrLf, text)
        Assert.Contains("SEQUENCE:2" & vbCrLf, text)
        ' ShowTimeAs 1 in the row is expected to come out as TRANSP:TRANSPARENT.
        Assert.Contains("TRANSP:TRANSPARENT" & vbCrLf, text)
        Assert.Contains("END:VEVENT" & vbCrLf, text)

        ' The parser reads back what the writer wrote.
        Dim parser As New icsParser()
        ' The writer emits only the VEVENT block, so the test wraps it in a minimal VCALENDAR
        ' before parsing it.
        Assert.True(parser.load("BEGIN:VCALENDAR" & vbCrLf & "VERSION:2.0" & vbCrLf & text & "END:VCALENDAR"))
        Dim ev As New icsParserEventProperties(parser.events(0), icsParser.PARSER_COMPONENT.DDAY, 85)
        Assert.Equal("Planning", ev.subject)
        ' Comparing the span instead of the two instants keeps the check independent of the zone
        ' the parser converts into, because 14:30 to 15:30 is one hour either way.
        Assert.Equal(TimeSpan.FromHours(1), ev.eventEnd - ev.eventStart)
    End Sub

    <Fact>
    Public Sub IcsWriter_WritesZoneIdOnItsOwnLine()
        Dim table As New DataTable()
        For Each name As String In {"CalendarKey", "TimeZoneIndex", "Recurring", "AllDayEvent", "ParentKey", "Sequence", "ShowTimeAs", "ReminderTime"}
            table.Columns.Add(name, GetType(Integer))
        Next
        For Each name As String In {"EventStart", "EventEnd", "DateCreated", "LastModified"}
            table.Columns.Add(name, GetType(DateTime))
        Next
        For Each name As String In {"Location", "Subject", "Description", "UID"}
            table.Columns.Add(name, GetType(String))
        Next
        ' Values follow column order: the integers first, then the four dates, then the four
        ' strings. TimeZoneIndex carries the host's New York index, so the writer produces zoned
        ' output.
        Dim row As DataRow = table.Rows.Add(7, NewYorkIndex(), 0, 0, 0, 0, 1, 0, New DateTime(2024, 3, 5, 14, 30, 0), New DateTime(2024, 3, 5, 15, 30, 0), New DateTime(2024, 3, 1), New DateTime(2024, 3, 2), "", "Planning", "", "ev-7")
        Try
            Dim zones As New XmlDocument()
            ' The lookup document maps that same index to the IANA id, so the TZID the writer
            ' prints depends on this entry matching what NewYorkIndex returns.
            zones.LoadXml("<timeZones><timeZone><index>" & NewYorkIndex() & "</index><tzid>America/New_York</tzid></timeZone></timeZones>")
            WebContext.Begin().Application("xmlTimeZones") = zones
            Dim text As String = New ICS(New DAL, "system@127.0.0.1").BuildICS(row, includeAttendees:=False)
            Assert.Contains("TZID:America/New_York" & vbCrLf & "X-LIC-LOCATION:America/New_York" & vbCrLf, text)
            ' 14:30 UTC on 5 March falls before daylight time starts on 10 March, so the offset is
            ' UTC-5 and the local start is 09:30.
            Assert.Contains("DTSTART;TZID=America/New_York:20240305T093000" & vbCrLf, text)
        Finally
            WebContext.End("xmlTimeZones", "TimeZones")
        End Try
    End Sub

    <Fact>
    Public Sub TimeZoneConversion_FollowsDaylightTime()
        Dim ny As Integer = NewYorkIndex()
        Try
            WebContext.Begin()
            Dim u As New Utilities()
            ' January is standard time, so 14:00 UTC minus 5 hours gives 09:00.
            Assert.Equal(New DateTime(2024, 1, 15, 9, 0, 0), u.ToLocalTime(New DateTime(2024, 1, 15, 14, 0, 0), ny))
            ' July is daylight time at UTC-4, so the same 14:00 UTC gives 10:00.
            Assert.Equal(New DateTime(2024, 7, 15, 10, 0, 0), u.ToLocalTime(New DateTime(2024, 7, 15, 14, 0, 0), ny))
            Assert.Equal(New DateTime(2024, 7, 15, 14, 0, 0), u.ToUTCTime(New DateTime(2024, 7, 15, 10, 0, 0), ny))
            ' 4 November 2024 is the day after daylight time ends, so 09:00 local is back at UTC-5
            ' and converts to 14:00 UTC.
            Assert.Equal(New DateTime(2024, 11, 4, 14, 0, 0), u.ToUTCTime(New DateTime(2024, 11, 4, 9, 0, 0), ny))
            ' An index no zone has leaves the time as it is.
            Assert.Equal(New DateTime(2024, 7, 15, 14, 0, 0), u.ToLocalTime(New DateTime(2024, 7, 15, 14, 0, 0), 99999))
        Finally
            WebContext.End("TimeZones")
        End Try
    End Sub

    <Fact>
    Public Sub Recurrence_WeeklyKeepsLocalTimeAcrossDaylightChange()
        Dim table As New DataTable()
        For Each name As String In {"CalendarKey", "TimeZoneIndex", "Pattern", "RecurringCount", "AllDayEvent", "Interval", "Su", "Mo", "Tu", "We", "Th", "Fr", "Sa", "ByMonthDay", "BySetPos", "ByMonth"}
            table.Columns.Add(name, GetType(Integer))
        Next
        table.Columns.Add("EventStart", GetType(DateTime))
        table.Columns.Add("EventEnd", GetType(DateTime))
        table.Columns.Add("RecurringEndDate", GetType(DateTime))
        table.Columns.Add("RecurringEndType", GetType(String))
        table.Columns.Add("Freq", GetType(String))
        ' Tuesdays 09:00-10:00 New York time from 27 Feb 2024, three times; daylight time begins 10 Mar.
        table.Rows.Add(5, NewYorkIndex(), 0, 3, 0, 1, 0, 0, 1, 0, 0, 0, 0, 0, 0, 0,
                       New DateTime(2024, 2, 27, 14, 0, 0), New DateTime(2024, 2, 27, 15, 0, 0), DBNull.Value, "Occurence", "WEEKLY")

        ' Only occurrences inside the 1 February to 30 April window are produced, and the
        ' RecurringCount of 3 ends the series well before the window does.
        Dim rec As New GALTEVIO.Framework.Calendar.Recurrence With {.dteStartDate = New DateTime(2024, 2, 1), .dteEndDate = New DateTime(2024, 4, 30)}
        rec.GetEvents(table.DefaultView(0))
        ' dtResult holds one row per expanded occurrence, in the date order the assertion expects.
        Dim starts As List(Of DateTime) = rec.dtResult.Rows.Cast(Of DataRow)().Select(Function(r) CDate(r("EventStart"))).ToList()
        ' The first two Tuesdays fall in standard time, where 09:00 local is 14:00 UTC. On 12
        ' March daylight time applies, so 09:00 local is 13:00 UTC. A fixed seven-day UTC step
        ' would have given 14:00 for the third occurrence.
        Assert.Equal({New DateTime(2024, 2, 27, 14, 0, 0), New DateTime(2024, 3, 5, 14, 0, 0), New DateTime(2024, 3, 12, 13, 0, 0)}, starts)
        ' The end keeps the one-hour length in local terms: 10:00 local on 12 March is 14:00 UTC.
        Assert.Equal(New DateTime(2024, 3, 12, 14, 0, 0), CDate(rec.dtResult.Rows(2)("EventEnd")))
    End Sub

    <Fact>
    Public Sub RenderDay_ShowsOffQuarterEventUnderDayFirstCulture()
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' The caller's culture is saved above and restored in Finally, so later tests on this
            ' thread are unaffected. en-GB writes the day first, and the 09:10 event, which falls
            ' between quarter-hour slots, must still appear in the rendered day.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
            Dim cal As New GALTEVIO.Framework.Calendar.Calendar With {.StartDate = New DateTime(2024, 3, 25)}
            cal.AddEvent(1, 1, "Review", "", "", New DateTime(2024, 3, 25, 9, 10, 0), New DateTime(2024, 3, 25, 10, 10, 0), "", "", 1)
            Assert.Contains("Review", cal.RenderDay(80, 400))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub SyncCore_DataStoreChangeReachesApplicationItem()
        Dim appItem As New Contact With {.firstName = "Ann", .email = "ann@old.example"}
        Dim truth As New TruthItem With {.applicationItem = appItem, .dataStoreItem = New Contact With {.firstName = "Anna", .email = "anna@new.example"}}
        ' pushItemFieldsDSApp is private, so it is invoked through reflection. The assertions
        ' check that the application item now carries the data-store item's values.
        GetType(Core).GetMethod("pushItemFieldsDSApp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New Core(), New Object() {truth})
        Assert.Equal("Anna", appItem.firstName)
        Assert.Equal("anna@new.example", appItem.email)
    End Sub

    <Fact>
    Public Sub GoogleContactEntry_EscapesTextAndPadsBirthday()
        Dim contact As New XmlDocument()
        contact.LoadXml("<contact><firstName>Tom &amp; Jerry</firstName><lastName>Smith</lastName><company>A&lt;B&gt;</company><birthday>1980-03-05</birthday></contact>")
        ' The private method returns its XML fragment as text, so it is parsed below inside an
        ' entry element.
        Dim details As String = CStr(GetType(GoogleSyncV3).GetMethod("generateContactDetails", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New GoogleSyncV3("https://127.0.0.1"), New Object() {contact.DocumentElement, ""}))
        Dim entry As New XmlDocument()
        ' The wrapper declares the Atom, gd and gContact namespaces that the fragment's prefixes
        ' need, since LoadXml would reject undeclared prefixes.
        entry.LoadXml("<entry xmlns='http://www.w3.org/2005/Atom' xmlns:gd='http://schemas.google.com/g/2005' xmlns:gContact='http://schemas.google.com/contact/2008'>" & details & "</entry>")
        ' The title joins the first and last names. The ampersand that arrived escaped in the
        ' source XML must be escaped again in the fragment, or the LoadXml above would fail.
        Assert.Equal("Tom & Jerry Smith", entry.DocumentElement("title").InnerText)
        Assert.Contains("when='1980-03-05'", details)
    End Sub

End Class
