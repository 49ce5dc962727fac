' Turns a field layout plus a table of detail rows into a fixed-width text file and saves it to
' the report folder. Layout rows become ASObjects, and each goes through addField, which checks
' its character range, adds its width to a running total for its record type and stores the field
' spec. loadData then checks each record type's width against its furthest EndIndex. It writes a
' header record (type 2), one line per detail row (type 1) and a footer record (type 3) into
' fileContent, each field resolved, formatted and padded by getFieldData. run or createTextFile
' writes fileContent to disk and records links in the shared response object, which also collects
' every error from appendError. A second group of builders assembles fixed 748-character T, A, B,
' C, K and F records from criteria, companyRow, dv and stateTotals through a getFieldData overload
' that fills preallocated character buffers.
Imports System.IO
Imports System.Text
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Reports.Framework

    ''' <summary>
    ''' An instance holds state for a single output. fields, the record type tables, fileContent and
    ''' the counters keep growing with each call and are never cleared, so one object should build
    ''' one file.
    ''' </summary>
    Public Class FixedWidthReport

        ''' <summary>
        ''' Used as the file name, without extension, by createTextFile, and inside nothing else in
        ''' the class.
        ''' </summary>
        Private _reportName As String
        Public Property ReportName() As String
            Get
                Return _reportName
            End Get
            Set(ByVal value As String)
                _reportName = value
            End Set
        End Property

        Private _fileExtension As String = "txt"
        Public Property FileExtension() As String
            Get
                Return _fileExtension
            End Get
            Set(ByVal value As String)
                ' The length check keeps Substring from running on an empty string. An empty
                ' extension stays empty, and createTextFile then writes the file with no extension
                ' at all. Only one leading dot is removed, so ".csv" becomes "csv" but "..csv"
                ' becomes ".csv".
                If value.Length > 0 Then
                    If value.Substring(0, 1) = "." Then
                        value = value.Substring(1)
                    End If
                End If

                _fileExtension = value
            End Set
        End Property

        ''' <summary>
        ''' Starts True. addField sets it to False on the first bad field, and validateFieldSet
        ''' overwrites it with its own result. The first two constructors read it to decide whether
        ''' loadData runs at all.
        ''' </summary>
        Private _validFieldSet As Boolean = True
        Public Property ValidFieldSet() As Boolean
            Get
                Return _validFieldSet
            End Get
            Set(ByVal value As Boolean)
                _validFieldSet = value
            End Set
        End Property

        ''' <summary>
        ''' Name of a detail-row column that getFieldData reads as a Boolean for any field whose
        ''' VoidOverride flag is set. When that column is true, the field's override value replaces
        ''' its normal value.
        ''' </summary>
        Private _voidFieldName As String = "VoidedPayment"
        Public Property VoidFieldName() As String
            Get
                Return _voidFieldName
            End Get
            Set(ByVal value As String)
                _voidFieldName = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the layout rows as ASObjects once loadFieldStructure has converted them. Assigning
        ''' it directly only replaces the array and does not rebuild fields or recordTypeLengths.
        ''' </summary>
        Private _flatFileDetail As Array
        Public Property FlatFileDetail() As Array
            Get
                Return _flatFileDetail
            End Get
            Set(ByVal value As Array)
                _flatFileDetail = value
            End Set
        End Property

        ''' <summary>
        ''' Field spec ASObjects in the order they were added. The row builders walk this list in
        ''' order, so where two fields share a position, the later one's characters are the ones
        ''' that stay.
        ''' </summary>
        Private fields As New ArrayList
        ''' <summary>
        ''' Maps a record type number to its total width. addField builds it as the sum of field
        ''' lengths, and addRecordType can overwrite it. loadData uses its keys to decide which of
        ''' the header, detail and footer records to emit.
        ''' </summary>
        Private recordTypeLengths As New Hashtable
        ''' <summary>
        ''' Record type number to display name, filled by addRecordType. addField uses it only to
        ''' label its error messages.
        ''' </summary>
        Private recordTypeNames As New Hashtable
        Private detailRecords As DataTable
        Private dv As DataView
        ''' <summary>
        ''' Shared output object for links and errors. When a caller passes Nothing, appendError or
        ''' createTextFile creates a new object in this field, and the caller's own variable does
        ''' not see it.
        ''' </summary>
        Private response As ASObject
        Private companyRow As DataRow
        ''' <summary>
        ''' Starts at 1 and is incremented by appendRecord before each line is added. The hard-coded
        ''' builders write its current value as the record sequence number, so a record built after
        ''' three appended lines carries 4.
        ''' </summary>
        Private recordSequenceNumberOverall As Integer = 1
        ''' <summary>
        ''' Incremented once per getARecord call and written into the F record by getFRecord, so all
        ''' A records must be built before the F record.
        ''' </summary>
        Private numberOfARecords As Integer = 0
        Private criteria As ASObject
        ''' <summary>
        ''' Maps a state key to a Hashtable of amount code to total. getCRecord sums across all of
        ''' its entries, and getKRecord reads one entry.
        ''' </summary>
        Private stateTotals As Hashtable
        Private boxTotals As Hashtable
        Private payerTotal As Double = 0.0
        ''' <summary>
        ''' Rebuilt by getARecord, getCRecord and getKRecord as a filtered copy of dv, so filters
        ''' set here never change dv itself.
        ''' </summary>
        Private dvClone As DataView

        ''' <summary>
        ''' Created only in loadData. appendRecord and createTextFile both use it, so loadData must
        ''' run before any record is appended or the file is written.
        ''' </summary>
        Protected fileContent As StringBuilder

        Protected d As New DAL
        Protected u As New Utilities
        ''' <summary>
        ''' Supplies reportPath and folderName, which createTextFile combines into the output
        ''' directory.
        ''' </summary>
        Public runMgr As ReportRunManager


#Region "Constructor/Enumerators"

        'Used when compiling custom report and defined definition. 
        Public Sub New(ByVal flatFileDetail As DataTable, ByVal records As DataTable, ByVal runManager As ReportRunManager, ByVal reportName As String, Optional ByRef response As ASObject = Nothing)
            ' loadFieldStructure has to come first because loadData reads fields and
            ' recordTypeLengths. If any field was rejected, no content is built and only the error
            ' entries remain in response.
            _reportName = reportName
            Me.response = response
            Me.runMgr = runManager
            detailRecords = records
            loadFieldStructure(flatFileDetail)
            If _validFieldSet Then loadData()
        End Sub

        'Used for compiling standard reports. Standard reports handle their set up through ReportHelper() follwing this constructor
        Public Sub New(ByVal flatFileDetail As DataTable, ByVal records As DataTable, ByVal reportName As String, Optional ByRef response As ASObject = Nothing)
            _reportName = reportName
            Me.response = response
            ' Same sequence as the first constructor, but it creates its own ReportRunManager
            ' instead of sharing one passed in by the caller.
            runMgr = New ReportRunManager
            detailRecords = records
            loadFieldStructure(flatFileDetail)
            If _validFieldSet Then loadData()
        End Sub

        'Used when multiple reports are being created. Report level details are set once here. Detail records are added for 
        '   each specific report using the other New() constructors
        Public Sub New(ByVal reportName As String, ByVal companyKey As Long, ByVal userKey As Long, Optional ByRef response As ASObject = Nothing, Optional ByVal fileExtension As String = "txt")
            ' Looks up the user's time zone index so it can be handed to initReport along with the
            ' company and user keys.
            Dim f As New Functions
            Dim timeZoneIndex As Long = f.GetTimeZoneIndex(userKey)

            _reportName = reportName
            ' Applies the same single leading-dot removal as the FileExtension setter. AndAlso
            ' stops Substring from running when the extension is empty.
            If fileExtension.Length > 0 AndAlso fileExtension.Substring(0, 1) = "." Then fileExtension = fileExtension.Substring(1)
            _fileExtension = fileExtension
            Me.response = response
            runMgr = New ReportRunManager
            ' This run manager can then be handed to the records-only constructor, so several
            ' reports built from the same report-level object share one run.
            runMgr.initReport(companyKey, userKey, 0, timeZoneIndex, False, "", 0L, False, False)
        End Sub

        'This constructor works in tandem with the Report Level constructor
        Public Sub New(ByVal records As DataTable, ByVal runManager As ReportRunManager, ByVal reportName As String, Optional ByRef response As ASObject = Nothing)
            ' Loads neither a layout nor content and leaves fileContent unset. The caller still
            ' has to call loadFieldStructure and then loadData() before run or createTextFile can
            ' produce a file.
            _reportName = reportName
            Me.response = response
            Me.runMgr = runManager
            detailRecords = records
        End Sub

#End Region

#Region "Paging"


        'Accepts legacy table Layout
        Public Sub loadFieldStructure(ByVal fieldSet As DataTable)

            'The flatFileDetail table was the basis for the standard fixed width file report.
            'In WJ3, the configuration should be stored in .net format. Table format should only be used
            'when interfaceing with the database. Since the many reports still use database configuration
            'in table format, the code needs to convert it to .net format.

            Dim listFields As New ArrayList
            ' Each layout row is converted with u.getASObjectFromDataRow, and the loop below reads
            ' its values by column name (StartIndex, EndIndex, FieldCaption and so on).
            For Each row As DataRow In fieldSet.Rows
                listFields.Add(u.getASObjectFromDataRow(row, False))
            Next

            ' Replaces the stored layout array. fields itself is only ever appended to, so calling
            ' this method twice adds every field a second time and doubles each record type's
            ' width.
            _flatFileDetail = listFields.ToArray

            For Each field As ASObject In _flatFileDetail
                ' An empty recordTypeName lets addField choose the name for its error messages.
                ' VoidOverride is true whenever the VoidOverrideValue column is not DBNull, even
                ' if it holds an empty string. getFieldData applies the override only when its
                ' value is non-empty.
                addField(field("StartIndex"), field("EndIndex"), field("FieldCaption"), field("Required"), field("ValueIsFieldName"), field("FieldValue"), field("RecordType"), field("Placeholder") _
                         , field("Alignment"), field("Format"), "", field("GroupingFunction"), u.OverrideBlank(field("VoidOverrideValue")), IIf(IsDBNull(field("VoidOverrideValue")), False, True))

            Next
        End Sub

        ''' <summary>
        ''' Empty overridable hook that takes a records table. The base class does nothing with it,
        ''' and the parameterless loadData below does not call it.
        ''' </summary>
        Public Overridable Sub loadData(ByVal records As DataTable)

        End Sub

        ''' <summary>
        ''' Builds the file body in a fixed order: header, then detail, then footer. Each width is
        ''' passed as width minus one because the row builders use it as the upper bound of their
        ''' character array. For example, a header made of fields 1-10 and 11-25 has width 25, is
        ''' passed 24 and gets a 25-character array.
        ''' </summary>
        Public Sub loadData()
            ' A fresh StringBuilder on each call, so calling loadData again replaces any earlier
            ' output instead of appending to it.
            fileContent = New StringBuilder
            Try
                ' When validation fails, nothing is written: fileContent stays empty and the
                ' layout errors are left in response.
                If validateFieldSet() Then
                    'NO LONGER HAVE HEADER OR FOOTER PAGES FUNCTIONALITY
                    '##  HEADER RECORDS (COMPANY ROWS)
                    If recordTypeLengths.ContainsKey(2) Then addGroupedRow(recordTypeLengths.Item(2) - 1, 2)
                    '##  DETAIL RECORDS
                    If recordTypeLengths.ContainsKey(1) Then addDetailRows(recordTypeLengths.Item(1) - 1)
                    '##  FOOTER RECORDS
                    If recordTypeLengths.ContainsKey(3) Then addGroupedRow(recordTypeLengths.Item(3) - 1, 3)
                End If

            Catch ex As Exception
                ' Any exception, such as a missing column or an index outside the record array,
                ' becomes an error entry. Lines appended before the failure stay in fileContent.
                appendError(ex.Message)
            End Try

        End Sub

#End Region

#Region "Field Management"

        ''' <summary>
        ''' LEFT pads on the right and RIGHT pads on the left. The numeric values are compared
        ''' directly against the Alignment numbers stored in layout rows.
        ''' </summary>
        Public Enum FieldAlignment
            LEFT = 1
            RIGHT = 2
        End Enum

        ''' <summary>
        ''' Members take the values 0 to 14 in the order they are declared, and stored layout Format
        ''' numbers map to them by position. Inserting or reordering a member would change the
        ''' meaning of existing layouts.
        ''' </summary>
        Public Enum DataFormat
            NONE
            ALL_CAPS
            ALL_LOWER
            NUMERIC_ONLY
            DATE_MMDDYY
            DATE_MMDDYYYY
            DATE_YYYYMMDD
            DATE_DDMMYYYY_w_SLASH
            DATE_NUMERIC_w_DECIMAL
            DATE_YYMMDD
            TIME_HHMM
            DATE_DDMMYY_w_SLASH
            BSB_NUM
            DATE_MMDDYYYY_w_SLASH
            DATE_DDMMYY
        End Enum

        ''' <summary>
        ''' startIndex and endIndex are 1-based and inclusive. A field spans endIndex - startIndex +
        ''' 1 characters, and addRow converts the positions to 0-based array indexes.
        ''' </summary>
        Protected Sub addField(ByVal startIndex As Short, ByVal endIndex As Short, ByVal fieldCaption As String, ByVal Optional required As Boolean = False, ByVal Optional valueIsFieldName As Boolean = False, ByVal Optional fieldData As String = "", ByVal Optional recordType As Integer = 1 _
                            , ByVal Optional placeHolder As String = "", ByVal Optional alignment As FieldAlignment = FieldAlignment.LEFT, ByVal Optional format As DataFormat = DataFormat.NONE _
                            , ByVal Optional recordTypeName As String = "", ByVal Optional groupingFunction As Short = 0, Optional ByVal voidOverrideValue As String = "", Optional ByVal voidOverride As Boolean = False)
            ' An empty placeholder becomes a space, and only the first character of a longer
            ' placeholder is kept.
            If placeHolder.Length < 1 Then placeHolder = " "

            Dim f As New ASObject
            Dim justifiedLeft As Boolean = alignment = FieldAlignment.LEFT
            ' Example: start 11 and end 25 give 15 characters, while start 5 and end 5 give 1.
            Dim length As Short = (endIndex - startIndex) + 1
            Dim placeHolderChar() As Char = placeHolder.Substring(0, 1)

            'DEFAULT RECORD TYPE HANDLING IN MULTI-RECORD LAYOUTS
            If recordTypeName.Length = 0 Then
                'SINCE MULTI-RECORD LAYOUTS MAY NOT CONTAIN A CLEAN TYPE OF HEADER, DETAIL, AND FOOTER NO ASSUMPTION
                '   THAT RECORD TYPES 1, 2 AND 3 ARE GENERIC ARE ALLOWED
                If recordTypeNames.Count > 0 Then
                    'IF STARNDARD TYPE NAMES WERE ADDED VIA addRecordType ARE USE
                    '   addRecordType(1,"Detail Fields")
                    '   addRecordType(2,"Header Fields")
                    '   addRecordType(3,"Footer Fields")
                    recordTypeName = recordTypeNames.Item(recordType)
                Else
                    ' Fallback names apply only when addRecordType was never called. Record types
                    ' other than 1, 2 and 3 then get an empty name in error messages.
                    Select Case recordType
                        Case 1
                            recordTypeName = "Detail Fields"
                        Case 2
                            recordTypeName = "Header Fields"
                        Case 3
                            recordTypeName = "Footer Fields"
                    End Select
                End If
            End If

            ' A zero or negative width is reported and marks the whole layout invalid.
            If length < 1 Then
                appendError("LAYOUT ERROR: The " & fieldCaption & " field in the " & recordTypeName & " has an End Character Index (" & endIndex.ToString & ") less than its Start Character Index (" & startIndex.ToString & "). This is not a valid value.")
                _validFieldSet = False
            End If

            ' A field that takes its value from a data column needs a column name in fieldData.
            ' getFieldData uses that name directly as the row's column key.
            If valueIsFieldName And fieldData = "" Then
                appendError("LAYOUT ERROR: The " & fieldCaption & " field at Start Character Index " & startIndex.ToString & " in the " & recordTypeName & " has Use Payment Data selected but no Data Value was selected to display for the the record.")
                _validFieldSet = False
            End If

            'IF THERE ARE ERRORS AT THIS POINT WE NO LONGER WANT TO BUILD THE FIELD SET
            If Not _validFieldSet Then
                ' Once the layout is invalid, this field and every later one are left out of
                ' fields, but the two checks above still run for each later call, so each of them
                ' can still add its own error.
                Exit Sub
            End If

            'KEEP TRACK OF TOTAL LENGTH OF DETAIL ROW (MAKE SURE RECORDS ARE NOT LONGER THAN EXPECTED)
            If Not recordTypeLengths.ContainsKey(recordType) Then recordTypeLengths.Add(recordType, 0)
            ' The width is a running sum of field lengths, not the largest EndIndex.
            ' validateFieldSet compares the two: fields 1-10 and 12-25 sum to 24 but reach 25 (a
            ' gap), while fields 1-10 and 8-25 sum to 28 but reach 25 (an overlap).
            recordTypeLengths(recordType) += length

            f.Item("FieldCaption") = fieldCaption
            f.Item("StartIndex") = startIndex
            f.Item("EndIndex") = endIndex
            f.Item("Length") = length  'THE LENGTH IN BOTH DATABASE AND LEGACY REPORTS FOR US IS EndIndex + 1 - StartIndex
            f.Item("Required") = [required]
            f.Item("ValueIsFieldName") = valueIsFieldName
            ' Holds either the literal text to print or, when ValueIsFieldName is set, the column
            ' name that getFieldData looks up.
            f.Item("DataValue") = fieldData
            f.Item("Placeholder") = placeHolderChar
            f.Item("RecordType") = recordType
            f.Item("Alignment") = alignment
            f.Item("Format") = format
            f.Item("GroupingFunction") = groupingFunction
            f.Item("VoidOverrideValue") = voidOverrideValue
            f.Item("VoidOverride") = voidOverride
            fields.Add(f)
        End Sub

        ''' <summary>
        ''' A positive length sets the record's total width outright. If called after addField, it
        ''' replaces the summed width; if called before, addField adds its field lengths on top of
        ''' it. A name is stored only the first time a key is seen, and it must be stored before
        ''' addField runs to appear in that method's errors.
        ''' </summary>
        Public Sub addRecordType(ByVal key As Integer, ByVal name As String, ByVal Optional length As Integer = 0)
            If length > 0 Then
                If Not recordTypeLengths.ContainsKey(key) Then
                    recordTypeLengths.Add(key, length)
                Else
                    recordTypeLengths(key) = length
                End If
            End If

            If Not recordTypeNames.ContainsKey(key) Then
                recordTypeNames.Add(key, name)
            End If
        End Sub
#End Region

#Region "Build Record Content"

        ''' <summary>
        ''' Builds one record of the given type from the row object and appends it. Positions that
        ''' no field covers keep the default Char value (NUL), and New String writes those
        ''' characters into the line as they are.
        ''' </summary>
        Protected Sub addRow(ByVal recordType As Integer, ByVal row As Object)
            Dim recordLength As Integer = recordTypeLengths(recordType)
            Dim record(recordLength - 1) As Char, data() As Char, dataIndex As Integer

            For Each field As ASObject In fields
                If field("RecordType") = recordType Then
                    dataIndex = 0
                    data = getFieldData(field, row)
                    ' Copies the field's characters to their 0-based positions. getFieldData
                    ' returns exactly Length characters, so dataIndex always stays within data.
                    For ndx As Integer = field("StartIndex") - 1 To field("EndIndex") - 1
                        record(ndx) = data(dataIndex)
                        dataIndex += 1
                    Next
                End If
            Next
            appendRecord(record)
        End Sub

        ''' <summary>
        ''' Calls getFieldData without a row, so each field resolves from a grouping summary over
        ''' all detail rows, from the first detail row, or from its literal value. Here recordLength
        ''' is the highest array index, not the width.
        ''' </summary>
        Private Sub addGroupedRow(ByVal recordLength As Integer, ByVal recordType As Integer)
            Dim record(recordLength) As Char, data() As Char, dataIndex As Integer

            For Each field As ASObject In fields
                If field("RecordType") = recordType Then
                    dataIndex = 0
                    data = getFieldData(field)
                    For ndx As Integer = field("StartIndex") - 1 To field("EndIndex") - 1
                        record(ndx) = data(dataIndex)
                        dataIndex += 1
                    Next
                End If
            Next
            appendRecord(record)
        End Sub

        Protected Sub addDetailRows(ByVal recordLength As Integer)
            ' A single buffer is reused for every detail row. Each row overwrites all the
            ' positions its fields cover, so covered positions never carry over from the previous
            ' row.
            Dim record(recordLength) As Char, data() As Char, dataIndex As Integer

            ' An empty detailRecords table produces no detail lines at all.
            For Each detailRow As DataRow In detailRecords.Rows
                For Each field As ASObject In fields
                    If field("RecordType") = 1 Then
                        dataIndex = 0
                        data = getFieldData(field, detailRow)
                        For ndx As Integer = field("StartIndex") - 1 To field("EndIndex") - 1
                            record(ndx) = data(dataIndex)
                            dataIndex += 1
                        Next
                    End If
                Next
                appendRecord(record)
            Next
        End Sub

        ''' <summary>
        ''' Resolves the value, applies the void override, formats it, then pads or cuts it to
        ''' exactly Length characters.
        ''' </summary>
        Private Function getFieldData(ByVal fieldSpec As ASObject, Optional ByVal detailRow As Object = Nothing) As Char()
            Dim fieldData(fieldSpec("Length") - 1) As Char
            Dim data As String

            ' Detail-type fields (record type 1 or lower) read the named column from the supplied
            ' row, passed through u.OverrideBlank.
            If fieldSpec("ValueIsFieldName") And fieldSpec("RecordType") <= 1 Then
                data = u.OverrideBlank(detailRow(fieldSpec("DataValue")))
            ElseIf fieldSpec("ValueIsFieldName") And fieldSpec("RecordType") > 1 And fieldSpec("GroupingFunction") > 0 Then
                data = getSummaryData(fieldSpec("GroupingFunction"), fieldSpec("DataValue"))
            ElseIf fieldSpec("ValueIsFieldName") And fieldSpec("RecordType") > 1 And fieldSpec("GroupingFunction") = 0 Then
                ' An ungrouped header or footer field takes its value from the first detail row.
                ' With an empty detail table, Rows(0) raises an error that loadData catches and
                ' reports.
                If detailRow Is Nothing Then detailRow = detailRecords.Rows(0)
                data = u.OverrideBlank(detailRow(fieldSpec("DataValue")))
            Else
                ' A field that is not tied to a column prints its DataValue text as it stands.
                data = fieldSpec("DataValue")
            End If

            '### OVERRIDE HANDLING ##
            If fieldSpec("VoidOverride") Then
                If detailRow Is Nothing Then detailRow = detailRecords.Rows(0)
                If detailRow(_voidFieldName) And fieldSpec("VoidOverrideValue").ToString.Length > 0 Then
                    data = fieldSpec("VoidOverrideValue")
                End If
            End If

            '### FORMATTING ##
            Select Case fieldSpec("Format")
                Case DataFormat.ALL_CAPS
                    data = data.ToUpper
                Case DataFormat.ALL_LOWER
                    data = data.ToLower
                ' Example: "1,234.5" has a dot, so it is padded to "1,234.50" and cut to two
                ' decimals, then only digits and placeholder characters are kept, giving "123450".
                ' "12.345" becomes "12.34" and then "1234", so extra decimals are cut off, not
                ' rounded.
                Case DataFormat.NUMERIC_ONLY
                    Dim t As String = ""
                    If data.Contains(".") Then
                        ' Only the first "." in the text is used to count decimal places.
                        Do While data.Substring(data.IndexOf(".")).Length < 3
                            data &= "0"
                        Loop
                        data = data.Substring(0, data.IndexOf(".") + 3)
                    End If
                    For ndx As Integer = 0 To data.Length - 1
                        If IsNumeric(data.Substring(ndx, 1)) Or data.Substring(ndx, 1) = fieldSpec("Placeholder") Then
                            t += data.Substring(ndx, 1)
                        End If
                    Next
                    data = t
                ' Values that IsDate rejects pass through unchanged. Example: 7 March 2024 becomes
                ' "030724", where Substring(2, 2) keeps the last two digits of a four-digit year.
                Case DataFormat.DATE_MMDDYY
                    ' Both IsDate and the implicit conversion to Date parse the text according to
                    ' the current culture.
                    If IsDate(data) Then
                        Dim theDate As Date = data, t As String

                        t = theDate.Month.ToString
                        If t.Length < 2 Then
                            data = "0" & t
                        Else
                            data = t
                        End If

                        t = theDate.Day.ToString
                        If t.Length < 2 Then
                            data &= "0" & t
                        Else
                            data &= t
                        End If
                        t = theDate.Year.ToString.Substring(2, 2)
                        data &= t
                    End If
                ' Example: 7 March 2024 becomes "03072024".
                Case DataFormat.DATE_MMDDYYYY
                    If IsDate(data) Then
                        Dim theDate As Date = data, t As String

                        t = theDate.Month.ToString
                        If t.Length < 2 Then
                            data = "0" & t
                        Else
                            data = t
                        End If

                        t = theDate.Day.ToString
                        If t.Length < 2 Then
                            data &= "0" & t
                        Else
                            data &= t
                        End If
                        t = theDate.Year.ToString
                        data &= t
                    End If
                ' Example: 7 March 2024 becomes "20240307".
                Case DataFormat.DATE_YYYYMMDD
                    If IsDate(data) Then
                        Dim theDate As Date = data, t As String
                        data = theDate.Year.ToString

                        t = theDate.Month.ToString
                        If t.Length < 2 Then
                            data &= "0" & t
                        Else
                            data &= t
                        End If

                        t = theDate.Day.ToString
                        If t.Length < 2 Then
                            data &= "0" & t
                        Else
                            data &= t
                        End If
                    End If
                ' Example: 7 March 2024 becomes "07/03/2024", with day first.
                Case DataFormat.DATE_DDMMYYYY_w_SLASH
                    'THIS FORMAT IS REQUIRED FOR THE AUS REPORTS.
                    If IsDate(data) Then
                        Dim theDate As Date = data, t As String
                        t = theDate.Day.ToString
                        If t.Length < 2 Then
                            data = "0" & t & "/"
                        Else
                            data = t & "/"
                        End If

                        t = theDate.Month.ToString
                        If t.Length < 2 Then
                            data &= "0" & t & "/"
                        Else
                            data &= t & "/"
                        End If

                        data &= theDate.Year.ToString
                    End If
                ' Example: 7 March 2024 becomes "03/07/2024", with month first.
                Case DataFormat.DATE_MMDDYYYY_w_SLASH
                    If IsDate(data) Then
                        Dim theDate As Date = data, t As String

                        t = theDate.Month.ToString
                        If t.Length < 2 Then
                            data = "0" & t & "/"
                        Else
                            data = t & "/"
                        End If

                        t = theDate.Day.ToString
                        If t.Length < 2 Then
                            data &= "0" & t & "/"
                        Else
                            data &= t & "/"
                        End If

                        data &= theDate.Year.ToString
                    End If
                ' Despite the name, no date is parsed here. It works like NUMERIC_ONLY but keeps
                ' the dot, so "1,234.5" becomes "1234.50".
                Case DataFormat.DATE_NUMERIC_w_DECIMAL
                    Dim t As String = ""
                    If data.Contains(".") Then
                        Do While data.Substring(data.IndexOf(".")).Length < 3
                            data &= "0"
                        Loop
                        data = data.Substring(0, data.IndexOf(".") + 3)
                    End If
                    'WILL REMOVE COMMAS FOR US
                    For ndx As Integer = 0 To data.Length - 1
                        If IsNumeric(data.Substring(ndx, 1)) Or data.Substring(ndx, 1) = "." Or data.Substring(ndx, 1) = fieldSpec("Placeholder") Then
                            t += data.Substring(ndx, 1)
                        End If
                    Next
                    data = t
                ' Example: 7 March 2024 becomes "240307".
                Case DataFormat.DATE_YYMMDD
                    If IsDate(data) Then
                        Dim theDate As Date = data, t As String
                        data = theDate.Year.ToString.Substring(2)

                        t = theDate.Month.ToString
                        If t.Length < 2 Then
                            data &= "0" & t
                        Else
                            data &= t
                        End If

                        t = theDate.Day.ToString
                        If t.Length < 2 Then
                            data &= "0" & t
                        Else
                            data &= t
                        End If
                    End If
                ' Uses the 24-hour clock with zero-padding, so 2:05 PM becomes "1405" and 9:30 AM
                ' becomes "0930".
                Case DataFormat.TIME_HHMM
                    If IsDate(data) Then
                        Dim theTime As Date = data
                        Dim t As String = ""
                        If theTime.Hour.ToString.Length < 2 Then t &= "0"
                        t &= theTime.Hour.ToString
                        If theTime.Minute.ToString.Length < 2 Then t &= "0"
                        t &= theTime.Minute.ToString
                        data = t
                    End If
                ' Example: 7 March 2024 becomes "07/03/24".
                Case DataFormat.DATE_DDMMYY_w_SLASH
                    'THIS FORMAT IS THE SAME AS AUS DATE FORMAT ABOVE BUT USES A 2 DIGIT YEAR
                    If IsDate(data) Then
                        Dim theDate As Date = data, t As String
                        t = theDate.Day.ToString
                        If t.Length < 2 Then
                            data = "0" & t & "/"
                        Else
                            data = t & "/"
                        End If

                        t = theDate.Month.ToString
                        If t.Length < 2 Then
                            data &= "0" & t & "/"
                        Else
                            data &= t & "/"
                        End If

                        data &= theDate.Year.ToString.Substring(2)
                    End If
                ' Example: 7 March 2024 becomes "070324".
                Case DataFormat.DATE_DDMMYY
                    'THIS FORMAT IS THE SAME AS AUS DATE FORMAT ABOVE BUT USES A 2 DIGIT YEAR WITHOUT SLASHES
                    If IsDate(data) Then
                        Dim theDate As Date = data, t As String
                        t = theDate.Day.ToString
                        If t.Length < 2 Then
                            data = "0" & t
                        Else
                            data = t
                        End If

                        t = theDate.Month.ToString
                        If t.Length < 2 Then
                            data &= "0" & t
                        Else
                            data &= t
                        End If

                        data &= theDate.Year.ToString.Substring(2)
                    End If
            End Select

            '## JUSTIFICATION & PLACE HOLDER CHARACTER ##
            If data.Length < fieldData.Length Then
                ' Short values are padded with the field's placeholder. In a 6-character field
                ' with placeholder "0", "42" becomes "000042" when right-aligned and "420000" when
                ' left-aligned.
                If fieldSpec("Alignment") = FieldAlignment.LEFT Then
                    For ndx As Integer = data.Length To fieldData.Length - 1
                        data &= fieldSpec("Placeholder")
                    Next
                Else
                    For ndx As Integer = 0 To fieldData.Length - data.Length - 1
                        data = fieldSpec("Placeholder") & data
                    Next
                End If
            End If

            '## RETURN FIELD DATA AS CHARACTER ARRAY ##
            For ndx As Integer = 0 To fieldData.Length - 1
                ' Long values are cut here. Only the first Length characters are copied, so
                ' "ABCDEFG" in a 4-character field becomes "ABCD".
                fieldData(ndx) = data.Substring(ndx, 1)
            Next

            Return fieldData
        End Function

        ''' <summary>
        ''' Every detail row's value in the column is summed, through u.OverrideBlank with a 0.0
        ''' default, whatever the grouping function is. The row count is kept alongside, and any
        ''' function other than 1 or 2 returns an empty string.
        ''' </summary>
        Private Function getSummaryData(ByVal groupingFunction As Short, ByVal fieldName As String) As String
            Dim rowCount As Integer = 0, grandTotal As Double = 0, result As String = ""

            For Each row As DataRow In detailRecords.Rows
                'IF GROUPING FUNCTION = Sum GET THE GRAND TOTAL
                grandTotal += u.OverrideBlank(row.Item(fieldName), 0.0, "")
                rowCount += 1
            Next

            Select Case groupingFunction
                Case 1
                    '"Sum"
                    result = grandTotal.ToString
                    ' Pads the sum to two decimals. "12" becomes "12.00". Because Mod binds more
                    ' loosely than *, "12.5" gives 125 Mod 1 = 0 and becomes "12.50", while
                    ' "12.25" gives 122.5 Mod 1 = 0.5 and stays as it is.
                    If Not result.Contains(".") Then
                        result &= ".00"
                    ElseIf result * 10 Mod 1 = 0 Then
                        result &= "0"
                    End If
                Case 2
                    '"Count"
                    result = rowCount.ToString
            End Select

            Return result
        End Function

#End Region

#Region "Build File Content"

        ''' <summary>
        ''' For each record type, compares the furthest EndIndex among its fields with its
        ''' accumulated width, and reports a gap when the reach is greater and an overlap when it is
        ''' smaller. Types other than 1, 2 and 3 reuse whatever name the loop last set.
        ''' </summary>
        Private Function validateFieldSet() As Boolean
            Dim validFieldSet As Boolean = True
            Dim recordLength As Integer, fieldEndIndex As Integer, recordTypeName As String = ""
            Dim recordTypeLength As DictionaryEntry

            For Each recordTypeLength In recordTypeLengths
                recordLength = recordTypeLengths(recordTypeLength.Key)
                fieldEndIndex = 0

                Select Case recordTypeLength.Key
                    Case 1 : recordTypeName = "Detail"
                    Case 2 : recordTypeName = "Header"
                    Case 3 : recordTypeName = "Footer"
                End Select

                For Each field As ASObject In fields
                    If (field("RecordType") = recordTypeLength.Key) And (field("EndIndex") > fieldEndIndex) Then
                        fieldEndIndex = field("EndIndex")
                    End If
                Next

                ' Example: fields 1-10 and 12-25 give width 24 against reach 25, which is the
                ' first branch. Fields 1-10 and 8-25 give width 28 against reach 25, which is the
                ' second.
                If fieldEndIndex > recordLength Then
                    validFieldSet = False
                    appendError("LAYOUT ERROR: FIELD(S) MISSING. It appears there are one or more gaps in the " & recordTypeName & " definition for this layout. This happens when the Start Character Index of a field is more than one greater than the End Character Index of the previous field.")
                ElseIf fieldEndIndex < recordLength Then
                    validFieldSet = False
                    appendError("LAYOUT ERROR: FIELDS OVERLAPPING. It appears there are one or more fields overlapping in the " & recordTypeName & " definition for this layout. This happens when the Start Character Index of a field is less than on greater thant the End Character Index of the previoius field.")
                End If
            Next

            ' The stored flag takes this result, so the last validation decides what ValidFieldSet
            ' reports.
            _validFieldSet = validFieldSet

            Return validFieldSet
        End Function

#End Region

#Region "File Management"

        'Modified to allow devolopment control of file name extension. The file is named after the
        '   report without the extension and uses the extension set by the report's constructor.
        '   This means that a report's constructor must supply a _fileExtension.
        Public Sub run()
            ' createTextFile writes the file and makes sure response exists before the link is
            ' stored under "fileQS". Backslashes in the returned folder path are turned into
            ' forward slashes for the query string.
            Try
                Dim resultFileName As String = createTextFile()
                response("fileQS") = u.BuildLink("reports/report_exec.aspx", "ReportFileName=../report_files/" & Replace(resultFileName, "\", "/"), False)
            Catch ex As Exception
                appendError(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' The file name is the report name plus "." and the extension, for example "Vendors" and
        ''' "txt" give "Vendors.txt". The method returns the path relative to the report root,
        ''' folderName\fileName.
        ''' </summary>
        Public Function createTextFile() As String
            'Modified to allow devolopment control of file name extension
            Dim fileName As String = _reportName & IIf(_fileExtension.Length > 0, "." & _fileExtension, "")

            'If the report uses a download folder this is what creates it
            If Not (System.IO.Directory.Exists(runMgr.reportPath & "\" & runMgr.folderName)) Then
                ' Directory.CreateDirectory also creates any missing parent folders of the target
                ' path.
                System.IO.Directory.CreateDirectory(runMgr.reportPath & "\" & runMgr.folderName)
            End If

            'Write file to the server
            Using tFile As New System.IO.StreamWriter(runMgr.reportPath & "\" & runMgr.folderName & "\" & fileName)
                ' StreamWriter opened on a path overwrites an existing file and writes UTF-8. The
                ' whole of fileContent goes out in one Write call.
                tFile.Write(fileContent.ToString())
            End Using

            ' The folder-relative name goes into the "fileDownload" link here and is also what run
            ' turns into "fileQS".
            fileName = runMgr.folderName & "\" & fileName
            If response Is Nothing Then response = New ASObject
            response("fileDownload") = "reports/fileDownload.aspx?ReportFileName=../report_files/" & fileName

            Return fileName
        End Function

#End Region

#Region "Content Specific Methods"

        ''' <summary>
        ''' The counter goes up before the line is added, so it always equals the number of lines
        ''' appended plus one. AppendLine ends each record with Environment.NewLine.
        ''' </summary>
        Private Sub appendRecord(ByVal record() As Char)
            recordSequenceNumberOverall += 1
            fileContent.AppendLine(New String(record))
        End Sub

        ''' <summary>
        ''' Each buffer declared with upper bound n holds n + 1 characters, so T2(3) holds 4. The
        ''' buffers add up to exactly 748 characters, and the copy loop below lays them end to end
        ''' into T in the order they were added, which sets each field's position.
        ''' </summary>
        Private Function getTRecord() As Char()
            Dim recordFields As New ArrayList


            Dim T(747) As Char      'NOT ACCORDING TO SPEC. THIS IS THE LENGTH OF THE CURRENT 1099 TEXT FILE LAYOUT T RECORD
            Dim T1(0) As Char
            Dim T2(3) As Char
            Dim T3(0) As Char
            Dim T4(8) As Char
            Dim T5(4) As Char
            Dim T6(6) As Char
            Dim T7(0) As Char
            Dim T8(0) As Char
            Dim T9(39) As Char
            Dim T10(39) As Char
            Dim T11(39) As Char
            Dim T12(39) As Char
            Dim T13(39) As Char
            Dim T14(39) As Char
            Dim T15(1) As Char
            Dim T16(8) As Char
            Dim T17(14) As Char
            Dim T18(7) As Char
            Dim T19(39) As Char
            Dim T20(14) As Char
            Dim T21(49) As Char
            Dim T22(90) As Char
            Dim T23(7) As Char
            Dim T24(9) As Char
            Dim T25(0) As Char
            Dim T26(39) As Char
            Dim T27(39) As Char
            Dim T28(39) As Char
            Dim T29(1) As Char
            Dim T30(8) As Char
            Dim T31(39) As Char
            Dim T32(14) As Char
            Dim T33(34) As Char
            Dim T34(0) As Char
            Dim T35(7) As Char



            ' The record type letter is always "T" in the first position.
            recordFields.Add(getFieldData(T1, "T", True))
            ' Unlike most fields here, the year is passed with an explicit space placeholder, left
            ' alignment and upper-casing.
            recordFields.Add(getFieldData(T2, criteria("ReportingYear"), "Payment Year", " ", True, True))
            recordFields.Add(getFieldData(T3, IIf(criteria("PriorYear"), "P", "")))
            ' The company identifier is reduced to digits only, so "12-3456789" becomes
            ' "123456789".
            recordFields.Add(getFieldData(T4, numbersOnly(u.OverrideBlank(companyRow.Item("EINNumber"))), "Transmitter's TIN"))
            recordFields.Add(getFieldData(T5, criteria("TransmitterControlCode"), "Transmitter Control Code"))
            recordFields.Add(getFieldData(T6))
            recordFields.Add(getFieldData(T7, IIf(criteria("TestFileIndicator"), "T", "")))
            recordFields.Add(getFieldData(T8))
            recordFields.Add(getFieldData(T9, u.OverrideBlank(companyRow.Item("CompanyName")), "Transmitter Name"))
            recordFields.Add(getFieldData(T10))
            recordFields.Add(getFieldData(T11, u.OverrideBlank(companyRow.Item("CompanyName")), "Company Name"))
            recordFields.Add(getFieldData(T12))
            Dim mailingAddress As String = u.OverrideBlank(companyRow.Item("DAddress1")) & IIf(u.OverrideBlank(companyRow.Item("DAddress2")).Length > 0, ", " & companyRow.Item("DAddress2"), "") & IIf(u.OverrideBlank(companyRow.Item("DAddress3")).Length > 0, ", " & companyRow.Item("DAddress3"), "")
            recordFields.Add(getFieldData(T13, mailingAddress, "Company Mailing Address"))
            recordFields.Add(getFieldData(T14, u.OverrideBlank(companyRow.Item("DCity")), "Company City"))
            recordFields.Add(getFieldData(T15, u.OverrideBlank(companyRow.Item("DState")), "Company State"))
            recordFields.Add(getFieldData(T16, u.OverrideBlank(companyRow.Item("DPostalCode")), "Company ZIP Code"))
            recordFields.Add(getFieldData(T17))
            ' The payee count is the number of rows visible in dv, with no company filter applied.
            recordFields.Add(getFieldData(T18, dv.Count.ToString))
            recordFields.Add(getFieldData(T19, u.OverrideBlank(criteria("ContactName")), "Contact Name"))
            recordFields.Add(getFieldData(T20, criteria("ContactTelephoneNumberAndExtension"), "Contact Telephone Number & Extension"))
            ' The e-mail address is the only value here passed with allCaps False, so its letter
            ' case is kept.
            recordFields.Add(getFieldData(T21, criteria("ContactEmailAddress"), "Contact E-mail Address", " ", True, False))
            recordFields.Add(getFieldData(T22))
            ' The sequence number is right-aligned and zero-filled, so 1 becomes "00000001". In
            ' every record built here, this field ends up at characters 500-507.
            recordFields.Add(getFieldData(T23, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
            recordFields.Add(getFieldData(T24))
            recordFields.Add(getFieldData(T25, "V", "Vendor Indicator"))
            ' These vendor fields are fixed literal values and are not read from criteria or
            ' companyRow.
            recordFields.Add(getFieldData(T26, "Evrebex", "Vendor Name"))
            recordFields.Add(getFieldData(T27, "100 Example Street, Suite 1", "Vendor Mailing Address"))
            recordFields.Add(getFieldData(T28, "Sampletown", "Vendor City"))
            recordFields.Add(getFieldData(T29, "MI", "Vendor State"))
            recordFields.Add(getFieldData(T30, "00000", "Vendor ZIP Code"))
            recordFields.Add(getFieldData(T31, "Pat Sample", "Vendor Contact Name"))
            recordFields.Add(getFieldData(T32, "5555550100", "Vendor Contact Telephone Number & Extension"))
            recordFields.Add(getFieldData(T33))
            recordFields.Add(getFieldData(T34))
            recordFields.Add(getFieldData(T35))

            Dim rec() As Char
            Dim i As Integer = -1
            ' Copies the buffers in the order they were added. i is a running position across all
            ' of them, so their combined length must not exceed 748.
            For Each field As Char() In recordFields
                rec = field
                For Each letter As Char In rec
                    i += 1
                    T(i) = letter
                Next
            Next
            Return T
        End Function

        ''' <summary>
        ''' Same buffer layout technique as getTRecord. The A buffers also total 748 characters,
        ''' with the sequence number at 500-507.
        ''' </summary>
        Private Function getARecord(ByVal glCompanyRow As DataRow) As Char()
            Dim f As String, lastBox As String = "_", amountCodes As String = ""
            Dim recordFields As New ArrayList

            Dim A(747) As Char

            Dim A1(0) As Char
            Dim A2(3) As Char
            Dim A3(0) As Char
            Dim A4(4) As Char
            Dim A5(8) As Char
            Dim A6(3) As Char
            Dim A7(0) As Char
            Dim A8(1) As Char
            Dim A9(15) As Char
            Dim A10(7) As Char
            Dim A11(0) As Char
            Dim A12(39) As Char
            Dim A13(39) As Char
            Dim A14(0) As Char
            Dim A15(39) As Char     'DERIVED FROM DAddress1 and DAddress2 and DAddress3 IF THEY EXIST
            Dim A16(39) As Char
            Dim A17(1) As Char
            Dim A18(8) As Char
            Dim A19(14) As Char
            Dim A20(259) As Char
            Dim A21(7) As Char
            Dim A22(240) As Char
            ' Works on a copy, so the filter and sort do not touch dv. ISNULL maps a missing
            ' GLCompanyKey to 0, so a company key of 0 also picks up rows that have no company.
            dvClone = dv.ToTable.Copy().DefaultView
            dvClone.RowFilter = "ISNULL(GLCompanyKey, 0) = " & u.OverrideBlank(glCompanyRow.Item("GLCompanyKey"), 0L, "").ToString
            dvClone.Sort = "Box1099"

            'GET AMOUNT CODES USED: String of 1 to 8 positions
            'Position 1 through 9 - Amounts Codes 1 through 9
            'If amount codes 10, 13, 14, 15a or 15b are used replace numeric code with an
            'alpha in order shown below. If, for example all six codes are used the string
            'would be : 1234567ABCDE
            For Each row As DataRowView In dvClone
                ' Rows are sorted by Box1099, and lastBox starts as "_", so the first row always
                ' counts and each distinct code is added once. Rows with boxes "01", "01", "07"
                ' and "10" give "17A", and codes not in the list add nothing.
                f = u.OverrideBlank(row.Item("Box1099"))

                If f <> lastBox Then

                    Select Case f
                        Case "01" : amountCodes &= "1"
                        Case "02" : amountCodes &= "2"
                        Case "03" : amountCodes &= "3"
                        Case "04" : amountCodes &= "4"
                        Case "05" : amountCodes &= "5"
                        Case "06" : amountCodes &= "6"
                        Case "07" : amountCodes &= "7"
                        Case "08" : amountCodes &= "8"
                        Case "09" : amountCodes &= "9"
                        Case "10" : amountCodes &= "A"
                        Case "13" : amountCodes &= "B"
                        Case "14" : amountCodes &= "C"
                        Case "15a" : amountCodes &= "D"
                        Case "15b" : amountCodes &= "E"
                    End Select

                    lastBox = f
                End If

            Next


            recordFields.Add(getFieldData(A1, "A"))
            recordFields.Add(getFieldData(A2, criteria("ReportingYear"), "Payment Year"))
            recordFields.Add(getFieldData(A3, IIf(criteria("CombinedFederalStateFiler"), "1", "")))
            recordFields.Add(getFieldData(A4))
            recordFields.Add(getFieldData(A5, numbersOnly(u.OverrideBlank(glCompanyRow.Item("EINNumber"))), "Payer's Taxpayer Identification Number (TIN)"))
            recordFields.Add(getFieldData(A6))  'PAYERS CONTROL CODE
            recordFields.Add(getFieldData(A7))
            ' A Form value of 1 gives "A", and any other value gives "6".
            recordFields.Add(getFieldData(A8, IIf(criteria("Form") = 1, "A", "6"), "Type of Return"))
            recordFields.Add(getFieldData(A9, amountCodes, "Amount Codes"))
            recordFields.Add(getFieldData(A10))
            recordFields.Add(getFieldData(A11))
            recordFields.Add(getFieldData(A12, u.OverrideBlank(glCompanyRow.Item("CompanyName")), "First Payer Name Line"))
            recordFields.Add(getFieldData(A13))
            recordFields.Add(getFieldData(A14, "0", "Transfer Agent Indicator"))
            ' Address parts 2 and 3 are appended with ", " only when non-empty, so "Main St", "",
            ' "Suite 4" becomes "MAIN ST, SUITE 4" after upper-casing.
            Dim address As String = u.OverrideBlank(glCompanyRow.Item("DAddress1")) & IIf(u.OverrideBlank(glCompanyRow.Item("DAddress2")).Length > 0, ", " & glCompanyRow.Item("DAddress2"), "") & IIf(u.OverrideBlank(glCompanyRow.Item("DAddress3")).Length > 0, ", " & glCompanyRow.Item("DAddress3"), "")
            recordFields.Add(getFieldData(A15, address, "Payer Shipping Address"))
            recordFields.Add(getFieldData(A16, u.OverrideBlank(glCompanyRow.Item("DCity")), "Payer City"))
            recordFields.Add(getFieldData(A17, u.OverrideBlank(glCompanyRow.Item("DState")), "Payer State"))
            recordFields.Add(getFieldData(A18, u.OverrideBlank(glCompanyRow.Item("DPostalCode")), "Payer ZIP Code"))
            'LEGACY USES PHONE NUMBER OF THE CARRIER
            recordFields.Add(getFieldData(A19, numbersOnly(u.OverrideBlank(glCompanyRow.Item("Phone"))))) 'ANOTHER FOREIGN KEY FIELD ON THE COMPANY TABLE IF ONE IS CREATED
            recordFields.Add(getFieldData(A20))
            recordFields.Add(getFieldData(A21, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
            recordFields.Add(getFieldData(A22))


            Dim rec() As Char
            Dim i As Integer = -1
            For Each field As Char() In recordFields
                rec = field
                For Each letter As Char In rec
                    i += 1
                    A(i) = letter
                Next
            Next

            ' Each call adds one to the A record count, even if the record is never appended.
            numberOfARecords += 1

            Return A
        End Function

        ''' <summary>
        ''' Builds one 748-character record for a single payee row, with the same buffer technique.
        ''' </summary>
        Private Function getBRecord(ByVal payeeRow As DataRowView) As Char()
            Dim recordFields As New ArrayList


            Dim B(747) As Char

            Dim B1(0) As Char
            Dim B2(3) As Char
            Dim B3(0) As Char
            Dim B4(3) As Char
            Dim B5(0) As Char
            Dim B6(8) As Char
            Dim B7(19) As Char
            Dim B8(3) As Char
            Dim B9(9) As Char

            Dim B10(11) As Char     'AMOUNT CODE 01
            Dim B11(11) As Char     'AMOUNT CODE 02
            Dim B12(11) As Char     'AMOUNT CODE 03
            Dim B13(11) As Char
            Dim B14(11) As Char
            Dim B15(11) As Char
            Dim B16(11) As Char
            Dim B17(11) As Char
            Dim B18(11) As Char
            Dim B19(11) As Char
            Dim B20(11) As Char
            Dim B21(11) As Char
            Dim B22(11) As Char
            Dim B23(11) As Char
            Dim B24(11) As Char
            Dim B25(11) As Char

            Dim B26(0) As Char
            Dim B27(39) As Char
            Dim B28(39) As Char
            Dim B29(39) As Char
            Dim B30(39) As Char         'DERIVED FROM Address1 and Address2 and Address3 IF THEY EXIST
            Dim B31(39) As Char
            Dim B32(39) As Char
            Dim B33(1) As Char
            Dim B34(8) As Char
            Dim B35(0) As Char
            Dim B36(7) As Char
            Dim B37(35) As Char
            Dim B38(0) As Char
            Dim B39(1) As Char
            Dim B40(39) As Char
            Dim B41(12) As Char
            Dim B42(62) As Char
            Dim B43(59) As Char
            Dim B44(11) As Char
            Dim B45(11) As Char
            Dim B46(1) As Char
            Dim B47(0) As Char
            Dim B48(114) As Char

            recordFields.Add(getFieldData(B1, "B"))
            recordFields.Add(getFieldData(B2, criteria("ReportingYear")))
            recordFields.Add(getFieldData(B3))
            recordFields.Add(getFieldData(B4))
            recordFields.Add(getFieldData(B5))
            recordFields.Add(getFieldData(B6, numbersOnly(u.OverrideBlank(payeeRow.Item("EINNumber"))), "Payee's Taxpayer Identification Number (TIN)"))
            recordFields.Add(getFieldData(B7, u.OverrideBlank(payeeRow.Item("VendorID")), "Payer's Account Number For Payee"))
            recordFields.Add(getFieldData(B8))
            recordFields.Add(getFieldData(B9))
            'PAYMENT/AMOUNT ROWS--- THE DECIMAL IS REQUIRED
            recordFields.Add(getFieldData(B10, getPayentAmountByBox(payeeRow, "01"), "", "0", False))  'RENT
            recordFields.Add(getFieldData(B11, getPayentAmountByBox(payeeRow, "02"), "", "0", False))  '"Royalties"
            recordFields.Add(getFieldData(B12, getPayentAmountByBox(payeeRow, "03"), "", "0", False))  'OTHER INCOME
            recordFields.Add(getFieldData(B13, getPayentAmountByBox(payeeRow, "04"), "", "0", False))   '"Federal Income Tax Withheld"
            recordFields.Add(getFieldData(B14, getPayentAmountByBox(payeeRow, "05"), "", "0", False)) '"Fishing boat proceeds"
            recordFields.Add(getFieldData(B15, getPayentAmountByBox(payeeRow, "06"), "", "0", False)) '" Medical and Health Care Payments"
            recordFields.Add(getFieldData(B16, getPayentAmountByBox(payeeRow, "07"), "", "0", False))  'NONEMPLOYEE COMPENSATION
            recordFields.Add(getFieldData(B17, getPayentAmountByBox(payeeRow, "08"), "", "0", False))
            recordFields.Add(getFieldData(B18, getPayentAmountByBox(payeeRow, "09"), "", "0", False))
            recordFields.Add(getFieldData(B19, getPayentAmountByBox(payeeRow, "10"), "", "0", False))
            recordFields.Add(getFieldData(B20, getPayentAmountByBox(payeeRow, "13"), "", "0", False))
            recordFields.Add(getFieldData(B21, getPayentAmountByBox(payeeRow, "14"), "", "0", False))
            recordFields.Add(getFieldData(B22, getPayentAmountByBox(payeeRow, "15a"), "", "0", False))  '"Nonqualified Deferred Compensation"
            recordFields.Add(getFieldData(B23, getPayentAmountByBox(payeeRow, "15b"), "", "0", False))  '"Nonqualified Deferred Compensation"
            ' Codes 11 and 12 come after 15b, matching the order of the control totals in the C
            ' and K records.
            recordFields.Add(getFieldData(B24, getPayentAmountByBox(payeeRow, "11"), "", "0", False))
            recordFields.Add(getFieldData(B25, getPayentAmountByBox(payeeRow, "12"), "", "0", False))

            recordFields.Add(getFieldData(B26))
            recordFields.Add(getFieldData(B27, u.OverrideBlank(payeeRow.Item("CompanyName")), "First Payee Name Line"))
            recordFields.Add(getFieldData(B28))   'THE CompanyName FIELDS ONLY HOLDS ON LINE, NO 2ND LINE
            recordFields.Add(getFieldData(B29))
            Dim address As String = u.OverrideBlank(payeeRow.Item("Address1")) & IIf(u.OverrideBlank(payeeRow.Item("Address2")).Length > 0, ", " & payeeRow.Item("Address2"), "") & IIf(u.OverrideBlank(payeeRow.Item("Address3")).Length > 0, ", " & payeeRow.Item("Address3"), "")
            recordFields.Add(getFieldData(B30, address, "Payee Mailing Address"))
            recordFields.Add(getFieldData(B31))
            recordFields.Add(getFieldData(B32, u.OverrideBlank(payeeRow.Item("City")), "Payee City"))
            recordFields.Add(getFieldData(B33, u.OverrideBlank(payeeRow.Item("State")), "Payee State"))
            recordFields.Add(getFieldData(B34, u.OverrideBlank(payeeRow.Item("PostalCode")), "Payee ZIP Code"))
            recordFields.Add(getFieldData(B35))
            recordFields.Add(getFieldData(B36, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
            recordFields.Add(getFieldData(B37))
            recordFields.Add(getFieldData(B38))
            recordFields.Add(getFieldData(B39))
            ' Both alternatives add up to 116 characters (1 + 115, or 40 + 13 + 63), so the fields
            ' that follow sit at the same positions whichever form is chosen.
            If criteria("Form") = 1 Then
                recordFields.Add(getFieldData(B47))
                recordFields.Add(getFieldData(B48))
            Else
                recordFields.Add(getFieldData(B40))
                recordFields.Add(getFieldData(B41))
                recordFields.Add(getFieldData(B42))
            End If
            recordFields.Add(getFieldData(B43))
            recordFields.Add(getFieldData(B44))
            recordFields.Add(getFieldData(B45))
            recordFields.Add(getFieldData(B46))

            Dim rec() As Char
            Dim i As Integer = -1
            For Each field As Char() In recordFields
                rec = field
                For Each letter As Char In rec
                    i += 1
                    B(i) = letter
                Next
            Next

            Return B
        End Function

        ''' <summary>
        ''' Builds the company summary record. The control totals are summed across every state in
        ''' stateTotals, while the payee count is filtered by glCompanyKey.
        ''' </summary>
        Public Function getCRecord(ByVal glCompanyKey As Long) As Char()
            Dim recordFields As New ArrayList
            Dim amountCodeTotals As Hashtable
            Dim C(747) As Char

            Dim C1(0) As Char
            Dim C2(7) As Char
            Dim C3(5) As Char
            Dim C4(17) As Char
            Dim C5(17) As Char
            Dim C6(17) As Char
            Dim C7(17) As Char
            Dim C8(17) As Char
            Dim C9(17) As Char
            Dim C10(17) As Char
            Dim C11(17) As Char
            Dim C12(17) As Char
            Dim C13(17) As Char
            Dim C14(17) As Char
            Dim C15(17) As Char
            Dim C16(17) As Char
            Dim C17(17) As Char
            Dim C18(17) As Char
            Dim C19(17) As Char
            Dim C33(195) As Char
            Dim C34(7) As Char
            Dim C35(240) As Char

            dvClone = dv.ToTable.Copy().DefaultView
            dvClone.RowFilter = "ISNULL(GLCompanyKey, 0) = " & glCompanyKey.ToString

            'GET AMOUNT CODE TOTALS FOR EACH STATE
            boxTotals = New Hashtable
            ' Adds each state's total per amount code into a fresh Hashtable, so stateTotals
            ' itself is not changed here.
            For Each amountCodeTotals In stateTotals.Values
                For Each boxTotal As DictionaryEntry In amountCodeTotals
                    If Not boxTotals.ContainsKey(boxTotal.Key) Then boxTotals.Add(boxTotal.Key, 0.0)
                    boxTotals(boxTotal.Key) += boxTotal.Value
                Next
            Next

            'CONFIRM AMOUNT TOTAL TABLE IS FULL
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

            recordFields.Add(getFieldData(C1, "C"))
            ' Counts only the rows of dv for this GLCompanyKey, using the filtered dvClone above.
            recordFields.Add(getFieldData(C2, dvClone.Count.ToString, "Number of Payees", "0", False))
            recordFields.Add(getFieldData(C3))
            Dim t As String
            ' Each total is formatted and then reduced to digits, so the decimal point and
            ' separators are gone. The digits are right-aligned with zeros into 18 characters, and
            ' missing codes, preset to 0.0, still print a zero-filled field.
            t = numbersOnly(u.FormatNumber(boxTotals.Item("01"), 1033, 2))
            recordFields.Add(getFieldData(C4, t, "Control Total 1", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals("02"), 1033, 2))
            recordFields.Add(getFieldData(C5, t, "Control Total 2", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("03"), 1033, 2))
            recordFields.Add(getFieldData(C6, t, "Control Total 3", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("04"), 1033, 2))
            recordFields.Add(getFieldData(C7, t, "Control Total 4", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("05"), 1033, 2))
            recordFields.Add(getFieldData(C8, t, "Control Total 5", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("06"), 1033, 2))
            recordFields.Add(getFieldData(C9, t, "Control Total 6", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("07"), 1033, 2))
            recordFields.Add(getFieldData(C10, t, "Control Total 7", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("08"), 1033, 2))
            recordFields.Add(getFieldData(C11, t, "Control Total 8", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("09"), 1033, 2))
            recordFields.Add(getFieldData(C12, t, "Control Total 9", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("10"), 1033, 2))
            recordFields.Add(getFieldData(C13, t, "Control Total A", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("13"), 1033, 2))
            recordFields.Add(getFieldData(C14, t, "Control Total B", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("14"), 1033, 2))
            recordFields.Add(getFieldData(C15, t, "Control Total C", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("15a"), 1033, 2))
            recordFields.Add(getFieldData(C16, t, "Control Total D", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("15b"), 1033, 2))
            recordFields.Add(getFieldData(C17, t, "Control Total E", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("11"), 1033, 2))
            recordFields.Add(getFieldData(C18, t, "Control Total F", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("12"), 1033, 2))
            recordFields.Add(getFieldData(C19, t, "Control Total G", "0", False))
            recordFields.Add(getFieldData(C33))
            recordFields.Add(getFieldData(C34, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
            recordFields.Add(getFieldData(C35))


            Dim rec() As Char
            Dim i As Integer = -1
            For Each field As Char() In recordFields
                rec = field
                For Each letter As Char In rec
                    i += 1
                    C(i) = letter
                Next
            Next

            Return C

        End Function

        ''' <summary>
        ''' Builds the record for one state and one company. stateKey is inserted between quotes in
        ''' the filter expression.
        ''' </summary>
        Public Function getKRecord(ByVal stateKey As String, ByVal glCompanyKey As Long) As Char()
            Dim recordFields As New ArrayList

            Dim K(747) As Char

            Dim K1(0) As Char
            Dim K2(7) As Char
            Dim K3(5) As Char
            Dim K4(17) As Char
            Dim K5(17) As Char
            Dim K6(17) As Char
            Dim K7(17) As Char
            Dim K8(17) As Char
            Dim K9(17) As Char
            Dim K10(17) As Char
            Dim K11(17) As Char
            Dim K12(17) As Char
            Dim K13(17) As Char
            Dim K14(17) As Char
            Dim K15(17) As Char
            Dim K16(17) As Char
            Dim K17(17) As Char
            Dim K18(17) As Char
            Dim K19(17) As Char
            Dim K33(195) As Char
            Dim K34(7) As Char
            Dim K35(198) As Char
            Dim K36(17) As Char
            Dim K37(17) As Char
            Dim K38(3) As Char
            Dim K39(1) As Char

            dvClone = dv.ToTable.Copy().DefaultView
            dvClone.RowFilter = "State = '" & stateKey & "' AND ISNULL(GLCompanyKey, 0) = " & glCompanyKey.ToString

            'GET AMOUNT CODE TOTALS FOR STATE
            boxTotals = stateTotals(stateKey)
            'If the rows in this table don't exist that data will not list in the record (replcing zeros with blanks)
            'We don't want to drop this line since the expectation is that each line would be zero

            'CONFIRM AMOUNT TOTAL TABLE IS FULL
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

            recordFields.Add(getFieldData(K1, "K"))
            recordFields.Add(getFieldData(K2, dvClone.Count.ToString))  '###OCCURANCE NUMBER (TWICE)
            recordFields.Add(getFieldData(K3))
            Dim t As String
            t = numbersOnly(u.FormatNumber(boxTotals.Item("01"), 1033, 2))
            recordFields.Add(getFieldData(K4, t, "Control Total 1", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("02"), 1033, 2))
            recordFields.Add(getFieldData(K5, t, "Control Total 2", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("03"), 1033, 2))
            recordFields.Add(getFieldData(K6, t, "Control Total 3", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("04"), 1033, 2))
            recordFields.Add(getFieldData(K7, t, "Control Total 4", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("05"), 1033, 2))
            recordFields.Add(getFieldData(K8, t, "Control Total 5", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("06"), 1033, 2))
            recordFields.Add(getFieldData(K9, t, "Control Total 6", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("07"), 1033, 2))
            recordFields.Add(getFieldData(K10, t, "Control Total 7", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("08"), 1033, 2))
            recordFields.Add(getFieldData(K11, t, "Control Total 8", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("09"), 1033, 2))
            recordFields.Add(getFieldData(K12, t, "Control Total 9", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("10"), 1033, 2))
            recordFields.Add(getFieldData(K13, t, "Control Total A", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("13"), 1033, 2))
            recordFields.Add(getFieldData(K14, t, "Control Total B", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("14"), 1033, 2))
            recordFields.Add(getFieldData(K15, t, "Control Total C", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("15a"), 1033, 2))
            recordFields.Add(getFieldData(K16, t, "Control Total D", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("15b"), 1033, 2))
            recordFields.Add(getFieldData(K17, t, "Control Total E", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("11"), 1033, 2))
            recordFields.Add(getFieldData(K18, t, "Control Total F", "0", False))
            t = numbersOnly(u.FormatNumber(boxTotals.Item("12"), 1033, 2))
            recordFields.Add(getFieldData(K19, t, "Control Total G", "0", False))
            recordFields.Add(getFieldData(K33))
            recordFields.Add(getFieldData(K34, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
            recordFields.Add(getFieldData(K35))
            recordFields.Add(getFieldData(K36))
            recordFields.Add(getFieldData(K37))
            recordFields.Add(getFieldData(K38))
            ' The state key fills the last two characters of the record (747-748), left-aligned
            ' and upper-cased.
            recordFields.Add(getFieldData(K39, stateKey))

            Dim rec() As Char
            Dim i As Integer = -1
            For Each field As Char() In recordFields
                rec = field
                For Each letter As Char In rec
                    i += 1
                    K(i) = letter
                Next
            Next

            Return K

        End Function

        ''' <summary>
        ''' Builds the end-of-file record. It must follow every getARecord call because it prints
        ''' numberOfARecords, and its payee count is the whole of dv.
        ''' </summary>
        Public Function getFRecord() As Char()
            Dim recordFields As New ArrayList

            Dim F(747) As Char


            Dim F1(0) As Char
            Dim F2(7) As Char
            Dim F3(20) As Char
            Dim F4(18) As Char
            Dim F5(7) As Char
            Dim F6(441) As Char
            Dim F7(7) As Char
            Dim F8(240) As Char


            recordFields.Add(getFieldData(F1, "F"))

            ' The A record count is right-aligned and zero-filled in 8 characters, so 3 becomes
            ' "00000003".
            recordFields.Add(getFieldData(F2, numberOfARecords.ToString, "", "0", False))  '###COUNT OF THE A RECORDS BUILT FOR THE FILE
            ' An empty value with a "0" placeholder and the default left alignment gives 21 zeros.
            recordFields.Add(getFieldData(F3, "", "", "0"))
            recordFields.Add(getFieldData(F4))
            recordFields.Add(getFieldData(F5, dv.Count.ToString, "Total Number of Payees", "0", False))
            recordFields.Add(getFieldData(F6))
            recordFields.Add(getFieldData(F7, recordSequenceNumberOverall.ToString, "Record Sequence Number", "0", False))
            recordFields.Add(getFieldData(F8))

            Dim rec() As Char
            Dim i As Integer = -1
            For Each field As Char() In recordFields
                rec = field
                For Each letter As Char In rec
                    i += 1
                    F(i) = letter
                Next
            Next

            Return F
        End Function

#End Region

#Region "Utility Functions"

        ''' <summary>
        ''' Fills the caller's buffer in place and returns that same array, so each record field
        ''' must use its own buffer. Missing required data only adds an error naming the current
        ''' sequence number, and the field is still filled. Short text is padded and long text is
        ''' cut to the buffer length.
        ''' </summary>
        Private Function getFieldData(ByRef field() As Char, Optional ByVal data As String = "", Optional ByVal requiredFieldName As String = "", Optional ByVal placeHolder As String = " ", Optional ByVal leftAlign As Boolean = True, Optional ByVal allCaps As Boolean = True) As Char()

            If (requiredFieldName.Length > 0) And (data.Length = 0) Then
                appendError("Record " & recordSequenceNumberOverall.ToString & " is missing required data in """ & requiredFieldName & """ field")
            End If

            If allCaps Then
                data = data.ToUpper
            End If

            If data.Length < field.Length Then
                If leftAlign Then
                    For ndx As Integer = data.Length To field.Length - 1
                        data = data & placeHolder
                    Next
                Else
                    ' Right alignment prepends placeholders, so "7" in an 8-character buffer with
                    ' "0" becomes "00000007".
                    For ndx As Integer = 0 To field.Length - data.Length - 1
                        data = placeHolder & data
                    Next
                End If
            End If

            For ndx As Integer = 0 To field.Length - 1
                field(ndx) = data.Substring(ndx, 1)
            Next

            Return field
        End Function

        'Removes all none nummeric characters from a string.
        'This is only expected to be performed with a string
        'that represents an interger in a string and should
        'only contain nummeric text and possibly hypen characters.
        Protected Function numbersOnly(ByVal formattedNumber As String) As String
            ' Each character is tested on its own with IsNumeric, so only digits survive: "(555)
            ' 010-0000" becomes "5550100000". An empty input returns an empty string.
            Dim number As String = ""

            'CLEAR ALL CHARACTERS OUT OF STRING EXCEPT NUMBERS
            For ndx As Integer = 0 To formattedNumber.Length - 1
                If IsNumeric(formattedNumber.Substring(ndx, 1)) Then
                    number &= formattedNumber.Substring(ndx, 1)
                End If
            Next

            Return number
        End Function

        ''' <summary>
        ''' Returns the digits of the formatted payment amount only when the row's Box1099 matches
        ''' the code, and an empty string otherwise.
        ''' </summary>
        Private Function getPayentAmountByBox(ByVal payeeRow As DataRowView, ByVal amountCode As String) As String
            Dim paymentAmount As String = ""

            If u.OverrideBlank(payeeRow.Item("Box1099")) = amountCode Then paymentAmount = numbersOnly(u.FormatNumber(u.OverrideBlank(payeeRow.Item("PaymentAmount"), 0.0, ""), 1033, 2))

            Return paymentAmount
        End Function

#End Region


        ''' <summary>
        ''' Creates response and its "errors" list when needed, then appends one ASObject with
        ''' message, entity, rowIndex and errorType. Entries stay in the order they were reported,
        ''' and defaults fill any parts not supplied.
        ''' </summary>
        Public Sub appendError(ByVal message As String, Optional ByVal entity As String = "", Optional ByVal rowindexOrKey As Long = 0, Optional ByVal errorType As String = "")
            If response Is Nothing Then response = New ASObject
            If Not response.ContainsKey("errors") Then response("errors") = New ArrayList
            Dim e As New ASObject, errorList As ArrayList = response("errors")
            e.Add("message", message)
            e.Add("entity", entity)
            e.Add("rowIndex", rowindexOrKey)
            e.Add("errorType", errorType)
            errorList.Add(e)
        End Sub

    End Class

End Namespace
