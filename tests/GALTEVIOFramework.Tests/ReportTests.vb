''' <summary>
''' Covers report output: the SpreadsheetML workbook from ExcelBuilder, fixed-width text files built
''' from a field layout table, the WHERE clause and calculated-field checks of listing reports in
''' Services, the Excel search criteria text, and the lookup of a user's own report file. Many
''' private members are reached through reflection, so these tests depend on names such as
''' _reportPath, sqlWhere and buildListingWhere staying as they are. Files and folders are created
''' under the temp path with random names and removed in Finally.
''' </summary>
<Collection("web context")>
Public Class ReportTests

    <Fact>
    Public Sub ExcelBuilder_WritesCellsTotalsAndAverages()
        Dim xl As New ExcelBuilder()
        xl.init()
        xl.addCell(0, 0, "Project")
        xl.addCell(1, 0, 0.0)                       ' a zero stays blank
        xl.addCell(1, 1, 0.0, "0.00", True)         ' unless asked for
        ' addSumCell returns an accumulator whose total is written into the cell when complete is
        ' called: 2.5 + 4 = 6.5.
        Dim total As ExcelSum = xl.addSumCell(2, 0)
        total.add(2.5) : total.add(4)
        total.complete()
        ' The average cell divides the sum of its items by their count: (2 + 4 + 9) / 3 = 5.
        Dim mean As ExcelAvg = xl.addAvgCell(2, 1)
        mean.addItem(2) : mean.addItem(4) : mean.addItem(9)
        mean.complete()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xls")
        Try
            xl.save(file)
            Dim doc As New XmlDocument()
            doc.Load(file)
            Dim ns As New XmlNamespaceManager(doc.NameTable)
            ns.AddNamespace("ss", "urn:schemas-microsoft-com:office:spreadsheet")
            ' addCell takes zero-based positions, but the file uses 1-based ss:Index values, so
            ' addCell(0, 0) is read back as cell(1, 1).
            Dim cell = Function(row As Integer, col As Integer) doc.SelectSingleNode(String.Format("//ss:Row[@ss:Index='{0}']/ss:Cell[@ss:Index='{1}']", row, col), ns)
            Assert.Equal("Project", cell(1, 1).InnerText)
            ' The plain zero produces a Cell element with no Data child.
            Assert.Null(cell(2, 1).SelectSingleNode("ss:Data", ns))
            Assert.Equal("0", cell(2, 2).InnerText)
            Assert.Equal("6.5", cell(3, 1).InnerText)
            Assert.Equal("5", cell(3, 2).InnerText)
        Finally
            If IO.File.Exists(file) Then IO.File.Delete(file)
        End Try
    End Sub

    ''' <summary>
    ''' Each field array supplies, in order, StartIndex, EndIndex, ValueIsFieldName, FieldValue,
    ''' Placeholder, RecordType, Alignment, Format and GroupingFunction. The caption is built from
    ''' the start position, Required is False and VoidOverrideValue is null. The columns are added
    ''' without a type, so every value is stored as text.
    ''' </summary>
    Private Shared Function Layout(ParamArray fields As Object()()) As DataTable
        Dim t As New DataTable()
        For Each name As String In {"StartIndex", "EndIndex", "FieldCaption", "Required", "ValueIsFieldName", "FieldValue", "Placeholder", "RecordType", "Alignment", "Format", "GroupingFunction", "VoidOverrideValue"}
            t.Columns.Add(name)
        Next
        For Each f As Object() In fields
            t.Rows.Add(f(0), f(1), "F" & f(0), False, f(2), f(3), f(4), f(5), f(6), f(7), f(8), DBNull.Value)
        Next
        Return t
    End Function

    <Fact>
    Public Sub FixedWidthReport_PadsFormatsAndTotals_RefusesGaps()
        Dim records As New DataTable()
        records.Columns.Add("Payee") : records.Columns.Add("Amount") : records.Columns.Add("Paid")
        records.Rows.Add("acme", "1,234.567", "2024-03-05")
        records.Rows.Add("bolt", "7.5000", "2024-12-31")
        ' Header: literal "H" and the count of rows; details: payee upper-cased, amount as cents
        ' right-aligned with zeros, date as YYYYMMDD; footer: the sum of the amounts.
        Dim fields As DataTable = Layout(
            {1, 1, False, "H", " ", 2, 1, 0, 0}, {2, 4, True, "Payee", "0", 2, 2, 0, 2},
            {1, 6, True, "Payee", " ", 1, 1, 1, 0}, {7, 14, True, "Amount", "0", 1, 2, 3, 0}, {15, 22, True, "Paid", " ", 1, 1, 6, 0},
            {1, 10, True, "Amount", " ", 3, 2, 0, 1})
        ' The run manager's path fields are private, so the output folder is pointed at a fresh
        ' temp directory through reflection.
        Dim runMgr As New ReportRunManager()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        GetType(ReportRunManager).GetField("_reportPath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(runMgr, dir)
        GetType(ReportRunManager).GetField("_folderName", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(runMgr, "run")
        Dim response As New ASObject()
        Dim report As New FixedWidthReport(fields, records, runMgr, "payments", response)
        ' Any layout errors are joined into one string so that a failure shows their messages; the
        ' empty string means the layout was accepted.
        Assert.Equal("", If(response.ContainsKey("errors"), String.Join("|", CType(response("errors"), ArrayList).Cast(Of ASObject)().Select(Function(e) CStr(e("message")))), ""))
        ' createTextFile returns a name relative to the report path, which is joined here with a
        ' backslash.
        Dim file As String = dir & "\" & report.createTextFile()
        Try
            ' Header: H, then the row count 2 zero-padded to three places. Details: the payee
            ' upper-cased and space-padded to six, the amount in cents zero-padded to eight, and
            ' the date as YYYYMMDD. 1,234.567 gives 00123456, so digits past the cents are
            ' dropped, and 7.5000 gives 00000750. Footer: 1234.567 + 7.5 = 1242.067, shown to two
            ' decimals as 1242.07 and right-aligned in ten places.
            Assert.Equal({"H002", "ACME  0012345620240305", "BOLT  0000075020241231", "   1242.07"}, IO.File.ReadAllLines(file))
        Finally
            IO.File.Delete(file)
            ' The run subfolder named through _folderName is created under the report path and is
            ' removed here with its contents.
            IO.Directory.Delete(dir & "\run", True)
        End Try

        Dim gap As New ASObject()
        ' The second field starts at 7 while the first ends at 5, leaving position 6 uncovered,
        ' which the constructor reports as an error in the response.
        Dim bad As New FixedWidthReport(Layout({1, 5, False, "A", " ", 1, 1, 0, 0}, {7, 9, False, "B", " ", 1, 1, 0, 0}), records, runMgr, "bad", gap)
        Assert.Contains("FIELD(S) MISSING", CStr(CType(CType(gap("errors"), ArrayList)(0), ASObject)("message")))
    End Sub

    <Fact>
    Public Sub FixedWidthReport_AmountWithOneDecimal_KeepsItsRecord()
        Dim records As New DataTable()
        records.Columns.Add("Amount")
        records.Rows.Add("12.5")
        ' Currency (format 3) pads to cents; format 8 keeps the point.
        Dim report As New FixedWidthReport(Layout({1, 6, True, "Amount", "0", 1, 2, 3, 0}, {7, 12, True, "Amount", "0", 1, 2, 8, 0}), records, New ReportRunManager(), "payments", New ASObject())
        ' 12.5 in cents is 1250, zero-padded to 001250, while format 8 keeps the point, giving
        ' 0012.5. fileContent is private and is read through reflection. TrimEnd strips trailing
        ' whitespace such as the line break.
        Assert.Equal("0012500012.5", GetType(FixedWidthReport).GetField("fileContent", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(report).ToString().TrimEnd())
    End Sub

    ''' <summary>
    ''' Builds a Services instance ready for buildListingWhere. It sets up a synchronous request
    ''' from user "me", an empty restriction clause and the given condition elements under the S7
    ''' prompts node. The private fields the method reads are set through reflection. The returned
    ''' instance holds the resulting sqlWhere and response.
    ''' </summary>
    Private Shared Function ListingWhere(conditions As String) As Services
        Dim svc As New Services()
        svc.isSynchronous = True
        svc.initRequest(New ASObject From {{"parameters", New ASObject From {{"userName", "me"}}}})
        svc.permissions = New GALTEVIO.Framework.Rights(1, 1, False)
        svc.restrictWhereClause = ""
        Dim doc As New XmlDocument()
        doc.LoadXml("<listing><S7><prompts>" & conditions & "</prompts></S7></listing>")
        Dim setField = Sub(name As String, value As Object) GetType(Services).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(svc, value)
        setField("reportKey", 7L) : setField("rptConditions", doc.DocumentElement)
        setField("cfPrefix1", "CF_") : setField("cfEntity2", "") : setField("cfEntity3", "")
        GetType(Services).GetMethod("buildListingWhere", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(svc, Nothing)
        Return svc
    End Function

    <Fact>
    Public Sub ListingWhere_JoinsConditionsByConnectorAndParentheses_RefusesUnbalanced()
        Dim svc As Services = ListingWhere(
            "<condition columnName='Client' condition='1' parameter1='Acme' dataType='string' leftParenthesis='(' andOr='or'/>" &
            "<condition columnName='Amount' condition='3' parameter1='10' parameter2='20' dataType='numeric' rightParenthesis=')'/>" &
            "<condition columnName='Owner' condition='26' parameter1='a|b' dataType='string'/>" &
            "<condition columnName='Notes' condition='13' parameter1='' dataType='string'/>")
        Dim sqlWhere = GetType(Services).GetField("sqlWhere", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' Condition 1 writes an equality, 3 a BETWEEN of the two parameters, and 26 an IN list
        ' split on the pipe. The Notes condition with an empty parameter adds nothing. The "or" on
        ' the first condition joins it to the next, and conditions without andOr are joined with
        ' "and". The parentheses open before Client and close after Amount.
        Assert.Equal(" where  ([Client] = 'Acme' or [Amount] BETWEEN 10 AND 20) and [Owner] IN ('a', 'b')" & vbCrLf, sqlWhere.GetValue(svc).ToString())
        Assert.False(svc.response.ContainsKey("errors"))

        ' Two opening parentheses against one closing one are unbalanced, which produces an error
        ' instead of a clause.
        Dim bad As Services = ListingWhere("<condition columnName='Client' condition='1' parameter1='Acme' dataType='string' leftParenthesis='((' rightParenthesis=')'/>")
        Assert.Contains("errors in your filter", CStr(CType(CType(bad.response("errors"), ArrayList)(0), ASObject)("message")))
    End Sub

    <Fact>
    Public Sub DynamicCalculatedField_TextThatIsNoReportFormula_IsReportedNotRun()
        Dim svc As New Services()
        svc.response = New ASObject()
        Dim doc As New XmlDocument()
        doc.LoadXml("<fields><field name='Margin' calculated='1' displayHeading='Margin'><description>Revenue less Costs</description></field></fields>")
        GetType(Services).GetMethod("updateDynamicCalculatedFields", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(svc, New Object() {doc.DocumentElement, "field"})
        ' The description text is not a formula, so the dynamic field gets a warning in
        ' calcWarnings rather than an error.
        Assert.Equal("There was an error calculating 'Margin'. The formula uses ""Revenue"", which a report formula cannot use.", CStr(CType(svc.response("calcWarnings"), ArrayList)(0)))
    End Sub

    <Fact>
    Public Sub ListingCalculatedField_TextThatIsNoReportFormula_IsAnErrorSoTheListingDoesNotRun()
        Dim svc As New Services()
        svc.response = New ASObject()
        Dim doc As New XmlDocument()
        doc.LoadXml("<report><fields><field name='Margin' calculated='1'><description>Revenue less Costs</description></field></fields><groups/></report>")
        Dim setField = Sub(name As String, value As Object) GetType(Services).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(svc, value)
        setField("rptAdvancedOptions", New Hashtable) : setField("rptHideFields", New String() {})
        setField("rptFields", doc.DocumentElement.SelectSingleNode("fields")) : setField("rptGroups", doc.DocumentElement.SelectSingleNode("groups"))
        GetType(Services).GetMethod("buildListingSelect", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(svc, Nothing)
        ' In a listing the same text is an error instead, with the quotes HTML-encoded in the
        ' message.
        Assert.Equal("The calculated field &quot;Margin&quot; uses &quot;Revenue&quot;, which a report formula cannot use.", CStr(CType(CType(svc.response("errors"), ArrayList)(0), ASObject)("message")))
    End Sub

    <Fact>
    Public Sub ExcelSearchCriteria_LastFieldKeepsItsClosingQuote()
        Dim criteria As String = New Functions().getExcelSearchCriteria(New ASObject From {{"DepartmentKeys", "3|4"}})
        ' The key's first letter is lower-cased, the pipe list becomes comma-separated, and the
        ' value is closed with its quote.
        Assert.Equal(" searchCriteria = [ departmentKeys=""3,4"" ], ", criteria)
    End Sub

    ''' <summary>A handler of a signed-in user, for the rule that picks the user's own report file.</summary>
    Private Class ReportFileHandler
        Inherits RemoteObjectHandler
        ''' <summary>
        ''' Exposes the inherited resolveOwnReportFile so the test can call it.
        ''' </summary>
        Public Function Resolve(fileName As String) As String
            Return resolveOwnReportFile(fileName)
        End Function
    End Class

    ' User 42's report in the shared report_files folder is found, on the host's own path separator.
    <Fact>
    Public Sub OwnReportFile_InTheSharedReportFolder_IsFound()
        Dim root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim file As String = Path.Combine(root, "report_files", "42_statement.pdf")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, "pdf")
        ' With SaveReportsLocal set to 0, the file is looked for under CommonFilePath in the
        ' report_files folder. The expected result is the full path of the file created there for
        ' user 42.
        WebContext.Begin("CommonFilePath", root, "SaveReportsLocal", "0")
        Try
            Assert.Equal(Path.GetFullPath(file), New ReportFileHandler With {.userKey = 42}.Resolve("42_statement.pdf"))
        Finally
            WebContext.End("CommonFilePath", "SaveReportsLocal")
            Directory.Delete(root, True)
        End Try
    End Sub

End Class
