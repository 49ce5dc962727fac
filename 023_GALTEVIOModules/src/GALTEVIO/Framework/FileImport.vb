' Imports delimited text in two round trips. parseFile reads the file into a table of string
' columns named by position, with "0" and "1" holding the import flag and status, and returns it
' with a position-to-label map, plus header and detail sets in parent/child mode. importFile takes
' the mapped rows back through importColumnMap and importDataArray, rebuilds columnMap as
' label-to-position, and routes by ImportType to ImportRows or ImportParentChildRows. Those match
' existing records, validate through IValidation modules, save custom fields, call the module's
' save method late-bound, and write status text into each row's "1" entry. Maps, entityKeys, req
' and v are instance state shared by every row.
Imports GALTEVIO.Modules
Imports System.IO
Imports System.Reflection
Imports System.Data.SqlDbType
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Controls

Namespace Global.GALTEVIO.Framework
Public Class FileImport
    ''' <summary>
    ''' Session object supplying the localized "Client" label used when matching companies, the
    ''' culture used to parse dates and times, and the context handed to every CustomFields instance
    ''' created in getCF.
    ''' </summary>
    Public s As New DBSession
    ''' <summary>
    ''' Receives the parsed tables, the column map, the results and all errors; appendError records
    ''' nothing at all when this is Nothing, which also keeps parseFile from ever seeing an error
    ''' count.
    ''' </summary>
    Public remoteObjectHandler As RemoteObjectHandler
    ''' <summary>
    ''' Array of ASObject entries, each read through its "label", "value" and "section" keys: the
    ''' label is the field name shown to the user, the value the internal column name, and a section
    ''' of "header" puts the field in the header validation map, anything else in the detail map.
    ''' </summary>
    Public importMap As Array
    ''' <summary>
    ''' Only the exact lower-case string "true" makes addColumn try to match file header names
    ''' against importMap labels; any other value leaves every parsed column unmapped.
    ''' </summary>
    Public inclFieldNames As String
    ''' <summary>
    ''' Mapping sent back by the caller for the import round trip, keyed by column position string
    ''' from "2" upward, each value a chosen field label or "Ignore This Field"; createColumnMaps
    ''' and hasCF walk it from 2 to importColumnCount.
    ''' </summary>
    Public importColumnMap As Hashtable
    ''' <summary>
    ''' Highest position to read from importColumnMap; insertColumn raises it by one to give an
    ''' added label a fresh position past the file's columns.
    ''' </summary>
    Public importColumnCount As Integer
    ''' <summary>
    ''' Rows returned by the caller, each an ASObject with "0" (import flag, "1" means import), "1"
    ''' (status text) and position keys; in parent/child mode each entry also carries "details" and
    ''' "headerFields". Status text is written back into these same objects and returned as
    ''' "results".
    ''' </summary>
    Public importDataArray As Array
    ''' <summary>
    ''' When true, parseFile also calls splitTable and importFile callers are expected to send
    ''' header rows with nested details.
    ''' </summary>
    Public parentChildMode As Boolean
    ''' <summary>
    ''' Label of the field that pairs header and detail rows; several labels may be joined with "|",
    ''' in which case setupTable adds column "2" to hold the joined values of each row.
    ''' </summary>
    Public linkField As String
    Public headerFields As Array

    ''' <summary>
    ''' Helper whose error count parseFile checks after each stage; appendError adds to it, so any
    ''' error recorded earlier on this instance also stops later parses.
    ''' </summary>
    Private u As New Utilities
    ''' <summary>
    ''' Validation context rebuilt before each updateFields and validateEntity call when the module
    ''' implements IValidation; both methods read it, so it must be set first.
    ''' </summary>
    Private v As Validation
    Private importData As DataTable
    ''' <summary>
    ''' During parsing this maps column position to the matched import label ("" when unmapped);
    ''' createColumnMaps replaces it with label to position, which is the form every getField,
    ''' setField and lookup below relies on.
    ''' </summary>
    Private columnMap As Hashtable
    ''' <summary>
    ''' Parse phase: label to column position for header-section fields; import phase (after
    ''' createColumnMaps): internal value name to label. Code using it must know which phase it is
    ''' in.
    ''' </summary>
    Private columnMapValidationHeader As Hashtable
    Private columnMapValidationDetail As Hashtable
    ''' <summary>
    ''' Maps a field label to its internal column name, built from importMap; insertColumn adds
    ''' labels that map to themselves.
    ''' </summary>
    Private columnTranslation As Hashtable
    ''' <summary>
    ''' Next column position to assign while parsing; after setupTable it is one past the last
    ''' column, and parseFile sends it as columnCount.
    ''' </summary>
    Private columnMapCnt As Integer
    ''' <summary>
    ''' Holds trimmed names of unmapped header columns, compared case-insensitively, so that "city"
    ''' and "City" count as duplicates.
    ''' </summary>
    Private headerNames As New Hashtable(System.StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Maps a column position to the internal column name of its label, letting createValidateRow
    ''' rename a row's position keys.
    ''' </summary>
    Private validateRowMap As Hashtable

    ''' <summary>
    ''' Resolved foreign keys by field name (key value or DBNull), merged into every update record
    ''' by updateFields and translateRowColumns; nothing in this class removes entries, so they stay
    ''' for the life of the instance.
    ''' </summary>
    Private entityKeys As New Hashtable
    Private entityKey As Long
    ''' <summary>
    ''' Last module response; FindMatchingEntityRecord starts it as an empty ASObject, so an empty
    ''' result means no existing record matched.
    ''' </summary>
    Private resp As ASObject
    ''' <summary>
    ''' One request object reused for every lookup and save, which is why each use starts with
    ''' clearParams.
    ''' </summary>
    Private req As RemoteObjectRequest
    Private reqExisting As RemoteObjectRequest
    ''' <summary>
    ''' Address list of the record matched by FindMatchingEntityRecord, read by updateExistingAddr
    ''' for the same row; a row that matches nothing leaves the previous contents in place.
    ''' </summary>
    Private itemAddress(100) As Object
    Private contactModule As Modules.sales.Contact
    Private leadModule As Modules.sales.Lead
    Private companyModule As Modules.sales.Company
    Private opportunityModule As Modules.sales.Opportunity
    Private activityModule As Modules.sales.Activity
    Private salesTaxModule As Modules.Admin.SalesTax
    Private serviceModule As Modules.Admin.Services
    Private purchaseItemModule As Modules.Admin.Item
    ''' <summary>
    ''' Data access object used only for the opportunity stored-procedure lookup.
    ''' </summary>
    Private d As New DAL
    Private ds As DataSet
    Private dr As DataRow
    ''' <summary>
    ''' Lookup helpers that resolve IDs, names, phones and emails to record keys, returning 0 or
    ''' less when nothing is found.
    ''' </summary>
    Private f As New Functions

    Private companyKey As Long
    Private userKey As Long
    ''' <summary>
    ''' Compared one character at a time with the characters of each line, so only its first
    ''' character matters; an empty value (set through StringQualifier 1) never matches, which turns
    ''' quoting off in isOpenLine as well.
    ''' </summary>
    Private ksStringQualifier As String = """"
    ''' <summary>
    ''' Compared with a single character converted to a string, so only one-character delimiters can
    ''' ever split a field.
    ''' </summary>
    Private ksDelimiter As String = ","
    ''' <summary>
    ''' Inserted between physical lines when a quoted field runs onto following lines, so the
    ''' embedded line break survives in the field value.
    ''' </summary>
    Private ksLineDelimiter As String = vbCrLf
    Private ksCrLf As String = "<BR>"
    Private kiLineNumber As Integer = 0

    ''' <summary>
    ''' Table built by setupTable and filled by addData; every column is a string and is named by
    ''' its position number.
    ''' </summary>
    Private data As DataTable      'original data from file
    ''' <summary>
    ''' Filled by splitTable with the first row of each distinct link value in parent/child mode.
    ''' </summary>
    Private dtHeader As DataTable  'header data for orders
    Private dtDetail As DataTable  'detail data for orders
    ''' <summary>
    ''' Index of the last column; addData stops filling a row once it has written that position.
    ''' </summary>
    Private numTitles As Integer
    ''' <summary>
    ''' Path opened by parseFile through a StreamReader.
    ''' </summary>
    Private fileName As String = "" 'original name of file, need to keep original extension
    Private conn As String
    ''' <summary>
    ''' When false, a qualifier at the start of a field no longer starts a quoted section in either
    ''' parser.
    ''' </summary>
    Private useTextQualifier As Boolean = True
    Private timeZoneIndex As Integer = 35

    'Custom field support
    Private hasCFHeader As Boolean = False
    ''' <summary>
    ''' Each flag is true when the mapped import columns include labels with the matching
    ''' custom-field prefix; only then is a newly created custom-field set key copied onto the
    ''' record.
    ''' </summary>
    Private hasCFHeader2 As Boolean = False
    Private hasCFHeader3 As Boolean = False
    Private hasCFDetail As Boolean = False
    ''' <summary>
    ''' Custom-field object for the header or single-level record; CFD below serves detail lines.
    ''' </summary>
    Private CFH As CustomFields
    Private CFD As CustomFields
    ''' <summary>
    ''' Set by validateCF: the key of a custom-field set it created for a record that had none,
    ''' otherwise 0.
    ''' </summary>
    Private newCustomFieldKey As Long

    ''' <summary>
    ''' The write-only properties below are the inputs the caller sets before calling parseFile or
    ''' importFile; companyKey and userKey go into every request and lookup.
    ''' </summary>
    Public WriteOnly Property ImportCompanyKey() As Long
        Set(ByVal Value As Long)
            companyKey = Value
        End Set
    End Property

    Public WriteOnly Property ImportUserKey() As Long
        Set(ByVal Value As Long)
            userKey = Value
        End Set
    End Property

    Public WriteOnly Property ImportFileName() As String
        Set(ByVal Value As String)
            fileName = Value
        End Set
    End Property

    Public WriteOnly Property ImportTimeZoneIndex() As Integer
        Set(ByVal Value As Integer)
            timeZoneIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' 1 turns qualifiers off and empties the qualifier, 2 sets the double quote; any other value
    ''' leaves both settings as they were.
    ''' </summary>
    Public WriteOnly Property StringQualifier() As Short
        Set(ByVal Value As Short)
            Select Case Value
                Case 1 'None
                    useTextQualifier = False
                    ksStringQualifier = ""
                Case 2 '"
                    useTextQualifier = True
                    ksStringQualifier = """"
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Sets only the flag, so it can switch quoting off while the qualifier character stays set;
    ''' the last of this and StringQualifier to run decides the flag.
    ''' </summary>
    Public WriteOnly Property ImportUseTextQualifier() As Boolean
        Set(ByVal Value As Boolean)
            useTextQualifier = Value
        End Set
    End Property

    ''' <summary>
    ''' 1 gives a comma, 2 an asterisk, 3 a tab; any other value falls back to a comma.
    ''' </summary>
    Public WriteOnly Property Delimiter() As Short
        Set(ByVal Value As Short)
            Select Case Value
                Case 1 ',
                    ksDelimiter = ","
                Case 2 '*
                    ksDelimiter = "*"
                Case 3  'tab
                    ksDelimiter = vbTab
                Case Else
                    ksDelimiter = ","
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Only addData uses it; setupTable joins continuation lines of the header directly with no
    ''' separator.
    ''' </summary>
    Public WriteOnly Property LineDelimiter() As String
        Set(ByVal Value As String)
            ksLineDelimiter = Value
        End Set
    End Property

    'Read the header line of the file into DataTable columns
    Private Sub setupTable(ByVal oText As StreamReader)
        ' Reads the header line and creates one string column per field, named by the running
        ' position counter after the reserved "0", "1" and optional "2". A character state machine
        ' tracks whether the current field is new (bFirstField) and whether it opened with the
        ' qualifier (bStringStarted). Example with comma delimiter: the header "Name, Full",City
        ' gives columns "Name, Full" and City, because the inner comma is not preceded by a quote
        ' and is kept as text.
        Try
            'Container for current line from file
            Dim sLine As String
            'Container for the line number( character )  within the current line
            Dim iLinePos As Integer
            'Container for current line character 
            Dim sChar As Char
            Dim iPos As Long
            'Current word
            Dim sWord As String = ""
            Dim bStartAdd As Boolean
            Dim bStringStarted As Boolean
            Dim sPrevChar As Char

            'add data columns - create columns up to ImportColumnCount setting
            data = New DataTable
            ' Column "0" carries the import flag and "1" the status text in every row, so file
            ' fields start at position 2, or 3 when the link column is added.
            data.Columns.Add("0", Type.GetType("System.String"))   'import?
            data.Columns.Add("1", Type.GetType("System.String"))   'info
            columnMap = New Hashtable
            columnMap.Add("0", "")
            columnMap.Add("1", "")
            columnMapCnt = 2
            ' Cleared on every parse so names from an earlier file on the same instance are not
            ' reported as duplicates.
            headerNames = New Hashtable(System.StringComparer.OrdinalIgnoreCase)

            'Get 1st line from text file
            sLine = oText.ReadLine()
            kiLineNumber += 1

            'Append Next Line If File Has Open Field
            While isOpenLine(sLine)
                ' isOpenLine reports an odd number of qualifiers, meaning a quoted header field
                ' continues on the next physical line.
                Dim rLine As String = oText.ReadLine()
                kiLineNumber += 1

                ' End of file while a quote is still open: the header cannot be closed, so parsing
                ' stops and parseFile returns on the error count.
                If rLine Is Nothing Then
                    appendError("The file has an open field in the first line (field headers) and can not be imported", "")
                    Exit Sub
                End If

                'Add New Line To String
                sLine &= rLine
            End While

            'add link field to import
            If parentChildMode And u.OverrideBlank(linkField).Split("|").Length > 1 Then
                ' Created before any file column so the joined link value always sits at position
                ' 2; columnMap stores the whole pipe-joined linkField, which is what splitTable
                ' later looks for.
                data.Columns.Add("2", Type.GetType("System.String"))    's1 = linkfield|test
                columnMap.Add("2", linkField)                           'LinkModifier-Value?
                columnMapCnt = 3
            End If

            'Parse received line into delimited fields
            columnMapValidationDetail = New Hashtable
            columnMapValidationHeader = New Hashtable
            Dim bFirstField As Boolean = True 'First Field Has No Previous & No Delimiter
            ' Walks the header one character at a time; a field ends at a delimiter outside quotes
            ' or at the last character of the line, so no trailing delimiter is needed.
            For iPos = 0 To Len(sLine) - 1
                sChar = sLine(iPos)
                ' A delimiter inside a quoted field only ends it when the previous character was
                ' the closing qualifier; otherwise the delimiter is kept as part of the name.
                If sChar.ToString = ksDelimiter Then
                    If bStringStarted Then
                        ' The quoted name is added without trimming, unlike unquoted names, so
                        ' spaces inside the quotes are kept.
                        If sPrevChar = ksStringQualifier Then
                            If Not isDuplicateHeader(sWord) Then
                                addColumn(sWord)
                            Else
                                appendError("There are duplicate columns specified", "")
                                Exit Sub
                            End If
                            bFirstField = True
                            bStringStarted = False
                            sWord = ""
                        Else
                            sWord &= sChar
                            bFirstField = False
                        End If

                        ' A line whose final character is a delimiter inside a still-open quoted
                        ' field flushes the pending text as one more column.
                        If iPos = Len(sLine) - 1 And iLinePos <= data.Columns.Count Then
                            If Not isDuplicateHeader(sWord) Then
                                addColumn(sWord)
                            Else
                                appendError("There are duplicate columns specified", "")
                                Exit Sub
                            End If
                            bFirstField = True
                            bStringStarted = False
                            sWord = ""
                        End If
                    Else
                        ' Delimiter outside quotes: the trimmed text becomes a column; two
                        ' delimiters in a row give an empty name, which isDuplicateHeader never
                        ' rejects, so several blank headers are allowed.
                        If Not isDuplicateHeader(sWord) Then
                            addColumn(sWord.Trim())
                        Else
                            appendError("There are duplicate columns specified", "")
                            Exit Sub
                        End If
                        bFirstField = True
                        bStringStarted = False
                        sWord = ""
                    End If
                Else
                    ' First character of a field decides whether it is quoted; the qualifier
                    ' itself is not stored.
                    If bFirstField Then
                        ' With qualifiers switched off a leading quote is ordinary text.
                        If sChar = ksStringQualifier And useTextQualifier Then
                            bStringStarted = True
                        Else
                            bStringStarted = False
                            sWord &= sChar

                            If iPos = Len(sLine) - 1 Then
                                If Not isDuplicateHeader(sWord) Then
                                    addColumn(sWord.Trim())
                                Else
                                    appendError("There are duplicate columns specified", "")
                                    Exit Sub
                                End If
                                bFirstField = True
                                bStringStarted = False
                                sWord = ""
                            End If
                        End If
                    Else
                        ' Inside a quoted field the qualifier characters are dropped; in an
                        ' unquoted field they are kept as text.
                        If Not (sChar = ksStringQualifier And bStringStarted) Then
                            sWord &= sChar
                        End If

                        ' The last character of the line closes whatever field is pending.
                        If iPos = Len(sLine) - 1 Then
                            If Not isDuplicateHeader(sWord) Then
                                addColumn(sWord.Trim())
                            Else
                                appendError("There are duplicate columns specified", "")
                                Exit Sub
                            End If
                            bFirstField = True
                            bStringStarted = False
                            sWord = ""
                        End If
                    End If
                    bFirstField = False
                End If

                ' Remembered for the closing-quote test on the next delimiter.
                sPrevChar = sChar
            Next
        Catch ex As Exception
            ' Any exception becomes an import error, and parseFile stops before reading data
            ' because the error count has risen.
            appendError("SetupTable: " & ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Only unmapped names are stored in headerNames, so this catches repeated unmapped headers;
    ''' repeated mapped labels are caught in addColumn through the validation maps. Blank names are
    ''' never duplicates.
    ''' </summary>
    Private Function isDuplicateHeader(ByVal colName As String) As Boolean
        Dim sName As String = colName.Trim()
        Return sName.Length > 0 AndAlso headerNames.Contains(sName)
    End Function

    ''' <summary>
    ''' Adds the next positional column. When automatic mapping is on, the first importMap entry
    ''' with a non-blank value whose label equals the header ignoring case maps it. Example: header
    ''' "email address" at position 5 and a label "Email Address" in the header section give
    ''' columnMap("5") = "Email Address" and columnMapValidationHeader("Email Address") = "5".
    ''' </summary>
    Private Sub addColumn(ByVal colName As String)
        'Add new column to table using current col count
        data.Columns.Add(columnMapCnt.ToString, Type.GetType("System.String"))

        'Add data to column map if column header name
        '  matches import field name
        Dim ikey As Integer
        Dim ihash As ASObject
        Dim maprecord As Boolean
        ' When the flag is anything other than "true", maprecord keeps its default False and every
        ' column is added unmapped.
        If inclFieldNames = "true" Then
            maprecord = False
            For ikey = 0 To importMap.Length - 1
                ihash = importMap(ikey)
                ' Entries with a blank value are skipped even when the label matches.
                If u.OverrideBlank(ihash("value")) <> "" And u.OverrideBlank(ihash("label")).ToLower = colName.ToLower Then
                    maprecord = True
                    Exit For
                End If
            Next
        End If

        If maprecord Then
            ' The stored label takes the importMap casing, not the file's.
            columnMap.Add(columnMapCnt.ToString, ihash("label"))

            'new validation
            If u.OverrideBlank(ihash("section")) = "header" Then
                'Error if the label is already added to the validation map
                If columnMapValidationHeader.ContainsKey(ihash("label")) Then
                    ' A second column mapping to the same label records an error; the column is
                    ' still added, but the raised error count makes parseFile stop once the header
                    ' has been read.
                    appendError("This file contains two columns with the same name (" & ihash("label") & "). All columns must have a unique name")
                Else
                    columnMapValidationHeader.Add(ihash("label"), columnMapCnt.ToString)
                End If

            Else
                'Error if the label is already added to the validation map
                If columnMapValidationDetail.ContainsKey(ihash("label")) Then
                    appendError("This file contains two columns with the same name (" & ihash("label") & "). All columns must have a unique name")
                Else
                    columnMapValidationDetail.Add(ihash("label"), columnMapCnt.ToString)
                End If

            End If
        Else
            columnMap.Add(columnMapCnt.ToString, "")
            ' Unmapped names are remembered for the duplicate check; the first column with a given
            ' name keeps its position.
            If colName.Trim().Length > 0 AndAlso Not headerNames.Contains(colName.Trim()) Then headerNames.Add(colName.Trim(), columnMapCnt.ToString)
        End If

        ' The counter advances for every column, mapped or not, so it always matches the name of
        ' the next DataTable column.
        columnMapCnt += 1
    End Sub

    ''' <summary>
    ''' Reads data rows after the header; each logical line, where open quoted fields are joined
    ''' with the following physical lines, becomes one DataRow filled by position from 2 (or 3 with
    ''' the link column). Reading stops at end of file or at the first line that is empty or holds
    ''' only delimiters.
    ''' </summary>
    Private Sub addData(ByVal oText As StreamReader)
        Try

            'Container for current line from file
            Dim sLine As String
            'Container for current line character 
            Dim sChar As Char
            Dim iPos As Long
            Dim bStartAdd As Boolean
            Dim bStringStarted As Boolean
            Dim sPrevChar As Char

            '** Beginning of new CSV Import Code ***************************************************
            Dim iLineHash As New Hashtable
            Dim iColCount As Integer
            Dim iRow As DataRow
            Dim UpdatedLine As Boolean
            Dim sAddData As String

            sLine = oText.ReadLine()
            kiLineNumber += 1
            While isOpenLine(sLine)
                iLineHash.Add(kiLineNumber, kiLineNumber)
                Dim rLine As String = oText.ReadLine()
                kiLineNumber += 1
                If rLine Is Nothing Then
                    For Each DicKey As DictionaryEntry In iLineHash
                        If DicKey.Value < kiLineNumber Then
                            kiLineNumber = DicKey.Value
                        End If
                    Next
                    appendError("The file has an open field and can not be imported. The first open line was found at line " & kiLineNumber.ToString & ".", "")
                    Exit Sub
                End If
                ' Continuation lines are trimmed before joining, so leading and trailing spaces on
                ' them are lost.
                sLine &= ksLineDelimiter & Trim(rLine)
            End While

            ' Last column index. Example: 2 reserved columns and 3 file columns give Columns.Count
            ' 5 and numTitles 4; once position 4 is written colCount becomes 5 and any further
            ' fields on the line are ignored.
            numTitles = data.Columns.Count - 1
            ' isBlankLine also treats an empty line as blank, so an empty line in the middle of
            ' the file ends the import there.
            While Not sLine Is Nothing And Not isBlankLine(sLine, ksDelimiter)
                iRow = data.NewRow
                Dim bStartField As Boolean = True   'used to test for end of line
                Dim colCount As Integer = 2
                sAddData = ""

                ' Every row starts flagged for import with status "not imported"; the import
                ' methods later read and rewrite these two columns.
                iRow(0) = "1"                       'set as an import
                iRow(1) = "not imported"

                If parentChildMode And u.OverrideBlank(linkField).Split("|").Length > 1 Then
                    ' Placeholder only; the joined link values replace it after the fields are
                    ' read.
                    iRow(2) = "test"                'add link default? what do we do with this?
                    colCount += 1
                End If

                'For each character in file line
                For iPos = 0 To Len(sLine) - 1
                    sChar = sLine(iPos)

                    ' A delimiter outside quotes always writes the pending text, so ",," gives
                    ' empty strings; a trailing delimiter writes nothing more, leaving later
                    ' columns DBNull.
                    If sChar.ToString = ksDelimiter Then
                        'Field Is Delimited & String
                        If bStringStarted Then
                            sAddData &= sChar
                            bStartField = False
                            If iPos = Len(sLine) - 1 And colCount < data.Columns.Count Then
                                iRow(colCount) = Trim(sAddData)
                                colCount += 1
                                bStartField = True
                                bStringStarted = False
                                sAddData = ""
                            End If
                        Else
                            'Field Is Delimited & Not String
                            iRow(colCount) = Trim(sAddData)
                            colCount += 1
                            bStartField = True
                            bStringStarted = False
                            sAddData = ""
                        End If
                    Else
                        If bStartField Then
                            If sChar = ksStringQualifier And useTextQualifier Then
                                bStringStarted = True
                            Else
                                bStringStarted = False
                                sAddData &= sChar

                                If iPos = Len(sLine) - 1 Then
                                    iRow(colCount) = Trim(sAddData)
                                    colCount += 1
                                    bStartField = True
                                    bStringStarted = False
                                    sAddData = ""
                                End If
                            End If
                        Else
                            ' A doubled qualifier in quoted text closes and then reopens the
                            ' section, keeping one literal quote.
                            If sChar = ksStringQualifier Then
                                If bStringStarted Then
                                    bStringStarted = False
                                Else
                                    sAddData &= sChar
                                    If useTextQualifier Then
                                        bStringStarted = True
                                    End If
                                End If
                            Else
                                sAddData &= sChar
                            End If

                            If iPos = Len(sLine) - 1 Then
                                iRow(colCount) = Trim(sAddData)
                                colCount += 1
                                bStartField = True
                                bStringStarted = False
                                sAddData = ""
                            End If
                        End If
                        bStartField = False
                    End If

                    ' Stops at the last column so surplus fields never index past the table.
                    If colCount > numTitles Then
                        Exit For
                    End If
                Next

                ' Builds the combined link value in the order of linkField using the parse-phase
                ' columnMap (position to label). Example: linkField "Order ID|Client" with those
                ' columns holding 100 and ABC stores "100|ABC" in column "2".
                If parentChildMode And u.OverrideBlank(linkField).Split("|").Length > 1 Then
                    'multi-link parent-child already has values from original data load set, after this check/set linkfield names with actual valuess
                    Dim slinkfld As String() = linkField.Split("|")
                    Dim slinkfldval As String = ""

                    For ilinkfld As Integer = 0 To slinkfld.Length - 1
                        For Each DicKey As DictionaryEntry In columnMap
                            If DicKey.Value = slinkfld(ilinkfld) Then
                                If slinkfldval.Length > 0 Then slinkfldval &= "|"
                                slinkfldval &= iRow(DicKey.Key)
                            End If
                        Next
                    Next
                    iRow(2) = slinkfldval
                End If

                ' The row is added before the next line is read, so rows already parsed stay in
                ' the table if a later line fails.
                data.Rows.Add(iRow)

                ' Same open-line joining as before the loop, applied to each following record.
                sLine = oText.ReadLine()
                kiLineNumber += 1
                While isOpenLine(sLine)
                    iLineHash.Add(kiLineNumber, kiLineNumber)
                    Dim rLine As String = oText.ReadLine()
                    kiLineNumber += 1
                    If rLine Is Nothing Then
                        For Each DicKey As DictionaryEntry In iLineHash
                            If DicKey.Value < kiLineNumber Then
                                kiLineNumber = DicKey.Value
                            End If
                        Next
                        appendError("The file has an open field and can not be imported. The first open line was found at line " & kiLineNumber.ToString & ".", "")
                        Exit Sub
                    End If
                    sLine &= ksLineDelimiter & Trim(rLine)
                End While
            End While
        Catch ex As Exception
            ' Exceptions become import errors; rows parsed so far remain in the table.
            appendError("AddData: " & ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns true when a quoted section is still open at the end of the text, by toggling on each
    ''' qualifier character. Example: "abc gives true, "a""b" holds four quotes and gives false.
    ''' Nothing has length 0 and gives false, which lets the reading loops end at end of file.
    ''' </summary>
    Private Function isOpenLine(ByRef sLine As Object) As Boolean
        Try
            Dim iPos As Integer
            Dim iWordPos As Integer
            Dim sWord As String = ""
            Dim iLen As Long = Len(sLine)
            Dim bStringStarted As Boolean = False

            iWordPos = 0
            For iPos = 1 To iLen
                sWord = Mid(sLine, iPos, 1)

                If bStringStarted Then
                    If sWord = ksStringQualifier Then
                        bStringStarted = False
                    End If
                Else
                    If sWord = ksStringQualifier Then
                        bStringStarted = True
                    End If
                End If
            Next
            ' With an empty qualifier no single character ever equals it, so every line counts as
            ' closed.
            Return bStringStarted
        Catch ex As Exception
            appendError("IsOpenLine: " & ex.Message, "")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' True for Nothing, an empty line or a line made only of delimiter characters. With a comma
    ''' delimiter ",,," is blank but ", ," is not because of the space. A delimiter longer than one
    ''' character never equals a one-character substring, so only empty lines count then.
    ''' </summary>
    Private Function isBlankLine(ByVal Line As String, ByVal Delimiter As String) As Boolean
        Dim bBlank As Boolean = True

        Dim iCharPos As Integer
        If Not Line Is Nothing Then
            For iCharPos = 0 To Line.Length - 1
                If Line.Substring(iCharPos, 1) <> Delimiter Then
                    bBlank = False
                    Exit For
                End If
            Next
        End If

        Return bBlank
    End Function

    ''' <summary>
    ''' Reads the import file (ImportFileName) with the delimiter and text qualifier set: the first line
    ''' names the columns, each later line is a row. The caller's response gets the rows ("table": columns
    ''' named by position, "0" and "1" left for the import flag and status), the column names by position
    ''' (columnMap) and their count (columnCount), which come back, mapped, to importFile. In parent/child
    ''' mode the rows are also paired on the link field (linkFieldIndex, "header" and "detail").
    ''' </summary>
    Public Sub parseFile()
        ' Fresh tables for splitTable on every parse; the reader is closed by Using even when
        ' setupTable reports an error.
        dtHeader = New DataTable
        dtDetail = New DataTable
        Using oText As New StreamReader(fileName)
            setupTable(oText)
            ' A failed header means the column layout is unknown, so data rows are not read.
            If u.ErrorCount > 0 Then Return
            addData(oText)
        End Using
        If u.ErrorCount > 0 Then Return
        ' Nothing is sent to the caller if any stage recorded an error.
        remoteObjectHandler.addTable(data, "table")
        remoteObjectHandler.response("columnMap") = columnMap
        ' One past the last column. Example: 2 reserved columns plus 4 file columns give 6.
        remoteObjectHandler.response("columnCount") = columnMapCnt
        If parentChildMode Then
            ' splitTable also adds "linkFieldIndex" to the response before these tables are
            ' attached.
            splitTable()
            remoteObjectHandler.addTable(dtHeader, "header")
            remoteObjectHandler.addTable(dtDetail, "detail")
        End If
    End Sub

    ''' <summary>
    ''' Pairs header and detail rows on the column whose parse-phase label equals the whole
    ''' linkField string (column "2" when several link fields were joined). Rows are sorted on it;
    ''' the first row of each distinct value is copied to dtHeader and every row to dtDetail.
    ''' Example: sorted values A, A, B give header rows A and B and detail rows A, A, B.
    ''' </summary>
    Private Sub splitTable()
        Dim dv As DataView
        dv = data.DefaultView


        Dim sLastValue As String = ""
        Dim sNewValue As String = ""
        Dim drv As DataRowView
        Dim dc As DataColumn

        'new - get linkfield index before sort
        Dim ikey As Object
        ' Stays -1 when no column carries the link label; the tables then get columns but no rows.
        Dim iLFidx As Integer = -1
        For Each ikey In columnMap.Keys
            If columnMap(ikey) = linkField Then
                iLFidx = ikey
                Exit For
            End If
        Next

        'add columns to orders
        For Each dc In data.Columns
            ' Both tables take the same positional columns as the parsed data so rows can be
            ' copied with ItemArray.
            dtHeader.Columns.Add(dc.Caption, dc.DataType)
            dtDetail.Columns.Add(dc.Caption, dc.DataType)
        Next

        'new - add link field to dataset - confirm to pass with response?
        'alpine handles as obj??? - need to confirm?
        remoteObjectHandler.response.Add("linkFieldIndex", iLFidx)

        ' The sort is on a string column, so it is textual: "10" sorts before "9".
        If iLFidx >= 0 Then
            ' The integer index becomes the column name, for example 5 becomes "5".
            dv.Sort = iLFidx
            For Each drv In dv
                'get link field value
                sNewValue = u.OverrideBlank(drv(iLFidx))

                'new - error if no link field value on row
                If sNewValue.Length = 0 Then
                    ' An empty link value stops the split; rows copied before it stay in the
                    ' tables, which parseFile still sends.
                    appendError("The " & columnMap(ikey) & " field must contain a value in all rows in order to pair header and line data.", "")
                    Exit Sub
                End If

                'new
                If sNewValue <> sLastValue Then
                    ' Sorting places equal link values next to each other, so a change from the
                    ' previous value marks a new header.
                    sLastValue = sNewValue
                    dtHeader.Rows.Add(drv.Row.ItemArray)
                End If
                dtDetail.Rows.Add(drv.Row.ItemArray)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs the import round trip: createColumnMaps rebuilds the label-based maps from
    ''' importColumnMap and importMap, custom-field flags are set per type, and the matching module
    ''' is handed to ImportRows or ImportParentChildRows. Results go to the caller through
    ''' remoteObjectHandler.response.
    ''' </summary>
    Public Function importFile(ByRef importFunction As ImportType) As String
        Try
            'build look up column maps for importing stage
            createColumnMaps()

            ' Both requests carry the company and user keys; req is the one passed to every lookup
            ' and save.
            req = New RemoteObjectRequest(companyKey, userKey)
            reqExisting = New RemoteObjectRequest(companyKey, userKey)

            ' ImportRows and ImportParentChildRows try to match existing records unless False is
            ' passed; types given False always add new records.
            Select Case importFunction
                Case ImportType.Contacts
                    'updated
                    hasCFHeader = hasCF(GetCFPrefix(importFunction, EntityUsage.CustomFieldsDetail))
                    ImportRows(New Modules.sales.Contact, importFunction)
                Case ImportType.Leads
                    'updated
                    hasCFHeader = hasCF(GetCFPrefix(importFunction, EntityUsage.CustomFields))
                    ' Leads take three custom-field sets (lead, company and contact prefixes) that
                    ' pair with the three passes in ImportRows.
                    hasCFHeader2 = hasCF(GetCFPrefix(importFunction, EntityUsage.CustomFields2))
                    hasCFHeader3 = hasCF(GetCFPrefix(importFunction, EntityUsage.CustomFields3))
                    ImportRows(New Modules.sales.Lead, importFunction)
                Case ImportType.Opportunities
                    'updated
                    hasCFHeader = hasCF(GetCFPrefix(importFunction, EntityUsage.CustomFields))
                    ImportRows(New Modules.sales.Opportunity, importFunction)
                Case ImportType.TimeSheets
                    'updated
                    ImportParentChildRows(New Modules.Timesheet.Timesheet, importFunction, False)
                Case ImportType.Companies
                    'updated
                    hasCFHeader = hasCF(GetCFPrefix(importFunction, EntityUsage.CustomFieldsDetail))
                    Dim comObj As New Modules.sales.Company
                    ' Notifications are switched off on the company module for imported records.
                    comObj.sendNotifications = False
                    ImportRows(comObj, importFunction)
                Case ImportType.Activities
                    'updated
                    hasCFHeader = hasCF(GetCFPrefix(importFunction, EntityUsage.CustomFieldsDetail))
                    ' Activities are always added as new records.
                    ImportRows(New Modules.sales.Activity, importFunction, False)
                Case ImportType.Projects
                    'updated
                    hasCFHeader = hasCF(GetCFPrefix(importFunction, EntityUsage.CustomFieldsHeader))
                    ' Projects use the default, so existing projects are matched by Project Number
                    ' and updated.
                    ImportParentChildRows(New Modules.Project.ProjectSetup, importFunction)
                Case ImportType.GLAccounts
                    'updated
                    ImportRows(New Modules.Admin.GLAccount, importFunction)
                Case ImportType.GLCompanies
                    'updated
                    ImportRows(New Modules.Admin.GLCompanies, importFunction)

                Case ImportType.Employees
                    'updated
                    hasCFHeader = hasCF(GetCFPrefix(importFunction, EntityUsage.CustomFieldsDetail))
                    ImportRows(New Modules.Admin.Employee, importFunction)
                Case ImportType.PurchaseItems
                    'updated
                    ImportRows(New Modules.Admin.Item(Modules.Admin.Item.ItemType.PurchaseItem), importFunction)
                Case ImportType.BroadcastItems
                    'updated
                    ImportRows(New Modules.Admin.Item(Modules.Admin.Item.ItemType.BroadcastItem), importFunction)
                Case ImportType.PrintItems
                    'updated
                    ImportRows(New Modules.Admin.Item(Modules.Admin.Item.ItemType.PrintItem), importFunction)
                Case ImportType.ExpenseReportItems
                    'updated
                    ImportRows(New Modules.Admin.Item(Modules.Admin.Item.ItemType.ExpenseItem), importFunction)
                Case ImportType.BillingItems
                    'updated
                    ImportRows(New Modules.Admin.BillingItem, importFunction)
                Case ImportType.MediaMarkets
                    'updated
                    ImportRows(New Modules.Admin.MediaMarket, importFunction)


                Case ImportType.GLClasses
                    ImportRows(New Modules.Admin.GLClass, importFunction)
                Case ImportType.Departments
                    ImportRows(New Modules.Admin.Department, importFunction)

                Case ImportType.Offices
                    ImportRows(New Modules.Admin.Office, importFunction)

                Case ImportType.ProjectStatus
                    ImportRows(New Modules.Admin.ProjectStatus, importFunction)
                Case ImportType.ProjectBillingStatus
                    ImportRows(New Modules.Admin.ProjectBillingStatus, importFunction)
                Case ImportType.ProjectTypes
                    ImportRows(New Modules.Admin.ProjectType, importFunction)
                Case ImportType.PaymentTerms
                    ImportRows(New Modules.Admin.PaymentTerms, importFunction)
                Case ImportType.SalesTax
                    ImportRows(New Modules.Admin.SalesTax, importFunction)
                Case ImportType.Services
                    ImportRows(New Modules.Admin.Services, importFunction)

                Case ImportType.MiscProjectCosts
                    ImportRows(New Modules.Purchasing.MiscCost, importFunction)
                Case ImportType.JournalEntries
                    ImportParentChildRows(New Modules.GL.JournalEntry, importFunction, False)
                Case ImportType.VendorPayments
                    ImportParentChildRows(New Modules.Purchasing.Payment, importFunction, False)
                Case ImportType.InsertionOrders
                    'updated
                    hasCFHeader = hasCF(GetCFPrefix(importFunction, EntityUsage.CustomFieldsHeader))
                    hasCFDetail = hasCF(GetCFPrefix(importFunction, EntityUsage.CustomFieldsDetail))
                    ImportParentChildRows(New Modules.Media.InsertionOrder(userKey), importFunction, False)
                Case ImportType.PurchaseOrders
                    'updated
                    hasCFHeader = hasCF(GetCFPrefix(importFunction, EntityUsage.CustomFieldsHeader))
                    hasCFDetail = hasCF(GetCFPrefix(importFunction, EntityUsage.CustomFieldsDetail))
                    ImportParentChildRows(New Modules.Purchasing.PurchaseOrder(userKey), importFunction, False)


                Case ImportType.Invoices
                    ImportParentChildRows(New Modules.Billing.ClientInvoice, importFunction, False)
                Case ImportType.Vouchers
                    ImportParentChildRows(New Modules.Purchasing.Voucher, importFunction, False)
                Case ImportType.ExpenseReports
                    ImportParentChildRows(New Modules.ExpenseReport.ExpenseReport, importFunction, False)
                Case ImportType.ProjectEstimates
                    ImportParentChildRows(New Modules.Project.Estimate, importFunction, False)
                Case ImportType.ClientPayments
                    ImportParentChildRows(New Modules.Billing.Receipt, importFunction, False)
                Case ImportType.CreditCardCharges
                    ImportRows(New Modules.Purchasing.CreditCard, importFunction, False)
                Case ImportType.CreditCardTransactions
                    ImportRows(New Modules.Purchasing.CreditCardEntry, importFunction, False)

                Case ImportType.ServiceRateSheets
                    ImportParentChildRows(New Modules.Admin.ServiceRateSheet, importFunction, False)
                Case ImportType.ItemRateSheets
                    ImportParentChildRows(New Modules.Admin.ItemRateSheets, importFunction, False)

                Case ImportType.FinancialBudgets
                    ImportParentChildRows(New Modules.GL.FinancialBudget, importFunction, False)
                Case ImportType.Teams
                    ImportRows(New Modules.Admin.Team, importFunction, True)
                Case ImportType.CompanyTypes
                    ImportRows(New Modules.Admin.CompanyType, importFunction, True)
                Case ImportType.CurrencyRates
                    ImportRows(New Modules.Admin.CurrencyRates, importFunction, True)
                Case ImportType.BillingGroups
                    ImportRows(New Modules.Admin.BillingGroup, importFunction, False)
                Case ImportType.Titles
                    ImportRows(New Modules.Admin.Title(), importFunction, True)
                Case ImportType.TitleRateSheets
                    ImportParentChildRows(New Modules.Admin.TitleRateSheet, importFunction, False)

                Case ImportType.Calendar454
                    ImportRows(New Modules.Admin.Calendar454, importFunction, False)
            End Select

            ' The same row objects, now carrying status text and temporary keys, go back as
            ' "results".
            remoteObjectHandler.response.Add("results", importDataArray)
        Catch ex As Exception
            ' An exception during dispatch leaves "results" unadded, while rows already processed
            ' keep their status text.
            appendError("importFile: " & ex.Message, "")
        End Try
    End Function

    ''' <summary>
    ''' Looks for an existing record matching the imported row and returns it as an ASObject, empty
    ''' when none matched; a match also sets "_updateMode" on the row, which required and the
    ''' address code rely on. Contacts, Employees, Leads and Companies also fill itemAddress from
    ''' the match. The module is late-bound, so getUser and getData are resolved at run time.
    ''' </summary>
    Private Function FindMatchingEntityRecord(ByVal ImportType As ImportType, ByRef EntityModule As Object, ByRef ImportedRow As ASObject) As ASObject

        ' Starts at 0 so each first lookup condition below is met.
        Dim userPK As Long = 0
        Dim bfieldfound As Boolean

        resp = New ASObject

        Select Case ImportType
            Case ImportType.Contacts
                'Check By User Type Contact If User Is WebLinked
                If userPK <= 0 And columnMap.ContainsKey("Email Address") Then
                    ' columnMap now maps labels to positions, so ContainsKey checks that the label
                    ' was mapped. Email is tried first, then first and last names joined by a
                    ' space, for example first name X and last name Y give "X Y".
                    userPK = f.validUser(companyKey, getField(ImportedRow, "Email Address"), UserType.Contact)
                End If
                If userPK <= 0 And columnMap.ContainsKey("First Name") And columnMap.ContainsKey("Last Name") Then
                    userPK = f.validUser(companyKey, getField(ImportedRow, "First Name") & " " & getField(ImportedRow, "Last Name"), UserType.Contact)
                End If

                If userPK > 0 Then
                    req.clearParams()
                    req.addParam("userKey", userPK)
                    req.addParam("companyKey", companyKey)

                    ' The response holds an "addressListUser" table for addresses and a "contact"
                    ' table whose first row becomes the existing record.
                    resp = EntityModule.getUser(req)
                    itemAddress = RemoteObjectRequest.getArrayFromDataTable(resp, "addressListUser")
                    resp = RemoteObjectRequest.getASObjectFromFirstRow(resp, "contact")
                End If

            ' getField returns "" for unmapped labels, so the User ID and Email lookups run with
            ' blank values when those columns are absent.
            Case ImportType.Employees
                'Check By User ID If Defined
                userPK = f.validUserID(companyKey, getField(ImportedRow, "User ID"))

                'Check By Email If Defined
                If userPK <= 0 Then userPK = f.validUser(companyKey, getField(ImportedRow, "Email"), UserType.Employee)

                If userPK > 0 Then
                    req.clearParams()
                    req.addParam("userKey", userPK)
                    resp = EntityModule.getUser(req)
                    itemAddress = RemoteObjectRequest.getArrayFromDataTable(resp, "addresses")
                    Dim respPreference As ASObject = RemoteObjectRequest.getASObjectFromFirstRow(resp, "preferences")
                    resp = RemoteObjectRequest.getASObjectFromFirstRow(resp, "user")

                    ' Preference columns are merged into the user record without overwriting
                    ' columns the user row already has.
                    For Each de As DictionaryEntry In CType(respPreference, Hashtable)
                        If Not CType(resp, Hashtable).ContainsKey(de.Key) Then
                            CType(resp, Hashtable).Add(de.Key, de.Value)
                        End If
                    Next
                End If


            Case ImportType.Leads
                'Check By User Type Contact If User Is WebLinked
                If userPK <= 0 And columnMap.ContainsKey("Email Address") Then
                    ' Leads use the lead-specific lookup with the same email then name order as
                    ' contacts.
                    userPK = f.validUserLead(companyKey, getField(ImportedRow, "Email Address"))
                End If
                If userPK <= 0 And columnMap.ContainsKey("First Name") And columnMap.ContainsKey("Last Name") Then
                    userPK = f.validUserLead(companyKey, getField(ImportedRow, "First Name") & " " & getField(ImportedRow, "Last Name"))
                End If

                If userPK > 0 Then
                    req.clearParams()
                    req.addParam("userLeadKey", userPK)
                    req.addParam("companyKey", companyKey)
                    resp = EntityModule.getData(req)
                    itemAddress = RemoteObjectRequest.getArrayFromDataTable(resp, "tAddress")
                    resp = RemoteObjectRequest.getASObjectFromFirstRow(resp, "tUserLead")
                End If

            ' The client ID label is localized, for example "Client ID" under the default wording.
            Case ImportType.Companies
                'Check By ClientVendor ID & Type
                If userPK <= 0 And columnMap.ContainsKey(s.LangS("Client") & " ID") Then
                    userPK = f.ValidClient(companyKey, getField(ImportedRow, s.LangS("Client") & " ID"), 0)
                End If

                If userPK <= 0 And columnMap.ContainsKey("Vendor ID") Then
                    userPK = f.ValidVendor(companyKey, getField(ImportedRow, "Vendor ID"), 0)
                End If

                ' Name and phone are tried only when neither ID column is mapped; a mapped ID
                ' column whose value finds nothing ends the search without a fallback.
                If userPK <= 0 And Not columnMap.ContainsKey(s.LangS("Client") & " ID") And Not columnMap.ContainsKey("Vendor ID") Then
                    'Check By Company Name If Defined
                    If userPK <= 0 And columnMap.ContainsKey("Company Name") Then
                        userPK = f.validCompanyName(companyKey, getField(ImportedRow, "Company Name"))
                    End If
                    'Check By CompanyPhone - Match 1st Result
                    If userPK <= 0 And columnMap.ContainsKey("Phone") Then
                        userPK = f.validCompanyPhone(companyKey, getField(ImportedRow, "Phone"))
                    End If
                End If

                If userPK > 0 Then
                    req.clearParams()
                    req.addParam("CompanyKey", userPK)

                    resp = EntityModule.getData(req)
                    itemAddress = RemoteObjectRequest.getArrayFromDataTable(resp, "tAddress")
                    resp = RemoteObjectRequest.getASObjectFromFirstRow(resp, "tCompany")
                End If

            ' All three columns must be mapped; the stored procedure finds an opportunity by
            ' company, owner and subject cut to 200 characters, and the first row's LeadKey is
            ' used when it reports success with data.
            Case ImportType.Opportunities
                'Check By Company & Account Manager
                If columnMap.ContainsKey("Company Name") And columnMap.ContainsKey("Opportunity Owner") And columnMap.ContainsKey("Opportunity Name") Then
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@ContactCompanyKey", f.validCompanyName(companyKey, getField(ImportedRow, "Company Name")))
                    d.AddParameter("@AccountManagerKey", f.validUser(companyKey, getField(ImportedRow, "Opportunity Owner"), UserType.Employee))
                    d.AddParameter("@Subject", Left(getField(ImportedRow, "Opportunity Name").Trim, 200))
                    ' Parameters are cleared first because the same data access object may be
                    ' reused.
                    ds = d.ExecuteDataset("sptLeadFindOpportunity")
                    If d.ReturnValue = 1 Then
                        If d.Populated Then
                            dr = ds.Tables(0).Rows(0)
                            userPK = u.OverrideNull(dr("LeadKey"), 0)
                        End If
                    End If
                End If

                If userPK > 0 Then
                    req.clearParams()
                    req.addParam("LeadKey", userPK)

                    resp = EntityModule.getData(req)
                    resp = RemoteObjectRequest.getASObjectFromFirstRow(resp, "tLead")
                End If
            ' Generic match by ID: the request parameter name comes from GetEntityID and the value
            ' from the file column named by GetAliasEntityID. Example: SalesTax sends "SalesTaxID"
            ' with the "Sales Tax ID" value and takes the first row of the "table" result.
            Case Else
                req.clearParams()
                req.addParam("CompanyKey", companyKey)
                req.addParam(GetEntityID(ImportType), u.OverrideBlank(getField(ImportedRow, GetAliasEntityID(ImportType))))
                resp = RemoteObjectRequest.getASObjectFromFirstRow(EntityModule.getData(req), GetEntity(ImportType, EntityUsage.GetData))
        End Select

        'Good Match Return Key Else Return 0 
        If resp.Count > 0 Then
            ' Any returned column means an existing record matched, so later steps treat the row
            ' as an update.
            CType(ImportedRow, Hashtable).Item("_updateMode") = True
        End If

        Return resp
    End Function

    ''' <summary>
    ''' Imports single-level rows. Each row flagged "1" and not yet "imported" is matched,
    ''' validated, given its custom fields, translated, extended with addresses and saved through
    ''' the module; failures leave their messages in the row's "1" entry. Rows already imported are
    ''' skipped, so a resubmitted array retries only the rest.
    ''' </summary>
    Private Sub ImportRows(ByRef EntityModule As Object, ByVal ImportType As ImportType, Optional ByVal UpdateExisiting As Boolean = True)
        Dim dr As ASObject
        Try
            Dim i As Integer
            Dim header As ASObject
            Dim headerKey As Long
            Dim CFPrefix As String       'temp added for project
            Dim CF2Prefix As String       'temp added for lead use
            Dim CF3Prefix As String       'temp added for lead use

            For i = 0 To importDataArray.Length - 1
                dr = importDataArray(i)

                ' The flag and status are read through OverrideBlank so missing entries compare as
                ' blank.
                If u.OverrideBlank(CType(dr, Hashtable).Item("0")) = "1" And u.OverrideBlank(CType(dr, Hashtable).Item("1")) <> "imported" Then
                    'assume new data
                    CType(dr, Hashtable).Item("1") = ""

                    ' New records start with just the company key; when matching is on the lookup
                    ' result replaces this object, and it is empty when nothing matched.
                    header = New ASObject
                    CType(header, Hashtable).Item("CompanyKey") = companyKey

                    'get entity key for update
                    If UpdateExisiting Then
                        ' The match also sets "_updateMode" on dr and fills itemAddress for the
                        ' address step below.
                        header = FindMatchingEntityRecord(ImportType, EntityModule, dr)
                    End If

                    'tmp - get cf key from header if possible
                    Dim headercfkey As Long = u.OverrideNull(CType(header, Hashtable).Item(GetCFKeyFieldName(ImportType, EntityUsage.CustomFields)), 0)
                    ' Existing custom-field set keys; 0 for a new record, which makes validateCF
                    ' create a set when the entity has a field set.
                    Dim headercfkey2 As Long = u.OverrideNull(CType(header, Hashtable).Item(GetCFKeyFieldName(ImportType, EntityUsage.CustomFields2)), 0)
                    Dim headercfkey3 As Long = u.OverrideNull(CType(header, Hashtable).Item(GetCFKeyFieldName(ImportType, EntityUsage.CustomFields3)), 0)


                    'new validation
                    Dim vrow As ASObject = createValidateRow(dr)
                    ' Modules implementing IValidation get the validation copy of the row, keyed
                    ' by internal names; others get the raw position-keyed row.
                    Dim usingIValidation As Boolean = entityModuleImplementsIValidation(EntityModule)
                    If usingIValidation Then
                        v = New Validation(EntityModule, columnMapValidationDetail, vrow, userKey, Validation.ValidationFieldScope.DetailFieldsOnly)
                    End If
                    'update header record
                    updateFields(header, IIf(usingIValidation, vrow, dr), usingIValidation, Validation.ValidationFieldScope.DetailFieldsOnly)

                    'Update vaid info or fail entire record here before next step
                    Dim isValid As Boolean = validateEntity(ImportType, header, EntityModule)

                    ' validateEntity returns False for modules without IValidation, so only
                    ' IValidation modules reach custom fields and the save.
                    If isValid Then
                        'Validate/save custom field info if exists

                        'hasCFHeader version
                        CFH = getCF(GetEntity(ImportType, EntityUsage.CustomFields), GetCFPrefix(ImportType, EntityUsage.CustomFields), dr, headercfkey) 'No Detail Table
                        ' Or evaluates both sides, so validateCF always runs and saves; any status
                        ' text left in dr afterwards, from this pass or earlier, skips the row and
                        ' leaves that text as its result.
                        If Not validateCF(CFH, GetCFPrefix(ImportType, EntityUsage.CustomFields), dr, headercfkey) Or CType(dr, Hashtable).Item("1") <> "" Then
                            'Don't Return dr Since It's Updated & Result 
                            Continue For
                        ElseIf newCustomFieldKey > 0 And hasCFHeader Then
                            ' A set created by validateCF is linked only when the file actually
                            ' maps columns with that prefix.
                            CType(header, Hashtable).Item("UpdateCustomFieldKey") = 1
                            CType(header, Hashtable).Item(GetCFKeyFieldName(ImportType, EntityUsage.CustomFields)) = newCustomFieldKey
                        End If

                        'hasCFHeader2 version
                        CFH = getCF(GetEntity(ImportType, EntityUsage.CustomFields2), GetCFPrefix(ImportType, EntityUsage.CustomFields2), dr, headercfkey2) 'No Detail Table
                        ' Second pass; GetCFKeyFieldName and GetCFPrefix give Leads their company
                        ' set here, and the key is linked only when hasCFHeader2, which only the
                        ' Leads branch of importFile sets.
                        If Not validateCF(CFH, GetCFPrefix(ImportType, EntityUsage.CustomFields2), dr, headercfkey2) Or CType(dr, Hashtable).Item("1") <> "" Then
                            'Don't Return dr Since It's Updated & Result 
                            Continue For
                        ElseIf newCustomFieldKey > 0 And hasCFHeader2 Then
                            CType(header, Hashtable).Item("UpdateCustomFieldKey") = 1
                            CType(header, Hashtable).Item(GetCFKeyFieldName(ImportType, EntityUsage.CustomFields2)) = newCustomFieldKey
                        End If

                        'hasCFHeader3 version
                        CFH = getCF(GetEntity(ImportType, EntityUsage.CustomFields3), GetCFPrefix(ImportType, EntityUsage.CustomFields3), dr, headercfkey3) 'No Detail Table
                        If Not validateCF(CFH, GetCFPrefix(ImportType, EntityUsage.CustomFields3), dr, headercfkey3) Or CType(dr, Hashtable).Item("1") <> "" Then
                            'Don't Return dr Since It's Updated & Result 
                            Continue For
                        ElseIf newCustomFieldKey > 0 And hasCFHeader3 Then
                            CType(header, Hashtable).Item("UpdateCustomFieldKey") = 1
                            CType(header, Hashtable).Item(GetCFKeyFieldName(ImportType, EntityUsage.CustomFields3)) = newCustomFieldKey
                        End If

                        ' Records from the raw path are keyed by position; translation renames
                        ' them to internal column names before the save.
                        If Not usingIValidation Then header = translateRowColumns(header)
                        req.clearParams()
                        ' The record goes under the type's update name, for example "contact",
                        ' "lead" or "tCompany".
                        req.addParam(GetEntity(ImportType, EntityUsage.Update), header)

                        ' People and companies also send addresses: an update edits the matched
                        ' address of each kind, a new record builds new ones.
                        Select Case ImportType
                            Case ImportType.Leads, ImportType.Employees, ImportType.Contacts
                                'Added for Contacts 
                                req.addParam("addresses", New ASObject)

                                ' Existing addresses are found by name in itemAddress; a kind with
                                ' no existing address gets a new one.
                                If CType(dr, Hashtable)("_updateMode") Then
                                    updateExistingAddr(req, dr, "Business", itemAddress, "Business")
                                    updateExistingAddr(req, dr, "Personal Work", itemAddress, "Personal Work")
                                    updateExistingAddr(req, dr, "Home", itemAddress, "Home")
                                    updateExistingAddr(req, dr, "Other", itemAddress, "Other")
                                Else
                                    Dim addrObj As New ASObject
                                    updateAddress(req, addrObj, dr, "Business")
                                    addrObj = New ASObject
                                    updateAddress(req, addrObj, dr, "Personal Work")
                                    addrObj = New ASObject
                                    updateAddress(req, addrObj, dr, "Home")
                                    addrObj = New ASObject
                                    updateAddress(req, addrObj, dr, "Other")
                                End If

                            Case ImportType.Companies
                                req.addParam("tAddress", New ASObject)
                                ' The "Company" address columns update the existing address named
                                ' "Main Address".
                                If CType(dr, Hashtable)("_updateMode") Then
                                    updateExistingAddr(req, dr, "Company", itemAddress, "Main Address")
                                Else
                                    Dim addrObj As New ASObject
                                    updateAddress(req, addrObj, dr, "Company")
                                End If

                        End Select

                        'call remove object w/related key
                        Dim rowKey As String = CStr(IIf(usingIValidation, vrow("1"), CType(dr, Hashtable).Item("1")))
                        ' Non-empty status text means validation left messages, so the save is
                        ' skipped and the text becomes the result.
                        If rowKey = "" Then
                            Select Case ImportType
                                ' Projects with a ProjectKey above 0 are updated, others added
                                ' through addNewProject.
                                Case ImportType.Projects
                                    If header.Item(GetEntityKey(ImportType.Projects)) > 0 Then
                                        resp = EntityModule.update(req)
                                    Else
                                        resp = EntityModule.addNewProject(req)
                                    End If
                                Case ImportType.Contacts, ImportType.Leads, ImportType.Companies, ImportType.Activities
                                    resp = EntityModule.update(req)
                                Case ImportType.Opportunities
                                    resp = EntityModule.updateOpportunity(req)
                                Case ImportType.TimeSheets
                                    resp = EntityModule.updateTimeEntry(req)
                                Case ImportType.CreditCardTransactions
                                    resp = EntityModule.ImportTransactionFileCSV(req)
                                Case ImportType.Titles
                                    resp = EntityModule.importAll(req)
                                Case Else
                                    ' Modules derived from StandardEditBase save through update,
                                    ' all others through updateData.
                                    If TypeOf EntityModule Is Modules.StandardEditBase Then
                                        resp = EntityModule.update(req)
                                    Else
                                        resp = EntityModule.updateData(req)
                                    End If
                            End Select

                            ' Each returned error becomes row text through addRowError, so several
                            ' messages are joined with ", ".
                            If resp.ContainsKey("errors") Then
                                For j As Integer = 0 To resp("errors").Count - 1
                                    If resp("errors")(j).ContainsKey("message") Then
                                        addRowError(dr, resp("errors")(j)("message"))
                                    Else
                                        addRowError(dr, resp("errors")(j).ToString)
                                    End If
                                Next

                            Else
                                'add success result to row
                                CType(dr, Hashtable).Item("1") = "imported"
                            End If
                        Else
                            ' dr is the same object as importDataArray(i), so this writes the
                            ' status into the returned row.
                            importDataArray(i)("1") = rowKey
                        End If
                    Else
                        'add validate failure result to row
                        importDataArray(i)("1") = CType(header, Hashtable).Item("1")
                    End If
                End If
            Next
        Catch ex As Exception
            ' An exception ends the loop; later rows keep their earlier status and the current row
            ' gets the message.
            appendError("ImportRow: " & ex.Message, "")
            CType(dr, Hashtable).Item("1") = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Imports header rows with nested details. Each header is built by getHeaderRow, matched,
    ''' validated with header scope and given custom fields; each flagged detail is validated with
    ''' detail scope and numbered with a temporary negative key. Only when the header and all
    ''' details are clean is one request sent with the header and every detail as insertedItems;
    ''' server errors carrying a negative rowIndex are routed back to the detail with that key.
    ''' </summary>
    Private Sub ImportParentChildRows(ByRef EntityModule As Object, ByVal ImportType As ImportType, Optional ByVal UpdateExisiting As Boolean = True)
        Dim i As Integer
        Dim dList As ArrayList
        Try
            Dim header As ASObject
            Dim dr As ASObject
            Dim headerRecord As ASObject
            Dim headerKey As Long
            Dim headerHasError As Boolean = False

            For i = 0 To importDataArray.Length - 1
                ' The header copy shares the original "details" array, so status written to
                ' details reaches importDataArray.
                header = getHeaderRow(importDataArray(i))

                If u.OverrideBlank(CType(header, Hashtable).Item("0")) = "1" And u.OverrideBlank(CType(header, Hashtable).Item("1")) <> "imported" Then
                    headerHasError = False
                    CType(header, Hashtable).Item("1") = ""
                    ' The header is a separate object, so the returned row's status is reset as
                    ' well.
                    importDataArray(i)("1") = ""

                    headerRecord = New ASObject
                    CType(headerRecord, Hashtable).Item("CompanyKey") = companyKey

                    'get entity key for update
                    If UpdateExisiting Then
                        ' A match sets "_updateMode" on the header copy only, not on the details.
                        headerRecord = FindMatchingEntityRecord(ImportType, EntityModule, header)
                    End If

                    'tmp - get cf key from header
                    Dim headercfkey As Long = u.OverrideNull(CType(headerRecord, Hashtable).Item("CustomFieldKey"), 0)

                    ' Builds internal-name copies of the header and, recursively, its details for
                    ' IValidation modules.
                    Dim vrow As ASObject = createValidateRow(header)
                    Dim usingIValidation As Boolean = entityModuleImplementsIValidation(EntityModule)
                    If usingIValidation Then v = New Validation(EntityModule, columnMapValidationHeader, vrow, userKey, Validation.ValidationFieldScope.HeaderFieldsOnly)

                    updateFields(headerRecord, IIf(usingIValidation, vrow, header), usingIValidation, Validation.ValidationFieldScope.HeaderFieldsOnly)

                    ' Header scope makes updateFields copy the details array onto headerRecord,
                    ' which is where the detail loop below reads it.
                    Dim isValid As Boolean = validateEntity(ImportType, headerRecord, EntityModule, Validation.ValidationFieldScope.HeaderFieldsOnly)

                    If isValid Then
                        'Validate/save custom field info if exists
                        CFH = getCF(GetEntity(ImportType, EntityUsage.CustomFieldsHeader), GetCFPrefix(ImportType, EntityUsage.CustomFieldsHeader), header, headercfkey)   'No Detail Table
                        ' Header custom-field messages are appended to the returned row and block
                        ' the save of this header.
                        If Not validateCF(CFH, GetCFPrefix(ImportType, EntityUsage.CustomFieldsHeader), header, headercfkey) Or CType(header, Hashtable).Item("1") <> "" Then
                            'Don't Return dr Since It's Updated & Result - Header Failed
                            importDataArray(i)("1") &= CType(header, Hashtable).Item("1")
                            headerHasError = True
                        Else
                            If newCustomFieldKey > 0 And hasCFHeader Then
                                CType(headerRecord, Hashtable).Item("UpdateCustomFieldKey") = 1
                                CType(headerRecord, Hashtable).Item("CustomFieldKey") = newCustomFieldKey
                            End If

                            ' Status text written during header validation also blocks the save.
                            If IIf(usingIValidation, vrow("1"), CType(header, Hashtable).Item("1")) <> "" Then
                                headerHasError = True
                            End If

                            req.clearParams()

                            If Not headerHasError Then
                                ' Details come from headerRecord, placed there by updateFields
                                ' from whichever row it was given.
                                Dim dRows As Array = CType(headerRecord, Hashtable)("details")
                                dList = New ArrayList
                                Dim dKey As Long = 0
                                ' This d is a loop index and hides the class's data access field
                                ' inside this block.
                                Dim d As Integer

                                ' Details are handled by index so the temporary key can be written
                                ' back to the matching source detail.
                                For d = 0 To dRows.Length - 1
                                    dr = dRows(d)
                                    ' Details not flagged for import, or already imported, are
                                    ' left as they are and are not sent.
                                    If u.OverrideBlank(CType(dr, Hashtable).Item("0")) = "1" And u.OverrideBlank(CType(dr, Hashtable).Item("1")) <> "imported" Then
                                        CType(dr, Hashtable).Item("1") = ""
                                        Dim detail As New ASObject
                                        If usingIValidation Then v = New Validation(EntityModule, columnMapValidationDetail, CType(vrow, Hashtable)("details")(d), userKey, Validation.ValidationFieldScope.DetailFieldsOnly)

                                        updateFields(detail, IIf(usingIValidation, CType(vrow, Hashtable)("details")(d), dr), usingIValidation, Validation.ValidationFieldScope.DetailFieldsOnly)
                                        Dim isValidDetail As Boolean = validateEntity(ImportType, detail, EntityModule, Validation.ValidationFieldScope.DetailFieldsOnly)

                                        If isValidDetail Then
                                            ' Only valid details take a number: first valid detail
                                            ' -1, next -2. Example: details 1 and 3 valid, 2
                                            ' invalid give -1 and -2.
                                            dKey -= 1
                                            CType(detail, Hashtable).Item(GetEntityKey(ImportType, ValidationScope.DetailOnly)) = dKey   '-1, -2, -3, -4
                                            ' The same key on the source detail lets an error with
                                            ' that rowIndex be matched back to it.
                                            CType(header, Hashtable)("details")(d)(GetEntityKey(ImportType, ValidationScope.DetailOnly)) = dKey
                                            dList.Add(detail)

                                            ' The detail's FieldSetKey, when present, picks its
                                            ' custom-field set; the header's set key is passed as
                                            ' the existing key.
                                            CFD = getCF(GetEntity(ImportType, EntityUsage.CustomFieldsDetail), GetCFPrefix(ImportType, EntityUsage.CustomFieldsDetail), CType(header, Hashtable)("details")(d), headercfkey, u.OverrideBlank(CType(detail, Hashtable).Item("FieldSetKey"), 0, ""))  'Linear for Arrays
                                            If Not validateCF(CFD, GetCFPrefix(ImportType, EntityUsage.CustomFieldsDetail), CType(header, Hashtable)("details")(d), headercfkey) Or CType(dr, Hashtable).Item("1") <> "" Then
                                                'Dr Is Updated With Bad Detail & Return Result
                                                headerHasError = True
                                                dRows(d)("1") &= CType(dr, Hashtable).Item("1")
                                            Else
                                                If newCustomFieldKey > 0 And hasCFDetail Then
                                                    CType(detail, Hashtable).Item("UpdateCustomFieldKey") = 1
                                                    CType(detail, Hashtable).Item("CustomFieldKey") = newCustomFieldKey
                                                End If
                                                ' Messages left on the detail by validation also
                                                ' block the save.
                                                If CType(dr, Hashtable).Item("1") <> "" Then
                                                    headerHasError = True
                                                End If
                                            End If
                                        Else
                                            'Details Did Not Validate - Dispaly Error On Detail
                                            CType(header, Hashtable)("details")(d)("1") = CType(detail, Hashtable).Item("1")
                                            ' A detail that fails validation shows its message and
                                            ' blocks the whole header.
                                            headerHasError = True
                                        End If
                                    End If
                                Next
                            End If

                            ' One request carries the header and all lines as inserted items, with
                            ' empty update and delete lists.
                            If Not headerHasError Then
                                Dim masterRecord As New ASObject
                                ' dList only holds the details that passed validation, in detail
                                ' order.
                                CType(masterRecord, Hashtable).Item("insertedItems") = dList.ToArray
                                CType(masterRecord, Hashtable).Item("updatedItems") = New Object() {}
                                CType(masterRecord, Hashtable).Item("deletedItems") = New Object() {}

                                req.addParam("header", headerRecord)
                                req.addParam("lines", masterRecord)

                                ' Projects, time sheets and expense reports have their own save
                                ' calls; the rest choose by base class like ImportRows.
                                Select Case ImportType

                                    Case ImportType.Projects
                                        resp = EntityModule.importProject(req)
                                    Case ImportType.TimeSheets
                                        resp = EntityModule.importTimeEntry(req)
                                    Case ImportType.ExpenseReports
                                        resp = EntityModule.update(req)
                                    Case Else
                                        If TypeOf EntityModule Is Modules.StandardEditBase Then
                                            resp = EntityModule.update(req)
                                        Else
                                            resp = EntityModule.updateData(req)
                                        End If
                                End Select

                                ' On failure every detail's status is cleared first so only
                                ' messages from this response remain.
                                If resp.ContainsKey("errors") Then

                                    'fail all rows
                                    For Each dr In CType(header, Hashtable)("details")
                                        ' dr here reuses the loop variable for detail rows.
                                        dr("1") = ""
                                    Next

                                    'add errors
                                    For j As Integer = 0 To resp("errors").Count - 1
                                        ' An error naming an entity with a negative rowIndex
                                        ' belongs to the detail holding that temporary key;
                                        ' everything else is reported on the header row. Example:
                                        ' rowIndex -2 goes to the second valid detail.
                                        If resp("errors")(j).ContainsKey("message") Then
                                            'add error based on entity type
                                            If u.OverrideBlank(resp("errors")(j)("entity")).Length > 0 And u.OverrideBlank(resp("errors")(j)("rowIndex"), 0, "") < 0 Then
                                                For Each dr In CType(header, Hashtable)("details")
                                                    If CType(dr, Hashtable).Item(GetEntityKey(ImportType, ValidationScope.DetailOnly)) = resp("errors")(j)("rowIndex") Then
                                                        addRowError(dr, resp("errors")(j)("message"))

                                                    End If
                                                Next
                                            Else
                                                addRowError(importDataArray(i), resp("errors")(j)("message"))
                                            End If

                                        Else
                                            addRowError(importDataArray(i), resp("errors")(j).ToString)

                                        End If
                                    Next

                                    ' Rows that received no specific message are still marked as
                                    ' failed.
                                    If importDataArray(i)("1") = "" Then
                                        importDataArray(i)("1") = "not imported"
                                    End If

                                    For Each dr In CType(header, Hashtable)("details")
                                        If dr("1") = "" Then
                                            dr("1") = "not imported"
                                        End If
                                    Next
                                Else
                                    'add success result to header row and each detail row
                                    importDataArray(i)("1") = "imported"
                                    ' Details not flagged for import keep their existing status.
                                    For Each dr In CType(header, Hashtable)("details")
                                        If dr("0") = 1 Then
                                            dr("1") = "imported"
                                        End If
                                    Next
                                End If
                            Else
                                ' Save skipped because of header or detail errors: rows without a
                                ' message are marked "not imported".
                                If importDataArray(i)("1") = "" Then
                                    importDataArray(i)("1") = "not imported"
                                End If

                                For Each dr In CType(header, Hashtable)("details")
                                    If dr("1") = "" Then
                                        dr("1") = "not imported"
                                    End If
                                Next


                            End If


                        End If
                    Else
                        'add validate failure result to row
                        importDataArray(i)("1") = CType(headerRecord, Hashtable).Item("1")
                    End If

                End If
            Next
        Catch ex As Exception
            appendError("ImportRow: " & ex.Message, "")

            ' The exception message replaces a plain outcome status on the current header row; i
            ' is declared outside the Try, so it still points at the row being processed.
            If importDataArray(i)("1") = "imported" Or importDataArray(i)("1") = "not imported" Then
                importDataArray(i)("1") = ""
            End If
            importDataArray(i)("1") &= ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Builds a header row from a parent/child entry: the flag, status and details are copied, then
    ''' each label in the entry's "headerFields" that is mapped is copied by position and removed
    ''' from every detail. Example: "Order ID" mapped to "4" puts key "4" on the header and removes
    ''' "4" from each detail.
    ''' </summary>
    Private Function getHeaderRow(ByVal importedRow As ASObject) As ASObject
        Dim headerFields As Array = CType(importedRow, Hashtable)("headerFields")
        Dim dr As ASObject
        Dim fname As String

        'remove detail fields from header and add detail fields to details
        dr = New ASObject
        ' The details array is shared with the source entry, not copied.
        CType(dr, Hashtable).Add("details", CType(importedRow, Hashtable)("details"))
        CType(dr, Hashtable).Add("0", CType(importedRow, Hashtable)("0"))
        CType(dr, Hashtable).Add("1", CType(importedRow, Hashtable)("1"))
        ' Labels that are not mapped are skipped.
        For Each fname In headerFields
            If columnMap.ContainsKey(fname) Then
                CType(dr, Hashtable).Add(columnMap(fname), CType(importedRow, Hashtable)(columnMap(fname)))

                'make sure link values are not in details array?
                For Each drdetail As ASObject In CType(dr, Hashtable)("details")
                    ' Header values are taken off the details so detail records built later do not
                    ' carry them.
                    If CType(drdetail, Hashtable).ContainsKey(columnMap(fname)) Then CType(drdetail, Hashtable).Remove(columnMap(fname))
                Next
            End If
        Next

        Return dr
    End Function

    ''' <summary>
    ''' Rebuilds the maps for the import phase from the caller's mapping, replacing the parse-phase
    ''' contents. Example: importColumnMap("3") = "Email Address" gives columnMap("Email Address") =
    ''' "3"; with an importMap value of "Email" for that label, columnTranslation maps the label to
    ''' "Email" and validateRowMap("3") = "Email".
    ''' </summary>
    Private Sub createColumnMaps()
        columnMap = New Hashtable
        columnMapValidationHeader = New Hashtable
        columnMapValidationDetail = New Hashtable

        'Used To Translate Import To Need Column
        'See createValidationRow - Was Expecting Col Names In importColumnMap Not Keys Or Values
        columnTranslation = New Hashtable

        'Translate Row Columns Names & Update Row Col Translation Hash
        validateRowMap = New Hashtable

        Dim i As Integer
        ' Positions 0 and 1 are the reserved flag and status columns and are never mapped.
        For i = 2 To importColumnCount
            If u.OverrideBlank(importColumnMap(i.ToString)).Length > 0 Then
                If importColumnMap(i.ToString) <> "Ignore This Field" Then
                    columnMap.Add(importColumnMap(i.ToString), i.ToString)
                End If
            End If
        Next

        For i = 0 To importMap.Length - 1
            Dim importInfo As ASObject = importMap(i)

            'New column translate - order of key and value are wrong so flip to map headers to internal keys on imported data
            columnTranslation.Add(importInfo("label"), importInfo("value"))

            ' Validation maps now run from internal value to label, the reverse of the parse
            ' phase.
            If u.OverrideBlank(importInfo("section")) = "header" Then
                columnMapValidationHeader.Add(importInfo("value"), importInfo("label"))
            Else
                columnMapValidationDetail.Add(importInfo("value"), importInfo("label"))
            End If
        Next

        Dim dicKey As DictionaryEntry
        ' colLabel holds the position key and colName the chosen label; only labels known to
        ' importMap get a validation name.
        For Each dicKey In importColumnMap
            Dim colLabel As String = CType(dicKey.Key, String)
            Dim colName As String = CType(dicKey.Value, String)

            If columnTranslation.Contains(colName) Then
                Dim oKey As String = CType(columnTranslation(colName), String)

                validateRowMap.Add(colLabel, oKey)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Registers a label that the caller's mapping does not have by giving it the next position and
    ''' a translation to itself, then writes the value into the row.
    ''' </summary>
    Private Sub insertColumn(ByRef row As ASObject, ByVal colName As String, Optional ByVal val As Object = "")
        'Extend existing import coverage for unmapped/missing fields
        'Caller by passes import map validation but provides defined import or internal key and value
        If Not columnMap.ContainsKey(colName) Then
            ' The count rises first so the new label gets a position after every mapped one.
            importColumnCount += 1
            columnMap.Add(colName, importColumnCount.ToString)
        End If

        If Not columnTranslation.ContainsKey(colName) Then
            columnTranslation.Add(colName, colName)
        End If

        setField(row, colName, val)
    End Sub

    ''' <summary>
    ''' Records the resolved key for a field in entityKeys. -1 stores DBNull so the field is left
    ''' empty; 0 stores DBNull and adds a row error unless OverrideZeroKey, in which case 0 itself
    ''' is kept; any other key is stored as is.
    ''' </summary>
    Private Sub setEntityKey(ByVal entity As String, ByVal key As Long, ByRef row As ASObject, Optional ByVal OverrideZeroKey As Boolean = False, Optional ByVal Header As Boolean = False)
        Select Case key
            Case -1  'None Found
                'Set All Columns To Null Like No Match Found - This Enables Insert
                If entityKeys.ContainsKey(entity) Then
                    entityKeys.Item(entity) = DBNull.Value
                Else
                    entityKeys.Add(entity, DBNull.Value)
                End If
                Exit Sub
            ' 0 from a lookup means several matches or none, which is reported on the row unless
            ' the caller allows it.
            Case 0 'Returned By Validate - MultiMatch Or Not Found On Insert
                If Not OverrideZeroKey Then
                    'Set All Columns To Null Like No Match Found - This Enables Insert
                    If entityKeys.ContainsKey(entity) Then
                        entityKeys.Item(entity) = DBNull.Value
                    Else
                        entityKeys.Add(entity, DBNull.Value)
                    End If
                    addRowError(row, "The value '" & getField(row, entity) & "' in field " & entity & " is not valid")
                Else
                    If entityKeys.ContainsKey(entity) Then
                        entityKeys.Item(entity) = key
                    Else
                        entityKeys.Add(entity, key)
                    End If
                End If
            Case Else
                If entityKeys.ContainsKey(entity) Then
                    entityKeys.Item(entity) = key
                Else
                    entityKeys.Add(entity, key)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Like setEntityKey with list codes: -2 stores DBNull and reports the value as invalid, -1
    ''' stores DBNull silently, anything else is the key.
    ''' </summary>
    Private Sub setListEntityKey(ByVal entity As String, ByVal key As Long, ByRef row As ASObject)
        Select Case key
            Case -2  'None Found
                'Set All Columns To Null Like No Match Found - This Enables Insert
                entityKeys.Add(entity, DBNull.Value)
                addRowError(row, "The value '" & getField(row, entity) & "' in field " & entity & " is not valid")
            Case -1 'Not Found & Add == False
                entityKeys.Add(entity, DBNull.Value)
            Case Else
                entityKeys.Add(entity, key)
        End Select
    End Sub

    ''' <summary>
    ''' Folder lookups: -1 stores DBNull, -2 stores 0 and reports an unknown folder, -3 stores 0 and
    ''' reports that the owner may not add to the folder; importType is only used in that message.
    ''' </summary>
    Private Sub setFolderEntityKey(ByVal entity As String, ByVal key As Long, ByRef row As ASObject, ByVal importType As String)
        Select Case key
            Case -1
                entityKeys.Add(entity, DBNull.Value)
            Case -2
                entityKeys.Add(entity, 0)
                addRowError(row, "The value '" & getField(row, entity) & "' in field " & entity & " is not a valid folder name")
            Case -3
                entityKeys.Add(entity, 0)
                addRowError(row, "The " & importType & " owner does not have permission to add items to this folder")
            Case Else
                entityKeys.Add(entity, key)
        End Select
    End Sub

    ''' <summary>
    ''' Copies the fields of one scope from row into rec. With IValidation, fields are taken by the
    ''' internal names in the scope's validation map; otherwise each mapped label in that scope is
    ''' copied by its position, for example a detail label "Email Address" at position "3" sets
    ''' rec("3"), and entityKeys are then merged in.
    ''' </summary>
    Private Sub updateFields(ByRef rec As ASObject, ByRef row As ASObject, Optional ByVal usingIValidation As Boolean = False, Optional ByVal validationScope As Validation.ValidationFieldScope = Validation.ValidationFieldScope.DetailFieldsOnly)
        Dim dicEntry As DictionaryEntry
        Dim fieldName As String

        ' The IValidation path leaves entityKeys out; the raw path adds them at the end.
        If usingIValidation Then
            'flatten detail keys into root row
            If validationScope = Validation.ValidationFieldScope.HeaderFieldsOnly Then
                ' Header scope carries the details array along so the detail loop can read it from
                ' the record.
                CType(rec, Hashtable)("details") = CType(row, Hashtable)("details")

                'add header fields 
                For Each dicEntry In columnMapValidationHeader
                    fieldName = u.OverrideBlank(dicEntry.Key)
                    If fieldName.Length > 0 Then
                        If CType(row, Hashtable).ContainsKey(fieldName) Then
                            CType(rec, Hashtable).Item(fieldName) = CType(row, Hashtable).Item(fieldName)
                        End If
                    End If
                Next
            Else
                'add detail fields 
                For Each dicEntry In columnMapValidationDetail
                    fieldName = u.OverrideBlank(dicEntry.Key)
                    If fieldName.Length > 0 Then
                        If CType(row, Hashtable).ContainsKey(fieldName) Then
                            CType(rec, Hashtable).Item(fieldName) = CType(row, Hashtable).Item(fieldName)
                        End If
                    End If
                Next

                ' Internal columns that validation added to the detail are copied as well, so keys
                ' it resolved reach the record.
                For Each dicEntry In v.internalColumnsDetail
                    fieldName = u.OverrideBlank(dicEntry.Key)
                    If fieldName.Length > 0 Then
                        If CType(row, Hashtable).ContainsKey(fieldName) Then
                            CType(rec, Hashtable).Item(fieldName) = CType(row, Hashtable).Item(fieldName)
                        End If
                    End If
                Next
            End If
        Else
            'Build Update Record Using Field Info & Entity Keys
            If validationScope = Validation.ValidationFieldScope.HeaderFieldsOnly Then
                'add header fields
                CType(rec, Hashtable)("details") = CType(row, Hashtable)("details")
                ' Header scope keeps labels whose section is "header"; the map's values are labels
                ' after createColumnMaps.
                For Each dicEntry In columnMap
                    If dicEntry.Key.ToString <> "" Then
                        If columnMap.ContainsKey(dicEntry.Key) Then
                            If columnMapValidationHeader.ContainsValue(dicEntry.Key) Then
                                'rec col name | val
                                CType(rec, Hashtable).Item(columnMap(dicEntry.Key)) = getField(row, dicEntry.Key)
                            End If
                        End If
                    End If
                Next
            Else
                'add detail fields
                For Each dicEntry In columnMap
                    If dicEntry.Key.ToString <> "" Then
                        If columnMap.ContainsKey(dicEntry.Key) Then
                            ' Detail scope also picks up the internal names validateEntity added
                            ' to the detail map.
                            If columnMapValidationDetail.ContainsValue(dicEntry.Key) Then
                                'rec col name | val
                                CType(rec, Hashtable).Item(columnMap(dicEntry.Key)) = getField(row, dicEntry.Key)
                            End If
                        End If
                    End If
                Next
            End If

            ' A key stored under a known label goes under that label's internal name; any other
            ' key keeps its own name.
            For Each dicEntry In entityKeys
                If columnTranslation.ContainsKey(dicEntry.Key) Then
                    'Replace New Vendor? ID With CompanyKey2? Column
                    CType(rec, Hashtable).Item(columnTranslation(dicEntry.Key)) = dicEntry.Value
                Else
                    CType(rec, Hashtable).Item(dicEntry.Key) = dicEntry.Value
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Renames a position-keyed record to internal column names: each key is matched to the label
    ''' mapped at that position and then to its translation. Example: rec("3") with "Email Address"
    ''' at "3" translated to "Email" becomes rtn("Email"). Only keys that are mapped positions are
    ''' carried over; entityKeys are then added under their own names.
    ''' </summary>
    Private Function translateRowColumns(ByVal row As ASObject) As ASObject
        Dim rtn As New ASObject
        Dim importColumn As DictionaryEntry
        Dim colEntry As DictionaryEntry
        Dim fieldName As String

        ' Every record key is checked against every mapped column, because columnMap only maps
        ' label to position.
        For Each importColumn In CType(row, Hashtable)
            For Each colEntry In columnMap
                If colEntry.Value = importColumn.Key Then
                    If columnTranslation.ContainsKey(colEntry.Key) Then
                        CType(rtn, Hashtable).Add(columnTranslation(colEntry.Key), importColumn.Value)
                    End If
                End If
            Next
        Next

        ' Resolved keys overwrite any translated column with the same name.
        For Each CTE As DictionaryEntry In entityKeys
            CType(rtn, Hashtable).Item(CTE.Key) = CTE.Value
        Next

        Return rtn
    End Function

    ''' <summary>
    ''' Copies one file column, looked up by its label, into a named field of the target; unmapped
    ''' labels change nothing, so an existing address keeps its value.
    ''' </summary>
    Private Sub updateSingleField(ByVal row As ASObject, ByRef dest As ASObject, ByVal fromField As String, ByRef toField As String)
        'Map& update single source field to target field  
        Try
            ' Contains checks the key, the label.
            If columnMap.Contains(fromField) Then
                CType(dest, Hashtable).Item(toField) = CType(row, Hashtable).Item(columnMap(fromField))
            End If
        Catch ex As Exception
            appendError("updateSingleField: " & ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes at the position mapped to the label, with the label itself passed to OverrideBlank as
    ''' the alternative key when no position is mapped.
    ''' </summary>
    Private Sub setField(ByVal row As ASObject, ByVal field As String, ByVal val As Object)
        CType(row, Hashtable).Item(u.OverrideBlank(columnMap(field), field)) = val
    End Sub

    ''' <summary>
    ''' Returns the value at the position mapped to the label, or "" when the label is not mapped;
    ''' the validators below rely on that "" for absent columns.
    ''' </summary>
    Private Function getField(ByVal row As ASObject, ByVal field As String) As String
        Try
            ' Contains on a Hashtable tests keys, so this checks the label.
            If columnMap.Contains(field) Then
                Return u.OverrideNull(CType(row, Hashtable).Item(columnMap(field)))
            Else
                Return ""
            End If
        Catch ex As Exception
            appendError("getField: " & ex.Message, "")
        End Try
    End Function

    ''' <summary>
    ''' An unmapped field returns blankOverride (1 by default); YES, TRUE or 1 in any case give 1
    ''' and every other value, blank included, gives 0.
    ''' </summary>
    Private Function getYesNo(ByVal row As ASObject, ByVal field As String, Optional ByVal blankOverride As Integer = 1) As Integer
        Try
            If Not columnMap.ContainsKey(field) Then
                Return blankOverride
            Else
                Dim fieldValue As String = getField(row, field).Trim.ToUpper
                ' Surrounding spaces were trimmed and the text upper-cased before this comparison.
                If fieldValue = "YES" Or fieldValue = "TRUE" Or fieldValue = "1" Then
                    Return 1
                Else
                    Return 0
                End If
            End If
        Catch ex As Exception
            appendError("getYesNo: " & ex.Message, "")
        End Try
    End Function

    ''' <summary>
    ''' An unmapped field passes. Example: "abcdef" with length 5 fails with a message naming 6
    ''' characters and the limit of 5.
    ''' </summary>
    Public Function validLength(ByVal row As ASObject, ByVal field As String, ByVal length As Long) As Boolean
        Try
            If Not columnMap.ContainsKey(field) Then
                Return True
            Else
                Dim fieldVal As String = getField(row, field)
                If fieldVal.Length > length Then
                    addRowError(row, "The value in field " & field & " is longer (" & fieldVal.Length & " characters) than the allowed value of " & length)
                    Return False
                Else
                    Return True
                End If
            End If
        Catch ex As Exception
            appendError("validLength: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Normalizes a yes/no style value in the row to 1 or 0; blank takes the default, and unmapped
    ''' fields pass untouched.
    ''' </summary>
    Private Function validBoolean(ByRef row As ASObject, ByVal field As String, Optional ByVal defaultEmptyField As Object = False) As Boolean
        ' 0 | 1 Valid
        ' Blank Valid But Val Default False = 0 | True == 1

        Try
            If Not columnMap.ContainsKey(field) Then
                Return True   'If Field Is Not Defined Then Return Valid
            Else
                Dim fieldVal As String = getField(row, field)
                If fieldVal.Length > 0 Then
                    Select Case fieldVal.ToUpper
                        ' Compared after upper-casing, so "Yes", "on" and "Checked" are accepted.
                        Case "YES", "TRUE", "ON", "1", "CHECKED"
                            setField(row, field, 1)
                            Return True
                        Case "NO", "FALSE", "OFF", "0", "UNCHECKED"
                            setField(row, field, 0)
                            Return True
                        Case Else
                            addRowError(row, "The value '" & fieldVal & "' in field " & field & " is not a valid boolean")
                            Return False
                    End Select
                Else
                    ' A blank cell becomes 1 when the default is true and 0 otherwise.
                    setField(row, field, IIf(CType(defaultEmptyField, Boolean), 1, 0))
                    Return True
                End If
            End If
        Catch ex As Exception
            appendError("validBoolean: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An unmapped or blank field passes; otherwise the value is converted with the session culture
    ''' and, when valid, written back in converted form.
    ''' </summary>
    Private Function validDate(ByVal row As ASObject, ByVal field As String) As Boolean
        Try
            If Not columnMap.ContainsKey(field) Then
                Return True
            End If
            Dim dte As String = getField(row, field)

            If dte.Length > 0 Then
                'Try To Parse Date With Given Format 
                'ParseStringToDate Returns Blank If It Can't Parse
                If Not u.ValidateDate(u.ToSystemDate(dte, , s.Culture)) Then
                    ' The original text is quoted in the message, not the converted form.
                    addRowError(row, "The value '" & dte & "' in field " & field & " is not a valid date")
                    Return False
                Else
                    ' The row keeps the converted value so later steps read one format.
                    setField(row, field, u.ToSystemDate(dte, , s.Culture))
                End If

            End If
            Return True
        Catch ex As Exception
            appendError("validDate: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Accepts time-only values: the text is parsed with the session culture and, when it forms a
    ''' date, the raw value is converted with CDate. A plain time falls on 1/1/0001 and passes,
    ''' while a value with a date part falls later and fails. Example: "10:30" passes.
    ''' </summary>
    Private Function validTime(ByVal row As ASObject, ByVal field As String) As Boolean
        Dim valid As Boolean = True
        Try
            Dim tme As String
            Dim dteValue As Date
            If Not columnMap.ContainsKey(field) Then
                Return valid
            Else
                ' An empty parse result leaves valid true, so blank or unparsable text is not
                ' reported here.
                tme = u.ParseStringToDate(getField(row, field), s.Culture)

                If tme.Length > 0 Then
                    If IsDate(tme) Then
                        dteValue = CDate(getField(row, field))
                        ' The string literal is converted to a Date for the comparison.
                        If Date.Compare(dteValue, "1/2/0001") > 0 Then
                            valid = False
                        End If
                    Else
                        valid = False
                    End If
                End If
                If Not valid Then addRowError(row, "The value '" & tme & "' in field " & field & " is not a valid time")
                Return valid
            End If
        Catch ex As Exception
            appendError("validTime: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unmapped or blank fields pass; a maxSize of 0 means no upper limit. Example: "150" with
    ''' maxSize 100 fails as too large.
    ''' </summary>
    Private Function validNumber(ByVal row As ASObject, ByVal field As String, Optional ByVal maxSize As Integer = 0) As Boolean
        Try
            If Not columnMap.ContainsKey(field) Then
                Return True
            Else
                Dim numfield As String = getField(row, field)
                If numfield.Length > 0 Then
                    If Not u.ValidateNumber(numfield) Then
                        addRowError(row, "The value '" & numfield & "' in field " & field & " is not a valid number")
                        Return False
                    End If
                    If maxSize = 0 Then
                        Return True
                    Else
                        ' The text is compared as a number with maxSize.
                        If numfield > maxSize Then
                            addRowError(row, "The value '" & numfield & "' in field " & field & " is larger than the allowed value of " & maxSize)
                            Return False
                        End If
                    End If
                End If
                Return True
            End If
        Catch ex As Exception
            appendError("validNumber: " & ex.Message, "")
        End Try
    End Function

    ''' <summary>
    ''' For a new record a missing or empty value fails; for a matched record an unmapped column is
    ''' allowed because the existing value stays.
    ''' </summary>
    Private Function required(ByVal row As ASObject, ByVal field As String) As Boolean
        Try
            ' "_updateMode" is only present after FindMatchingEntityRecord found a record.
            If CType(row, Hashtable).Item("_updateMode") And Not columnMap.ContainsKey(field) Then
                Return True
            Else
                Dim strfield As String = getField(row, field)
                If strfield.Length = 0 Then
                    addRowError(row, "The field " & field & " is required")
                    Return False
                End If
                Return True
            End If
        Catch ex As Exception
            appendError("required: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unmapped or blank fields pass; other values must pass the e-mail check.
    ''' </summary>
    Private Function validEmail(ByVal row As ASObject, ByVal field As String) As Boolean
        Try
            If Not columnMap.ContainsKey(field) Then
                Return True
            Else
                Dim eml As String = getField(row, field)
                If eml.Length > 0 Then
                    If Not u.ValidateEMail(eml) Then
                        addRowError(row, "The value '" & eml & "' in field " & field & " is not a valid email address")
                        Return False
                    End If
                    Return True
                End If
                Return True
            End If
        Catch ex As Exception
            appendError("validEmail: " & ex.Message, "")
        End Try
    End Function

    ''' <summary>
    ''' Unmapped or blank fields pass; other values must name a time zone the lookup helper knows.
    ''' </summary>
    Private Function validTimeZone(ByVal row As ASObject, ByVal field As String) As Boolean
        Try
            If Not columnMap.ContainsKey(field) Then
                Return True
            Else
                Dim tz As String = getField(row, field)
                If tz.Length > 0 Then
                    ' The lookup returns Nothing for an unknown time zone.
                    If f.TimeZone(tz) Is Nothing Then
                        addRowError(row, "The value '" & tz & "' in field " & field & " is not a valid time zone")
                        Return False
                    End If
                    Return True
                End If
                Return True
            End If

        Catch ex As Exception
            appendError("validTimeZone: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when any mapped label from position 2 up starts with the prefix, compared without
    ''' regard to case, and is longer than it. Example: "CF_Lead_Budget" counts for "CF_Lead_", a
    ''' label of just "CF_Lead_" does not. With no match the function returns False.
    ''' </summary>
    Private Function hasCF(ByVal prefix As String) As Boolean
        Dim i As Integer
        Dim sField As String
        Dim plen As Integer = prefix.Length
        prefix = prefix.ToUpper

        For i = 2 To importColumnCount
            sField = u.OverrideBlank(importColumnMap(i.ToString)).ToUpper
            If sField.Length > plen Then
                ' sField is already upper case; only the prefix is upper-cased separately.
                If Left(sField, plen).ToUpper = prefix Then
                    hasCF = True
                    Exit For
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Builds a CustomFields object for a record: an existing record's set key is used when above
    ''' 0, otherwise the entity's field set for the company or the explicit FieldSetKey. After
    ''' loading, each non-empty column whose label starts with the prefix, compared with case, fills
    ''' the field named by the rest of the label. Example: "CF_Lead_Budget" fills "Budget".
    ''' </summary>
    Private Function getCF(ByVal entity As String, ByVal prefix As String, ByRef row As ASObject, Optional ByVal CustomFieldKey As Long = 0, Optional ByVal FieldSetKey As Long = 0) As CustomFields
        Dim entry As DictionaryEntry
        Dim sField As String
        Dim sFieldCaption As String
        Dim cf As CustomFields
        Dim plen As Integer = prefix.Length

        cf = New CustomFields(s, u.GetConnectionString)
        ' A record that already has a set reads its stored values before the file values are
        ' applied.
        If CustomFieldKey > 0 Then
            cf.ObjectFieldSetKey = CustomFieldKey
        Else
            If FieldSetKey = 0 And entity.Length > 0 Then
                cf.FieldSetKey = cf.GetFieldSetKey(entity, companyKey)
            ElseIf FieldSetKey > 0 Then
                cf.FieldSetKey = FieldSetKey
            End If
        End If

        cf.GetData()
        'get column table data and populate custom field class
        For Each entry In columnMap
            sField = entry.Key.ToString
            If sField.Length > plen Then
                ' This test is case-sensitive, unlike hasCF.
                If Left(sField, plen) = prefix Then
                    If getField(row, sField).Length > 0 Then
                        cf.UpdateField(Mid(sField, plen + 1), getField(row, sField))
                    End If
                End If
            End If
        Next

        Return cf
    End Function

    ''' <summary>
    ''' Writes one custom-field set for a row and validates it. A record with an existing set key
    ''' reloads it; a new record creates a set when a field set is known and returns true when not.
    ''' Every prefixed column is then applied, empty values included, required fields and the
    ''' imported fields are checked by display type, and the set is saved.
    ''' </summary>
    Private Function validateCF(ByVal cf As CustomFields, ByVal prefix As String, ByRef row As ASObject, ByVal customFieldKey As Long) As Boolean
        Dim entry As DictionaryEntry
        Dim sField As String
        Dim sFieldCaption As String
        Dim plen As Integer = prefix.Length
        Dim dv As DataView
        Dim drv As DataRowView
        Dim fieldVal As String
        Dim restFilter As String = ""
        Dim validList As String
        Dim validCF As Boolean = True

        ' Reset first so ImportRows only links a key this call actually created.
        newCustomFieldKey = 0

        'change making custom fields in import match the form data by adding parent custom field entries if they are not there
        cf.ClearErrors()
        ' An existing set is reloaded so its stored values are the base for validation.
        If customFieldKey > 0 Then
            cf.ObjectFieldSetKey = customFieldKey
            cf.GetData()
        Else
            ' CreateNew returns the new set's key, which ImportRows may link to the record.
            If cf.FieldSetKey > 0 Then
                newCustomFieldKey = cf.CreateNew()
            Else
                Return True
            End If
        End If

        ' The view is filtered per field name to reach each imported field.
        dv = cf.DV
        'get column table data and populate custom field class
        For Each entry In columnMap
            sField = entry.Key.ToString
            'Filters to Caption so remove leading prefix
            If sField.Length > plen Then
                If Left(sField, plen) = prefix Then
                    sFieldCaption = Mid(sField, plen + 1)

                    'use plen to retrieve column named without leading prefix
                    dv.RowFilter = "FieldName = '" & sFieldCaption.Replace("'", "''") & "'"
                    ' Single quotes in the caption were doubled for the filter, for example "Rep's
                    ' Code" becomes "Rep''s Code".
                    drv = dv(0)
                    ' Empty values are applied too, so a blank cell clears a stored value.
                    fieldVal = getField(row, sField)
                    cf.UpdateField(sFieldCaption, fieldVal)

                    ' Collects every imported field name so the later checks only cover fields
                    ' present in the file.
                    If restFilter.Length > 0 Then restFilter &= " OR "
                    restFilter &= "FieldName = '" & sFieldCaption.Replace("'", "''") & "'"
                End If
            End If
        Next

        'validate that required cf fields are not empty
        dv = cf.DV

        ' Runs over every field in the set, so a required field missing from the file fails unless
        ' it already holds a value.
        For Each drv In dv
            If u.OverrideBlank(drv("FieldValue")).Length = 0 And drv("Required") = 1 Then
                addRowError(row, "The field '" & drv("Caption") & "' is required")
                validCF = False
            End If
        Next

        'refilter to the imported fields and check values by display type
        dv.RowFilter = restFilter
        ' With no prefixed columns the filter is empty and every field in the set is checked.
        For Each drv In dv
            fieldVal = u.OverrideBlank(drv("FieldValue"))

            'for now restrict all values 8000 or less
            If fieldVal.Length > 8000 Then
                ' Every field value is capped at 8000 characters.
                addRowError(row, "The field '" & drv("Caption") & "' is too long. Field values must be smaller than 8000 characters")
                validCF = False
            End If

            'Min/max for numbers and string lengths
            Select Case drv("DisplayType")
                ' Numeric and currency values must be numbers within MinSize and MaxSize. Example:
                ' MaxSize 100 and a value of 150 is too large.
                Case CustomFields.STCFDisplayType.Numeric, CustomFields.STCFDisplayType.Currency
                    If Not u.IsStringNumeric(fieldVal) And fieldVal.Length > 0 Then
                        addRowError(row, "The field '" & drv("Caption") & "' is not numeric")
                        validCF = False
                    Else
                        If fieldVal.Length > 0 Then
                            If CDbl(fieldVal) < drv("MinSize") Then
                                addRowError(row, "The field '" & drv("Caption") & "' is too small")
                                validCF = False
                            End If
                            If CDbl(fieldVal) > drv("MaxSize") Then
                                addRowError(row, "The field '" & drv("Caption") & "' is too large")
                                validCF = False
                            End If
                        End If
                    End If
                Case CustomFields.STCFDisplayType.DateFormat
                    If fieldVal.Length > 0 Then
                        If Not u.ValidateDate(fieldVal) Then
                            addRowError(row, "The field '" & drv("Caption") & "' is not a date value")
                            validCF = False
                        End If
                    End If
                Case CustomFields.STCFDisplayType.TextBox
                    If fieldVal.Length > 0 Then
                        ' For text boxes MinSize and MaxSize are character counts.
                        If fieldVal.Length < drv("MinSize") Then
                            addRowError(row, "The field '" & drv("Caption") & "' is too small")
                            validCF = False
                        End If
                        If fieldVal.Length > drv("MaxSize") Then
                            addRowError(row, "The field '" & drv("Caption") & "' is too large")
                            validCF = False
                        End If
                    End If
                Case CustomFields.STCFDisplayType.DropDown, CustomFields.STCFDisplayType.RadioButton
                    'If Valuelist Does Not Contain Current Value Error
                    validList = "|" & drv("ValueList") & "|"
                    ' Options are pipe-separated; wrapping both sides in pipes only accepts a
                    ' whole option. Example: ValueList "Red|Blue" accepts "Blue" but not "Re".
                    If fieldVal.Length > 0 And InStr(1, validList, "|" & fieldVal & "|") = 0 Then
                        addRowError(row, "The value in field '" & drv("Caption") & "' is not one of the possible options")
                        validCF = False
                    End If
                Case CustomFields.STCFDisplayType.MultiCheckbox
                    ' The file gives several checked options separated by commas, each trimmed and
                    ' checked on its own. Example: "Red, Blue" is accepted for "Red|Blue".
                    validList = "|" & drv("ValueList") & "|"
                    Dim i As Short
                    ' Split runs before the emptiness test; an empty value skips the loop.
                    Dim wordsList() As String = Split(fieldVal, ",")
                    If fieldVal.Length > 0 Then
                        For i = 0 To wordsList.Length - 1
                            If InStr(1, validList, "|" & wordsList(i).Trim() & "|") = 0 Then
                                addRowError(row, "The value in field '" & drv("Caption") & "' is not one of the possible options")
                                validCF = False
                            End If
                        Next
                    End If

            End Select
        Next

        'Add Error Text If Any Exists
        cf.Validated = validCF
        ' The set is saved even when validation failed; Validated carries the outcome.
        cf.ForceUpdate = False
        cf.UpdateDatabase()
        ' Errors raised while saving are added to the row text.
        If u.OverrideBlank(cf.ErrorString).Length > 0 Then
            addRowError(row, cf.ErrorString)
        End If

        ' The flag is returned as it stands after UpdateDatabase.
        Return cf.Validated

    End Function

    ''' <summary>
    ''' Modules are passed around as Object, so the interface is checked at run time.
    ''' </summary>
    Private Function entityModuleImplementsIValidation(ByVal entityModule As Object) As Boolean
        'If the Entity Module For The Column Import Implements IValidation Then Return True Else Return False
        If Not entityModule Is Nothing Then
            If TypeOf entityModule Is IValidation Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Makes a copy of a row keyed by internal names: "0" and "1" are kept, position keys found in
    ''' validateRowMap are renamed, other keys are dropped, and details are converted recursively.
    ''' Example: {"0":"1","3":"a@b"} with validateRowMap("3") = "Email" gives
    ''' {"0":"1","Email":"a@b"}.
    ''' </summary>
    Private Function createValidateRow(ByRef row As ASObject) As ASObject
        Dim validate As New ASObject

        'TEMP - Map Imported Columns To Internal Required Ones
        'We Need To Send Detail Ket If Details
        'Add Source Columns For Required Fields In IValidate

        For Each dicEntry As DictionaryEntry In CType(row, Hashtable)
            ' Keys are position strings, "0", "1", "details" or other row entries.
            Dim key As String = dicEntry.Key
            Dim val As String

            ' Only the flag, status and mapped positions are copied; "_updateMode" is not carried
            ' over.
            If validateRowMap.Contains(key) Or key = "0" Or key = "1" Then
                If key = "0" Or key = "1" Then
                    val = key
                Else
                    val = validateRowMap(key)
                End If
                CType(validate, Hashtable)(val) = dicEntry.Value
            End If

            'If Detail item
            If key = "details" Then
                ' Detail rows keep their order so index d in ImportParentChildRows addresses the
                ' same detail in both copies.
                Dim details As New ArrayList
                Dim i As Integer
                For i = 0 To dicEntry.Value.Length - 1
                    details.Add(createValidateRow(dicEntry.Value(i)))
                Next
                CType(validate, Hashtable)("details") = details.ToArray
            End If
        Next

        Return validate
    End Function

    ''' <summary>
    ''' Runs the module's validation for IValidation modules: v.row is set to the record, prepImport
    ''' prepares, and validateData decides. On success internal columns are copied back from v.row,
    ''' header ones onto the record and detail ones onto each detail by index. Modules without
    ''' IValidation, or a failed prepImport, give False.
    ''' </summary>
    Private Function validateEntity(ByVal ImportType As ImportType, ByRef Row As ASObject, Optional ByVal EntityModule As Object = Nothing, Optional ByVal ValidationScope As Validation.ValidationFieldScope = 0) As Boolean
        'Call Module IValidate Method If Supported

        Dim usingIValidation As Boolean = entityModuleImplementsIValidation(EntityModule)
        ' v must already have been built by the caller for the same record and scope.
        If usingIValidation Then
            v.row = Row
            ' Late-bound calls, so prepImport and validateData are resolved on the module at run
            ' time.
            If CType(EntityModule, Object).prepImport(v) Then
                Dim valid As Boolean = CType(EntityModule, Object).validateData(v)

                If valid Then
                    '** Copy Validation Internal Columns Back To Row
                    '** May Need To Copy Header; Internal Column Keys Back To Header Row & Detail Row
                    '   Example - Need To Map GLCompany Name (Orig Import File Column Label) 
                    '     To ServiceKey (Data Level Psuedo Column Name) Via columnMapValidationDetail
                    '     - Then Copy ServiceKey From V 
                    '     - To ServiceKey In Orig Data Level Column Via columnMapValidationDetail?
                    'Back Load Any Internal Columns From The V Container
                    Dim dici As Object
                    ' Values the module resolved, such as keys, are copied from v.row into the
                    ' record.
                    For Each dici In v.internalColumnsHeader
                        If u.OverrideBlank(dici.Key).Length > 0 Then
                            CType(Row, Hashtable)(dici.Key) = CType(v.row, Hashtable)(dici.Key)
                        End If
                    Next

                    Dim dicirow As Object
                    ' Detail values are copied by index, so v.row must hold the same details in
                    ' the same order.
                    For Each dicirow In v.internalColumnsDetail
                        If u.OverrideBlank(dicirow.Key).Length > 0 Then
                            If CType(Row, Hashtable).ContainsKey("details") Then
                                For i As Object = 0 To CType(Row, Hashtable)("details").Length - 1
                                    CType(Row, Hashtable)("details")(i)(dicirow.Key) = CType(v.row, Hashtable)("details")(i)(dicirow.Key)
                                    ' A detail name added here makes the next detail-scope
                                    ' updateFields call copy that column into the record.
                                    If Not columnMapValidationDetail.ContainsKey(dicirow.Key) Then
                                        'Add a dummy value so that column will be looped over in updateFields function
                                        columnMapValidationDetail.Add(dicirow.Key, dicirow.Key)
                                    End If
                                Next
                            End If
                        End If
                    Next

                    Return True
                Else
                    Return False 'Had invalid data
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Edits the first existing address whose AddressName equals addrTargetName; when none matches,
    ''' an empty object is passed and updateAddress builds a new one. Example: "Company" columns
    ''' update the address named "Main Address".
    ''' </summary>
    Private Sub updateExistingAddr(ByRef req As RemoteObjectRequest, ByRef row As ASObject, ByVal addrType As String, ByRef addrList As Array, ByVal addrTargetName As String)
        Dim j As Integer
        Dim addr As ASObject
        Dim addrobj As New ASObject
        For j = 0 To addrList.Length - 1

            addr = addrList(j)

            ' Address names are compared exactly.
            If CType(addr, Hashtable).Item("AddressName") = addrTargetName Then
                addrobj = addr
                Exit For
            End If
        Next

        ' The matched object is edited in place.
        updateAddress(req, addrobj, row, addrType)

    End Sub

    ''' <summary>
    ''' Attaches one address of the given kind to the request, but only when at least one of its
    ''' seven columns is mapped: an update flag parameter is set, a new address gets AddressKey 0
    ''' and the kind as its name, mapped fields are copied, and the address is added under the
    ''' kind's parameter name.
    ''' </summary>
    Private Sub updateAddress(ByRef req As RemoteObjectRequest, ByRef addr As ASObject, ByRef row As ASObject, ByVal addrType As String)
        Dim bFieldValueFound As Boolean

        'Translate Import File Columns Params To Entity In ImportSetup
        'QA Issue - If User Adds Addresses But Does Not Import Company & Contact Records Import Will Fail
        If columnMap.ContainsKey(addrType & " Address 1") Or
        columnMap.ContainsKey(addrType & " Address 2") Or
        columnMap.ContainsKey(addrType & " Address 3") Or
        columnMap.ContainsKey(addrType & " City") Or
        columnMap.ContainsKey(addrType & " State") Or
        columnMap.ContainsKey(addrType & " Postal Code") Or
        columnMap.ContainsKey(addrType & " Country") Then
            ' "Business" and "Personal Work" share the business flag and address parameter.
            Select Case addrType
                Case "Personal Work", "Business"
                    req.addParam("updateBusiness", True)
                Case "Company"
                    req.addParam("updateCompany", True)
                Case "Home"
                    req.addParam("updateHome", True)
                Case "Other"
                    req.addParam("updateOther", True)
            End Select

            ' An address without AddressKey is new; key 0 and the kind as name mark it for insert.
            If Not CType(addr, Hashtable).ContainsKey("AddressKey") Then
                CType(addr, Hashtable).Add("AddressKey", 0)
                CType(addr, Hashtable).Add("AddressName", addrType)
            End If

            ' Only mapped columns are copied; other fields keep the existing address values.
            updateSingleField(row, addr, addrType & " Address 1", "Address1")
            updateSingleField(row, addr, addrType & " Address 2", "Address2")
            updateSingleField(row, addr, addrType & " Address 3", "Address3")

            updateSingleField(row, addr, addrType & " City", "City")
            updateSingleField(row, addr, addrType & " State", "State")
            updateSingleField(row, addr, addrType & " Postal Code", "PostalCode")
            updateSingleField(row, addr, addrType & " Country", "Country")

            ' Kinds other than the four listed get no parameter.
            Select Case addrType
                Case "Personal Work", "Business"
                    req.addParam("businessAddress", addr)
                Case "Company"
                    req.addParam("companyAddress", addr)
                Case "Home"
                    req.addParam("homeAddress", addr)
                Case "Other"
                    req.addParam("otherAddress", addr)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Appends a message to the row's status text. Example: "A" then "B" gives "A, B".
    ''' </summary>
    Private Sub addRowError(ByRef row As ASObject, ByVal err As String)
        If u.OverrideBlank(CType(row, Hashtable)("1")).Length > 0 Then
            CType(row, Hashtable)("1") &= ", " & err
        Else
            CType(row, Hashtable)("1") = err
        End If
    End Sub

    ''' <summary>
    ''' Records a message both with the remote handler, so the caller sees it, and in the helper's
    ''' error list, which parseFile checks; nothing is recorded when there is no handler.
    ''' </summary>
    Private Sub appendError(ByVal message As String, Optional ByVal entity As String = "", Optional ByVal rowindex As Long = 0, Optional ByVal errorType As String = "")
        'changed import to add message errors the way we do everything else with adding an exception to the errors hashtable
        'also need to alpine, .net caller side after response from this method can check and return response error instead of throwing
        'we are losing call stack data when exception is trapped then rethown in remote object caller
        'exception is only build if you throw it, non thrown error do not include call stack information
        If Not remoteObjectHandler Is Nothing Then
            ' The entity, row index and type travel with the message to the handler only.
            remoteObjectHandler.appendError(message, entity, rowindex, errorType)
            u.ErrorAdd(message)
        End If
    End Sub

#Region " Selector Functions "
    Private Enum ValidateType
        Numeric = 1
        DateTime = 2
        YesNo = 3
    End Enum

    ''' <summary>
    ''' Used by GetEntityKey: only HeaderOnly changes its result; AllFields and DetailOnly both give
    ''' the detail key.
    ''' </summary>
    Private Enum ValidationScope
        AllFields = 0
        HeaderOnly = 1
        DetailOnly = 2
    End Enum

    ''' <summary>
    ''' Picks which name variant GetEntity, GetCFPrefix and GetCFKeyFieldName return: custom-field
    ''' set names, getData table names or the update parameter name.
    ''' </summary>
    Private Enum EntityUsage
        Unspecified = 0
        CustomFields = 1
        GetData = 2
        Update = 3
        CustomFieldsHeader = 4
        CustomFieldsDetail = 5
        CustomFields2 = 6
        CustomFields3 = 7
    End Enum

    ''' <summary>
    ''' Returns the entity name a type uses for one purpose: custom-field set lookup, the table in a
    ''' getData response, or the parameter name a save expects. Types or usages with no case give
    ''' "". Example: Companies give "Company" for custom fields and "tCompany" otherwise.
    ''' </summary>
    Private Function GetEntity(ByVal ImportType As ImportType, Optional ByVal EntityUseage As EntityUsage = EntityUsage.Unspecified) As String
        Select Case ImportType
            Case ImportType.Contacts
                Select Case EntityUseage
                    Case EntityUsage.Update
                        Return "contact"
                    Case Else
                        Return "Contact"
                End Select
            ' Opportunities share the lead custom-field set.
            Case ImportType.Opportunities
                Select Case EntityUseage
                    Case EntityUsage.CustomFields
                        Return "Lead"
                    Case EntityUsage.Update
                        Return "opportunity"
                    Case Else
                        Return "Opportunity"
                End Select
            ' Item types read "table" from getData and use "Item" for everything else.
            Case ImportType.PurchaseItems, ImportType.BroadcastItems, ImportType.ExpenseReportItems, ImportType.PrintItems
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case Else
                        Return "Item"
                End Select
            Case ImportType.BillingItems
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case Else
                        Return "WorkTypeName"
                End Select
            ' Projects have no detail custom fields; "NotSupported" names no real set.
            Case ImportType.Projects
                Select Case EntityUseage
                    Case EntityUsage.CustomFields, EntityUsage.CustomFieldsHeader
                        Return "Project"
                    Case EntityUsage.CustomFieldsDetail
                        Return "NotSupported"
                    Case EntityUsage.GetData
                        Return "tProject"
                    Case Else
                        Return "project"
                End Select
            Case ImportType.GLAccounts
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case Else
                        Return "GLAccount"
                End Select
            Case ImportType.GLCompanies
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "GLCompanyName"
                    Case Else
                        Return "GLCompany"
                End Select
            Case ImportType.TimeSheets
                Return "timeEntry"
            Case ImportType.GLClasses
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "GLClass"
                End Select
            Case ImportType.Departments
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "Department"
                End Select
            Case ImportType.Teams
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "Team"
                End Select
            Case ImportType.Offices
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "Office"
                End Select
            Case ImportType.SalesTax
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "SalesTax"
                End Select
            Case ImportType.ProjectStatus
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "ProjectStatus"
                End Select
            Case ImportType.ProjectBillingStatus
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "ProjectBillingStatus"
                End Select
            Case ImportType.PaymentTerms
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "TermsDescription"
                End Select
            Case ImportType.ProjectTypes
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "ProjectType"
                End Select
            Case ImportType.MiscProjectCosts
                Return "misccost"
            Case ImportType.Employees
                Select Case EntityUseage
                    Case EntityUsage.CustomFields
                        Return "Employees"
                    Case Else
                        Return "user"
                End Select
            Case ImportType.JournalEntries
                Return "JournalEntry"
            Case ImportType.Companies
                Select Case EntityUseage
                    Case EntityUsage.CustomFields
                        Return "Company"
                    Case Else
                        Return "tCompany"
                End Select
            Case ImportType.Activities
                Select Case EntityUseage
                    Case EntityUsage.CustomFields
                        Return "Activity"
                    Case Else
                        Return "activity"
                End Select
            Case ImportType.Services
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case Else
                        Return "services"
                End Select
            ' Purchase and insertion orders only name their header and detail custom-field sets.
            Case ImportType.PurchaseOrders, ImportType.InsertionOrders
                Select Case EntityUseage
                    Case EntityUsage.CustomFieldsHeader
                        Return "PO_Header"
                    Case EntityUsage.CustomFieldsDetail
                        Return "PO_Detail"
                End Select
            ' Leads carry three sets: their own, a company one and a contact one.
            Case ImportType.Leads
                Select Case EntityUseage
                    Case EntityUsage.CustomFields
                        Return "Lead"
                    Case EntityUsage.CustomFields2
                        'Matches Company Table
                        Return "Company"
                    Case EntityUsage.CustomFields3
                        'Matches Contact Table
                        Return "Contact"
                    Case Else
                        Return "lead"
                End Select
            Case ImportType.CreditCardCharges
                Return "header"
            Case ImportType.CreditCardTransactions
                Return "CreditCardTrans"
            Case ImportType.MediaMarkets
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "MediaMarket"
                End Select
            Case ImportType.CompanyTypes
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "CompanyType"
                End Select
            Case ImportType.BillingGroups
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "billingGroup"
                End Select
            Case ImportType.Titles
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case Else
                        Return "TitleName"
                End Select
        End Select

        ' Reached by types not listed and by inner selects with no matching usage.
        Return ""
    End Function

    ''' <summary>
    ''' Returns the key column name of a type's records; parent/child types give the header key for
    ''' HeaderOnly and the detail key otherwise. Types not listed use "LineKey".
    ''' </summary>
    Private Function GetEntityKey(ByVal ImportType As ImportType, Optional ByVal Scope As ValidationScope = ValidationScope.AllFields) As String
        Select Case ImportType
            Case ImportType.Opportunities
                Return ("LeadKey")
            Case ImportType.SalesTax
                Return ("SalesTaxKey")
            Case ImportType.Services
                Return ("ServiceKey")
            Case ImportType.PurchaseItems, ImportType.ExpenseReportItems, ImportType.BroadcastItems, ImportType.PrintItems
                Return ("ItemKey")
            Case ImportType.BillingItems
                Return ("WorkTypeKey")
            Case ImportType.Projects
                Return ("ProjectKey")
            Case ImportType.GLAccounts
                Return "GLAccountKey"
            Case ImportType.GLCompanies
                Return ("GLCompanyKey")
            Case ImportType.GLClasses
                Return ("ClassKey")
            Case ImportType.Departments
                Return ("DepartmentKey")
            Case ImportType.Teams
                Return ("TeamKey")
            Case ImportType.Offices
                Return ("OfficeKey")
            Case ImportType.ProjectStatus
                Return ("ProjectStatusKey")
            Case ImportType.ProjectBillingStatus
                Return ("ProjectBillingStatusKey")
            Case ImportType.ProjectTypes
                Return ("ProjectTypeKey")
            Case ImportType.PaymentTerms
                Return ("PaymentTermsKey")
            Case ImportType.TimeSheets
                Return ("TimeKey")
            Case ImportType.MiscProjectCosts
                Return ("MiscCostKey")
            Case ImportType.Contacts, ImportType.Employees
                Return "UserKey"
            Case ImportType.JournalEntries
                ' ImportParentChildRows always asks with DetailOnly, so detail names are the ones
                ' used for temporary keys.
                If Scope = ValidationScope.HeaderOnly Then
                    Return "JournalEntryKey"
                Else
                    Return "JournalEntryDetailKey"
                End If
            Case ImportType.Companies
                Return "CompanyKey"
            Case ImportType.ClientPayments
                If Scope = ValidationScope.HeaderOnly Then
                    Return "CheckKey"
                Else
                    Return "CheckApplKey"
                End If
            Case ImportType.PurchaseOrders, ImportType.InsertionOrders
                If Scope = ValidationScope.HeaderOnly Then
                    Return "PurchaseOrderKey"
                Else
                    Return "PurchaseOrderDetailKey"
                End If
            Case ImportType.CompanyTypes
                Return "CompanyTypeKey"
            Case ImportType.BillingGroups
                Return "BillingGroupKey"
            Case ImportType.Titles
                Return "TitleKey"
            ' Default key name for types without their own entry.
            Case Else
                Return "LineKey"
        End Select
    End Function

    ''' <summary>
    ''' Pairs with GetAliasEntityID: this gives the request parameter name, the other the file
    ''' column label supplying its value. Example: GLAccounts send "AccountNumber" from the "Account
    ''' Number" column.
    ''' </summary>
    Private Function GetEntityID(ByVal ImportType As ImportType) As String
        Select Case ImportType
            Case ImportType.SalesTax
                Return ("SalesTaxID")
            Case ImportType.Services
                Return ("ServiceCode")
            Case ImportType.PurchaseItems, ImportType.ExpenseReportItems, ImportType.BroadcastItems, ImportType.PrintItems
                Return ("ItemID")
            Case ImportType.BillingItems
                Return ("WorkTypeID")
            Case ImportType.Projects
                Return ("ProjectNumber")
            Case ImportType.GLAccounts
                Return ("AccountNumber")
            Case ImportType.GLCompanies
                Return ("GLCompanyID")
            Case ImportType.GLClasses
                Return ("ClassID")
            Case ImportType.Departments
                Return ("DepartmentName")
            Case ImportType.Teams
                Return ("TeamName")
            Case ImportType.Offices
                Return ("OfficeID")
            Case ImportType.PaymentTerms
                Return ("TermsDescription")
            Case ImportType.ProjectStatus
                Return ("ProjectStatusID")
            Case ImportType.ProjectBillingStatus
                Return ("ProjectBillingStatusID")
            Case ImportType.ProjectTypes
                Return ("ProjectTypeName")
            Case ImportType.Contacts, ImportType.Employees
                Return "UserID"
            Case ImportType.CompanyTypes
                Return "CompanyTypeName"
            Case ImportType.BillingGroups
                Return "BillingGroupID"
            Case ImportType.Titles
                Return "TitleID"
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' These labels must equal the importMap labels the caller mapped, or getField returns "" and
    ''' no record matches.
    ''' </summary>
    Private Function GetAliasEntityID(ByVal ImportType As ImportType) As String
        Select Case ImportType
            Case ImportType.SalesTax
                Return ("Sales Tax ID")
            Case ImportType.Services
                Return ("Service Code")
            Case ImportType.PurchaseItems, ImportType.ExpenseReportItems, ImportType.BroadcastItems, ImportType.PrintItems
                Return ("Item ID")
            Case ImportType.BillingItems
                Return ("ID")
            Case ImportType.Projects
                Return ("Project Number")
            Case ImportType.GLAccounts
                Return ("Account Number")
            Case ImportType.GLCompanies
                Return ("GL Company ID")
            Case ImportType.GLClasses
                Return ("Class ID")
            Case ImportType.Departments
                Return ("Department Name")
            Case ImportType.Teams
                Return ("Team Name")
            Case ImportType.Offices
                Return ("Office ID")
            Case ImportType.PaymentTerms
                Return ("Payment Term")
            ' Both status types read the same "Status ID" column.
            Case ImportType.ProjectStatus, ImportType.ProjectBillingStatus
                Return ("Status ID")
            Case ImportType.ProjectTypes
                Return ("Project Type")
            Case ImportType.Contacts, ImportType.Employees
                Return "User ID"
            Case ImportType.BillingGroups
                Return "Billing Group ID"
            Case ImportType.Titles
                Return "ID"
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' Returns the label prefix marking custom-field columns for a type and usage. Example: Leads
    ''' give "CF_Lead_", "CF_Company_" and "CF_Contact_" for the three sets; unlisted types use
    ''' "CF_".
    ''' </summary>
    Private Function GetCFPrefix(ByVal ImportType As ImportType, Optional ByVal Scope As EntityUsage = EntityUsage.CustomFieldsDetail) As String
        Select Case ImportType
            ' Only these three usages are listed for opportunities and leads.
            Case ImportType.Opportunities, ImportType.Leads
                Select Case Scope
                    Case EntityUsage.CustomFields
                        Return "CF_Lead_"
                    Case EntityUsage.CustomFields2
                        Return "CF_Company_"
                    Case EntityUsage.CustomFields3
                        Return "CF_Contact_"
                End Select
            Case ImportType.Activities
                Return "CF_Activity_"
            Case ImportType.Contacts
                Return "CF_Contact_"
            ' Project detail columns get a prefix that names no supported set.
            Case ImportType.Projects
                If Scope = EntityUsage.CustomFieldsHeader Then
                    Return "CF_Project_"
                Else
                    Return "CF_NOT_SUPPORTED_"
                End If
            Case ImportType.Employees
                Return "CF_Employees_"
            Case ImportType.Companies
                Return "CF_Company_"
            Case ImportType.PurchaseOrders, ImportType.InsertionOrders
                If Scope = EntityUsage.CustomFieldsHeader Then
                    Return "CF_PO_Header_"
                Else
                    Return "CF_PO_Detail_"
                End If
            ' Every type not listed shares the generic prefix.
            Case Else
                Return "CF_"
        End Select
    End Function

    ''' <summary>
    ''' Returns the column on an existing record that holds the custom-field set key. Leads keep
    ''' three separate keys; every other type uses "CustomFieldKey" whatever the usage, so the three
    ''' passes in ImportRows read the same key for them.
    ''' </summary>
    Private Function GetCFKeyFieldName(ByVal ImportType As ImportType, Optional ByVal Scope As EntityUsage = EntityUsage.CustomFieldsDetail) As String
        Select Case ImportType
            Case ImportType.Leads
                Select Case Scope
                    Case EntityUsage.CustomFields
                        Return "OppCustomFieldKey"
                    Case EntityUsage.CustomFields2
                        Return "CompanyCustomFieldKey"
                    Case EntityUsage.CustomFields3
                        Return "UserCustomFieldKey"
                End Select
            Case Else
                Return "CustomFieldKey"
        End Select
    End Function
#End Region

End Class
End Namespace
