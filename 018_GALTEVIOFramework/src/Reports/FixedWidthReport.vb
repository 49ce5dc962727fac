' Builds fixed-width text files in two ways: from a configurable layout whose field definitions
' give 1-based start and end positions per record type, and through builders for 748-character T,
' A, B, C, K and F records. The constructor loads the layout into fields and recordTypeLengths and
' validates it. It then writes one header line, one line per detail row and one footer line into
' the shared fileContent buffer. run later writes that buffer to a .txt file under the run
' manager's report folder and stores a link in response. Problems are appended to response's
' errors list rather than thrown, and recordSequenceNumberOverall ties each record builder to the
' count of lines appended so far.
Imports GALTEVIO.Framework.ASObjectExtension
Imports com.TheSilentGroup.Fluorine
Imports System.Text

Namespace Reports
Public Class FixedWidthReport

#Region "-------------------------VARIABLES-------------------------"
    Private _reportName As String
    ''' <summary>
    ''' Becomes False at the first invalid field and stays False, so addField stops storing fields
    ''' after that point and the constructor skips loadData; validateFieldSet also overwrites it.
    ''' </summary>
    Private _validFieldSet As Boolean = True
    ''' <summary>
    ''' Column checked on a detail row for fields with a void override; a true value there swaps in
    ''' the field's VoidOverrideValue.
    ''' </summary>
    Private _voidFieldName As String = "VoidedPayment"
    Public Property ReportName As String
        Get
            Return _reportName
        End Get
        Set(value As String)
            _reportName = value
        End Set
    End Property
    Public Property ValidFieldSet As Boolean
        Get
            Return _validFieldSet
        End Get
        Set(value As Boolean)
            _validFieldSet = value
        End Set
    End Property
    Public Property VoidFieldName As String
        Get
            Return _voidFieldName
        End Get
        Set(value As String)
            _voidFieldName = value
        End Set
    End Property
    ''' <summary>
    ''' Layout fields as ASObject entries, in the order their rows came from the layout table, each
    ''' holding positions, length, value source, formatting and void-override settings.
    ''' </summary>
    Dim fields As New System.Collections.ArrayList
    ''' <summary>
    ''' Maps record type (1 detail, 2 header, 3 footer) to the sum of its fields' lengths, which
    ''' becomes the line width and is checked against the highest end index.
    ''' </summary>
    Dim recordTypeLengths As New Hashtable
    ''' <summary>
    ''' Source rows: one output line per row for detail fields, and the first row or all rows for
    ''' header and footer values.
    ''' </summary>
    Dim detailRecords As DataTable
    ''' <summary>
    ''' Supplies reportPath and folderName for createTextFile.
    ''' </summary>
    Public runMgr As ReportRunManager
    ''' <summary>
    ''' Payee rows read by the A, B, C, K and F record builders; counts of its rows become payee
    ''' totals.
    ''' </summary>
    Dim dv As DataView
    ''' <summary>
    ''' Result object shared with the caller; holds the errors list and, after run, the fileQS link.
    ''' </summary>
    Dim response As ASObject

    ''' <summary>
    ''' Transmitter data read by the T record builder.
    ''' </summary>
    Dim companyRow As DataRow


    ''' <summary>
    ''' Starts at 1 and is raised after each appended line, so a record built just before its append
    ''' carries its own 1-based line number.
    ''' </summary>
    Dim recordSequenceNumberOverall As Integer = 1
    ''' <summary>
    ''' Counted by getARecord and written into the F record, so the F record must be built after all
    ''' A records.
    ''' </summary>
    Dim numberOfARecords As Integer = 0

    ''' <summary>
    ''' Run options such as ReportingYear, Form and the file indicators, read by the record
    ''' builders.
    ''' </summary>
    Dim criteria As ASObject

    ''' <summary>
    ''' Output buffer; created only in loadData, so it stays Nothing when the layout fails the
    ''' checks in addField.
    ''' </summary>
    Dim fileContent As StringBuilder
    ''' <summary>
    ''' Per-state tables mapping box code to amount total, read by getCRecord and getKRecord.
    ''' </summary>
    Dim stateTotals As Hashtable
    ''' <summary>
    ''' Working table of box totals, replaced on each C or K record build.
    ''' </summary>
    Dim boxTotals As Hashtable
    Dim payerTotal As Double = 0


    ''' <summary>
    ''' Filtered copy of dv, rebuilt by each A, C and K record so their filters never change dv
    ''' itself.
    ''' </summary>
    Dim dvClone As DataView
    Dim dataAccess As New DAL
    Dim utils As New Utilities


#End Region

    ''' <summary>
    ''' The layout is loaded and validated before any data is read; the output text is produced here
    ''' and only written to disk by run. response is kept as a reference, so errors added to an
    ''' object passed in are seen by the caller, but an object created later by appendError is held
    ''' only by this instance.
    ''' </summary>
    Public Sub New(ByVal flatFileDetail As DataTable, ByVal records As DataTable, ByVal runManager As ReportRunManager,
                   ByVal reportName As String, Optional ByRef response As ASObject = Nothing)
        _reportName = reportName
        Me.response = response
        runMgr = runManager
        detailRecords = records
        loadFieldStructure(flatFileDetail)
        If _validFieldSet Then
            loadData()
        End If
    End Sub

    ''' <summary>
    ''' Passes each layout row to addField in table order; the VoidOverrideValue column gives both
    ''' the replacement text and the switch, which is on whenever that column is not DBNull.
    ''' </summary>
    Sub loadFieldStructure(ByVal fieldSet As DataTable)
        For Each dr As DataRow In fieldSet.Rows
            addField(dr("StartIndex"), dr("EndIndex"), dr("FieldCaption"), dr("Required"), dr("ValueIsFieldName"), dr("FieldValue"), dr("Placeholder"), dr("RecordType"),
                            dr("Alignment"), dr("Format"), dr("GroupingFunction"), utils.OverrideBlank(dr("VoidOverrideValue")), IIf(IsDBNull(dr("VoidOverrideValue")), False, True))
        Next
    End Sub

    ''' <summary>
    ''' Writes lines in file order: the header line, one line per detail row, then the footer line,
    ''' each only when its record type has fields. Widths passed are total length minus one because
    ''' a VB array declared with upper bound n has n + 1 elements. Any exception stops generation
    ''' and is recorded as an error, leaving the lines already appended.
    ''' </summary>
    Sub loadData()
        fileContent = New StringBuilder
        Try
            ' A False result leaves fileContent empty.
            If validateFieldSet() Then
                If recordTypeLengths.ContainsKey(2) Then
                    addGroupedRow(recordTypeLengths(2) - 1, 2)
                End If
                If recordTypeLengths.ContainsKey(1) Then
                    addDetailRows(recordTypeLengths(1) - 1)
                End If
                If recordTypeLengths.ContainsKey(3) Then
                    addGroupedRow(recordTypeLengths(3) - 1, 3)
                End If
            End If
        Catch ex As Exception
            appendError(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Checks one layout row and, if every row so far was valid, stores it and adds its length to
    ''' its record type's running width. Positions are 1-based and inclusive, so StartIndex 5 and
    ''' EndIndex 9 give a length of 5.
    ''' </summary>
    Private Sub addField(ByVal startIndex As Short, ByVal endIndex As Short, ByVal fieldCaption As String, ByVal required As Boolean, ByVal valueIsFieldName As Boolean,
                         ByVal fieldData As String, Optional ByVal placeHolder As String = "", Optional ByVal recordType As Integer = 1, Optional ByVal alignment As Byte = 1,
                         Optional format As Short = 0, Optional groupingFunction As Short = 0, Optional ByVal voidOverrideValue As String = "", Optional ByVal voidOverride As Boolean = False)

        Dim field As New ASObject
        Dim leftAlign As Boolean = alignment = 1
        Dim characterCount As Short = endIndex - startIndex + 1
        ' Only the first placeholder character is kept; an empty placeholder string makes
        ' Substring throw, and since loadFieldStructure has no handler the exception reaches the
        ' constructor's caller.
        Dim placeHolderData() As Char = placeHolder.Substring(0, 1)
        Dim recordTypeText As String
        ' Record types other than 1, 2 or 3 leave recordTypeText unset, so their error messages
        ' carry no section name.
        Select Case recordType
            Case 1
                recordTypeText = "Detail Fields"
            Case 2
                recordTypeText = "Header Fields"
            Case 3
                recordTypeText = "Footer Fields"
        End Select

        'Check field data for possible errors
        If characterCount < 1 Then
            ' An end index below the start index gives a count of zero or less; start 9 and end 5
            ' give -3.
            appendError("LAYOUT ERROR: The " & fieldCaption & " field in the " & recordTypeText & " has an End Character Index (" & endIndex.ToString & ") less than its Start Character Index (" & startIndex.ToString & "). This is not a valid value.")
            _validFieldSet = False
        End If
        ' A field that takes its value from data needs a column name in FieldValue.
        If valueIsFieldName And fieldData = "" Then
            appendError("LAYOUT ERROR: The " & fieldCaption & " field at Start Character Index " & startIndex.ToString & " in the " & recordTypeText & " has Use Payment Data selected but no Data Value was selected to display for the the record.")
            _validFieldSet = False
        End If

        ' Once any field has failed, later fields are still checked and reported but no longer
        ' stored.
        If _validFieldSet Then
            If Not recordTypeLengths.ContainsKey(recordType) Then
                recordTypeLengths.Add(recordType, 0)
            End If
            ' The width is the sum of lengths, not the highest end index; validateFieldSet
            ' compares the two to find gaps and overlaps.
            recordTypeLengths(recordType) = recordTypeLengths(recordType) + characterCount

            field("FieldCaption") = fieldCaption
            field("StartIndex") = startIndex
            field("EndIndex") = endIndex
            field("Length") = characterCount
            field("Required") = required
            field("ValueIsFieldName") = valueIsFieldName
            field("DataValue") = fieldData
            field("Placeholder") = placeHolderData
            field("RecordType") = recordType
            field("Alignment") = alignment
            field("Format") = format
            field("GroupingFunction") = groupingFunction
            field("VoidOverrideValue") = voidOverrideValue
            field("VoidOverride") = voidOverride
            fields.Add(field)
        End If
    End Sub
    ''' <summary>
    ''' Builds the single header or footer line by copying each matching field's characters into
    ''' slots StartIndex - 1 through EndIndex - 1, so a field from 5 to 9 fills slots 4 to 8.
    ''' getFieldData gets no detail row here, so values come from the first detail row, a summary
    ''' over all rows, or literal text.
    ''' </summary>
    Private Sub addGroupedRow(ByVal recordLength As Integer, ByVal recordType As Integer)
        Dim rowData(recordLength) As Char
        For Each field As ASObject In fields
            If field("RecordType") = recordType Then
                Dim rowOffset As Integer = 0
                Dim data() As Char = getFieldData(field)
                For i As Integer = field("StartIndex") - 1 To field("EndIndex") - 1 Step 1
                    rowData(i) = data(rowOffset)
                    rowOffset += 1
                Next
            End If
        Next
        appendRecord(rowData)
    End Sub
    ''' <summary>
    ''' Same copy as addGroupedRow, repeated per detail row and passing that row so data fields read
    ''' its columns. The buffer is declared once and reused, each row's fields overwriting their
    ''' positions before the line is appended.
    ''' </summary>
    Private Sub addDetailRows(ByVal recordLength As Integer)
        Dim rowData(recordLength) As Char
        For Each dr As DataRow In detailRecords.Rows
            For Each field As ASObject In fields
                If field("RecordType") = 1 Then
                    Dim rowOffset As Integer = 0
                    Dim data() As Char = getFieldData(field, dr)
                    For i As Integer = field("StartIndex") - 1 To field("EndIndex") - 1 Step 1
                        rowData(i) = data(rowOffset)
                        rowOffset += 1
                    Next
                End If
            Next
            ' appendRecord makes a new String from the array, so reusing rowData leaves lines
            ' already written unchanged.
            appendRecord(rowData)
        Next
    End Sub

    ''' <summary>
    ''' Produces exactly Length characters for one layout field: pick the raw value, apply the void
    ''' override, apply the Format code, then pad with the placeholder or cut to length. A value
    ''' longer than the field keeps only its first Length characters.
    ''' </summary>
    Private Function getFieldData(ByVal fieldSpec As ASObject, Optional ByVal detailRow As DataRow = Nothing) As Char()
        Dim fieldSize As Integer = fieldSpec("Length") - 1
        Dim data(fieldSize) As Char
        Dim dataValue As String
        Dim formatData As String
        ' Detail fields read the column named in DataValue from the current row, which
        ' addDetailRows always supplies.
        If fieldSpec("ValueIsFieldName") And fieldSpec("RecordType") <= 1 Then
            dataValue = utils.OverrideBlank(detailRow.Item(fieldSpec("DataValue")))
        ElseIf fieldSpec("ValueIsFieldName") And fieldSpec("RecordType") > 1 And fieldSpec("GroupingFunction") > 0 Then
            dataValue = getSummaryData(fieldSpec("GroupingFunction"), fieldSpec("DataValue"))
        ElseIf fieldSpec("ValueIsFieldName") And fieldSpec("RecordType") > 1 And fieldSpec("GroupingFunction") = 0 Then
            ' Header or footer fields without grouping take the column from the first detail row;
            ' with no detail rows Rows(0) throws and loadData records the error.
            detailRow = detailRecords.Rows(0)
            dataValue = utils.OverrideBlank(detailRow.Item(fieldSpec("DataValue")))
        Else
            ' Otherwise DataValue is literal text.
            dataValue = fieldSpec("DataValue")
        End If

        ' The override runs after the value is chosen and before formatting, so the replacement
        ' text is still cased, filtered and padded by the field's settings. Header and footer
        ' fields test the first detail row.
        If fieldSpec("VoidOverride") Then
            If detailRow Is Nothing Then detailRow = detailRecords.Rows(0)
            If detailRow.Item(_voidFieldName) Then
                dataValue = fieldSpec("VoidOverrideValue")
            End If
        End If

        ' Format codes: 1 upper case, 2 lower case, 3 digits with decimals cut at two places, 4 to
        ' 7 date layouts, 8 digits and dot; any other code leaves the value as it is.
        Select Case fieldSpec("Format")
            Case 1
                'Uppercase
                dataValue = dataValue.ToUpper
            Case 2
                'Lowercase
                dataValue = dataValue.ToLower
            Case 3
                'Currency, remove non-number values
                formatData = ""
                ' Pads with zeros then cuts two places after the dot: 123.4 becomes 123.400, then
                ' 123.40, and the digit filter leaves 12340. A value without a dot only loses its
                ' non-digits, so 123 stays 123.
                If dataValue.Contains(".") Then
                    dataValue = (dataValue & "00").Substring(0, dataValue.IndexOf(".") + 3)
                End If
                For i As Integer = 0 To dataValue.Length - 1
                    ' Characters equal to the field's placeholder survive the filter along with
                    ' the digits.
                    If IsNumeric(dataValue.Substring(i, 1)) Or dataValue.Substring(i, 1) = fieldSpec("Placeholder") Then formatData += dataValue.Substring(i, 1)
                Next
                dataValue = formatData
            Case 4
                'Numeric, MMDDYY
                If IsDate(dataValue) Then
                    ' Values that are not dates pass through unformatted. Month and day are
                    ' zero-padded to two digits, so month 3 and day 7 give 0307, followed by the
                    ' year's last two digits.
                    Dim dateData As Date = dataValue

                    formatData = dateData.Month.ToString
                    If formatData.Length < 2 Then dataValue = "0" & formatData Else dataValue = formatData

                    formatData = dateData.Day.ToString
                    If formatData.Length < 2 Then dataValue &= "0" & formatData Else dataValue &= formatData
                    ' Substring(2, 2) takes the third and fourth characters of the year text,
                    ' which assumes a four-digit year.
                    formatData = dateData.Year.ToString.Substring(2, 2)
                    dataValue &= formatData
                End If
            Case 5
                'Numeric, MMDDYYYY
                If IsDate(dataValue) Then
                    ' Same padding as the MMDDYY case but with the full year, giving eight
                    ' characters for a four-digit year.
                    Dim dateData As Date = dataValue

                    formatData = dateData.Month.ToString
                    If formatData.Length < 2 Then dataValue = "0" & formatData Else dataValue = formatData

                    formatData = dateData.Day.ToString
                    If formatData.Length < 2 Then dataValue &= "0" & formatData Else dataValue &= formatData
                    formatData = dateData.Year.ToString
                    dataValue &= formatData
                End If
            Case 6
                'Numeric, YYYYMMDD
                If IsDate(dataValue) Then
                    ' Year first, then zero-padded month and day.
                    Dim dateData As Date = dataValue

                    dataValue = dateData.Year.ToString
                    formatData = dateData.Month.ToString
                    If formatData.Length < 2 Then dataValue &= "0" & formatData Else dataValue &= formatData

                    formatData = dateData.Day.ToString
                    If formatData.Length < 2 Then dataValue &= "0" & formatData Else dataValue &= formatData
                End If
            Case 7
                'Numeric, DD/MM/YYYY
                If IsDate(dataValue) Then
                    ' Day comes before month here, with slashes: day 7 and month 3 give 07/03/
                    ' followed by the full year.
                    Dim dateData As Date = dataValue

                    formatData = dateData.Day.ToString
                    If formatData.Length < 2 Then dataValue = "0" & formatData & "/" Else dataValue = formatData & "/"

                    formatData = dateData.Month.ToString
                    If formatData.Length < 2 Then dataValue &= "0" & formatData & "/" Else dataValue &= formatData & "/"

                    dataValue &= dateData.Year.ToString
                End If
            Case 8
                'Remove non-numeric characters (Telephone numbers, FEIN numbers, etc.)
                formatData = ""
                ' Cuts at most two digits after the first dot without padding, so 12.3456 becomes
                ' 12.34 and 12.3 stays 12.3; the filter then keeps digits, dots and placeholder
                ' characters, so 555-0100 becomes 5550100.
                If dataValue.Contains(".") Then
                    dataValue = dataValue.Substring(0, Math.Min(dataValue.Length, dataValue.IndexOf(".") + 3))
                End If
                For i As Integer = 0 To dataValue.Length - 1
                    If IsNumeric(dataValue.Substring(i, 1)) Or dataValue.Substring(i, 1) = "." Or dataValue.Substring(i, 1) = fieldSpec("Placeholder") Then formatData += dataValue.Substring(i, 1)
                Next
                dataValue = formatData
        End Select

        ' Alignment 1 pads on the right and any other value pads on the left, one placeholder per
        ' missing character; 42 in a five-character right-aligned field with placeholder 0 becomes
        ' 00042.
        If dataValue.Length < data.Length Then
            If fieldSpec("Alignment") = 1 Then
                For i As Integer = dataValue.Length To data.Length - 1
                    dataValue &= fieldSpec("Placeholder")
                Next
            Else
                For i As Integer = 0 To data.Length - dataValue.Length - 1
                    dataValue = fieldSpec("Placeholder") & dataValue
                Next
            End If
        End If
        ' Copies the first data.Length characters, which is where longer values are truncated.
        For i As Integer = 0 To data.Length - 1
            data(i) = dataValue.Substring(i, 1)
        Next
        Return data
    End Function
    ''' <summary>
    ''' Walks every detail row, adding the named column's value and counting rows, then returns the
    ''' sum as text with at least two decimals for code 1 or the row count for code 2; other codes
    ''' return an empty string.
    ''' </summary>
    Private Function getSummaryData(ByVal groupingFunction As Short, ByVal fieldName As String) As String
        Dim recordCount As Integer = 0
        Dim fieldValue As Double = 0
        Dim value As String = ""
        For Each dr As DataRow In detailRecords.Rows
            fieldValue += utils.OverrideBlank(dr.Item(fieldName), 0.00, "", 2)
            recordCount += 1
        Next
        Select Case groupingFunction
            Case 1
                'Sum
                value = fieldValue.ToString
                ' Whole sums get .00 and one-decimal sums get a trailing zero: 12 becomes 12.00,
                ' 12.5 becomes 12.50 because 125 Mod 1 is 0, and 12.25 is left as is because 122.5
                ' Mod 1 is 0.5.
                If Not value.Contains(".") Then
                    value &= ".00"
                ElseIf value * 10 Mod 1 = 0 Then
                    value &= "0"
                End If

            Case 2
                'Count
                value = recordCount.ToString
        End Select
        Return value
    End Function

    ''' <summary>
    ''' For each record type, compares the summed field lengths with the highest end index. Fields
    ''' 1-10 and 15-20 sum to 16 against a highest end of 20 and are reported as a gap; 1-10 and
    ''' 8-20 sum to 23 against 20 and are reported as an overlap; 1-10 and 11-20 give 20 and 20 and
    ''' pass.
    ''' </summary>
    Private Function validateFieldSet() As Boolean
        Dim isValid As Boolean = True
        For Each dict As DictionaryEntry In recordTypeLengths
            Dim recordSpan As Integer = recordTypeLengths(dict.Key)
            Dim maxCharIndex As Integer = 0
            Dim recordTypeText As String
            Select Case dict.Key
                Case 1
                    recordTypeText = "Detail Fields"
                Case 2
                    recordTypeText = "Header Fields"
                Case 3
                    recordTypeText = "Footer Fields"
            End Select
            For Each field As ASObject In fields
                If field("RecordType") = dict.Key Then
                    If field("EndIndex") > maxCharIndex Then maxCharIndex = field("EndIndex")
                End If
            Next
            If maxCharIndex > recordSpan Then
                isValid = False
                appendError("LAYOUT ERROR: FIELD(S) MISSING. It appears there are one or more gaps in the " & recordTypeText & " definition for this layout. This happens when the Start Character Index of a field is more than one greater than the End Character Index of the previous field.")
            ElseIf maxCharIndex < recordSpan Then
                isValid = False
                appendError("LAYOUT ERROR: FIELDS OVERLAPPING. It appears there are one or more fields overlapping in the" & recordTypeText & " definition for this layout. This happens when the Start Character Index of a field is less than on greater thant the End Character Index of the previoius field.")
            End If
        Next
        ' Exposes the result through the ValidFieldSet property for the caller.
        _validFieldSet = isValid
        Return isValid
    End Function

    ''' <summary>
    ''' Writes the buffer to disk and stores a link to it under fileQS, turning the relative path's
    ''' backslashes into forward slashes for the query string. Any failure, including a buffer never
    ''' created because the layout was invalid, is recorded through appendError instead of thrown.
    ''' </summary>
    Public Sub run()
        Try
            Dim fileContent As String = createTextFile()
            response("fileQS") = utils.BuildLink("reports/report_exec.aspx", "ReportFileName=../report_files/" & Replace(fileContent, "\", "/"), False)
        Catch ex As Exception
            appendError(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Creates reportPath\folderName when missing, creates or overwrites reportName.txt there with
    ''' the whole buffer, and returns folderName\reportName.txt relative to reportPath.
    ''' </summary>
    Function createTextFile() As String
        Dim fileName As String = _reportName & ".txt"
        If Not IO.Directory.Exists(runMgr.reportPath & "\" & runMgr.folderName) Then IO.Directory.CreateDirectory(runMgr.reportPath & "\" & runMgr.folderName)
        ' Using disposes the writer, which flushes the text before the path is returned.
        Using sw As New IO.StreamWriter(runMgr.reportPath & "\" & runMgr.folderName & "\" & fileName)
            sw.Write(fileContent.ToString)
        End Using
        fileName = runMgr.folderName & "\" & fileName
        Return fileName
    End Function
    ''' <summary>
    ''' Adds one line followed by a newline and advances the sequence counter that the T, A, B, C, K
    ''' and F builders read for their sequence field.
    ''' </summary>
    Private Sub appendRecord(ByVal record() As Char)
        recordSequenceNumberOverall += 1
        fileContent.AppendLine(New String(record))
    End Sub
    ''' <summary>
    ''' Builds one 748-character record by filling each sized Char array through getFieldData and
    ''' copying them in order into field. An array declared with upper bound n holds n + 1
    ''' characters, so reportingYear(3) is four characters wide. The order of the body.Add calls is
    ''' the column order, so moving a call moves its field.
    ''' </summary>
    Private Function getTRecord() As Char()
        Dim body As New System.Collections.ArrayList

        Dim field(747) As Char
        Dim recordTypeId(0) As Char
        Dim reportingYear(3) As Char
        Dim priorYear(0) As Char
        Dim transmitterTIN(8) As Char
        Dim transmitterControlCode(4) As Char
        Dim tcc_PreviousYearLegacy(6) As Char
        Dim testingIndicator(0) As Char
        Dim forSecureZipCodeTin(0) As Char
        Dim transmitterName(39) As Char
        Dim transmitterNameContinuation(39) As Char
        Dim CompanyName(39) As Char
        Dim companyNameContinued(39) As Char
        Dim companyMailingAddress(39) As Char
        Dim companyCity(39) As Char
        Dim companyState(1) As Char
        Dim companyZIPCode(8) As Char
        Dim filler1(14) As Char
        Dim totalNumberOfPayeeStatements(7) As Char
        Dim contactName(39) As Char
        Dim contactTelephoneNumberAndExtension(14) As Char
        Dim contactEmailAddress(49) As Char
        Dim filler2(90) As Char
        Dim recordSequenceNumber(7) As Char
        Dim previousLegacyCustomIdentifier(9) As Char
        Dim vendorIndicator(0) As Char
        Dim vendorName(39) As Char
        Dim vendorMailingAddress(39) As Char
        Dim vendorCity(39) As Char
        Dim vendorState(1) As Char
        Dim vendorZipCode(8) As Char
        Dim vendorContactName(39) As Char
        Dim vendorContactTelephoneNumberAndExtension(14) As Char
        Dim filler3(34) As Char
        Dim vendorForeignEntityIndicator(0) As Char
        Dim filler4(7) As Char

        body.Add(getFieldData(recordTypeId, "T", True))
        body.Add(getFieldData(reportingYear, criteria("ReportingYear"), "Payment Year"))
        body.Add(getFieldData(priorYear, IIf(criteria("PriorYear"), "P", ""), ,, True))
        body.Add(getFieldData(transmitterTIN, numbersOnly(utils.OverrideBlank(companyRow("EINNumber"))), "Transmitter's TIN"))
        body.Add(getFieldData(transmitterControlCode, criteria("TransmitterControlCode"), "Transmitter Control Code"))
        body.Add(getFieldData(tcc_PreviousYearLegacy, ,,, True))
        ' Empty data is padded with the blank placeholder, so a file that is not a test leaves
        ' this position blank.
        body.Add(getFieldData(testingIndicator, IIf(criteria("TestFileIndicator"), "T", ""), , " ", True))
        body.Add(getFieldData(forSecureZipCodeTin, , , , True))
        body.Add(getFieldData(transmitterName, utils.OverrideBlank(companyRow("CompanyName")), "Transmitter Name", , True))
        body.Add(getFieldData(transmitterNameContinuation, , , , True))
        body.Add(getFieldData(CompanyName, utils.OverrideBlank(companyRow("CompanyName")), "Company Name", , True))
        body.Add(getFieldData(companyNameContinued, , , , True))

        ' Joins up to three address lines with commas, skipping blank second and third lines; text
        ' past forty characters is cut by getFieldData.
        Dim addr As String = utils.OverrideBlank(companyRow("DAddress1")) & IIf(utils.OverrideBlank(companyRow("DAddress2")).Length > 0, ", " & companyRow("DAddress2"), "") &
                            IIf(utils.OverrideBlank(companyRow("DAddress3")).Length > 0, ", " & companyRow("DAddress3"), "")

        body.Add(getFieldData(companyMailingAddress, addr, "Company Mailing Address", , True))
        body.Add(getFieldData(companyCity, utils.OverrideBlank(companyRow("DCity")), "Company City"))
        body.Add(getFieldData(companyState, utils.OverrideBlank(companyRow("DState")), "Company State"))
        body.Add(getFieldData(companyZIPCode, utils.OverrideBlank(companyRow("DPostalCode")), "Company ZIP Code"))
        body.Add(getFieldData(filler1, , , , True))
        ' The payee statement count covers all rows in dv, not one company.
        body.Add(getFieldData(totalNumberOfPayeeStatements, dv.Count.ToString, , , True))
        body.Add(getFieldData(contactName, utils.OverrideBlank(criteria("ContactName")), "Contact Name"))
        body.Add(getFieldData(contactTelephoneNumberAndExtension, criteria("ContactTelephoneNumberAndExtension"), "Contact Telephone Number & Extension"))
        ' The final False keeps the e-mail address in its own case; other fields default to upper
        ' case.
        body.Add(getFieldData(contactEmailAddress, criteria("ContactEmailAddress"), "Contact E-mail Address", , , False))
        body.Add(getFieldData(filler2, , , , True))
        ' Numeric fields pass placeholder 0 with left alignment off, so a sequence of 5 becomes
        ' 00000005.
        body.Add(getFieldData(recordSequenceNumber, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
        body.Add(getFieldData(previousLegacyCustomIdentifier, , , , True))
        body.Add(getFieldData(vendorIndicator, "V", "Vendor Indicator", , True))
        body.Add(getFieldData(vendorName, "Example Software", "Vendor Name"))
        body.Add(getFieldData(vendorMailingAddress, "100 Example Street, Suite 1", "Vendor Mailing Address"))
        body.Add(getFieldData(vendorCity, "Springfield", "Vendor City"))
        body.Add(getFieldData(vendorState, "IL", "Vendor State"))
        body.Add(getFieldData(vendorZipCode, "62701", "Vendor ZIP Code"))
        body.Add(getFieldData(vendorContactName, "Jane Doe", "Vendor Contact Name"))
        body.Add(getFieldData(vendorContactTelephoneNumberAndExtension, "5555550100", "Vendor Contact Telephone Number & Extension"))
        body.Add(getFieldData(filler3, , , , True))
        body.Add(getFieldData(vendorForeignEntityIndicator, , , , True))
        body.Add(getFieldData(filler4, , , , True))

        ' i starts at -1 and is raised before each write, so the first character lands at index 0;
        ' a body longer than 748 characters would throw IndexOutOfRangeException.
        Dim i As Integer = -1
        For Each fieldChars As Char() In body
            For Each x As Char In fieldChars
                i += 1
                field(i) = x
            Next
        Next
        Return field
    End Function
    ''' <summary>
    ''' Builds the record for one payer company row. It scans that company's rows in dv sorted by
    ''' Box1099 and appends one amount code per distinct box, so boxes 01, 01, 07, 15a give 17D. It
    ''' also raises numberOfARecords, which getFRecord reports.
    ''' </summary>
    Private Function getARecord(ByVal glCompanyRow As DataRow) As Char()
        Dim previousType As String = "_"
        Dim amountCodes As String = ""
        Dim viewRow As DataRowView
        Dim currentType As String
        Dim body As New System.Collections.ArrayList
        Dim field(747) As Char
        Dim recordTypeId(0) As Char
        Dim reportingYear(3) As Char
        Dim combinedFederalStateFileIndicator(0) As Char
        Dim filler1(4) As Char
        Dim payersTIN(8) As Char
        Dim payerNameControl(3) As Char
        Dim lastFilingIndicator(0) As Char
        Dim typeOfReturn(1) As Char
        Dim amountCodes1(15) As Char
        Dim filler2(7) As Char
        Dim foreignEntityIndicator(0) As Char
        Dim payerName1(39) As Char
        Dim payerName2(39) As Char
        Dim transferAgentIndicator(0) As Char
        Dim streetAddress(39) As Char
        Dim city(39) As Char
        Dim state(1) As Char
        Dim ZIPCode(8) As Char
        Dim payerTelephoneNumber(14) As Char
        Dim filler3(259) As Char
        Dim recordSequenceNumber(7) As Char
        Dim filler4(240) As Char

        ' Works on a copy so the filter and sort leave dv as it was; rows whose GLCompanyKey is
        ' null match company key 0.
        dvClone = dv.ToTable.Copy.DefaultView
        dvClone.RowFilter = "ISNULL(GLCompanyKey, 0) = " & utils.OverrideBlank(glCompanyRow("GLCompanyKey"), 0L, "").ToString
        dvClone.Sort = "Box1099"
        For Each viewRow In dvClone
            currentType = utils.OverrideBlank(viewRow("Box1099"))
            'Do not increase amount code if the box is the same as it was on the previous iteration
            If Not currentType = previousType Then
                Select Case currentType
                    Case "01"
                        amountCodes &= "1"
                    Case "02"
                        amountCodes &= "2"
                    Case "03"
                        amountCodes &= "3"
                    Case "04"
                        amountCodes &= "4"
                    Case "05"
                        amountCodes &= "5"
                    Case "06"
                        amountCodes &= "6"
                    Case "07"
                        amountCodes &= "7"
                    Case "08"
                        amountCodes &= "8"
                    Case "09"
                        amountCodes &= "9"
                    Case "10"
                        ' Boxes 10, 13, 14, 15a and 15b map to letters A to E; box values not
                        ' listed, such as 11 and 12, add no code.
                        amountCodes &= "A"
                    Case "13"
                        amountCodes &= "B"
                    Case "14"
                        amountCodes &= "C"
                    Case "15a"
                        amountCodes &= "D"
                    Case "15b"
                        amountCodes &= "E"
                End Select
                previousType = currentType
            End If
        Next

        body.Add(getFieldData(recordTypeId, "A", , , True))
        body.Add(getFieldData(reportingYear, criteria("ReportingYear"), "Payment Year"))
        body.Add(getFieldData(combinedFederalStateFileIndicator, IIf(criteria("CombinedFederalStateFiler"), "1", ""), , , True))
        body.Add(getFieldData(filler1, , , , True))
        body.Add(getFieldData(payersTIN, numbersOnly(utils.OverrideBlank(glCompanyRow("EINNumber"))), "Payer's Taxpayer Identification Number (TIN)"))
        body.Add(getFieldData(payerNameControl, , , , True))
        body.Add(getFieldData(lastFilingIndicator, , , , True))
        ' Form 1 selects A; any other form value selects 6.
        body.Add(getFieldData(typeOfReturn, IIf(criteria("Form") = 1, "A", "6"), "Type of Return", , True))
        body.Add(getFieldData(amountCodes1, amountCodes, "Amount Codes"))
        body.Add(getFieldData(filler2, , , , True))
        body.Add(getFieldData(foreignEntityIndicator, , , , True))
        body.Add(getFieldData(payerName1, utils.OverrideBlank(glCompanyRow("CompanyName")), "First Payer Name Line", , True))
        body.Add(getFieldData(payerName2, , , , True))
        body.Add(getFieldData(transferAgentIndicator, "0", "Transfer Agent Indicator", , True))
        ' Same three-line address join as the T record, using this company's own address columns.
        Dim shipAddress As String = utils.OverrideBlank(glCompanyRow("DAddress1")) & IIf(utils.OverrideBlank(glCompanyRow("DAddress2")).Length > 0, ", " & glCompanyRow("DAddress2"), "") &
                            IIf(utils.OverrideBlank(glCompanyRow("DAddress3")).Length > 0, ", " & glCompanyRow("DAddress3"), "")
        body.Add(getFieldData(streetAddress, shipAddress, "Payer Shipping Address", , True))
        body.Add(getFieldData(city, utils.OverrideBlank(glCompanyRow("DCity")), "Payer City"))
        body.Add(getFieldData(state, utils.OverrideBlank(glCompanyRow("DState")), "Payer State"))
        body.Add(getFieldData(ZIPCode, utils.OverrideBlank(glCompanyRow("DPostalCode")), "Payer ZIP Code"))
        body.Add(getFieldData(payerTelephoneNumber, numbersOnly(utils.OverrideBlank(glCompanyRow("Phone"))))) 'Excluded from validation rules - no required field name included
        body.Add(getFieldData(filler3, , , , True))
        body.Add(getFieldData(recordSequenceNumber, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
        body.Add(getFieldData(filler4, , , , True))

        Dim i As Integer = -1
        For Each fieldChars As Char() In body
            For Each x As Char In fieldChars
                i += 1
                field(i) = x
            Next
        Next
        ' Counted when the record is built, whether or not the caller later appends it.
        numberOfARecords += 1
        Return field
    End Function
    ''' <summary>
    ''' Builds one payee record from a dv row. Each amount slot calls getPayentAmountByBox, which
    ''' returns digits only when the row's Box1099 matches that slot's box, so a row fills at most
    ''' one amount and the rest become twelve zeros. Slots 1 to 14 take boxes 01 to 10, 13, 14, 15a
    ''' and 15b, and the slots named 15a and 15b take boxes 11 and 12.
    ''' </summary>
    Private Function getBRecord(ByVal payeeRow As DataRowView) As Char()
        Dim body As New System.Collections.ArrayList
        Dim field(747) As Char
        Dim recordTypeId(0) As Char
        Dim reportingYear(3) As Char
        Dim correctedIndicator(0) As Char
        Dim nameControl(3) As Char
        Dim taxEntityIndicator(0) As Char
        Dim payeeTIN(8) As Char
        Dim payerAccountNumber(19) As Char
        Dim payeeCustomIdentifier(3) As Char
        Dim previousYearLegacy(9) As Char
        Dim amount1(11) As Char
        Dim amount2(11) As Char
        Dim amount3(11) As Char
        Dim amount4(11) As Char
        Dim amount5(11) As Char
        Dim amount6(11) As Char
        Dim amount7(11) As Char
        Dim amount8(11) As Char
        Dim amount9(11) As Char
        Dim amount10(11) As Char
        Dim amount11(11) As Char
        Dim amount12(11) As Char
        Dim amount13(11) As Char
        Dim amount14(11) As Char
        Dim amount15a(11) As Char
        Dim amount15b(11) As Char
        Dim combatZoneIndicator(0) As Char
        Dim payeeName1(39) As Char
        Dim payeeName2(39) As Char
        Dim inCareOfName(39) As Char
        Dim payeeMailingAddress(39) As Char
        Dim filler1(39) As Char
        Dim payeeCity(39) As Char
        Dim payeeState(1) As Char
        Dim payeeZIPCode(8) As Char
        Dim filler2(0) As Char
        Dim recordSequenceNumber(7) As Char
        Dim filler3(35) As Char
        Dim secondTINNotice(0) As Char
        Dim filler4(1) As Char
        Dim formFiller1(39) As Char
        Dim formFiller2(12) As Char
        Dim formFiller3(62) As Char
        Dim specialDataEntries(59) As Char
        Dim stateIncomeTaxWithheld(11) As Char
        Dim localIncomeTaxWithheld(11) As Char
        Dim combinedFedState_code1(1) As Char
        Dim directSalesIndicator(0) As Char
        Dim dataRecordsFiller(114) As Char

        body.Add(getFieldData(recordTypeId, "B"))
        body.Add(getFieldData(reportingYear, criteria("ReportingYear")))
        body.Add(getFieldData(correctedIndicator, , , , True))
        body.Add(getFieldData(nameControl, , , , True))
        body.Add(getFieldData(taxEntityIndicator, , , , True))
        body.Add(getFieldData(payeeTIN, numbersOnly(utils.OverrideBlank(payeeRow("EINNumber"))), "Payee's Taxpayer Identification Number (TIN)"))
        body.Add(getFieldData(payerAccountNumber, utils.OverrideBlank(payeeRow("VendorID")), "Payer's Account Number For Payee"))
        body.Add(getFieldData(payeeCustomIdentifier, , , , True))
        body.Add(getFieldData(previousYearLegacy, , , , True))
        body.Add(getFieldData(amount1, getPayentAmountByBox(payeeRow, "01"), , "0", False))
        body.Add(getFieldData(amount2, getPayentAmountByBox(payeeRow, "02"), , "0", False))
        body.Add(getFieldData(amount3, getPayentAmountByBox(payeeRow, "03"), , "0", False))
        body.Add(getFieldData(amount4, getPayentAmountByBox(payeeRow, "04"), , "0", False))
        body.Add(getFieldData(amount5, getPayentAmountByBox(payeeRow, "05"), , "0", False))
        body.Add(getFieldData(amount6, getPayentAmountByBox(payeeRow, "06"), , "0", False))
        body.Add(getFieldData(amount7, getPayentAmountByBox(payeeRow, "07"), , "0", False))
        body.Add(getFieldData(amount8, getPayentAmountByBox(payeeRow, "08"), , "0", False))
        body.Add(getFieldData(amount9, getPayentAmountByBox(payeeRow, "09"), , "0", False))
        body.Add(getFieldData(amount10, getPayentAmountByBox(payeeRow, "10"), , "0", False))
        body.Add(getFieldData(amount11, getPayentAmountByBox(payeeRow, "13"), , "0", False))
        body.Add(getFieldData(amount12, getPayentAmountByBox(payeeRow, "14"), , "0", False))
        body.Add(getFieldData(amount13, getPayentAmountByBox(payeeRow, "15a"), , "0", False))
        body.Add(getFieldData(amount14, getPayentAmountByBox(payeeRow, "15b"), , "0", False))
        body.Add(getFieldData(amount15a, getPayentAmountByBox(payeeRow, "11"), , "0", False))
        body.Add(getFieldData(amount15b, getPayentAmountByBox(payeeRow, "12"), , "0", False))
        body.Add(getFieldData(combatZoneIndicator, , , , True))
        body.Add(getFieldData(payeeName1, utils.OverrideBlank(payeeRow("CompanyName")), "First Payee Name Line", , True))
        body.Add(getFieldData(payeeName2, , , , True))
        body.Add(getFieldData(inCareOfName, , , , True))
        Dim mailAddress As String = utils.OverrideBlank(payeeRow("Address1")) & IIf(utils.OverrideBlank(payeeRow("Address2")).Length > 0, ", " & payeeRow("Address2"), "") &
                                            IIf(utils.OverrideBlank(payeeRow("Address3")).Length > 0, ", " & payeeRow("Address3"), "")
        body.Add(getFieldData(payeeMailingAddress, mailAddress, "Payee Mailing Address", , True))
        body.Add(getFieldData(filler1, , , , True))
        body.Add(getFieldData(payeeCity, utils.OverrideBlank(payeeRow("City")), "Payee City"))
        body.Add(getFieldData(payeeState, utils.OverrideBlank(payeeRow("State")), "Payee State"))
        body.Add(getFieldData(payeeZIPCode, utils.OverrideBlank(payeeRow("PostalCode")), "Payee ZIP Code"))
        body.Add(getFieldData(filler2, , , , True))
        body.Add(getFieldData(recordSequenceNumber, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
        body.Add(getFieldData(filler3, , , , True))
        body.Add(getFieldData(secondTINNotice, , , , True))
        body.Add(getFieldData(filler4, , , , True))
        Dim i As Integer
        ' Form 1 ends this section with a one-character indicator and a 115-character filler;
        ' other forms use fillers of 40, 13 and 63 characters. Both branches add 116 characters,
        ' keeping later fields in place.
        Select Case criteria("Form")
            Case 1
                body.Add(getFieldData(directSalesIndicator, , , , True))
                body.Add(getFieldData(dataRecordsFiller, , , , True))
            Case Else
                body.Add(getFieldData(formFiller1, , , , True))
                body.Add(getFieldData(formFiller2, , , , True))
                body.Add(getFieldData(formFiller3, , , , True))
        End Select

        body.Add(getFieldData(specialDataEntries, , , , True))
        body.Add(getFieldData(stateIncomeTaxWithheld, , , , True))
        body.Add(getFieldData(localIncomeTaxWithheld, , , , True))
        body.Add(getFieldData(combinedFedState_code1, , , , True))

        i = -1
        For Each fieldChars As Char() In body
            For Each x As Char In fieldChars
                i += 1
                field(i) = x
            Next
        Next
        Return field
    End Function
    ''' <summary>
    ''' Sums each box across every state table in stateTotals into a fresh boxTotals, fills missing
    ''' boxes with zero, and writes the payee count and sixteen control totals. Only the payee count
    ''' is filtered by glCompanyKey; the totals come from whatever stateTotals holds.
    ''' </summary>
    Public Function getCRecord(ByVal glCompanyKey As Long) As Char()
        Dim controlTotals As Hashtable
        Dim record As New System.Collections.ArrayList
        Dim field(747) As Char
        Dim recordTypeId(0) As Char
        Dim numberOfPayees(7) As Char
        Dim priorYearLagacyCustomIdentifier(5) As Char
        Dim controlTotal1(17) As Char
        Dim controlTotal2(17) As Char
        Dim controlTotal3(17) As Char
        Dim controlTotal4(17) As Char
        Dim controlTotal5(17) As Char
        Dim controlTotal6(17) As Char
        Dim controlTotal7(17) As Char
        Dim controlTotal8(17) As Char
        Dim controlTotal9(17) As Char
        Dim controlTotalA(17) As Char
        Dim controlTotalB(17) As Char
        Dim controlTotalC(17) As Char
        Dim controlTotalD(17) As Char
        Dim controlTotalE(17) As Char
        Dim controlTotalF(17) As Char
        Dim controlTotalG(17) As Char
        Dim filler(195) As Char
        Dim recordSequenceNumber(7) As Char
        Dim filler2(240) As Char

        dvClone = dv.ToTable.Copy.DefaultView
        dvClone.RowFilter = "ISNULL(GLCompanyKey, 0) = " & glCompanyKey.ToString

        boxTotals = New Hashtable
        For Each stateEntry As DictionaryEntry In stateTotals
            controlTotals = stateEntry.Value
            For Each boxEntry As DictionaryEntry In controlTotals
                If Not boxTotals.ContainsKey(boxEntry.Key) Then boxTotals.Add(boxEntry.Key, 0.0)
                boxTotals(boxEntry.Key) += boxEntry.Value
            Next
        Next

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
        If Not boxTotals.ContainsKey("13") Then boxTotals.Add("13", 0.0)
        If Not boxTotals.ContainsKey("14") Then boxTotals.Add("14", 0.0)
        If Not boxTotals.ContainsKey("15a") Then boxTotals.Add("15a", 0.0)
        If Not boxTotals.ContainsKey("15b") Then boxTotals.Add("15b", 0.0)
        If Not boxTotals.ContainsKey("11") Then boxTotals.Add("11", 0.0)
        If Not boxTotals.ContainsKey("12") Then boxTotals.Add("12", 0.0)


        record.Add(getFieldData(recordTypeId, "C", , , True))
        record.Add(getFieldData(numberOfPayees, dvClone.Count.ToString, "Number of Payees", "0", False))
        record.Add(getFieldData(priorYearLagacyCustomIdentifier, , , , True))
        ' ToString followed by numbersOnly drops the decimal point, so 1234.56 becomes 123456,
        ' then right-aligned with zeros in 18 characters.
        record.Add(getFieldData(controlTotal1, numbersOnly(boxTotals("01").ToString), "Control Total 1", "0", False))
        record.Add(getFieldData(controlTotal2, numbersOnly(boxTotals("02").ToString), "Control Total 2", "0", False))
        record.Add(getFieldData(controlTotal3, numbersOnly(boxTotals("03").ToString), "Control Total 3", "0", False))
        record.Add(getFieldData(controlTotal4, numbersOnly(boxTotals("04").ToString), "Control Total 4", "0", False))
        record.Add(getFieldData(controlTotal5, numbersOnly(boxTotals("05").ToString), "Control Total 5", "0", False))
        record.Add(getFieldData(controlTotal6, numbersOnly(boxTotals("06").ToString), "Control Total 6", "0", False))
        record.Add(getFieldData(controlTotal7, numbersOnly(boxTotals("07").ToString), "Control Total 7", "0", False))
        record.Add(getFieldData(controlTotal8, numbersOnly(boxTotals("08").ToString), "Control Total 8", "0", False))
        record.Add(getFieldData(controlTotal9, numbersOnly(boxTotals("09").ToString), "Control Total 9", "0", False))
        record.Add(getFieldData(controlTotalA, numbersOnly(boxTotals("10").ToString), "Control Total A", "0", False))
        record.Add(getFieldData(controlTotalB, numbersOnly(boxTotals("13").ToString), "Control Total B", "0", False))
        record.Add(getFieldData(controlTotalC, numbersOnly(boxTotals("14").ToString), "Control Total C", "0", False))
        record.Add(getFieldData(controlTotalD, numbersOnly(boxTotals("15a").ToString), "Control Total D", "0", False))
        record.Add(getFieldData(controlTotalE, numbersOnly(boxTotals("15b").ToString), "Control Total E", "0", False))
        ' Control totals F and G carry boxes 11 and 12, the same boxes as the B record's last two
        ' amount slots.
        record.Add(getFieldData(controlTotalF, numbersOnly(boxTotals("11").ToString), "Control Total F", "0", False))
        record.Add(getFieldData(controlTotalG, numbersOnly(boxTotals("12").ToString), "Control Total G", "0", False))
        record.Add(getFieldData(filler, , , , True))
        record.Add(getFieldData(recordSequenceNumber, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
        record.Add(getFieldData(filler2, , , , True))

        Dim i As Integer = -1
        For Each fieldChars As Char() In record
            For Each x As Char In fieldChars
                i += 1
                field(i) = x
            Next
        Next
        Return field
    End Function
    ''' <summary>
    ''' Builds a per-state totals record for one state and payer company: payee count from dv rows
    ''' matching both, control totals from stateTotals(stateKey), and the state key in the last two
    ''' positions.
    ''' </summary>
    Function getKRecord(ByVal stateKey As String, ByVal glCompanyKey As Long) As Char()
        Dim body As New ArrayList
        Dim field(747) As Char
        Dim recordTypeId(0) As Char
        Dim numberOfPayees(7) As Char
        Dim filler(5) As Char
        Dim controlTotal1(17) As Char
        Dim controlTotal2(17) As Char
        Dim controlTotal3(17) As Char
        Dim controlTotal4(17) As Char
        Dim controlTotal5(17) As Char
        Dim controlTotal6(17) As Char
        Dim controlTotal7(17) As Char
        Dim controlTotal8(17) As Char
        Dim controlTotal9(17) As Char
        Dim controlTotalA(17) As Char
        Dim controlTotalB(17) As Char
        Dim controlTotalC(17) As Char
        Dim controlTotalD(17) As Char
        Dim controlTotalE(17) As Char
        Dim controlTotalF(17) As Char
        Dim controlTotalG(17) As Char
        Dim filler2(195) As Char
        Dim recordSequenceNumber(7) As Char
        Dim filler3(198) As Char
        Dim stateIncomeTaxWithheldTotal1(17) As Char
        Dim stateIncomeTaxWithheldTotal2(17) As Char
        Dim filler4(3) As Char
        Dim stateCode(1) As Char

        dvClone = dv.ToTable.Copy.DefaultView
        ' Single quotes in the state key are doubled so the RowFilter string literal stays well
        ' formed.
        dvClone.RowFilter = "State = '" & Replace(stateKey, "'", "''") & "' AND ISNULL(GLCompanyKey, 0) = " & glCompanyKey.ToString

        ' boxTotals points at the shared per-state table, so the zero entries added below are
        ' stored in stateTotals too and seen by later C record sums.
        boxTotals = CType(stateTotals(stateKey), Hashtable)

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
        If Not boxTotals.ContainsKey("13") Then boxTotals.Add("13", 0.0)
        If Not boxTotals.ContainsKey("14") Then boxTotals.Add("14", 0.0)
        If Not boxTotals.ContainsKey("15a") Then boxTotals.Add("15a", 0.0)
        If Not boxTotals.ContainsKey("15b") Then boxTotals.Add("15b", 0.0)
        If Not boxTotals.ContainsKey("11") Then boxTotals.Add("11", 0.0)
        If Not boxTotals.ContainsKey("12") Then boxTotals.Add("12", 0.0)


        body.Add(getFieldData(recordTypeId, "K", , , True))
        body.Add(getFieldData(numberOfPayees, dvClone.Count.ToString, , "0", False))
        body.Add(getFieldData(filler, , , , True))
        body.Add(getFieldData(controlTotal1, numbersOnly(boxTotals("01").ToString), "Control Total 1", "0", False))
        body.Add(getFieldData(controlTotal2, numbersOnly(boxTotals("02").ToString), "Control Total 2", "0", False))
        body.Add(getFieldData(controlTotal3, numbersOnly(boxTotals("03").ToString), "Control Total 3", "0", False))
        body.Add(getFieldData(controlTotal4, numbersOnly(boxTotals("04").ToString), "Control Total 4", "0", False))
        body.Add(getFieldData(controlTotal5, numbersOnly(boxTotals("05").ToString), "Control Total 5", "0", False))
        body.Add(getFieldData(controlTotal6, numbersOnly(boxTotals("06").ToString), "Control Total 6", "0", False))
        body.Add(getFieldData(controlTotal7, numbersOnly(boxTotals("07").ToString), "Control Total 7", "0", False))
        body.Add(getFieldData(controlTotal8, numbersOnly(boxTotals("08").ToString), "Control Total 8", "0", False))
        body.Add(getFieldData(controlTotal9, numbersOnly(boxTotals("09").ToString), "Control Total 9", "0", False))
        body.Add(getFieldData(controlTotalA, numbersOnly(boxTotals("10").ToString), "Control Total A", "0", False))
        body.Add(getFieldData(controlTotalB, numbersOnly(boxTotals("13").ToString), "Control Total B", "0", False))
        body.Add(getFieldData(controlTotalC, numbersOnly(boxTotals("14").ToString), "Control Total C", "0", False))
        body.Add(getFieldData(controlTotalD, numbersOnly(boxTotals("15a").ToString), "Control Total D", "0", False))
        body.Add(getFieldData(controlTotalE, numbersOnly(boxTotals("15b").ToString), "Control Total E", "0", False))
        body.Add(getFieldData(controlTotalF, numbersOnly(boxTotals("11").ToString), "Control Total F", "0", False))
        body.Add(getFieldData(controlTotalG, numbersOnly(boxTotals("12").ToString), "Control Total G", "0", False))
        body.Add(getFieldData(filler2, , , , True))
        body.Add(getFieldData(recordSequenceNumber, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
        body.Add(getFieldData(filler3, , , , True))
        ' State and local withheld totals are written blank.
        body.Add(getFieldData(stateIncomeTaxWithheldTotal1, , , , True))
        body.Add(getFieldData(stateIncomeTaxWithheldTotal2, , , , True))
        body.Add(getFieldData(filler4, , , , True))
        body.Add(getFieldData(stateCode, stateKey, , , True))

        Dim i As Integer = -1
        For Each fieldChars As Char() In body
            For Each x As Char In fieldChars
                i += 1
                field(i) = x
            Next
        Next
        Return field
    End Function
    ''' <summary>
    ''' Closing record with the count of A records built so far, the payee count over all of dv, and
    ''' the sequence number; it must be built after every A record.
    ''' </summary>
    Function getFRecord() As Char()
        Dim body As New ArrayList
        Dim field(747) As Char
        Dim recordTypeId(0) As Char
        Dim aRecordCount(7) As Char
        Dim zeroFiller(20) As Char
        Dim filler(18) As Char
        Dim totalNumberOfPayeeRecords(7) As Char
        Dim filler2(441) As Char
        Dim recordSequenceNumber(7) As Char
        Dim filler3(240) As Char

        body.Add(getFieldData(recordTypeId, "F", , , True))
        body.Add(getFieldData(aRecordCount, numberOfARecords.ToString, , "0", False))
        ' Empty data with placeholder 0 yields 21 zeros.
        body.Add(getFieldData(zeroFiller, , , "0", True))
        body.Add(getFieldData(filler, , , , True))
        body.Add(getFieldData(totalNumberOfPayeeRecords, dv.Count.ToString, "Total Number of Payees", "0", False))
        body.Add(getFieldData(filler2, , , , True))
        body.Add(getFieldData(recordSequenceNumber, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
        body.Add(getFieldData(filler3, , , , True))

        Dim i As Integer = -1
        For Each fieldChars As Char() In body
            For Each x As Char In fieldChars
                i += 1
                field(i) = x
            Next
        Next
        Return field
    End Function


    ''' <summary>
    ''' Fills the passed array with data padded or truncated to its length and returns that same
    ''' array, which callers add to their body list. A non-empty requiredFieldName with empty data
    ''' records an error naming the current sequence number, yet the placeholder-filled field is
    ''' still written.
    ''' </summary>
    Private Function getFieldData(ByRef field() As Char, Optional ByVal data As String = "", Optional ByVal requiredFieldName As String = "", Optional ByVal placeHolder As String = " ", Optional ByVal leftAlign As Boolean = True, Optional ByVal allCaps As Boolean = True) As Char()
        If requiredFieldName.Length > 0 And data.Length = 0 Then appendError("Record " & recordSequenceNumberOverall.ToString & " is missing required data in """ & requiredFieldName & """ field")
        ' Upper-cases by default; callers pass False only where case must be kept.
        If allCaps Then data = data.ToUpper
        If data.Length < field.Length Then
            If leftAlign Then
                For i As Integer = data.Length To field.Length - 1
                    data &= placeHolder
                Next
            Else
                ' Right alignment prepends placeholders, so 42 with placeholder 0 in an
                ' eight-character field becomes 00000042.
                For i As Integer = 0 To field.Length - data.Length - 1
                    data = placeHolder & data
                Next
            End If
        End If
        For i As Integer = 0 To field.Length - 1
            field(i) = data.Substring(i, 1)
        Next
        Return field
    End Function
    ''' <summary>
    ''' Keeps only characters that IsNumeric accepts one at a time, such as digits, so 12-3456789
    ''' becomes 123456789 and an empty input gives an empty result.
    ''' </summary>
    Private Function numbersOnly(ByVal formattedNumber As String) As String
        Dim unFormattedNumber As String = ""
        For i As Integer = 0 To formattedNumber.Length - 1
            If IsNumeric(formattedNumber.Substring(i, 1)) Then unFormattedNumber += formattedNumber.Substring(i, 1)
        Next
        Return unFormattedNumber
    End Function
    ''' <summary>
    ''' Returns the payment amount only when the row's box equals amountCode, else an empty string
    ''' the caller zero-fills; the amount passes through utils.FormatNumber and then numbersOnly
    ''' strips separators and the decimal point.
    ''' </summary>
    Private Function getPayentAmountByBox(ByVal payeeRow As DataRowView, amountCode As String) As String
        Dim value As String = ""
        If utils.OverrideBlank(payeeRow("Box1099")) = amountCode Then value = numbersOnly(utils.FormatNumber(utils.OverrideBlank(payeeRow("PaymentAmount"), 0.0, "", 2), 1033, 2))
        Return value
    End Function

    ''' <summary>
    ''' Collects errors instead of throwing: creates response and its errors list on first use, then
    ''' adds one ASObject with message, entity, rowIndex and errorType. Every call in this file
    ''' passes only the message, so the other keys keep their default values.
    ''' </summary>
    Sub appendError(ByVal message As String, Optional entity As String = "", Optional ByVal rowindexOrKey As Long = 0, Optional errorType As String = "")
        If response Is Nothing Then response = New ASObject
        If Not response.ContainsKey("errors") Then response("errors") = New ArrayList()
        Dim error_object As New ASObject()
        Dim error_list As ArrayList = response("errors")
        error_object.Add("message", message)
        error_object.Add("entity", entity)
        error_object.Add("rowIndex", rowindexOrKey)
        error_object.Add("errorType", errorType)
        error_list.Add(error_object)
    End Sub

End Class
End Namespace
