''' <summary>
''' Checks the text and data helpers one behaviour at a time: JSON output and input, the Utilities
''' null and blank overrides and string helpers, rolled-up totals in a filtered view, vCard output,
''' ICS parsing, a language lookup, a culture-sensitive date helper and an empty response object.
''' Each test builds its own inputs. The one test that changes the thread culture restores it in
''' Finally.
''' </summary>
<Collection("web context")>
Public Class DataFormatTests

    <Fact>
    Public Sub WJsonSerializer_DataTableAndObjects()
        Dim table As New DataTable()
        table.Columns.Add("Name", GetType(String))
        table.Columns.Add("Due", GetType(DateTime))
        table.Rows.Add("A", New DateTime(2024, 3, 5, 14, 30, 0))
        table.Rows.Add("B", DBNull.Value)
        Dim ser As New WJsonSerializer()
        ' A null date drops the whole property rather than writing null, and dates come out in ISO
        ' form with no zone suffix.
        Assert.Equal("[{""Name"":""A"",""Due"":""2024-03-05T14:30:00""},{""Name"":""B""}]", ser.SerializeDataTable(table))

        ' Nested objects come back as ASObject and JSON arrays as Array, so members are reached by
        ' key and by Length.
        Dim obj As ASObject = ser.DeserializeObject("{""a"":1,""b"":{""c"":""x""},""d"":[1,2]}")
        Assert.Equal("x", CType(obj("b"), ASObject)("c"))
        Assert.Equal(2, CType(obj("d"), Array).Length)
    End Sub

    <Fact>
    Public Sub Utilities_OverridesAndHelpers()
        Dim u As New Utilities()
        Assert.Equal("fallback", u.OverrideNull(DBNull.Value, "fallback"))
        ' A numeric string is converted to the type of the default, here Long, while an empty
        ' string returns the default itself.
        Assert.Equal(12L, u.OverrideBlank("12", 0L, ""))
        Assert.Equal(0L, u.OverrideBlank("", 0L, ""))
        Assert.Equal("Hello world", u.StripHTML("<p>Hello <b>world</b></p>", True))
        Assert.Equal("Tom & Jerry", u.StripHTML("Tom &amp; Jerry", True, True))
        Assert.True(u.IsStringNumeric("-12.5"))
        Assert.False(u.IsStringNumeric("12a"))
        ' The option whose value matches gets " Selected " inserted before its closing bracket,
        ' and the other option is left unchanged.
        Assert.Equal("<option value='1'>A</option><option value='2' Selected >B</option>",
                     u.DDSetSelected("<option value='1'>A</option><option value='2'>B</option>", "2"))
        ' Both the slash and the colon are replaced by the given character, and the extension is
        ' kept.
        Assert.Equal("a_b_c.pdf", u.FileSystemSafe("a/b:c.pdf", "_"))

        Dim doc As New XmlDocument()
        doc.LoadXml("<r><d>text</d></r>")
        Assert.Equal("text", u.XMLGetNodeValue(doc.DocumentElement, "d", Nothing))
        ' A missing child element returns the supplied default.
        Assert.Equal("none", u.XMLGetNodeValue(doc.DocumentElement, "x", "none"))
    End Sub

    <Fact>
    Public Sub DDBuildDropDown_NoViewAndNoEmptyOptionGivesNothingToList()
        ' With no view and no empty first option there are no options to write, so the result is
        ' the empty string.
        Assert.Equal("", New Utilities().DDBuildDropDown(CType(Nothing, DataView), "Name", "Key", False))
    End Sub

    <Fact>
    Public Sub RollupValues_KeepsTheCallersRowFilter()
        Dim table As New DataTable()
        table.Columns.Add("Key", GetType(Integer))
        table.Columns.Add("ParentKey", GetType(Integer))
        table.Columns.Add("Amount", GetType(Double))
        table.Rows.Add(1, 0, 0.0)
        table.Rows.Add(2, 1, 5.0)
        table.Rows.Add(3, 1, 7.5)
        Dim view As DataView = table.DefaultView
        view.RowFilter = "ParentKey = 0"
        Dim u As New Utilities()
        ' The parent's Amount becomes its own 0 plus its children's 5 and 7.5, giving 12.5, even
        ' though the filter hides the child rows.
        u.RollupValues(view, "Key", "ParentKey", "Amount")
        ' Afterwards the ParentKey = 0 filter still applies, so only the parent row is visible.
        Assert.Equal(1, view.Count)
        Assert.Equal(12.5, CDbl(view(0)("Amount")))
    End Sub

    <Fact>
    Public Sub VCardWriter_EncodesNonAsciiAsQuotedPrintable()
        Dim card As New vCard.VCard With {.Surname = "Müller", .GivenName = "Ann", .FormattedName = "Ann Müller", .Org = "Acme"}
        card.Phones.Add(New vCard.PhoneNumber With {.Number = "555-1234", .HomeWorkTypes = vCard.HomeWorkTypes.WORK, .PhoneTypes = vCard.PhoneTypes.VOICE})
        card.Emails.Add(New vCard.EmailAddress With {.Address = "ann@example.com", .Pref = True})
        Dim text As String = vCard.VCardWriter.WriteToString(card)
        ' ü is the two UTF-8 bytes C3 and BC, which quoted-printable writes as =C3=BC. The
        ' ASCII-only TEL and ORG lines below carry no CHARSET or ENCODING parameters.
        Assert.Contains("N;CHARSET=UTF-8;ENCODING=QUOTED-PRINTABLE:M=C3=BCller;Ann;;;", text)
        Assert.Contains("TEL;WORK;VOICE:555-1234", text)
        Assert.Contains("EMAIL;PREF:ann@example.com", text)
        Assert.Contains("ORG:Acme", text)
        Assert.EndsWith("END:VCARD", text)
    End Sub

    <Fact>
    Public Sub IcsParser_ReadsEventFields()
        Dim ics As String = String.Join(vbCrLf, {
            "BEGIN:VCALENDAR", "VERSION:2.0", "BEGIN:VEVENT", "UID:ev-1@test",
            "DTSTART:20240305T143000Z", "DTEND:20240305T153000Z",
            "SUMMARY:Planning", "LOCATION:Room 4", "END:VEVENT", "END:VCALENDAR"})
        Dim parser As New icsParser()
        Assert.True(parser.load(ics))
        Assert.Equal(1, parser.events.Length)
        Dim ev As New icsParserEventProperties(parser.events(0), icsParser.PARSER_COMPONENT.DDAY, 85)
        Assert.Equal("Planning", ev.subject)
        Assert.Equal("Room 4", ev.location)
        Assert.Equal(TimeSpan.FromHours(1), ev.eventEnd - ev.eventStart)
        ' A calendar with no events makes load return False.
        Assert.False(parser.load("BEGIN:VCALENDAR" & vbCrLf & "END:VCALENDAR"))
    End Sub

    <Fact>
    Public Sub Language_TextWithoutNumberComesBackAsIs()
        Assert.Equal("", New Language(0).translateString(""))
    End Sub

    <Fact>
    Public Sub LastDayOfMonth_UnderDayFirstCulture()
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
            ' 2024 is a leap year, so February has 29 days.
            Assert.Equal(29, New Utilities().LastDayOfMonth(2, 2024))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub PlaidResponse_EmptyReplyReadsWithoutError()
        Dim reply As New PlaidResponse()
        ' A freshly built reply has no error flag and no transaction list.
        Assert.False(reply.hasError)
        Assert.Null(reply.transactions)
    End Sub

End Class
