Public Class DataExchangeTests

    ''' <summary>A request of a site whose folder is the temp folder, as the gateway serves Import_Process.</summary>
    Private Class SiteRequest
        Inherits Hosting.SimpleWorkerRequest
        Public Sub New()
            MyBase.New("/", System.IO.Path.GetTempPath(), "gateway.aspx", "", New StringWriter())
        End Sub
        Public Overrides Function MapPath(virtualPath As String) As String
            Return System.IO.Path.Combine(System.IO.Path.GetTempPath(), virtualPath.TrimStart("/"c))
        End Function
    End Class

    ''' <summary>Import_Process.parseFile on a comma file with qualifier ", header names mapped to "Name", saved in
    ''' the site's report_files as Import_Upload saves it (or, with outsideUploadFolder, in the temp folder).</summary>
    Private Shared Function Parse(ByVal text As String, Optional ByVal outsideUploadFolder As Boolean = False) As ASObject
        Dim folder As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "report_files")
        Directory.CreateDirectory(folder)
        Dim path As String = If(outsideUploadFolder, System.IO.Path.GetTempFileName(), System.IO.Path.Combine(folder, System.IO.Path.GetRandomFileName()))
        File.WriteAllText(path, text)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        Try
            Dim map As New ASObject
            map("label") = "Name" : map("value") = "CompanyName" : map("section") = "header"
            Dim parms As New ASObject
            parms("importMap") = New Object() {map}
            parms("importParms") = "1|1|comma|true|-1|" & path
            Dim request As New ASObject
            request("parameters") = parms
            Return InRequest(Function()
                                 HttpContext.Current = New HttpContext(New SiteRequest())
                                 Dim import As New Import_Process()
                                 import.isSynchronous = True
                                 Return import.parseFile(request)
                             End Function)
        Finally
            AppDomain.CurrentDomain.SetData(".appVPath", Nothing)
            File.Delete(path)
        End Try
    End Function

    ' Quoted fields keep delimiters, doubled qualifiers and line breaks; reading stops at a line of
    ' delimiters only; the header names its mapped column by position.
    <Fact>
    Public Sub ParseFile_ReadsQuotedFieldsAndStopsAtBlankLine()
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
        Dim response As ASObject = Parse("Name,""Notes, free"",Amount" & vbCrLf &
            "Acme,""says """"hi"""""",10" & vbCrLf & "Beta,""two" & vbCrLf & "lines"",20" & vbCrLf & ",," & vbCrLf & "Gamma,x,30" & vbCrLf)

        Assert.Null(response("errors"))
        Dim table As DataTable = CType(response("data"), ASObject)("table")
        Assert.Equal(2, table.Rows.Count)
        Assert.Equal({"1", "not imported", "Acme", "says ""hi""", "10"}, table.Rows(0).ItemArray)
        Assert.Equal("two" & vbCrLf & "lines", table.Rows(1)("3"))
        Assert.Equal("Name", CType(response("columnMap"), Hashtable)("2"))
        Assert.Equal(5, response("columnCount"))
    End Sub

    ' A quoted field left open to the end of the file, and a mapped column named twice, are refused.
    <Fact>
    Public Sub ParseFile_RefusesOpenFieldAndRepeatedColumn()
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
        Dim response As ASObject = Parse("Name,Notes" & vbCrLf & "Acme,x" & vbCrLf & "Beta,""open" & vbCrLf & "Gamma,y" & vbCrLf)
        Dim errors As ArrayList = response("errors")
        Assert.Equal("The file has an open field and can not be imported. The first open line was found at line 3.", errors(0)("message"))
        Assert.Null(CType(response("data"), ASObject)("table"))

        errors = Parse("Name,Amount,name" & vbCrLf & "Acme,1,Acme" & vbCrLf)("errors")
        Assert.StartsWith("This file contains two columns with the same name (Name)", errors(0)("message"))
    End Sub

    ' Header names are checked against each other, not against the positional column names: a
    ' header "2" or "3" is taken, and an unmapped column named twice is refused.
    <Fact>
    Public Sub ParseFile_ChecksHeaderNamesNotColumnPositions()
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
        Dim response As ASObject = Parse("Name,2,3" & vbCrLf & "Acme,5,6" & vbCrLf)
        Assert.Null(response("errors"))
        Assert.Equal({"1", "not imported", "Acme", "5", "6"}, CType(response("data"), ASObject)("table").Rows(0).ItemArray)

        Dim errors As ArrayList = Parse("Name,Notes,Notes" & vbCrLf & "Acme,x,y" & vbCrLf)("errors")
        Assert.Equal("There are duplicate columns specified", errors(0)("message"))
    End Sub

    ' A file outside the folder Import_Upload saves into is not read, whatever path the import parameters name.
    <Fact>
    Public Sub ParseFile_ReadsOnlyAFileInTheUploadFolder()
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
        Dim response As ASObject = Parse("Name" & vbCrLf & "Acme" & vbCrLf, True)
        Assert.Equal("A problem was encountered when parsing this file.", CType(response("errors"), ArrayList)(0)("message"))
        Assert.Null(CType(response("data"), ASObject)("table"))
    End Sub

    ''' <summary>An Export's text after one of its formatters ran over the given rows (and detail rows).</summary>
    Private Shared Function Formatted(ByVal rows As DataTable, ByVal formatter As String, Optional ByVal details As DataTable = Nothing) As String
        ' Made without running its field set-up (its DAL, Utilities and StringBuilder); the fields the
        ' formatters read are set here, as GetData sets them from the database.
        Dim t As Type = GetType(GALTEVIO.Modules.DataExchange.Export)
        Dim export As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(t)
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        t.GetField("u", flags).SetValue(export, New GALTEVIO.Framework.Utilities())
        t.GetField("sb", flags).SetValue(export, New System.Text.StringBuilder())
        t.GetField("dvHeader", flags).SetValue(export, rows.DefaultView)
        If details IsNot Nothing Then t.GetField("dvDetail", flags).SetValue(export, details.DefaultView)
        t.GetField("mbHasRecords", flags).SetValue(export, True)
        t.GetMethod(formatter, flags).Invoke(export, Nothing)
        Return t.GetField("sb", flags).GetValue(export).ToString()
    End Function

    ' One customer row as spvExport_Customers gives it, formatted as a QuickBooks IIF list (city
    ' line moving up when there is no second address line) and as a Peachtree CSV (quoted only
    ' where a comma needs it).
    <Fact>
    Public Sub Export_Customers_FormatsQuickbooksIifAndPeachtreeCsv()
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
        Dim customers As New DataTable()
        For Each c In {"CustomerID", "CompanyName", "PrimaryContactFirstName", "PrimaryContactLastName", "BAddress1", "BAddress2", "BCity", "BState", "BPostalCode", "BCountry", "Phone", "Fax", "DefaultSalesAccount"}
            customers.Columns.Add(c, GetType(String))
        Next
        customers.Rows.Add("ACME", "Acme, Inc.", "Ann", "Lee", "1 Main St", DBNull.Value, "Leeds", "WY", "LS1", "UK", "555", DBNull.Value, "4000")

        Assert.Equal("!CUST" & vbTab & "NAME" & vbTab & "BADDR1" & vbTab & "BADDR2" & vbTab & "BADDR3" & vbTab & "PHONE1" & vbTab & "FAXNUM" & vbTab & "CONT1" & vbTab & "TAXABLE" & vbTab & "COMPANYNAME" & vbTab & "FIRSTNAME" & vbTab & "LASTNAME" & vbCrLf &
                     "CUST" & vbTab & "ACME" & vbTab & "1 Main St" & vbTab & "Leeds, WY LS1" & vbTab & vbTab & "555" & vbTab & vbTab & "Ann Lee" & vbTab & "N" & vbTab & "Acme, Inc." & vbTab & "Ann" & vbTab & "Lee" & vbCrLf,
                     Formatted(customers, "FormatCustomersQuickbooks"))
        Dim lines As String() = Formatted(customers, "FormatCustomersPeachTree").Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal(49, lines(0).Split(","c).Length)
        Assert.Equal("ACME,""Acme, Inc."",FALSE,FALSE,Ann Lee,1 Main St,,Leeds,WY,LS1,UK,,,,,,,,,,,555,,,,,4000," & New String(","c, 21), lines(1))
    End Sub

    ' A voucher line whose description holds a comma and runs past 160 characters is cut to 160
    ' and still closed by its quote in the Peachtree CSV.
    <Fact>
    Public Sub Export_Vouchers_CutsALongDescriptionInsideItsQuotes()
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
        Dim vouchers As New DataTable()
        For Each c In {"VoucherKey", "VendorID", "InvoiceNumber", "InvoiceDate", "DueDate", "APAccount", "LineCount"}
            vouchers.Columns.Add(c, GetType(String))
        Next
        vouchers.Rows.Add("1", "V1", "INV1", DBNull.Value, DBNull.Value, "2000", "1")
        Dim lines As New DataTable()
        lines.Columns.Add("VoucherKey", GetType(Integer))
        For Each c In {"ShortDescription", "ExpenseAccount", "TotalCost"}
            lines.Columns.Add(c, GetType(String))
        Next
        Dim description As String = "Paper, ream " & New String("x"c, 170)
        lines.Rows.Add(1, description, "6000", "12.50")

        Dim rows As String() = Formatted(vouchers, "FormatVouchersPeachtree", lines).Split({vbCrLf}, StringSplitOptions.None)
        Assert.EndsWith("," & """" & Left(description, 160) & """,6000,,12.50,,FALSE,,1", rows(1))
    End Sub

End Class
