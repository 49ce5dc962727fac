' Builds payer information returns for the 1099-MISC, 1099-INT and 1099-NEC forms, or a 1096
' summary, from the rows spRpt1099Form returns. run gathers the parameters, loads the rows into dv
' and picks the report object. It then renders the report, writes a CSV, or writes a fixed-width
' text file. The text file holds a T record, then per GL company an A record, one B record per
' row, a C record and K records per state, and a closing F record, each 750 characters long.
' fileContent, recordSequenceNumberOverall, stateTotals, boxTotals and criteria are shared by
' these builders, so run must fill dv and companyRow before either file method runs.
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
''' <summary>
''' Inherits the report plumbing from StandardReportBase; initReport must succeed before any member
''' here reads parms or dv.
''' </summary>
Public Class AP1099Form : Inherits GALTEVIO.Reports.Framework.StandardReportBase

#Region "variables."

    ''' <summary>
    ''' Payer row for the run: the GL company row when GLCompanyKey is positive, otherwise the
    ''' company row. The T record reads only this row, and both file builders fall back to it for
    ''' data rows whose GLCompanyKey is 0 or null.
    ''' </summary>
    Dim companyRow As DataRow
    ''' <summary>
    ''' Position the next appended record will take, starting at 1 for the T record. Builders write
    ''' it into their own sequence field before appendRecord increments it, and warnings quote it to
    ''' point at the record being built.
    ''' </summary>
    Dim recordSequenceNumberOverall As Integer = 1
    ''' <summary>
    ''' Incremented by getARecord on each call and written into the F record as the count of A
    ''' records.
    ''' </summary>
    Dim numberOfARecordsTotal As Integer = 0
    ''' <summary>
    ''' The AllCriteria object from the request parameters; it supplies contact details and the
    ''' flags CombinedFederalStateFiler, TestFileIndicator, PriorYear and ReportForm.
    ''' </summary>
    Dim criteria As ASObject
    ''' <summary>
    ''' Output buffer that createCSVFile and createTextFile each start fresh; appendRecord writes
    ''' every fixed-width record to it as one line.
    ''' </summary>
    Dim fileContent As System.Text.StringBuilder
    ''' <summary>
    ''' Per-state totals for the GL company now being written. The key is the normalized state
    ''' abbreviation and the value is a Hashtable from Box1099 code to summed payment amount. It is
    ''' cleared after each company's C and K records.
    ''' </summary>
    Dim stateTotals As Hashtable
    ''' <summary>
    ''' Working reference rather than a fixed table: createTextFile points it at one state's box
    ''' totals, getCRecord replaces it with a new summed table, and getKRecord clears it and
    ''' repoints it at one state's table.
    ''' </summary>
    Dim boxTotals As Hashtable
    Dim payerTotal As Double = 0
    ''' <summary>
    ''' Filtered copy of dv shared by the A, C and K builders, so their RowFilter and Sort settings
    ''' leave dv alone while createTextFile is looping over it.
    ''' </summary>
    Dim dvClone As DataView
    ''' <summary>
    ''' Culture taken from the user's permissions, 1033 when blank. It formats the C and K control
    ''' totals, and numbersOnly then strips whatever decimal separator it produced.
    ''' </summary>
    Dim ci As System.Globalization.CultureInfo

    ''' <summary>
    ''' Form selector: 1 MISC, 2 INT, 3 NEC. For the 1096 option (4), run overwrites it with
    ''' Summary1096, so later code branches on that value instead of 4.
    ''' </summary>
    Dim form As Integer
    Dim formType As String
    ''' <summary>
    ''' Underlying form for a 1096 summary; read only when Form is 4.
    ''' </summary>
    Dim summary1096 As Integer
    Dim summary As Boolean = False
    ''' <summary>
    ''' Tax year as text, defaulting to the current year. It is written into CSV rows, the
    ''' payment-year fields of the T, A and B records, and the report object.
    ''' </summary>
    Dim reportingYear As String



#End Region

    ''' <summary>
    ''' Entry point. It validates the request, loads 1099 rows through a temporary payment-type
    ''' table and spRpt1099Form, then renders the report or writes an export file according to
    ''' exportType. Errors added on the way suppress the output step, but the response still goes
    ''' back through setResponse.
    ''' </summary>
    Public Overrides Function run(ByVal request As ASObject) As ASObject

        ' When initReport returns False the response already carries the failure, so nothing else
        ' runs.
        If Not initReport(request, , False) Then Return response

        ' A missing Form defaults to 1, the 1099-MISC layout.
        form = u.OverrideBlank(parms("Form"), 1, "")

        summary1096 = u.OverrideBlank(parms("Summary1096"), 0, "")

        reportingYear = u.OverrideBlank(parms("ReportingYear"), Now.Year.ToString)


        ' Each form value sets reportName, which is also the export file's base name, the form
        ' label written into CSV rows, and the report object. A value outside 1 to 4 leaves all
        ' three unchanged.
        If form = 1 Then
            reportName = "AP1099Misc"
            formType = "1099-MISC"
            rpt = New rpt1099Misc()
        End If

        If form = 2 Then
            reportName = "AP1099Int"
            formType = "1099-INT"
            rpt = New rpt1099Int()
        End If

        If form = 3 Then
            reportName = "AP1099NEC"
            formType = "1099-NEC"
            reportName = "AP1099NEC"
            rpt = New rpt1099NEC()
        End If

        ' The 1096 summary reuses the same procedure, with @Form set to the chosen underlying form
        ' and @1099Summary True. Because form is replaced here, later branches see the Summary1096
        ' value rather than 4.
        If form = 4 Then
            form = summary1096
            summary = True
            reportName = "AP1096"
            formType = "1096"
            rpt = New rpt1096()
        End If

        Dim approverKey As Long = u.OverrideBlank(parms("ApproverKey"), 0, "")
        Dim glk As Long
        Dim culture As Integer = u.OverrideBlank(permissions.Culture, 1033, "")
        ci = u.ci(culture)
        Dim paymentTypes As String = u.OverrideBlank(parms("PaymentTypes"), "")

        ' The connection must stay open from here until spRpt1099Form runs, because #PaymentTypes
        ' is a session temporary table that would be dropped if the connection closed between
        ' calls.
        d.AutoCloseConnection = False
        d.RemoveParameters()
        ' The table is created even when no payment types are given, so the procedure always finds
        ' it; in that case it is empty.
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #PaymentTypes (PaymentType int NULL)", True)

        ' PaymentTypes is a comma list; for example "1,3,-1" inserts three rows: 1, 3 and -1. Each
        ' item passes through the Integer ptVal before it is concatenated, so the INSERT text
        ' carries only an integer, and values below -1 are skipped.
        If paymentTypes <> "" Then
            Dim ptA() As String = paymentTypes.Split(",")
            Dim ptVal As Integer
            For i As Integer = 0 To ptA.Length - 1
                ptVal = u.OverrideBlank(ptA(i), 0, "")
                If ptVal >= -1 Then
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, "INSERT #PaymentTypes (PaymentType) VALUES (" & ptVal.ToString & ")", True)
                End If
            Next
        End If


        ' GLCompanyKey defaults to -1 here. Only a positive key selects a GL company row below, so
        ' -1 and 0 both fall back to the company row.
        glk = u.OverrideBlank(parms("GLCompanyKey"), -1, "")

        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@MinAmount", SqlDbType.Money, u.OverrideBlank(parms("MinAmount"), 0, ""))
        d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(parms("StartDate")))
        d.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(parms("EndDate")))
        ' @Form carries the value after the 1096 substitution above, and @1099Summary tells the
        ' procedure which mode it is in.
        d.AddParameter("@Form", SqlDbType.SmallInt, u.DBValue(form))
        d.AddParameter("@VendorKey", u.DBValue(parms("VendorKey")), 0, 0)
        d.AddParameter("@GLCompanyKey", glk, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@1099Summary", summary, 0, 0)
        d.AddParameter("@IncludeCCPayments", u.OverrideBlank(parms("IncludeCCPayments"), 0, ""), 0, 0)
        d.AddParameter("@ShowLast4DigitsEIN", u.OverrideBlank(parms("ShowLast4DigitsEIN"), 0, ""), 0, 0)

        ' These rows drive every output. The builders read GLCompanyKey, State, Box1099,
        ' PaymentAmount, EINNumber, VendorID, CompanyName, DBA, the address fields and
        ' FATCAFilingRequirement from each row.
        dv = d.ExecuteDataView("spRpt1099Form")
        ' Automatic closing is restored once the procedure that reads the temporary table has run.
        d.AutoCloseConnection = True
        If d.Populated Then

            ' Only scheduled runs (calendarReportKey above 0) are capped. More than 5000 rows adds
            ' an error and skips all output; interactive runs have no limit.
            If u.OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
                appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row")
            Else

                rpt.DataSource = dv

                ' Payer details come from the GL company when one is selected. companyRow is also
                ' the fallback the file builders use for rows whose GLCompanyKey is 0 or null.
                If glk > 0 Then
                    d.RemoveParameters()
                    d.AddParameter("@GLCompanyKey", SqlDbType.Int, glk)
                    companyRow = d.ExecuteDataRow("sptGLCompanyGet")
                Else
                    companyRow = f.GetCompanyRow(companyKey)
                End If

                rpt.rCompany = companyRow
                rpt.reportingYear = reportingYear
                ' Only the 1096 summary shows a contact, taken from the approver chosen in the
                ' parameters.
                If summary Then
                    rpt.rContact = f.GetUserRow(approverKey)
                End If

            End If

        Else
            appendError("No Data Found")
        End If

        ' Any error raised above, including No Data Found and the row cap, suppresses both the
        ' download and the rendered report.
        If Not errorsExist Then

            Select Case u.OverrideBlank(parms("exportType"), 0, "")

                ' exportType 10 writes the fixed-width text file and 9 writes the CSV. Both return
                ' a path relative to the report folder, and its backslashes are turned into
                ' forward slashes for the download link and file name.
                Case 9, 10

                    Dim shortFileName As String
                    If u.OverrideBlank(parms("exportType"), 0, "") = 10 Then
                        shortFileName = createTextFile()
                    Else
                        shortFileName = createCSVFile()
                    End If
                    response("fileQS") = u.BuildLink("reports/report_download.aspx", "ReportFileName=../report_files/" & Replace(shortFileName, "\", "/"), False)
                    response("fileName") = Replace(shortFileName, "\", "/")

                Case Else

                    ' Any other export type renders rpt through the base class.
                    runReport()

            End Select

        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Writes one CSV line per result row from a header spec of Label;Field pairs joined by "|".
    ''' The Label becomes the quoted column title. The Field names where the value comes from, and
    ''' an empty Field leaves that column blank in every row.
    ''' </summary>
    Private Function createCSVFile() As String

        Dim fileName As String = reportName & ".csv"
        Dim headers As String = ""
        Dim header As String
        ' f is a local String holding a field name; within this method it hides the class member f
        ' that run uses.
        Dim f As String
        Dim p As String
        Dim firstColumn As Boolean
        Dim glCompanyRow As DataRow = Nothing
        Dim glk As Long
        Dim lastGLCompanyKey As Long = -1

        ' Every spec entry needs a ';' because Split(";")(1) is read without a check. Non-empty
        ' field names need at least three characters for the "box" test further down.
        Select Case form

            Case 1
                headers = "Form Type;FormType|Tax Year;ReportingYear|Payer TIN Type;PayerTINType|Payer Taxpayer ID Number;PayerTIN|Payer Name Type;PayerNameType|Payer Business or Entity Name Line 1;PayerCompanyName|Payer Business or Entity Name Line 2;PayerDBA|Payer First Name;ContactFirstName|Payer Middle Name;|Payer Last Name (Surname);ContactLastName|Payer Suffix;|Payer Country;DCountry|Payer Address Line 1;DAddress1|Payer Address Line 2;DAddress2|Payer City/Town;DCity|Payer State/Province/Territory;DState|Payer ZIP/Postal Code;DPostalCode|Payer Phone Type;|Payer Phone;ContactTelephoneNumberAndExtension|Payer Email Address;ContactEmailAddress|Recipient TIN Type;IDType|Recipient Taxpayer ID Number;EINNumber|Recipient Name Type;|Recipient Business or Entity Name Line 1;CompanyName|Recipient Business or Entity Name Line 2;DBA|Recipient First Name;|Recipient Middle Name;|Recipient Last Name (Surname);|Recipient Suffix;|Recipient Country;Country|Recipient Address Line 1;Address1|Recipient Address Line 2;Address2|Recipient City/Town;City|Recipient State/Province/Territory;State|Recipient ZIP/Postal Code;PostalCode|Office Code;|Form Account Number;|FATCA Filing Requirements;FATCAFilingRequirement|2nd TIN Notice;|Box 1 - Rents;Box1Amount|Box 2 - Royalties;Box2Amount|Box 3 - Other Income;Box3Amount|Box 4 - Federal income tax withheld;Box4Amount|Box 5 - Fishing boat proceeds;Box5Amount|Box 6 - Medical and health care payments;Box6Amount|Box 7 - Direct sales of $5000 or more of consumer products to a recipient for resale;Box7Amount|Box 8 - Substitute payments in lieu of dividends or interest;Box8Amount|Box 9 - Crop insurance proceeds;Box9Amount|Box 10 - Gross proceeds paid to an attorney;Box10Amount|Box 11 - Fish purchased for resale;Box11Amount|Box 12 - Section 409A deferrals;Box12Amount|Box 15 - Nonqualified deferred compensation;Box15Amount|Combined Federal/State Filing;CombinedFederalStateFiler;|State 1;|State 1 - State Tax Withheld;|State 1 - State/Payer state number;|State 1 - State income;|State 1 - Local income tax withheld;|State 1 - Special Data Entries;|State 2;|State 2 - State Tax Withheld;|State 2 - State/Payer state number;|State 2 - State income;|State 2 - Local income tax withheld;|State 2 - Special Data Entries;"

            Case 2
                headers = "Reference ID (Optional);|Recipient Name;CompanyName|Federal ID type (1=EIN, 2=SSN, 3=ITIN, 4=ATIN);IDType|Recipient Federal ID No.;EINNumber|Recipient Second Name (optional);DBA|Street Addr;Address1|Address Line 2;Address2|City;City|State (2 letters);State|Zip;PostalCode|Foreign City, Province/State, Postal Code, Country;|Recipient's Email;Email|Acc't No. (optional);|Office Code (optional);|Box 1 Interest income;Box1Amount|Box 2 Early withdrawal penalty;Box2Amount|Box 3 Interest on U.S. Savings Bonds and Treas. obligations;Box3Amount|Box 4 Federal income tax withheld;|Box 5 Investment expenses;Box5Amount|Box 6 Foreign tax paid;Box6Amount|Box 7 Foreign country or U.S. possession;|Box 8 Tax-exempt interest;|Box 9 Specified private activity bond interest;|Box 10 Market Discount;|Box 11 Bond Premium;|Box 12 Bond Premium on Treasury obligations;|Box 13 Bond Premium on tax exempt bond;|Box 14 Tax-exempt bond CUSIP no.;|Box 15 State (2 letters);|Box 16 State identification no.;|Box 17 State tax withheld;|Box 15 Locality;|Box 16 Local identification no.;|Box 17 Local Tax Withheld;|FATCA filing requirement (1=yes, blank=no);FATCAFilingRequirement"

            Case 3
                headers = "Form Type;FormType|Tax Year;ReportingYear|Payer TIN Type;PayerTINType|Payer Taxpayer ID Number;PayerTIN|Payer Name Type;PayerNameType|Payer Business or Entity Name Line 1;PayerCompanyName|Payer Business or Entity Name Line 2;PayerDBA|Payer First Name;ContactFirstName|Payer Middle Name;|Payer Last Name (Surname);ContactLastName|Payer Suffix;|Payer Country;DCountry|Payer Address Line 1;DAddress1|Payer Address Line 2;DAddress2|Payer City/Town;DCity|Payer State/Province/Territory;DState|Payer ZIP/Postal Code;DPostalCode|Payer Phone Type;|Payer Phone;ContactTelephoneNumberAndExtension|Payer Email Address;ContactEmailAddress|Recipient TIN Type;IDType|Recipient Taxpayer ID Number;EINNumber|Recipient Name Type;|Recipient Business or Entity Name Line 1;CompanyName|Recipient Business or Entity Name Line 2;DBA|Recipient First Name;|Recipient Middle Name;|Recipient Last Name (Surname);|Recipient Suffix;|Recipient Country;Country|Recipient Address Line 1;Address1|Recipient Address Line 2;Address2|Recipient City/Town;City|Recipient State/Province/Territory;State|Recipient ZIP/Postal Code;PostalCode|Office Code;|Form Account Number;|2nd TIN Notice;|Box 1 - Nonemployee Compensation;Box1Amount|Box 2 - Payer made direct sales totaling $5000 or more of consumer products to a recipient for resale;Box2Amount|Box 3 - Excess golden parachute payments;Box3Amount|Box 4 - Federal income tax withheld;Box4Amount|Combined Federal/State Filing;CombinedFederalStateFiler;|State 1;|State 1 - State Tax Withheld;|State 1 - State/Payer state number;|State 1 - State income;|State 1 - Local income tax withheld;|State 1 - Special Data Entries;|State 2;|State 2 - State Tax Withheld;|State 2 - State/Payer state number;|State 2 - State income;|State 2 - Local income tax withheld;|State 2 - Special Data Entries;"

        End Select

        ' Payer contact columns come from these criteria rather than from the data rows.
        criteria = parms("AllCriteria")
        fileContent = New System.Text.StringBuilder

        firstColumn = True

        ' Header row: only the label part is written, each label quoted, and columns separated by
        ' commas.
        For Each headerField As String In headers.Split("|")

            header = headerField.Split(";")(0)
            f = headerField.Split(";")(1)

            ' A comma goes before every column except the first.
            If Not firstColumn Then fileContent.Append(",")
            firstColumn = False

            fileContent.Append("""" & header & """")

        Next

        ' The sort is set on dv, but dt.Rows below is read in table order. The company lookup is
        ' skipped only when consecutive rows share a GLCompanyKey.
        dv.Sort = "GLCompanyKey, State"

        dt = dv.Table


        ' Each data row becomes one CSV line. AppendLine runs before each row, which ends the
        ' previous line, so the file has no trailing newline.
        For Each dr As DataRow In dt.Rows

            firstColumn = True
            fileContent.AppendLine()
            ' Rows with no GLCompanyKey read as 0 and use companyRow as the payer.
            glk = u.OverrideBlank(dr("GLCompanyKey"), 0, "")

            ' lastGLCompanyKey starts at -1, so the first row always triggers a payer lookup.
            If glk <> lastGLCompanyKey Then

                ' A positive key loads that GL company's row; 0 reuses companyRow.
                If glk > 0 Then
                    d.RemoveParameters()
                    d.AddParameter("@GLCompanyKey", SqlDbType.Int, glk)
                    glCompanyRow = d.ExecuteDataRow("sptGLCompanyGet")
                Else
                    glCompanyRow = companyRow
                End If

                lastGLCompanyKey = glk

            End If

            ' The same spec drives the data columns, and a comma is written for every entry, so
            ' each line has as many columns as the header.
            For Each headerField As String In headers.Split("|")

                p = ""

                If Not firstColumn Then fileContent.Append(",")
                firstColumn = False

                header = headerField.Split(";")(0)
                f = headerField.Split(";")(1)

                ' A blank field name writes nothing after the comma, giving an empty cell.
                If f.Length > 0 Then

                    ' For box columns, characters 4 and 5 of the label give the box number. "Box
                    ' 10 - Gross..." yields "10", and "Box 1 - Rents" yields "1 ", which CInt
                    ' reads as 1. The test is numeric, so a row with Box1099 "01" fills only the
                    ' Box 1 column.
                    If f.Substring(0, 3).ToLower = "box" Then

                        If CInt(u.OverrideBlank(dr("Box1099"), 0, "")) = CInt(header.Substring(4, 2)) Then
                            f = "PaymentAmount"
                        Else
                            ' Continue For skips the value, but the comma is already written, so
                            ' the non-matching box columns stay empty and each row shows its
                            ' amount in at most one box column.
                            Continue For
                        End If

                    End If

                    Select Case f

                        Case "FormType"

                            p = formType

                        Case "ReportingYear"

                            p = reportingYear

                        Case "PayerTINType"

                            p = "EIN"

                        Case "PayerTIN"

                            p = u.OverrideBlank(glCompanyRow("EINNumber"))

                        Case "PayerNameType"

                            p = "B"

                        Case "PayerCompanyName"

                            p = u.OverrideBlank(glCompanyRow("CompanyName"))

                        ' Only the company fallback supplies a DBA; a GL company payer leaves the
                        ' second name line blank.
                        Case "PayerDBA"
                            If glk > 0 Then

                                p = ""

                            Else

                                p = u.OverrideBlank(glCompanyRow("DBA"))
                            End If

                        ' Any non-zero flag becomes Y; zero or blank becomes N.
                        Case "FATCAFilingRequirement"

                            If u.OverrideBlank(dr(f), 0, "") <> 0 Then
                                p = "Y"
                            Else
                                p = "N"
                            End If

                        Case "CombinedFederalStateFiler"

                            p = "N"

                        ' Payer contact details are per run, taken from criteria, so they repeat
                        ' on every row.
                        Case "ContactFirstName", "ContactLastName", "ContactTelephoneNumberAndExtension", "ContactEmailAddress"

                            p = u.OverrideBlank(criteria(f))

                        ' The D-prefixed address columns are read from the payer row selected for
                        ' this row's GL company.
                        Case "DCountry", "DAddress1", "DAddress2", "DCity", "DState", "DPostalCode"

                            p = u.OverrideBlank(glCompanyRow(f))

                        ' Everything else, including PaymentAmount after a box match, is copied
                        ' from the data row as text.
                        Case Else

                            p = u.OverrideBlank(dr(f))

                    End Select

                    ' Embedded quotes are doubled, so A "B" Co is written as "A ""B"" Co".
                    fileContent.Append("""" & p.Replace("""", """""") & """")

                End If

            Next

        Next

        ' Output goes to reportPath\folderName, which is created on first use; an existing file
        ' with the same name is overwritten.
        If Not System.IO.Directory.Exists(runMgr.reportPath & "\" & runMgr.folderName) Then System.IO.Directory.CreateDirectory(runMgr.reportPath & "\" & runMgr.folderName)

        Using outfile = New System.IO.StreamWriter(runMgr.reportPath & "\" & runMgr.folderName & "\" & fileName)
            outfile.Write(fileContent.ToString)
            outfile.Close()
        End Using

        ' The returned path is relative to reportPath, which is the form run expects for the
        ' download link.
        fileName = runMgr.folderName & "\" & fileName

        Return fileName

    End Function

    ''' <summary>
    ''' Builds the fixed-width text file. Rows are walked in GLCompanyKey then State order. When the
    ''' company changes, the previous company's C and K records are flushed and an A record opens
    ''' the new company. Each row adds to its state's box totals and emits a B record. The last
    ''' company is flushed after the loop, and an F record closes the file.
    ''' </summary>
    Private Function createTextFile() As String


        Dim fileName As String = reportName & ".txt"
        Dim dr As DataRow = Nothing
        Dim drv As DataRowView

        Dim glk As Long
        Dim lastGLCompanyKey As Long = -1
        Dim state As String

        ' Sorting by company gives each company one A record followed by its B records, and
        ' sorting by state keeps a state's rows together within it.
        dv.Sort = "GLCompanyKey, State"

        fileContent = New System.Text.StringBuilder
        ' Totals start empty; the loop fills them, and they are cleared after each company's
        ' summary records.
        stateTotals = New Hashtable
        criteria = parms("AllCriteria")

        'append the t record
        appendRecord(getTRecord())

        For Each drv In dv

            glk = u.OverrideBlank(drv("GLCompanyKey"), 0, "")

            ' lastGLCompanyKey starts at -1, so the first row opens a company with an A record
            ' while nothing is pending to flush.
            If glk <> lastGLCompanyKey Then

                ' A non-empty stateTotals means a previous company has rows pending. dr still
                ' holds that company's row, so its key labels the C and K records. C must come
                ' first, because getKRecord clears whatever table getCRecord left in boxTotals.
                If stateTotals.Count > 0 Then
                    appendRecord(getCRecord(u.OverrideBlank(dr("GLCompanyKey"), 0, "")))
                    For Each de As DictionaryEntry In stateTotals
                        ' K records are written only for states with a filing code. That needs
                        ' CombinedFederalStateFiler in criteria and a state mapped to a non-blank
                        ' code.
                        If getStateFilingCode(de.Key).Length > 0 Then appendRecord(getKRecord(de.Key, u.OverrideBlank(dr("GLCompanyKey"), 0, "")))
                    Next
                    stateTotals.Clear()
                End If

                ' dr is both the payer row passed to getARecord and the source of the company key
                ' used in the next flush.
                If glk > 0 Then
                    d.RemoveParameters()
                    d.AddParameter("@GLCompanyKey", SqlDbType.Int, glk)
                    dr = d.ExecuteDataRow("sptGLCompanyGet")
                Else
                    dr = companyRow
                End If
                ' Each A record is built before its B rows, so its sequence number comes before
                ' theirs.
                appendRecord(getARecord(dr))

                lastGLCompanyKey = glk
            End If

            ' The normalized abbreviation is written back into the row, so the State filter in
            ' getKRecord matches the keys stored in stateTotals. An unrecognized value becomes
            ' "**" with a warning.
            drv("State") = getValidStateAbv(u.OverrideBlank(drv("State").ToString.Trim))
            state = drv("State")

            If Not stateTotals.ContainsKey(state) Then stateTotals.Add(state, New Hashtable)
            boxTotals = stateTotals(state)

            ' Running sum per state and box. For example, two CA rows in box "07" of 100.00 and
            ' 250.50 leave stateTotals("CA")("07") at 350.50.
            If Not boxTotals.ContainsKey(u.OverrideBlank(drv("Box1099"))) Then boxTotals.Add(u.OverrideBlank(drv("Box1099")), 0.0)
            boxTotals(u.OverrideBlank(drv("Box1099"))) += u.OverrideBlank(drv("PaymentAmount"), 0, "", 2)

            ' The B record is appended after the totals update, and its sequence number is the
            ' position it takes in the file.
            appendRecord(getBRecord(drv))

        Next

        ' Flush for the last company; dr here is that company's row.
        appendRecord(getCRecord(u.OverrideBlank(dr("GLCompanyKey"), 0, "")))
        For Each de As DictionaryEntry In stateTotals
            If getStateFilingCode(de.Key).Length > 0 Then appendRecord(getKRecord(de.Key, u.OverrideBlank(dr("GLCompanyKey"), 0, "")))
        Next

        ' The F record closes the file with the A-record count and the overall payee count.
        appendRecord(getFRecord)

        If Not System.IO.Directory.Exists(runMgr.reportPath & "\" & runMgr.folderName) Then System.IO.Directory.CreateDirectory(runMgr.reportPath & "\" & runMgr.folderName)

        ' The text file is written as UTF-16 via Encoding.Unicode, unlike the CSV, which uses
        ' StreamWriter's default encoding.
        Using outfile = New System.IO.StreamWriter(runMgr.reportPath & "\" & runMgr.folderName & "\" & fileName, False, System.Text.Encoding.Unicode)
            outfile.Write(fileContent.ToString)
        End Using

        fileName = runMgr.folderName & "\" & fileName

        Return fileName

    End Function

    ''' <summary>
    ''' Every record goes through here, so the counter always equals the position of the next
    ''' record. Records are built before this call, so builders read the counter as their own
    ''' position: T gets 1, the first A gets 2, and so on.
    ''' </summary>
    Private Sub appendRecord(ByVal record As Char())
        recordSequenceNumberOverall += 1
        fileContent.AppendLine(New String(record))
    End Sub

    ''' <summary>
    ''' Transmitter record built from companyRow and criteria. Each local Char array's upper bound
    ''' is one less than its width, so recordIdentifier(0) holds 1 character and transmitterName(39)
    ''' holds 40. getFieldData fills each array in turn, and the loop below copies them end to end.
    ''' The widths add up to exactly 750, which fills record with no gap and no overflow.
    ''' </summary>
    Private Function getTRecord() As Char()

        Dim al As ArrayList = New ArrayList
        Dim record(749) As Char 'total number of characters (spaces) allowed for a T record
        Dim recordIdentifier(0) As Char
        Dim paymentYear(3) As Char
        Dim priorYearDataIndicator(0) As Char
        Dim tinTransmitter(8) As Char
        Dim transmitterControlCode(4) As Char
        Dim tnc(6) As Char
        Dim testFileIndicator(0) As Char
        Dim foreignEntityIndicator(0) As Char
        Dim transmitterName(39) As Char
        Dim tnc2(39) As Char
        Dim paymentCompanyName(39) As Char
        Dim pcn(39) As Char
        Dim mailingAddress(39) As Char
        Dim companyCity(39) As Char
        Dim companyState(1) As Char
        Dim companyZIPCode(8) As Char
        Dim pcan3(14) As Char
        Dim nob1(7) As Char
        Dim pcn1(39) As Char
        Dim tcn(14) As Char
        Dim tea(49) As Char
        Dim daacwje(90) As Char
        Dim ct(7) As Char
        Dim nob(9) As Char
        Dim vin(0) As Char
        Dim vn(39) As Char
        Dim vamc(39) As Char
        Dim vc(39) As Char
        Dim vs(1) As Char
        Dim vz(8) As Char
        Dim vcn(39) As Char
        Dim vctp(14) As Char
        Dim tfa(34) As Char
        Dim tfa2(0) As Char
        Dim tfa3(7) As Char
        Dim tfa4(1) As Char


        al.Add(getFieldData(recordIdentifier, "T", True))
        al.Add(getFieldData(paymentYear, reportingYear, "Payment Year"))
        ' P marks prior-year data only when criteria PriorYear is 1; otherwise the field is a
        ' single space.
        al.Add(getFieldData(priorYearDataIndicator, IIf(u.OverrideBlank(criteria("PriorYear"), 0, "") = 1, "P", ""), , , True))
        ' numbersOnly strips punctuation from the TIN, so 12-3456789 becomes 123456789, which
        ' fills the 9-character field exactly.
        al.Add(getFieldData(tinTransmitter, numbersOnly(u.OverrideBlank(companyRow("EINNumber"))), "Transmitter's TIN", , True))
        al.Add(getFieldData(transmitterControlCode, criteria("TransmitterControlCode"), "Transmitter Control Code", , True))
        al.Add(getFieldData(tnc, , , , True))
        ' The field is T only when TestFileIndicator is truthy; otherwise it is a space.
        al.Add(getFieldData(testFileIndicator, IIf(criteria("TestFileIndicator"), "T", ""), , , True))
        al.Add(getFieldData(foreignEntityIndicator, , , , True))
        al.Add(getFieldData(transmitterName, u.OverrideBlank(companyRow("CompanyName")), "Transmitter Name", , True))
        al.Add(getFieldData(tnc2, , , , True))
        al.Add(getFieldData(paymentCompanyName, u.OverrideBlank(companyRow("CompanyName")), "Company Name", , True))
        al.Add(getFieldData(pcn, , , , True))
        ' concatenate the address lines for the T record
        Dim companyMailingAddress As String = u.OverrideBlank(companyRow("DAddress1")) & IIf(u.OverrideBlank(companyRow("DAddress2")).length > 0, ", " & companyRow("DAddress2"), "") & IIf(u.OverrideBlank(companyRow("DAddress3")).length > 0, ", " & companyRow("DAddress3"), "")
        al.Add(getFieldData(mailingAddress, companyMailingAddress, "Company Mailing Address", , True))
        al.Add(getFieldData(companyCity, u.OverrideBlank(companyRow("DCity")), "Company City", , True))
        al.Add(getFieldData(companyState, u.OverrideBlank(companyRow("DState")), "Company State", , True))
        al.Add(getFieldData(companyZIPCode, u.OverrideBlank(companyRow("DPostalCode")), "Company ZIP Code", , True))
        al.Add(getFieldData(pcan3, , , , True))
        ' The payee count is the number of result rows, right-aligned and zero-padded to 8
        ' characters; 37 becomes 00000037.
        al.Add(getFieldData(nob1, dv.Count.ToString, "Total Number of Payees", "0", False))
        al.Add(getFieldData(pcn1, u.OverrideBlank(criteria("ContactName")), "Contact Name", , True))
        al.Add(getFieldData(tcn, numbersOnly(criteria("ContactTelephoneNumberAndExtension")), "Contact Telephone Number & Extension", , True))
        ' The sixth argument, False, keeps the e-mail address in its original case, while every
        ' other field here is upper-cased.
        al.Add(getFieldData(tea, criteria("ContactEmailAddress"), "Contact E-mail Address", , True, False))
        al.Add(getFieldData(daacwje, , , , True))
        ' The T record is appended first, so this is 1 when called from createTextFile.
        al.Add(getFieldData(ct, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
        al.Add(getFieldData(nob, , , , True))
        ' The vendor fields are constants written identically in every file. Each has a required
        ' name, but none is ever empty, so they never warn.
        al.Add(getFieldData(vin, "V", "Vendor Indicator"))
        al.Add(getFieldData(vn, "Example Software LLC", "Vendor Name"))
        al.Add(getFieldData(vamc, "100 Sample Street", "Vendor Mailing Address"))
        al.Add(getFieldData(vc, "Springfield", "Vendor City"))
        al.Add(getFieldData(vs, "NJ", "Vendor State"))
        al.Add(getFieldData(vz, "12345", "Vendor ZIP Code"))
        al.Add(getFieldData(vcn, "Jane Sample", "Vendor Contact Name"))
        al.Add(getFieldData(vctp, "5555550100", "Vendor Contact Telephone Number & Extension"))
        al.Add(getFieldData(tfa, , , , True))
        al.Add(getFieldData(tfa2, , , , True))
        al.Add(getFieldData(tfa3, , , , True))
        al.Add(getFieldData(tfa4, , , , True))

        ' i starts at -1 and is incremented before each write, so the first character lands at
        ' index 0.
        Dim i As Integer = -1
        For Each a() As Char In al
            For Each c As Char In a
                i += 1
                record(i) = c
            Next
        Next

        Return record
    End Function

    ''' <summary>
    ''' Payer record for one GL company. It scans that company's rows to build the amount-code
    ''' string, then fills the payer fields from glCompanyRow. Each call adds one to
    ''' numberOfARecordsTotal for the F record.
    ''' </summary>
    Private Function getARecord(ByVal glCompanyRow As DataRow) As Char()


        Dim al As ArrayList = New ArrayList
        Dim record(749) As Char 'total number of characters (spaces) allowed for an a record
        Dim recordIdentifier(0) As Char
        Dim paymentYear(3) As Char
        Dim combinedFederalStateFiler(0) As Char
        Dim sequenceNumber(4) As Char
        Dim payerTaxPayerIdentificationNumber(8) As Char
        Dim pcn(3) As Char
        Dim ptc(0) As Char
        Dim tor(1) As Char
        Dim ts(17) As Char
        Dim trac(5) As Char
        Dim tai(0) As Char
        Dim pcn1(39) As Char
        Dim pcn2(39) As Char 'FIELD 6 MULTI ROW
        Dim tap(0) As Char
        Dim dam(39) As Char
        Dim payerCity(39) As Char
        Dim dab(1) As Char
        Dim bcz(8) As Char
        Dim pt(14) As Char
        Dim rfs(259) As Char
        Dim ct(7) As Char
        Dim rfs2(240) As Char
        Dim ct3(1) As Char

        ' Seeded with "_", so the first row's Box1099 differs from it and is recorded.
        Dim paymentType As String = "_" 'place holder
        Dim sdAmount As String
        Dim sd As String = ""

        'create a copy of the DataView for the specific GL company

        dvClone = dv.ToTable.Copy.DefaultView
        ' Filters to this company's rows, treating a null GLCompanyKey as 0 to match the company
        ' fallback.
        dvClone.RowFilter = "ISNULL(GLCompanyKey, 0) = " & u.OverrideBlank(glCompanyRow("GLCompanyKey"), 0, "").ToString
        ' Sorting by Box1099 puts equal boxes together, so comparing each row with the previous
        ' box adds each box's code once.
        dvClone.Sort = "Box1099"

        For Each drv As DataRowView In dvClone

            sdAmount = u.OverrideBlank(drv("Box1099"))

            ' Example for form 1: rows in boxes 01, 01, 06 and 10 give sd "16C". A box with no
            ' case here adds nothing.
            If sdAmount <> paymentType Then
                Select Case form
                    Case 1
                        ' For form 1, the letter given to a box names the B-record amount slot
                        ' getBRecord fills from it: 09 goes to slot A, 14 to B, 10 to C, 12 to D,
                        ' 15 to E and 11 to F.
                        Select Case sdAmount
                            Case "01"
                                sd &= "1"
                            Case "02"
                                sd &= "2"
                            Case "03"
                                sd &= "3"
                            Case "04"
                                sd &= "4"
                            Case "05"
                                sd &= "5"
                            Case "06"
                                sd &= "6"
                            Case "08"
                                sd &= "8"
                            Case "09"
                                sd &= "A"
                            Case "10"
                                sd &= "C"
                            Case "11"
                                sd &= "F"
                            Case "12"
                                sd &= "D"
                            Case "14"
                                sd &= "B"
                            Case "15"
                                sd &= "E"
                        End Select
                    Case 2
                        ' Form 2 follows the same rule against its own B layout: 10 fills slot A,
                        ' 11 slot B, 13 slot D and 12 slot E.
                        Select Case sdAmount
                            Case "01"
                                sd &= "1"
                            Case "02"
                                sd &= "2"
                            Case "03"
                                sd &= "3"
                            Case "04"
                                sd &= "4"
                            Case "05"
                                sd &= "5"
                            Case "06"
                                sd &= "6"
                            Case "08"
                                sd &= "8"
                            Case "09"
                                sd &= "9"
                            Case "10"
                                sd &= "A"
                            Case "11"
                                sd &= "B"
                            Case "12"
                                sd &= "E"
                            Case "13"
                                sd &= "D"
                        End Select
                    Case 3
                        ' Form 3 records only boxes 01 and 04.
                        Select Case sdAmount
                            Case "01"
                                sd &= "1"
                            Case "04"
                                sd &= "4"
                        End Select
                End Select
                paymentType = sdAmount
            End If
        Next

        al.Add(getFieldData(recordIdentifier, "A", , , True))
        al.Add(getFieldData(paymentYear, reportingYear, "Payment Year"))
        ' 1 when CombinedFederalStateFiler is set in criteria; the same flag decides whether K
        ' records and state filing codes are written.
        al.Add(getFieldData(combinedFederalStateFiler, IIf(criteria("CombinedFederalStateFiler"), "1", ""), , , True))
        al.Add(getFieldData(sequenceNumber, , , , True))
        al.Add(getFieldData(payerTaxPayerIdentificationNumber, numbersOnly(u.OverrideBlank(glCompanyRow("EINNumber"))), "Payer's Taxpayer Identification Number (TIN)", , True))
        al.Add(getFieldData(pcn, , , , True))
        al.Add(getFieldData(ptc, , , , True))
        ' The type of return comes from criteria ReportForm (default 1) through getFormCode; 3
        ' gives "NE". An unknown value gives an empty string, which then triggers a missing-data
        ' warning.
        al.Add(getFieldData(tor, getFormCode(u.OverrideBlank(criteria("ReportForm"), 1, "")), "Type of Return", , True))
        ' The amount codes are left-aligned in 18 characters and filled with spaces.
        al.Add(getFieldData(ts, sd, "Amount Codes", , True))
        al.Add(getFieldData(trac, , , , True))
        al.Add(getFieldData(tai, , , , True))
        al.Add(getFieldData(pcn1, u.OverrideBlank(glCompanyRow("CompanyName")), "First Payer Name Line", , True))
        al.Add(getFieldData(pcn2, , , , True))
        al.Add(getFieldData(tap, "0", "Transfer Agent Indicator", , True))
        ' concatenate the address lines for the payer shipping address
        Dim shippingAddressString As String = u.OverrideBlank(glCompanyRow("DAddress1")) & IIf(u.OverrideBlank(glCompanyRow("DAddress2")).length > 0, ", " & glCompanyRow("DAddress2"), "") & IIf(u.OverrideBlank(glCompanyRow("DAddress3")).length > 0, ", " & glCompanyRow("DAddress3"), "")
        al.Add(getFieldData(dam, shippingAddressString, "Payer Shipping Address", , True))
        al.Add(getFieldData(payerCity, u.OverrideBlank(glCompanyRow("DCity")), "Payer City", , True))
        al.Add(getFieldData(dab, u.OverrideBlank(glCompanyRow("DState")), "Payer State", , True))
        al.Add(getFieldData(bcz, u.OverrideBlank(glCompanyRow("DPostalCode")), "Payer ZIP Code", , True))
        ' The phone field keeps digits only and is cut or padded to 15 characters.
        al.Add(getFieldData(pt, numbersOnly(u.OverrideBlank(glCompanyRow("Phone"))), , , True))
        al.Add(getFieldData(rfs, , , , True))
        al.Add(getFieldData(ct, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
        al.Add(getFieldData(rfs2, , , , True))
        al.Add(getFieldData(ct3, , , , True))

        Dim i As Integer = -1
        For Each a() As Char In al
            For Each c As Char In a
                i += 1
                record(i) = c
            Next
        Next

        ' Counted once the record is complete; getFRecord reports the total.
        numberOfARecordsTotal += 1

        Return record


    End Function

    ''' <summary>
    ''' Payee record for one row. Slots 1-8 map straight to boxes 01-08, while slots 9-18 differ per
    ''' form. Only the slot matching the row's Box1099 gets an amount, and the rest are zero-filled.
    ''' Only the TIN, account number, name, address, city, state, ZIP and sequence fields carry a
    ''' required name, so only those warn when empty.
    ''' </summary>
    Private Function getBRecord(ByVal payeeRow As DataRowView) As Char()


        Dim al As ArrayList = New ArrayList
        Dim record(749) As Char 'total number of characters (spaces) allowed for a b record
        Dim recordIdentifier(0) As Char
        Dim paymentYear(3) As Char
        Dim numberOfPayments(0) As Char
        Dim typeOfPayment(3) As Char
        Dim combinedFederalStateFiler(0) As Char
        Dim payeeTaxPayerIdentificationNumber(8) As Char
        Dim payeeAccountNumberForPayee(19) As Char
        Dim pcn(3) As Char
        Dim pcn2(9) As Char
        Dim paymentAmount01(11) As Char
        Dim paymentAmount02(11) As Char
        Dim paymentAmount03(11) As Char
        Dim paymentAmount04(11) As Char
        Dim paymentAmount05(11) As Char
        Dim paymentAmount06(11) As Char
        Dim paymentAmount07(11) As Char
        Dim paymentAmount08(11) As Char
        Dim paymentAmount09(11) As Char
        Dim paymentAmount10(11) As Char
        Dim paymentAmount11(11) As Char
        Dim paymentAmount12(11) As Char
        Dim paymentAmount13(11) As Char
        Dim paymentAmount14(11) As Char
        Dim paymentAmount15(11) As Char
        Dim paymentAmount16(11) As Char
        Dim paymentAmount17(11) As Char
        Dim paymentAmount18(11) As Char
        Dim specialDataEntries(15) As Char
        Dim foreignCountry(0) As Char
        Dim fn(39) As Char
        Dim fn2(39) As Char
        Dim dam(39) As Char
        Dim dam2(39) As Char
        Dim dam3(39) As Char
        Dim payeeState(1) As Char
        Dim payeeZIPCode(8) As Char
        Dim fc(0) As Char
        Dim ct(7) As Char
        Dim pt(35) As Char
        Dim pt2(0) As Char
        Dim pt3(1) As Char
        Dim pt4(0) As Char
        Dim pt5(39) As Char
        Dim pt6(12) As Char
        Dim pt7(114) As Char
        Dim pt8(174) As Char
        Dim fatcaFilingRequirement(0) As Char
        Dim pt9(61) As Char
        Dim pt10(59) As Char
        Dim pt11(11) As Char
        Dim pt12(11) As Char
        Dim tssi(1) As Char
        Dim tsc(1) As Char


        al.Add(getFieldData(recordIdentifier, "B"))
        al.Add(getFieldData(paymentYear, reportingYear))
        al.Add(getFieldData(numberOfPayments))
        al.Add(getFieldData(typeOfPayment))
        al.Add(getFieldData(combinedFederalStateFiler))

        al.Add(getFieldData(payeeTaxPayerIdentificationNumber, numbersOnly(u.OverrideBlank(payeeRow("EINNumber"))), "Payee's Taxpayer Identification Number (TIN)"))
        al.Add(getFieldData(payeeAccountNumberForPayee, u.OverrideBlank(payeeRow("VendorID")), "Payer's Account Number For Payee"))
        al.Add(getFieldData(pcn))
        al.Add(getFieldData(pcn2))
        ' Amounts are right-aligned and zero-filled to 12 digits. If a box 02 row's amount formats
        ' as 1,234.50, slot 2 becomes 000000123450 and every other slot 000000000000.
        al.Add(getFieldData(paymentAmount01, getPayentAmountByBox(payeeRow, "01"), , "0", False))
        al.Add(getFieldData(paymentAmount02, getPayentAmountByBox(payeeRow, "02"), , "0", False))
        al.Add(getFieldData(paymentAmount03, getPayentAmountByBox(payeeRow, "03"), , "0", False))
        al.Add(getFieldData(paymentAmount04, getPayentAmountByBox(payeeRow, "04"), , "0", False))
        al.Add(getFieldData(paymentAmount05, getPayentAmountByBox(payeeRow, "05"), , "0", False))
        al.Add(getFieldData(paymentAmount06, getPayentAmountByBox(payeeRow, "06"), , "0", False))
        al.Add(getFieldData(paymentAmount07, getPayentAmountByBox(payeeRow, "07"), , "0", False))
        al.Add(getFieldData(paymentAmount08, getPayentAmountByBox(payeeRow, "08"), , "0", False))

        Select Case form

            Case 1

                ' The form 1 order matches getCRecord, getKRecord and the letters getARecord
                ' emits: slot 9 is box 13, A is 09, B is 14, C is 10, D is 12, E is 15 and F is
                ' 11.
                al.Add(getFieldData(paymentAmount09, getPayentAmountByBox(payeeRow, "13"), , "0", False))
                al.Add(getFieldData(paymentAmount10, getPayentAmountByBox(payeeRow, "09"), , "0", False))
                al.Add(getFieldData(paymentAmount11, getPayentAmountByBox(payeeRow, "14"), , "0", False))
                al.Add(getFieldData(paymentAmount12, getPayentAmountByBox(payeeRow, "10"), , "0", False))
                al.Add(getFieldData(paymentAmount13, getPayentAmountByBox(payeeRow, "12"), , "0", False))
                al.Add(getFieldData(paymentAmount14, getPayentAmountByBox(payeeRow, "15"), , "0", False))
                al.Add(getFieldData(paymentAmount15, getPayentAmountByBox(payeeRow, "11"), , "0", False))
                al.Add(getFieldData(paymentAmount16, getPayentAmountByBox(payeeRow, "16"), , "0", False))
                al.Add(getFieldData(paymentAmount17, getPayentAmountByBox(payeeRow, "17"), , "0", False))
                al.Add(getFieldData(paymentAmount18, getPayentAmountByBox(payeeRow, "18"), , "0", False))

            Case 2

                ' Form 2 puts boxes 14 and 12 into slots C and E; form 3 maps its slots straight
                ' to the matching boxes.
                al.Add(getFieldData(paymentAmount09, getPayentAmountByBox(payeeRow, "09"), , "0", False))
                al.Add(getFieldData(paymentAmount10, getPayentAmountByBox(payeeRow, "10"), , "0", False))
                al.Add(getFieldData(paymentAmount11, getPayentAmountByBox(payeeRow, "11"), , "0", False))
                al.Add(getFieldData(paymentAmount12, getPayentAmountByBox(payeeRow, "14"), , "0", False))
                al.Add(getFieldData(paymentAmount13, getPayentAmountByBox(payeeRow, "13"), , "0", False))
                al.Add(getFieldData(paymentAmount14, getPayentAmountByBox(payeeRow, "12"), , "0", False))
                al.Add(getFieldData(paymentAmount15, getPayentAmountByBox(payeeRow, "15"), , "0", False))
                al.Add(getFieldData(paymentAmount16, getPayentAmountByBox(payeeRow, "16"), , "0", False))
                al.Add(getFieldData(paymentAmount17, getPayentAmountByBox(payeeRow, "17"), , "0", False))
                al.Add(getFieldData(paymentAmount18, getPayentAmountByBox(payeeRow, "18"), , "0", False))

            Case 3

                al.Add(getFieldData(paymentAmount09, getPayentAmountByBox(payeeRow, "09"), , "0", False))
                al.Add(getFieldData(paymentAmount10, getPayentAmountByBox(payeeRow, "10"), , "0", False))
                al.Add(getFieldData(paymentAmount11, getPayentAmountByBox(payeeRow, "11"), , "0", False))
                al.Add(getFieldData(paymentAmount12, getPayentAmountByBox(payeeRow, "12"), , "0", False))
                al.Add(getFieldData(paymentAmount13, getPayentAmountByBox(payeeRow, "13"), , "0", False))
                al.Add(getFieldData(paymentAmount14, getPayentAmountByBox(payeeRow, "14"), , "0", False))
                al.Add(getFieldData(paymentAmount15, getPayentAmountByBox(payeeRow, "15"), , "0", False))
                al.Add(getFieldData(paymentAmount16, getPayentAmountByBox(payeeRow, "16"), , "0", False))
                al.Add(getFieldData(paymentAmount17, getPayentAmountByBox(payeeRow, "17"), , "0", False))
                al.Add(getFieldData(paymentAmount18, getPayentAmountByBox(payeeRow, "18"), , "0", False))

        End Select


        al.Add(getFieldData(specialDataEntries))
        al.Add(getFieldData(foreignCountry))

        ' The payee name and second line (DBA) are cut to 40 characters and upper-cased like the
        ' other fields.
        al.Add(getFieldData(fn, u.OverrideBlank(payeeRow("CompanyName")), "First Payee Name Line"))
        al.Add(getFieldData(fn2, u.OverrideBlank(payeeRow("DBA"))))
        Dim paymentMailingAddress As String = u.OverrideBlank(payeeRow("Address1")) & IIf(u.OverrideBlank(payeeRow("Address2")).length > 0, ", " & payeeRow("Address2"), "") & IIf(u.OverrideBlank(payeeRow("Address3")).length > 0, ", " & payeeRow("Address3"), "")
        al.Add(getFieldData(dam, paymentMailingAddress, "Payee Mailing Address"))
        al.Add(getFieldData(dam2))
        al.Add(getFieldData(dam3, u.OverrideBlank(payeeRow("City")), "Payee City"))
        ' Messages are suppressed here because createTextFile already normalized the state and
        ' warned. A "**" coming back in is unrecognized and returns empty, so getFieldData fills
        ' the field with ** under a missing-data warning.
        al.Add(getFieldData(payeeState, getValidStateAbv(u.OverrideBlank(payeeRow("State")), True), "Payee State"))
        al.Add(getFieldData(payeeZIPCode, u.OverrideBlank(payeeRow("PostalCode")), "Payee ZIP Code"))
        al.Add(getFieldData(fc))
        al.Add(getFieldData(ct, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
        al.Add(getFieldData(pt))
        al.Add(getFieldData(pt2))
        al.Add(getFieldData(pt3))

        Select Case form

            ' Each form's tail totals 204 characters, which brings every B record to 750.
            Case 1

                al.Add(getFieldData(pt4))
                al.Add(getFieldData(pt7))
                al.Add(getFieldData(pt10))
                al.Add(getFieldData(pt11))
                al.Add(getFieldData(pt12))
                ' payeeState has just been filled, so its two characters give the state for the
                ' filing code. The field is blank unless CombinedFederalStateFiler is set and the
                ' state has a code.
                al.Add(getFieldData(tssi, getStateFilingCode(payeeState)))
                al.Add(getFieldData(tsc))

            Case 2

                al.Add(getFieldData(pt5))
                al.Add(getFieldData(pt6))
                ' The FATCA flag is 1 for any non-zero row value; otherwise it is a space.
                al.Add(getFieldData(fatcaFilingRequirement, IIf(u.OverrideBlank(payeeRow("FATCAFilingRequirement"), 0, "") <> 0, "1", ""), , , True))
                al.Add(getFieldData(pt9))
                al.Add(getFieldData(pt10))
                al.Add(getFieldData(pt11))
                al.Add(getFieldData(pt12))
                al.Add(getFieldData(tssi, getStateFilingCode(payeeState)))
                al.Add(getFieldData(tsc))

            Case 3

                al.Add(getFieldData(pt4))
                al.Add(getFieldData(pt8))
                al.Add(getFieldData(pt11))
                al.Add(getFieldData(pt12))
                ' Form 3 leaves the state filing code blank.
                al.Add(getFieldData(tssi))
                al.Add(getFieldData(tsc))

        End Select

        Dim i As Integer = -1
        For Each a() As Char In al
            For Each c As Char In a
                i += 1
                record(i) = c
            Next
        Next


        Return record

    End Function

    ''' <summary>
    ''' Summary record for one GL company. boxTotals is rebuilt by summing every state's box totals,
    ''' so it covers only the rows added since stateTotals was last cleared, which is the current
    ''' company. It must run before getKRecord, which clears whatever boxTotals then refers to.
    ''' </summary>
    Public Function getCRecord(ByVal glCompanyKey As Long) As Char()

        Dim al As ArrayList = New ArrayList
        Dim record(749) As Char 'total number of characters (spaces) allowed for a C record
        Dim recordIdentifier(0) As Char
        Dim numberOfPayees(7) As Char
        Dim payerStateCode(5) As Char
        Dim controlTotal01(17) As Char
        Dim controlTotal02(17) As Char
        Dim controlTotal03(17) As Char
        Dim controlTotal04(17) As Char
        Dim controlTotal05(17) As Char
        Dim controlTotal06(17) As Char
        Dim controlTotal07(17) As Char
        Dim controlTotal08(17) As Char
        Dim controlTotal09(17) As Char
        Dim controlTotal10(17) As Char
        Dim controlTotal11(17) As Char
        Dim controlTotal12(17) As Char
        Dim controlTotal13(17) As Char
        Dim controlTotal14(17) As Char
        Dim controlTotal15(17) As Char
        Dim controlTotal16(17) As Char
        Dim controlTotal17(17) As Char
        Dim controlTotal18(17) As Char
        Dim specialDataEntries(159) As Char
        Dim sequenceNumber(7) As Char
        Dim controlTotal19(240) As Char
        Dim specialDataEntries2(1) As Char

        ' creating a copy of the masterView so it doesn't remove defined sorts//filters
        dvClone = dv.ToTable.Copy.DefaultView
        ' The payee count is the number of result rows for this company, with a null key counted
        ' as 0.
        dvClone.RowFilter = "ISNULL(GLCompanyKey, 0) = " & glCompanyKey.ToString
        boxTotals = New Hashtable

        Dim stateTotalsHash As Hashtable

        For Each de As DictionaryEntry In stateTotals

            stateTotalsHash = de.Value

            For Each boxDe As DictionaryEntry In stateTotalsHash

                If Not boxTotals.ContainsKey(boxDe.Key) Then boxTotals.Add(boxDe.Key, 0.0)
                boxTotals(boxDe.Key) += boxDe.Value

            Next

        Next

        ' Every box key is ensured, so each control-total lookup below finds an entry whether or
        ' not any row used that box.
        If Not boxTotals.ContainsKey("01") Then boxTotals.Add("01", 0.0)
        If Not boxTotals.ContainsKey("02") Then boxTotals.Add("02", 0.0)
        If Not boxTotals.ContainsKey("03") Then boxTotals.Add("03", 0.0)
        If Not boxTotals.ContainsKey("04") Then boxTotals.Add("04", 0.0)
        If Not boxTotals.ContainsKey("05") Then boxTotals.Add("05", 0.0)
        If Not boxTotals.ContainsKey("06") Then boxTotals.Add("06", 0.0)
        If Not boxTotals.ContainsKey("07") Then boxTotals.Add("07", 0.0)
        If Not boxTotals.ContainsKey("08") Then boxTotals.Add("08", 0.0)
        If Not boxTotals.ContainsKey("09") Then boxTotals.Add("09", 0.0)
        If Not boxTotals.ContainsKey("10") Then boxTotals.Add("10", 0.0)
        If Not boxTotals.ContainsKey("11") Then boxTotals.Add("11", 0.0)
        If Not boxTotals.ContainsKey("12") Then boxTotals.Add("12", 0.0)
        If Not boxTotals.ContainsKey("13") Then boxTotals.Add("13", 0.0)
        If Not boxTotals.ContainsKey("14") Then boxTotals.Add("14", 0.0)
        If Not boxTotals.ContainsKey("15") Then boxTotals.Add("15", 0.0)
        If Not boxTotals.ContainsKey("16") Then boxTotals.Add("16", 0.0)
        If Not boxTotals.ContainsKey("17") Then boxTotals.Add("17", 0.0)
        If Not boxTotals.ContainsKey("18") Then boxTotals.Add("18", 0.0)

        al.Add(getFieldData(recordIdentifier, "C"))
        al.Add(getFieldData(numberOfPayees, dvClone.Count.ToString, "Number of Payees", "0", False))
        al.Add(getFieldData(payerStateCode))
        ' Totals are formatted with two decimals and only the digits kept, so 1500 becomes 150000
        ' and pads to 000000000000150000 in the 18-character field, whatever decimal separator the
        ' culture uses.
        al.Add(getFieldData(controlTotal01, numbersOnly(CDbl(boxTotals("01")).ToString("F2", ci)), "Control Total 1", "0", False))
        al.Add(getFieldData(controlTotal02, numbersOnly(CDbl(boxTotals("02")).ToString("F2", ci)), "Control Total 2", "0", False))
        al.Add(getFieldData(controlTotal03, numbersOnly(CDbl(boxTotals("03")).ToString("F2", ci)), "Control Total 3", "0", False))
        al.Add(getFieldData(controlTotal04, numbersOnly(CDbl(boxTotals("04")).ToString("F2", ci)), "Control Total 4", "0", False))
        al.Add(getFieldData(controlTotal05, numbersOnly(CDbl(boxTotals("05")).ToString("F2", ci)), "Control Total 5", "0", False))
        al.Add(getFieldData(controlTotal06, numbersOnly(CDbl(boxTotals("06")).ToString("F2", ci)), "Control Total 6", "0", False))
        al.Add(getFieldData(controlTotal07, numbersOnly(CDbl(boxTotals("07")).ToString("F2", ci)), "Control Total 7", "0", False))
        al.Add(getFieldData(controlTotal08, numbersOnly(CDbl(boxTotals("08")).ToString("F2", ci)), "Control Total 8", "0", False))

        Select Case form

            Case 1

                ' Slot letters follow getBRecord's form 1 layout, so box 13 feeds total 9 and box
                ' 09 feeds total A.
                al.Add(getFieldData(controlTotal09, numbersOnly(CDbl(boxTotals("13")).ToString("F2", ci)), "Control Total 9", "0", False))
                al.Add(getFieldData(controlTotal10, numbersOnly(CDbl(boxTotals("09")).ToString("F2", ci)), "Control Total A", "0", False))
                al.Add(getFieldData(controlTotal11, numbersOnly(CDbl(boxTotals("14")).ToString("F2", ci)), "Control Total B", "0", False))
                al.Add(getFieldData(controlTotal12, numbersOnly(CDbl(boxTotals("10")).ToString("F2", ci)), "Control Total C", "0", False))
                al.Add(getFieldData(controlTotal13, numbersOnly(CDbl(boxTotals("12")).ToString("F2", ci)), "Control Total D", "0", False))
                al.Add(getFieldData(controlTotal14, numbersOnly(CDbl(boxTotals("15")).ToString("F2", ci)), "Control Total E", "0", False))
                al.Add(getFieldData(controlTotal15, numbersOnly(CDbl(boxTotals("11")).ToString("F2", ci)), "Control Total F", "0", False))
                al.Add(getFieldData(controlTotal16, numbersOnly(CDbl(boxTotals("16")).ToString("F2", ci)), "Control Total G", "0", False))
                al.Add(getFieldData(controlTotal17, numbersOnly(CDbl(boxTotals("17")).ToString("F2", ci)), "Control Total H", "0", False))
                al.Add(getFieldData(controlTotal18, numbersOnly(CDbl(boxTotals("18")).ToString("F2", ci)), "Control Total J", "0", False))

            Case 2

                al.Add(getFieldData(controlTotal09, numbersOnly(CDbl(boxTotals("09")).ToString("F2", ci)), "Control Total 9", "0", False))
                al.Add(getFieldData(controlTotal10, numbersOnly(CDbl(boxTotals("10")).ToString("F2", ci)), "Control Total A", "0", False))
                al.Add(getFieldData(controlTotal11, numbersOnly(CDbl(boxTotals("11")).ToString("F2", ci)), "Control Total B", "0", False))
                al.Add(getFieldData(controlTotal12, numbersOnly(CDbl(boxTotals("14")).ToString("F2", ci)), "Control Total C", "0", False))
                al.Add(getFieldData(controlTotal13, numbersOnly(CDbl(boxTotals("13")).ToString("F2", ci)), "Control Total D", "0", False))
                al.Add(getFieldData(controlTotal14, numbersOnly(CDbl(boxTotals("12")).ToString("F2", ci)), "Control Total E", "0", False))
                al.Add(getFieldData(controlTotal15, numbersOnly(CDbl(boxTotals("15")).ToString("F2", ci)), "Control Total F", "0", False))
                al.Add(getFieldData(controlTotal16, numbersOnly(CDbl(boxTotals("16")).ToString("F2", ci)), "Control Total G", "0", False))
                al.Add(getFieldData(controlTotal17, numbersOnly(CDbl(boxTotals("17")).ToString("F2", ci)), "Control Total H", "0", False))
                al.Add(getFieldData(controlTotal18, numbersOnly(CDbl(boxTotals("18")).ToString("F2", ci)), "Control Total J", "0", False))

            Case 3
                al.Add(getFieldData(controlTotal09, numbersOnly(CDbl(boxTotals("09")).ToString("F2", ci)), "Control Total 9", "0", False))
                al.Add(getFieldData(controlTotal10, numbersOnly(CDbl(boxTotals("10")).ToString("F2", ci)), "Control Total A", "0", False))
                al.Add(getFieldData(controlTotal11, numbersOnly(CDbl(boxTotals("11")).ToString("F2", ci)), "Control Total B", "0", False))
                al.Add(getFieldData(controlTotal12, numbersOnly(CDbl(boxTotals("12")).ToString("F2", ci)), "Control Total C", "0", False))
                al.Add(getFieldData(controlTotal13, numbersOnly(CDbl(boxTotals("13")).ToString("F2", ci)), "Control Total D", "0", False))
                al.Add(getFieldData(controlTotal14, numbersOnly(CDbl(boxTotals("14")).ToString("F2", ci)), "Control Total E", "0", False))
                al.Add(getFieldData(controlTotal15, numbersOnly(CDbl(boxTotals("15")).ToString("F2", ci)), "Control Total F", "0", False))
                al.Add(getFieldData(controlTotal16, numbersOnly(CDbl(boxTotals("16")).ToString("F2", ci)), "Control Total G", "0", False))
                al.Add(getFieldData(controlTotal17, numbersOnly(CDbl(boxTotals("17")).ToString("F2", ci)), "Control Total H", "0", False))
                al.Add(getFieldData(controlTotal18, numbersOnly(CDbl(boxTotals("18")).ToString("F2", ci)), "Control Total J", "0", False))

        End Select

        al.Add(getFieldData(specialDataEntries))
        ' The C record's own position in the file.
        al.Add(getFieldData(sequenceNumber, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
        al.Add(getFieldData(controlTotal19))
        al.Add(getFieldData(specialDataEntries2))

        Dim i As Integer = -1
        For Each a() As Char In al
            For Each c As Char In a
                i += 1
                record(i) = c
            Next
        Next

        Return record


    End Function

    ''' <summary>
    ''' State summary for one company. It counts this company's rows in stateKey and writes that
    ''' state's box totals plus its filing code. The State filter relies on the normalized values
    ''' createTextFile wrote back into the rows.
    ''' </summary>
    Public Function getKRecord(ByVal stateKey As String, ByVal glCompanyKey As Long) As Char()

        Dim al As ArrayList = New ArrayList
        Dim record(749) As Char 'total number of characters (spaces) allowed for a K record
        Dim recordIdentifier(0) As Char
        Dim numberOfPayees(7) As Char
        Dim payerStateCode(5) As Char
        Dim controlTotal01(17) As Char
        Dim controlTotal02(17) As Char
        Dim controlTotal03(17) As Char
        Dim controlTotal04(17) As Char
        Dim controlTotal05(17) As Char
        Dim controlTotal06(17) As Char
        Dim controlTotal07(17) As Char
        Dim controlTotal08(17) As Char
        Dim controlTotal09(17) As Char
        Dim controlTotal10(17) As Char
        Dim controlTotal11(17) As Char
        Dim controlTotal12(17) As Char
        Dim controlTotal13(17) As Char
        Dim controlTotal14(17) As Char
        Dim controlTotal15(17) As Char
        Dim controlTotal16(17) As Char
        Dim controlTotal17(17) As Char
        Dim controlTotal18(17) As Char
        Dim specialDataEntries(159) As Char
        Dim sequenceNumber(7) As Char
        Dim specialDataEntries2(198) As Char
        Dim specialDataEntries3(17) As Char
        Dim specialDataEntries4(17) As Char
        Dim specialDataEntries5(3) As Char
        Dim stateFiling(1) As Char
        Dim specialDataEntries7(1) As Char

        dvClone = dv.ToTable.Copy.DefaultView
        dvClone.RowFilter = "State = '" & stateKey & "' AND ISNULL(GLCompanyKey, 0) = " & glCompanyKey.ToString

        ' This clears the table getCRecord built before boxTotals is repointed. If it ran before
        ' any C record, boxTotals would still point at a state's totals and wipe them, so callers
        ' emit C first.
        boxTotals.Clear()
        boxTotals = stateTotals(stateKey)


        ' The zero entries go into the state's own Hashtable inside stateTotals, which is
        ' discarded when stateTotals is cleared after the company.
        If Not boxTotals.ContainsKey("01") Then boxTotals.Add("01", 0.0)
        If Not boxTotals.ContainsKey("02") Then boxTotals.Add("02", 0.0)
        If Not boxTotals.ContainsKey("03") Then boxTotals.Add("03", 0.0)
        If Not boxTotals.ContainsKey("04") Then boxTotals.Add("04", 0.0)
        If Not boxTotals.ContainsKey("05") Then boxTotals.Add("05", 0.0)
        If Not boxTotals.ContainsKey("06") Then boxTotals.Add("06", 0.0)
        If Not boxTotals.ContainsKey("07") Then boxTotals.Add("07", 0.0)
        If Not boxTotals.ContainsKey("08") Then boxTotals.Add("08", 0.0)
        If Not boxTotals.ContainsKey("09") Then boxTotals.Add("09", 0.0)
        If Not boxTotals.ContainsKey("10") Then boxTotals.Add("10", 0.0)
        If Not boxTotals.ContainsKey("11") Then boxTotals.Add("11", 0.0)
        If Not boxTotals.ContainsKey("12") Then boxTotals.Add("12", 0.0)
        If Not boxTotals.ContainsKey("13") Then boxTotals.Add("13", 0.0)
        If Not boxTotals.ContainsKey("14") Then boxTotals.Add("14", 0.0)
        If Not boxTotals.ContainsKey("15") Then boxTotals.Add("15", 0.0)
        If Not boxTotals.ContainsKey("16") Then boxTotals.Add("16", 0.0)
        If Not boxTotals.ContainsKey("17") Then boxTotals.Add("17", 0.0)
        If Not boxTotals.ContainsKey("18") Then boxTotals.Add("18", 0.0)

        al.Add(getFieldData(recordIdentifier, "K"))
        al.Add(getFieldData(numberOfPayees, dvClone.Count.ToString, "Number of Payees", "0", False))
        al.Add(getFieldData(payerStateCode))
        al.Add(getFieldData(controlTotal01, numbersOnly(CDbl(boxTotals("01")).ToString("F2", ci)), "Control Total 1", "0", False))
        al.Add(getFieldData(controlTotal02, numbersOnly(CDbl(boxTotals("02")).ToString("F2", ci)), "Control Total 2", "0", False))
        al.Add(getFieldData(controlTotal03, numbersOnly(CDbl(boxTotals("03")).ToString("F2", ci)), "Control Total 3", "0", False))
        al.Add(getFieldData(controlTotal04, numbersOnly(CDbl(boxTotals("04")).ToString("F2", ci)), "Control Total 4", "0", False))
        al.Add(getFieldData(controlTotal05, numbersOnly(CDbl(boxTotals("05")).ToString("F2", ci)), "Control Total 5", "0", False))
        al.Add(getFieldData(controlTotal06, numbersOnly(CDbl(boxTotals("06")).ToString("F2", ci)), "Control Total 6", "0", False))
        al.Add(getFieldData(controlTotal07, numbersOnly(CDbl(boxTotals("07")).ToString("F2", ci)), "Control Total 7", "0", False))
        al.Add(getFieldData(controlTotal08, numbersOnly(CDbl(boxTotals("08")).ToString("F2", ci)), "Control Total 8", "0", False))

        Select Case form

            Case 1

                ' For form 1 this order must match the one in getCRecord, so compare both when
                ' changing either.
                al.Add(getFieldData(controlTotal09, numbersOnly(CDbl(boxTotals("13")).ToString("F2", ci)), "Control Total 9", "0", False))
                al.Add(getFieldData(controlTotal10, numbersOnly(CDbl(boxTotals("09")).ToString("F2", ci)), "Control Total A", "0", False))
                al.Add(getFieldData(controlTotal11, numbersOnly(CDbl(boxTotals("14")).ToString("F2", ci)), "Control Total B", "0", False))
                al.Add(getFieldData(controlTotal12, numbersOnly(CDbl(boxTotals("10")).ToString("F2", ci)), "Control Total C", "0", False))
                al.Add(getFieldData(controlTotal13, numbersOnly(CDbl(boxTotals("12")).ToString("F2", ci)), "Control Total D", "0", False))
                al.Add(getFieldData(controlTotal14, numbersOnly(CDbl(boxTotals("15")).ToString("F2", ci)), "Control Total E", "0", False))
                al.Add(getFieldData(controlTotal15, numbersOnly(CDbl(boxTotals("11")).ToString("F2", ci)), "Control Total F", "0", False))
                al.Add(getFieldData(controlTotal16, numbersOnly(CDbl(boxTotals("16")).ToString("F2", ci)), "Control Total G", "0", False))
                al.Add(getFieldData(controlTotal17, numbersOnly(CDbl(boxTotals("17")).ToString("F2", ci)), "Control Total H", "0", False))
                al.Add(getFieldData(controlTotal18, numbersOnly(CDbl(boxTotals("18")).ToString("F2", ci)), "Control Total J", "0", False))

            Case 2

                al.Add(getFieldData(controlTotal09, numbersOnly(CDbl(boxTotals("09")).ToString("F2", ci)), "Control Total 9", "0", False))
                al.Add(getFieldData(controlTotal10, numbersOnly(CDbl(boxTotals("10")).ToString("F2", ci)), "Control Total A", "0", False))
                al.Add(getFieldData(controlTotal11, numbersOnly(CDbl(boxTotals("11")).ToString("F2", ci)), "Control Total B", "0", False))
                al.Add(getFieldData(controlTotal12, numbersOnly(CDbl(boxTotals("14")).ToString("F2", ci)), "Control Total C", "0", False))
                al.Add(getFieldData(controlTotal13, numbersOnly(CDbl(boxTotals("13")).ToString("F2", ci)), "Control Total D", "0", False))
                al.Add(getFieldData(controlTotal14, numbersOnly(CDbl(boxTotals("12")).ToString("F2", ci)), "Control Total E", "0", False))
                al.Add(getFieldData(controlTotal15, numbersOnly(CDbl(boxTotals("15")).ToString("F2", ci)), "Control Total F", "0", False))
                al.Add(getFieldData(controlTotal16, numbersOnly(CDbl(boxTotals("16")).ToString("F2", ci)), "Control Total G", "0", False))
                al.Add(getFieldData(controlTotal17, numbersOnly(CDbl(boxTotals("17")).ToString("F2", ci)), "Control Total H", "0", False))
                al.Add(getFieldData(controlTotal18, numbersOnly(CDbl(boxTotals("18")).ToString("F2", ci)), "Control Total J", "0", False))

            Case 3

                al.Add(getFieldData(controlTotal09, numbersOnly(CDbl(boxTotals("09")).ToString("F2", ci)), "Control Total 9", "0", False))
                al.Add(getFieldData(controlTotal10, numbersOnly(CDbl(boxTotals("10")).ToString("F2", ci)), "Control Total A", "0", False))
                al.Add(getFieldData(controlTotal11, numbersOnly(CDbl(boxTotals("11")).ToString("F2", ci)), "Control Total B", "0", False))
                al.Add(getFieldData(controlTotal12, numbersOnly(CDbl(boxTotals("12")).ToString("F2", ci)), "Control Total C", "0", False))
                al.Add(getFieldData(controlTotal13, numbersOnly(CDbl(boxTotals("13")).ToString("F2", ci)), "Control Total D", "0", False))
                al.Add(getFieldData(controlTotal14, numbersOnly(CDbl(boxTotals("14")).ToString("F2", ci)), "Control Total E", "0", False))
                al.Add(getFieldData(controlTotal15, numbersOnly(CDbl(boxTotals("15")).ToString("F2", ci)), "Control Total F", "0", False))
                al.Add(getFieldData(controlTotal16, numbersOnly(CDbl(boxTotals("16")).ToString("F2", ci)), "Control Total G", "0", False))
                al.Add(getFieldData(controlTotal17, numbersOnly(CDbl(boxTotals("17")).ToString("F2", ci)), "Control Total H", "0", False))
                al.Add(getFieldData(controlTotal18, numbersOnly(CDbl(boxTotals("18")).ToString("F2", ci)), "Control Total J", "0", False))

        End Select

        al.Add(getFieldData(specialDataEntries))
        al.Add(getFieldData(sequenceNumber, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
        al.Add(getFieldData(specialDataEntries2))
        al.Add(getFieldData(specialDataEntries3))
        al.Add(getFieldData(specialDataEntries4))
        ' Empty data with no required name becomes four spaces.
        al.Add(getFieldData(specialDataEntries5, "", , , True))
        ' The field is required, so a state without a code would warn and be filled with "**";
        ' createTextFile calls this only for states that have a code.
        al.Add(getFieldData(stateFiling, getStateFilingCode(stateKey), "Combined Federal/State Code", , True))
        al.Add(getFieldData(specialDataEntries7))

        Dim i As Integer = -1
        For Each a() As Char In al
            For Each c As Char In a
                i += 1
                record(i) = c
            Next
        Next

        Return record

    End Function

    ''' <summary>
    ''' Closing record holding the number of A records, the total payees across all companies
    ''' (dv.Count) and its own sequence number; the rest is padding.
    ''' </summary>
    Public Function getFRecord() As Char()
        Dim al As ArrayList = New ArrayList
        Dim record(749) As Char 'total number of characters (spaces) allowed for an F record
        Dim recordIdentifier(0) As Char
        Dim totalNumber(7) As Char
        Dim cco(20) As Char
        Dim noteb(18) As Char
        Dim tnop(7) As Char
        Dim tco(441) As Char
        Dim sequenceNumber(7) As Char
        Dim rs(240) As Char
        Dim foreignEntityIndicator(1) As Char

        al.Add(getFieldData(recordIdentifier, "F"))
        ' numberOfARecordsTotal is converted to text, and the empty required name means no
        ' warning; 3 A records give 00000003.
        al.Add(getFieldData(totalNumber, numberOfARecordsTotal, "", "0", False))
        ' Placeholder "0" with left alignment and no data gives 21 zeros.
        al.Add(getFieldData(cco, , , "0"))
        al.Add(getFieldData(noteb))
        al.Add(getFieldData(tnop, dv.Count.ToString, "Total Number of Payees", "0", False))
        al.Add(getFieldData(tco))
        al.Add(getFieldData(sequenceNumber, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
        al.Add(getFieldData(rs))
        al.Add(getFieldData(foreignEntityIndicator))



        Dim i As Integer = -1
        For Each a() As Char In al
            For Each c As Char In a
                i += 1
                record(i) = c
            Next
        Next

        Return record

    End Function

    ''' <summary>
    ''' Fits data into the field's width and returns the same array it filled. Empty data with a
    ''' requiredFieldName adds a warning and switches the filler to "*". Data is upper-cased unless
    ''' allCaps is False, padded with placeHolder on the right (leftAlign) or on the left, and cut
    ''' to the field width when longer.
    ''' </summary>
    Private Function getFieldData(ByRef field As Char(), _
                                  Optional ByVal data As String = "", _
                                  Optional ByVal requiredFieldName As String = "", _
                                  Optional ByVal placeHolder As String = " ", _
                                  Optional ByVal leftAlign As Boolean = True, _
                                  Optional ByVal allCaps As Boolean = True) As Char()

        '#### CONVERT NULL TO STRING
        data = u.OverrideBlank(data)

        Dim message As String
        Dim i As Integer

        ' An empty required 9-character TIN becomes *********, and the warning quotes the record
        ' number and the nine asterisks.
        If requiredFieldName.length > 0 And data.length = 0 Then

            placeHolder = "*"
            message = "Record " & recordSequenceNumberOverall.ToString & " is missing required data in """ & requiredFieldName & """ field. The missing data has been replaced with "

            For i = 0 To field.Length - 1
                message &= placeHolder
            Next

            message &= " in the file."
            appendWarning(message)

        End If

        If allCaps Then data = data.ToUpper


        ' Right alignment prepends field.length minus data.length fillers: field width 8, data
        ' "37" and filler "0" give six zeros and "00000037".
        If data.length < field.length Then

            'FIELD DATA ISN'T LONG ENOUGH -> APPEND PLACE HOLDER (e.g. SPACE OR ZERO)
            If leftAlign Then

                For i = data.length To field.length - 1
                    data &= placeHolder
                Next

            Else

                For i = 0 To field.length - (data.length + 1)
                    data = placeHolder & data
                Next

            End If

        End If

        ' Exactly field.length characters are copied, so data longer than the field is cut on the
        ' right; a 45-character name keeps its first 40.
        For i = 0 To field.length - 1
            field(i) = data.Substring(i, 1)
        Next

        Return field

    End Function

    ''' <summary>
    ''' Keeps each character that IsNumeric accepts on its own, dropping separators; "1,234.50"
    ''' gives "123450" and an empty input gives an empty string.
    ''' </summary>
    Private Function numbersOnly(ByVal formattedNumber As String) As String

        Dim numbersOnlyString As String = ""

        For i As Integer = 0 To formattedNumber.Length - 1
            If IsNumeric(formattedNumber.Substring(i, 1)) Then
                numbersOnlyString &= formattedNumber.Substring(i, 1)
            End If
        Next

        Return numbersOnlyString

    End Function

    ''' <summary>
    ''' Returns the row's amount as digits only when Box1099 equals amountCode, compared as strings,
    ''' so "1" would not match "01". Otherwise it returns an empty string, which getFieldData
    ''' zero-fills. The amount is formatted with culture 1033 and two decimals before the digits are
    ''' kept.
    ''' </summary>
    Private Function getPayentAmountByBox(ByVal payeeRow As DataRowView, ByVal amountCode As String) As String

        Dim paymentAmount As String = ""


        If u.OverrideBlank(payeeRow("Box1099")) = amountCode Then

            paymentAmount = numbersOnly(u.FormatNumber(u.OverrideBlank(payeeRow("PaymentAmount"), 0, "", 2), 1033, 2))

        End If

        Return paymentAmount

    End Function

    ''' <summary>
    ''' Returns a two-character state filing code only when criteria CombinedFederalStateFiler is
    ''' truthy. Otherwise, or for a state mapped to "" or not listed, it returns an empty string. It
    ''' accepts abbreviations or full names in any case, and callers treat an empty result as no K
    ''' record and a blank code field.
    ''' </summary>
    Private Function getStateFilingCode(ByVal stateAbv As String) As String

        Dim stateFilingCode As String = ""

        If criteria("CombinedFederalStateFiler") Then
            Select Case stateAbv.ToUpper
                Case "AL", "ALABAMA"
                    stateFilingCode = "01"
                Case "AK", "ALASKA"
                    stateFilingCode = ""
                Case "AS", "AMERICAN SAMOA"
                    stateFilingCode = ""
                Case "AZ", "ARIZONA"
                    stateFilingCode = "04"
                Case "AR", "ARKANSAS"
                    stateFilingCode = "05"
                Case "CA", "CALIFORNIA"
                    stateFilingCode = "06"
                Case "CO", "COLORADO"
                    stateFilingCode = "07"
                Case "CT", "CONNECTICUT"
                    stateFilingCode = "08"
                Case "DE", "DELAWARE"
                    stateFilingCode = "10"
                Case "DC", "DISTRICT OF COLUMBIA"
                    stateFilingCode = "11"
                Case "FL", "FLORIDA"
                    stateFilingCode = ""
                Case "GA", "GEORGIA"
                    stateFilingCode = "13"
                Case "GU", "GUAM"
                    stateFilingCode = ""
                Case "HI", "HAWAII"
                    stateFilingCode = "15"
                Case "ID", "IDAHO"
                    stateFilingCode = "16"
                Case "IL", "ILLINOIS"
                    stateFilingCode = ""
                Case "IN", "INDIANA"
                    stateFilingCode = "18"
                Case "IA", "IOWA"
                    stateFilingCode = ""
                Case "KS", "KANSAS"
                    stateFilingCode = "20"
                Case "KY", "KENTUCKY"
                    stateFilingCode = ""
                Case "LA", "LOUISIANA"
                    stateFilingCode = "22"
                Case "ME", "MAINE"
                    stateFilingCode = "23"
                Case "MD", "MARYLAND"
                    stateFilingCode = "24"
                Case "MA", "MASSACHUSETTS"
                    stateFilingCode = "25"
                Case "MI", "MICHIGAN"
                    stateFilingCode = "26"
                Case "MN", "MINNESOTA"
                    stateFilingCode = "27"
                Case "MS", "MISSISSIPPI"
                    stateFilingCode = "28"
                Case "MO", "MISSOURI"
                    stateFilingCode = ""
                Case "MT", "MONTANA"
                    stateFilingCode = "30"
                Case "NE", "NEBRASKA"
                    stateFilingCode = "31"
                Case "NV", "NEVADA"
                    stateFilingCode = ""
                Case "NH", "NEW HAMPSHIRE"
                    stateFilingCode = ""
                Case "NJ", "NEW JERSEY"
                    stateFilingCode = "34"
                Case "NM", "NEW MEXICO"
                    stateFilingCode = "35"
                Case "NY", "NEW YORK"
                    stateFilingCode = ""
                Case "NC", "NORTH CAROLINA"
                    stateFilingCode = "37"
                Case "ND", "NORTH DAKOTA"
                    stateFilingCode = "38"
                Case "OH", "OHIO"
                    stateFilingCode = "39"
                Case "OK", "OKLAHOMA"
                    stateFilingCode = "40"
                Case "OR", "OREGON"
                    stateFilingCode = "41"
                Case "PA", "PENNSYLVANIA"
                    stateFilingCode = "42"
                Case "PR", "PUERTO RICO"
                    stateFilingCode = ""
                Case "RI", "RHODE ISLAND"
                    stateFilingCode = "44"
                Case "SC", "SOUTH CAROLINA"
                    stateFilingCode = "45"
                Case "SD", "SOUTH DAKOTA"
                    stateFilingCode = ""
                Case "TN", "TENNESSEE"
                    stateFilingCode = ""
                Case "TX", "TEXAS"
                    stateFilingCode = ""
                Case "UT", "UTAH"
                    stateFilingCode = ""
                Case "VT", "VERMONT"
                    stateFilingCode = ""
                Case "VA", "VIRGINIA"
                    stateFilingCode = ""
                Case "VI", "VIRGIN ISLANDS"
                    stateFilingCode = ""
                Case "WA", "WASHINGTON"
                    stateFilingCode = ""
                Case "WV", "WEST VIRGINIA"
                    stateFilingCode = ""
                Case "WI", "WISCONSIN"
                    stateFilingCode = "55"
                Case "WY", "WYOMING"
                    stateFilingCode = ""
            End Select
        End If

        Return stateFilingCode

    End Function

    ''' <summary>
    ''' Normalizes an abbreviation or full name, in any case and with outer spaces trimmed, to the
    ''' two-letter abbreviation; " new york " gives NY.
    ''' </summary>
    Private Function getValidStateAbv(ByVal rawStateData As String, Optional ByVal supressErrorMessage As Boolean = False) As String

        Dim stateAbv As String = ""
        Dim rawStateDataUpper As String = rawStateData.ToUpper.Trim

        Select Case rawStateDataUpper
            Case "AL", "ALABAMA"
                stateAbv = "AL"
            Case "AK", "ALASKA"
                stateAbv = "AK"
            Case "AS", "AMERICAN SAMOA"
                stateAbv = "AS"
            Case "AZ", "ARIZONA"
                stateAbv = "AZ"
            Case "AR", "ARKANSAS"
                stateAbv = "AR"
            Case "CA", "CALIFORNIA"
                stateAbv = "CA"
            Case "CO", "COLORADO"
                stateAbv = "CO"
            Case "CT", "CONNECTICUT"
                stateAbv = "CT"
            Case "DE", "DELAWARE"
                stateAbv = "DE"
            Case "DC", "DISTRICT OF COLUMBIA"
                stateAbv = "DC"
            Case "FL", "FLORIDA"
                stateAbv = "FL"
            Case "GA", "GEORGIA"
                stateAbv = "GA"
            Case "GU", "GUAM"
                stateAbv = "GU"
            Case "HI", "HAWAII"
                stateAbv = "HI"
            Case "ID", "IDAHO"
                stateAbv = "ID"
            Case "IL", "ILLINOIS"
                stateAbv = "IL"
            Case "IN", "INDIANA"
                stateAbv = "IN"
            Case "IA", "IOWA"
                stateAbv = "IA"
            Case "KS", "KANSAS"
                stateAbv = "KS"
            Case "KY", "KENTUCKY"
                stateAbv = "KY"
            Case "LA", "LOUISIANA"
                stateAbv = "LA"
            Case "ME", "MAINE"
                stateAbv = "ME"
            Case "MD", "MARYLAND"
                stateAbv = "MD"
            Case "MA", "MASSACHUSETTS"
                stateAbv = "MA"
            Case "MI", "MICHIGAN"
                stateAbv = "MI"
            Case "MN", "MINNESOTA"
                stateAbv = "MN"
            Case "MS", "MISSISSIPPI"
                stateAbv = "MS"
            Case "MO", "MISSOURI"
                stateAbv = "MO"
            Case "MT", "MONTANA"
                stateAbv = "MT"
            Case "NE", "NEBRASKA"
                stateAbv = "NE"
            Case "NV", "NEVADA"
                stateAbv = "NV"
            Case "NH", "NEW HAMPSHIRE"
                stateAbv = "NH"
            Case "NJ", "NEW JERSEY"
                stateAbv = "NJ"
            Case "NM", "NEW MEXICO"
                stateAbv = "NM"
            Case "NY", "NEW YORK"
                stateAbv = "NY"
            Case "NC", "NORTH CAROLINA"
                stateAbv = "NC"
            Case "ND", "NORTH DAKOTA"
                stateAbv = "ND"
            Case "OH", "OHIO"
                stateAbv = "OH"
            Case "OK", "OKLAHOMA"
                stateAbv = "OK"
            Case "OR", "OREGON"
                stateAbv = "OR"
            Case "PA", "PENNSYLVANIA"
                stateAbv = "PA"
            Case "PR", "PUERTO RICO"
                stateAbv = "PR"
            Case "RI", "RHODE ISLAND"
                stateAbv = "RI"
            Case "SC", "SOUTH CAROLINA"
                stateAbv = "SC"
            Case "SD", "SOUTH DAKOTA"
                stateAbv = "SD"
            Case "TN", "TENNESSEE"
                stateAbv = "TN"
            Case "TX", "TEXAS"
                stateAbv = "TX"
            Case "UT", "UTAH"
                stateAbv = "UT"
            Case "VT", "VERMONT"
                stateAbv = "VT"
            Case "VA", "VIRGINIA"
                stateAbv = "VA"
            Case "VI", "VIRGIN ISLANDS"
                stateAbv = "VI"
            Case "WA", "WASHINGTON"
                stateAbv = "WA"
            Case "WV", "WEST VIRGINIA"
                stateAbv = "WV"
            Case "WI", "WISCONSIN"
                stateAbv = "WI"
            Case "WY", "WYOMING"
                stateAbv = "WY"
        End Select

        ' IF AN INVALID STATE VALUE WAS PASSED ON AND SUPRESS ERROR MESSAGE IS SET TO FALSE -> WRITE OUT AN ERROR AND SET STATE TO "**"
        ' IF AN INVALID STATE VALUE WAS PASSED ON AND SUPRESS ERROR MESSAGE IS SET TO TRUE -> DON'T WRITE OUT AN ERROR AND LEAVE STATE AS A ZERO LENGTH STRING
        If stateAbv.Length = 0 And supressErrorMessage = False Then
            ' The quoted number is the position the row's B record is about to take, because
            ' createTextFile normalizes the state just before building that record.
            appendWarning("The payee (B) record at line " & recordSequenceNumberOverall & " has an unrecognized value (" & rawStateData & ") for the Payee State field. This value was removed and replaced with **. THIS DATA MUST BE REPAIRED IN EVREBEX AND THE REPORT RE-RUN PRIOR TO IRS SUBMISSION IN ORDER TO ENSURE DATA INTEGRITY. Manually adjusting data in the report WILL result in INCORRECT state totals.")
            stateAbv = "**"
        End If

        Return stateAbv

    End Function

    ''' <summary>
    ''' Maps criteria ReportForm to the A record's type-of-return code. Any other value returns an
    ''' empty string, which the required field then fills with asterisks.
    ''' </summary>
    Private Function getFormCode(ByVal formKey As Integer) As String
        Dim typeOfReturnCode As String = ""
        Select Case formKey
            Case 1
                typeOfReturnCode = "A"
            Case 2
                typeOfReturnCode = "6"
            Case 3
                typeOfReturnCode = "NE"
        End Select
        Return typeOfReturnCode
    End Function

End Class
End Namespace
