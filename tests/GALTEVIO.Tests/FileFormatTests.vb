''' <summary>The byte and text formats the reports write: the TLV invoice QR code, fixed-width bank and 1099 files, grid CSV, Excel sums and Gantt sheets.</summary>
Public Class FileFormatTests

    <Fact>
    Public Sub QrCodeIsTagLengthValueOfTheFiveInvoiceFields()
        Dim t As New DataTable
        For Each c In {"CompanyName", "EINNumber", "DateCreated", "InvoiceTotalAmount", "SalesTaxAmount"}
            t.Columns.Add(c, GetType(String))
        Next
        Dim row = t.Rows.Add("ABC", "9", "2024-01-02", "11.50", "1.5")
        Dim bytes = Convert.FromBase64String(New TagLengthValueReport().getQRCode(row))
        ' Each field is a tag byte, then a length byte, then its characters. Here that is tag 1,
        ' length 3, "ABC" as 65 66 67, then tag 2, length 1, "9" as 57.
        Assert.Equal(New Byte() {1, 3, 65, 66, 67, 2, 1, 57}, bytes.Take(8).ToArray())
        ' Five fields take 2 header bytes each (10). Their values add 3 for "ABC", 1 for "9", 10
        ' for the date text, 5 for "11.50" and 3 for "1.5", making 32 bytes. So dates and amounts
        ' are written as the row's text, not reformatted.
        Assert.Equal(5 * 2 + 3 + 1 + 10 + 5 + 3, bytes.Length)
    End Sub

    ''' <summary>
    ''' The base constructor builds the whole file. This subclass only exposes the protected
    ''' fileContent as text, giving "" when nothing was written.
    ''' </summary>
    Private Class BankFile
        Inherits FixedWidthReport
        Public Sub New(layout As DataTable, records As DataTable, response As com.TheSilentGroup.Fluorine.ASObject)
            MyBase.New(layout, records, "bank", response)
        End Sub
        Public ReadOnly Property Text As String
            Get
                If fileContent Is Nothing Then Return ""
                Return fileContent.ToString()
            End Get
        End Property
    End Class

    <Fact>
    Public Sub FixedWidthRecordPadsAndFormatsEachField()
        Dim layout As New DataTable
        For Each c In {"StartIndex", "EndIndex", "FieldCaption", "Required", "ValueIsFieldName", "FieldValue", "RecordType", "Placeholder", "Alignment", "Format", "GroupingFunction", "VoidOverrideValue"}
            layout.Columns.Add(c, GetType(Object))
        Next
        ' Positions are 1-based and inclusive: Name takes columns 1 to 5, Amount 6 to 10, Cents 11
        ' to 16 and Date 17 to 22. Together the fields tile each record with no gap.
        layout.Rows.Add(1, 5, "Name", False, True, "Name", 1, " ", FixedWidthReport.FieldAlignment.LEFT, FixedWidthReport.DataFormat.ALL_CAPS, 0, DBNull.Value)
        layout.Rows.Add(6, 10, "Amount", False, True, "Amount", 1, "0", FixedWidthReport.FieldAlignment.RIGHT, FixedWidthReport.DataFormat.NONE, 0, DBNull.Value)
        ' The amount and date forms the ACH and ABA layouts use: cents without the point, YYMMDD.
        layout.Rows.Add(11, 16, "Cents", False, True, "Paid", 1, "0", FixedWidthReport.FieldAlignment.RIGHT, FixedWidthReport.DataFormat.NUMERIC_ONLY, 0, DBNull.Value)
        layout.Rows.Add(17, 22, "Date", False, True, "PaymentDate", 1, " ", FixedWidthReport.FieldAlignment.LEFT, FixedWidthReport.DataFormat.DATE_YYMMDD, 0, DBNull.Value)
        Dim records As New DataTable
        records.Columns.Add("Name", GetType(String))
        records.Columns.Add("Amount", GetType(String))
        records.Columns.Add("Paid", GetType(String))
        records.Columns.Add("PaymentDate", GetType(String))
        records.Columns.Add("VoidedPayment", GetType(Boolean))
        ' "ab" becomes "AB   ", capitalised and space-padded on the right. "42" becomes "00042",
        ' 12.5 becomes "001250", and the yyyy-mm-dd date becomes yymmdd.
        records.Rows.Add("ab", "42", "12.5", "2024-03-05", False)
        ' "1,234.567" loses its comma and is written in whole cents as "123456"; the third decimal
        ' is dropped, not rounded up.
        records.Rows.Add("cd", "7", "1,234.567", "2024-12-31", False)
        Dim response As New com.TheSilentGroup.Fluorine.ASObject
        Dim file As New BankFile(layout, records, response)
        ' The failure message joins any error messages the report wrote, so a failing run shows
        ' why.
        Assert.False(response.ContainsKey("errors"), If(response.ContainsKey("errors"), String.Join(";", CType(response("errors"), ArrayList).Cast(Of Object).Select(Function(e) CStr(e("message")))), ""))
        Assert.Equal({"AB   00042001250240305", "CD   00007123456241231"}, file.Text.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))

        ' A layout with a gap writes nothing and says so.
        layout.Rows.RemoveAt(1)
        Dim gap As New com.TheSilentGroup.Fluorine.ASObject
        ' Removing the Amount row leaves columns 6 to 10 uncovered. No partial file is written,
        ' and the gap is reported in the response's errors list.
        Assert.Equal("", New BankFile(layout, records, gap).Text)
        Assert.Contains("FIELD(S) MISSING", CStr(CType(gap("errors"), ArrayList)(0)("message")))
    End Sub

    <Fact>
    Public Sub ExcelSumCellHoldsTheTotalInTheSavedSheet()
        Dim xl As New ExcelBuilder
        xl.init()
        ' The cell collects the values added to it and holds their sum once completed: 1.5 + 2 =
        ' 3.5.
        Dim total = xl.addSumCell(2, 1)
        total.add(1.5)
        total.add(2)
        total.complete()
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xlsx")
        xl.save(path)
        Assert.Contains(">3.5<", File.ReadAllText(path))
        File.Delete(path)
    End Sub

    Private Class Form1099
        Inherits AP1099Form
        ''' <summary>
        ''' The constructor fills the private fields the record writers read: one company row for
        ''' state AL with key 0, form 1, the combined federal/state filer flag, empty federal box
        ''' totals, and the given totals for AL. Each key must match a field name exactly, or
        ''' GetField returns Nothing and SetValue fails.
        ''' </summary>
        Public Sub New(stateBoxes As Hashtable)
            dv = New DataView(New DataTable)
            dv.Table.Columns.Add("State", GetType(String))
            dv.Table.Columns.Add("GLCompanyKey", GetType(Integer))
            dv.Table.Rows.Add("AL", 0)
            Dim crit As New com.TheSilentGroup.Fluorine.ASObject
            crit("CombinedFederalStateFiler") = True
            For Each kv In New Dictionary(Of String, Object) From {{"form", 1}, {"criteria", crit}, {"boxTotals", New Hashtable}, {"stateTotals", New Hashtable From {{"AL", stateBoxes}}}}
                GetType(AP1099Form).GetField(kv.Key, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Me, kv.Value)
            Next
        End Sub
    End Class

    <Fact>
    Public Sub Form1099MiscControlTotalsSitInTheSlotsOfTheirAmountCodes()
        ' Box 12 is code D (slot 13), box 14 code B (slot 11), box 15 code E (slot 14).
        Dim file As New Form1099(New Hashtable From {{"12", 12.0}, {"14", 14.0}, {"15", 15.0}})
        ' The K record for AL and company 0 and the C record for company 0 must carry the same
        ' totals; each comes back as a char array.
        For Each record As String In {New String(file.getKRecord("AL", 0)), New String(file.getCRecord(0))}
            ' Slot n starts at zero-based index 15 + (n − 1) × 18 and is 18 wide, so slot 13
            ' starts at 231, slot 11 at 195 and slot 14 at 249. Amounts are zero-padded cents, so
            ' 12.0 reads "1200" once the leading zeros are trimmed.
            Assert.Equal({"1200", "1400", "1500"}, {13, 11, 14}.Select(Function(slot) record.Substring(15 + (slot - 1) * 18, 18).TrimStart("0"c)))
        Next
    End Sub

    <Fact>
    Public Sub TwoDigitYearSlashDateIsWrittenWithSlashes()
        Dim layout As New DataTable
        For Each c In {"StartIndex", "EndIndex", "FieldCaption", "Required", "ValueIsFieldName", "FieldValue", "RecordType", "Placeholder", "Alignment", "Format", "GroupingFunction", "VoidOverrideValue"}
            layout.Columns.Add(c, GetType(Object))
        Next
        layout.Rows.Add(1, 8, "Date", False, True, "PaymentDate", 1, " ", FixedWidthReport.FieldAlignment.LEFT, FixedWidthReport.DataFormat.DATE_DDMMYY_w_SLASH, 0, DBNull.Value)
        Dim records As New DataTable
        records.Columns.Add("PaymentDate", GetType(String))
        records.Columns.Add("VoidedPayment", GetType(Boolean))
        records.Rows.Add("2024-03-05", False)
        ' Day, month and two-digit year with slashes fill the eight columns exactly; TrimEnd drops
        ' the record's line break.
        Assert.Equal("05/03/24", New BankFile(layout, records, New com.TheSilentGroup.Fluorine.ASObject).Text.TrimEnd())
    End Sub

    <Fact>
    Public Sub QuoteInAHeadingIsDoubled()
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/", ""), New HttpResponse(TextWriter.Null))
        Dim grid As New FlexGridPrint
        HttpContext.Current = Nothing
        grid.parms = New com.TheSilentGroup.Fluorine.ASObject From {{"columns", New Object() {
            New com.TheSilentGroup.Fluorine.ASObject From {{"headerText", "Size 5"""}},
            New com.TheSilentGroup.Fluorine.ASObject From {{"headerText", "Qty"}}}}}
        Dim s As New Text.StringBuilder
        grid.addHeaders(s)
        ' Each heading is wrapped in quotes and an embedded quote is doubled. That gives "Size
        ' 5""" and "Qty", joined by a comma with nothing after them.
        Assert.Equal("""Size 5"""""",""Qty""", s.ToString())
    End Sub

    <Fact>
    Public Sub MonthZoomBarFillsTheWeeksHoldingItsDatesAndHeadingsSpanEveryColumn()
        Dim xl As New ExcelBuilder
        xl.init()
        ' Weeks start on the 1st, 8th, 15th and 22nd: columns 0 to 3 in January, 4 to 7 in February.
        Dim gantt As New GANTTExcel(xl, 0, 0, #1/1/2024#, #2/28/2024#, "MONTH")
        gantt.createHeaders()
        ' The bar runs from day 10 to day 20 of January. Day 10 lies in the week from the 8th
        ' (column 1) and day 20 in the week from the 15th (column 2), so only those two columns
        ' get a fill.
        gantt.createDetailLine(2, New com.TheSilentGroup.Fluorine.ASObject From {{"PlanStart", #1/10/2024#}, {"PlanComplete", #1/20/2024#}, {"Color", 255}})
        Dim filled = Enumerable.Range(0, 8).Where(Function(c) Not xl.getCell(2, c).FillColor.IsEmpty)
        Assert.Equal({1, 2}, filled)
        ' Q1 spans all eight columns; February spans its own four.
        Assert.Equal(7, xl.getCell(0, 0).MergeColumns)
        Assert.Equal(3, xl.getCell(1, 4).MergeColumns)
    End Sub

End Class
