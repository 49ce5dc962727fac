''' <summary>The byte and text formats the reports write: the TLV invoice QR code, fixed-width bank files, Excel sums.</summary>
Public Class FileFormatTests

    <Fact>
    Public Sub QrCodeIsTagLengthValueOfTheFiveInvoiceFields()
        Dim t As New DataTable
        For Each c In {"CompanyName", "EINNumber", "DateCreated", "InvoiceTotalAmount", "SalesTaxAmount"}
            t.Columns.Add(c, GetType(String))
        Next
        Dim row = t.Rows.Add("ABC", "9", "2024-01-02", "11.50", "1.5")
        Dim bytes = Convert.FromBase64String(New TagLengthValueReport().getQRCode(row))
        Assert.Equal(New Byte() {1, 3, 65, 66, 67, 2, 1, 57}, bytes.Take(8).ToArray())
        Assert.Equal(5 * 2 + 3 + 1 + 10 + 5 + 3, bytes.Length)
    End Sub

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
        records.Rows.Add("ab", "42", "12.5", "2024-03-05", False)
        records.Rows.Add("cd", "7", "1,234.567", "2024-12-31", False)
        Dim response As New com.TheSilentGroup.Fluorine.ASObject
        Dim file As New BankFile(layout, records, response)
        Assert.False(response.ContainsKey("errors"), If(response.ContainsKey("errors"), String.Join(";", CType(response("errors"), ArrayList).Cast(Of Object).Select(Function(e) CStr(e("message")))), ""))
        Assert.Equal({"AB   00042001250240305", "CD   00007123456241231"}, file.Text.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))

        ' A layout with a gap writes nothing and says so.
        layout.Rows.RemoveAt(1)
        Dim gap As New com.TheSilentGroup.Fluorine.ASObject
        Assert.Equal("", New BankFile(layout, records, gap).Text)
        Assert.Contains("FIELD(S) MISSING", CStr(CType(gap("errors"), ArrayList)(0)("message")))
    End Sub

    <Fact>
    Public Sub ExcelSumCellHoldsTheTotalInTheSavedSheet()
        Dim xl As New ExcelBuilder
        xl.init()
        Dim total = xl.addSumCell(2, 1)
        total.add(1.5)
        total.add(2)
        total.complete()
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xlsx")
        xl.save(path)
        Assert.Contains(">3.5<", File.ReadAllText(path))
        File.Delete(path)
    End Sub

End Class
