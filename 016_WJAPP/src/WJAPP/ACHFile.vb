' Builds a NACHA-style ACH payment file as fixed-width 94-character records: file header, one
' batch header, one detail entry per payment row, an optional offsetting balance entry, batch
' control, file control, then filler rows up to a multiple of ten lines. The constructor reads the
' options, works out the effective entry date, and registers the six record layouts with the
' FixedWidthReport base through addRecordType and addField. loadData then builds one keyed
' ASObject per record, accumulating counts, hash and amount totals across the detail loop. It
' emits rows with addRow in file order, so the layouts must be registered before loadData runs.
Imports System.Text
Imports GALTEVIO.Framework.Converters
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP
Public Class ACHFile
    Inherits GALTEVIO.Reports.Framework.FixedWidthReport

#Region "Properties"
    ''' <summary>
    ''' Origin and destination values come from options and extendedOptions; an empty destination ID
    ''' or name makes its header field fall back to a row key instead.
    ''' </summary>
    Private originID As String
    Private originName As String
    Private destinationID As String
    Private destinationName As String

    ''' <summary>
    ''' Effective entry date for the batch: the next day, moved forward past a weekend.
    ''' </summary>
    Private tomorrow As Date
    ''' <summary>
    ''' When set, the file header reference code is written as zeros instead of the PaymentKey.
    ''' </summary>
    Private blankFileReference As Boolean
    ''' <summary>
    ''' Allows a Saturday effective date; a Sunday is always moved to Monday.
    ''' </summary>
    Private saturdayBusiness As Boolean
    ''' <summary>
    ''' NACHA default service code 200 (mixed debits and credits); it becomes 220 when unbalanced,
    ''' and a "B" customization can override either.
    ''' </summary>
    Private batchServiceCode As String = "200"
    ''' <summary>
    ''' Default detail transaction code 22 (checking credit); savings rows get 32 in loadData
    ''' instead.
    ''' </summary>
    Private detailTransactionCode As String = "22"
    ''' <summary>
    ''' Transaction code for the offsetting balance entry; the default 27 is a checking debit.
    ''' </summary>
    Private balanceTransactionCode As String = "27"
    Private companyDiscretionaryData As String = ""
    ''' <summary>
    ''' Suppresses debit totals and the balance entry; loadData also honours the ACHUnbalanced
    ''' column of the first row.
    ''' </summary>
    Private unbalanced As Boolean
    ''' <summary>
    ''' Underscore-separated codes such as "B225_D27"; the first letter picks the setting and the
    ''' rest is its value.
    ''' </summary>
    Private overrideCustomizations As String() = {}
    Private textFormat As GALTEVIO.Reports.Framework.FixedWidthReport.DataFormat
    Private idAlignment As GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment
    Private useAlternateOrigin As Boolean

    ''' <summary>
    ''' Starts empty so the alternate-origin lookups below still have an object to read when no
    ''' extendedOptions are passed.
    ''' </summary>
    Private extendedOptions As New ASObject()
#End Region

#Region "Constructor/s"
    ''' <summary>
    ''' Reads options into the fields, then defines every field of record types 1 to 6 by column
    ''' range. In each addField call the fifth argument marks whether the value is a key looked up
    ''' in the row object given to addRow (True) or a literal written as-is (False).
    ''' </summary>
    Public Sub New(reportName As String, companyKey As Long, userKey As Long, Optional ByRef response As ASObject = Nothing,
                   Optional fileExtension As String = "txt", Optional options As ASObject = Nothing)

        MyBase.New(reportName, companyKey, userKey, response, fileExtension)

        If options Is Nothing Then
            options = New ASObject()
        End If

        ' extendedOptions arrives as serialized text and is turned into an ASObject by
        ' WJsonSerializer.
        If options.ContainsKey("extendedOptions") Then
            Dim wjSerializer As New WJsonSerializer()
            extendedOptions = wjSerializer.DeserializeObject(options("extendedOptions"))
        End If


        tomorrow = DateAdd(DateInterval.Day, 1, Today)
        textFormat = IIf(u.OverrideBlank(options("allCaps"), False, ""), GALTEVIO.Reports.Framework.FixedWidthReport.DataFormat.ALL_CAPS,
                         GALTEVIO.Reports.Framework.FixedWidthReport.DataFormat.none)
        idAlignment = u.OverrideBlank(options("idAlignment"), CInt(GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right), "")

        ' An alternate origin ID is written literally; without one, options("originID") is used as
        ' a key, so it must name one of the header keys set in loadData.
        useAlternateOrigin = u.OverrideBlank(options("alternateFileOriginID")).Length > 0
        originID = u.OverrideBlank(options("alternateFileOriginID"), options("originID"))
        originName = u.OverrideBlank(extendedOptions("ACHAlternateFileOriginName"))

        destinationID = u.OverrideBlank(extendedOptions("ACHAlternateFileDestinationID"))
        destinationName = u.OverrideBlank(extendedOptions("ACHAlternateFileDestinationName"))

        blankFileReference = u.OverrideBlank(options("blankFileReference"), False, "")
        saturdayBusiness = u.OverrideBlank(options("saturdayBusiness"), False, "")
        companyDiscretionaryData = u.OverrideBlank(options("companyDiscretionaryData"))
        unbalanced = u.OverrideBlank(options("unbalanced"), False, "")
        ' This service code follows the unbalanced option. No balancing entry is written when this
        ' option or the ACHUnbalanced column in loadData is set.
        If unbalanced Then batchServiceCode = "220"

        ' This runs after the unbalanced check, so a "B" code replaces the 220 service code too.
        If u.OverrideBlank(options("overrideCustomization")).Length Then
            overrideCustomizations = u.OverrideBlank(options("overrideCustomization")).Split("_")
        End If

        Dim bankAccountType As String = u.OverrideBlank(options("bankAccountType"), "Checking")

        For Each o As String In overrideCustomizations
            Select Case (o.Substring(0, 1)).ToUpper
                Case "B"
                    batchServiceCode = o.Substring(1)
                Case "D"
                    detailTransactionCode = o.Substring(1)
                Case "F"
                    balanceTransactionCode = o.Substring(1)
            End Select
        Next

        ' Example: run on a Friday, tomorrow is Saturday, which becomes Monday (+2) unless
        ' saturdayBusiness; run on a Saturday, tomorrow is Sunday, which becomes Monday (+1).
        ' Holidays are not considered.
        Select Case tomorrow.DayOfWeek
            Case DayOfWeek.Sunday
                tomorrow = DateAdd(DateInterval.Day, 1, tomorrow)
            Case DayOfWeek.Saturday
                If Not saturdayBusiness Then
                    tomorrow = DateAdd(DateInterval.Day, 2, tomorrow)
                End If
        End Select

        ' Record type numbers used by addField and addRow; type 6 is the "9"-filled padding line.
        addRecordType(1, "File Header", 0)
        addRecordType(2, "Batch Header", 0)
        addRecordType(3, "Detail", 0)
        addRecordType(4, "Batch Control", 0)
        addRecordType(5, "File Control", 0)
        addRecordType(6, "BLOCK", 0)

        'FILE HEADER


        addField(1, 1, "Record type code", True, False, "1", 1)
        addField(2, 3, "Priority code", True, False, "01", 1)
        ' With no alternate destination ID, the field is looked up as "BankRoutingNumber", which
        ' loadData fills from the first row's OBankRoutingNumber.
        addField(4, 13, "Immediate destination", True, destinationID.Length = 0, IIf(destinationID.Length > 0, destinationID, "BankRoutingNumber"), 1, "", idAlignment)
        addField(14, 23, "Immediate origin", True, Not useAlternateOrigin, originID, 1, "", idAlignment)
        addField(24, 29, "File creation date", True, False, Today, 1, "", GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Left, GALTEVIO.Reports.Framework.FixedWidthReport.DataFormat.DATE_YYMMDD)
        addField(30, 33, "File creation time", True, False, DateTime.Now, 1, "", GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Left, GALTEVIO.Reports.Framework.FixedWidthReport.DataFormat.TIME_HHMM)
        addField(34, 34, "File ID modifier", True, False, "A", 1)
        ' Record size 094 and blocking factor 10 match the 94-column layouts below and the
        ' ten-line padding in loadData.
        addField(35, 37, "Record size", True, False, "094", 1)
        addField(38, 39, "Blocking factor", True, False, "10", 1)
        addField(40, 40, "Format code", True, False, "1", 1)
        addField(41, 63, "Immediate destination name", True, destinationName.Length = 0, IIf(destinationName.Length > 0, destinationName, "FIName"), 1, "", GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Left, textFormat)
        addField(64, 86, "Immediate origin name", True, originName.Length = 0, IIf(originName.Length > 0, originName, "CompanyName"), 1, "", GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Left, textFormat)
        If blankFileReference Then
            ' Empty literal padded with "0" on the right alignment, giving eight zeros in columns
            ' 87-94.
            addField(87, 94, "Reference code", False, False, "", 1, "0", GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right)
        Else
            addField(87, 94, "Reference code", False, True, "PaymentKey", 1, "", GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right)
        End If

        'BATCH HEADER
        addField(1, 1, "Record type code", True, False, "5", 2)
        ' The batch header and batch control share batchServiceCode, so both always carry the same
        ' service code.
        addField(2, 4, "Service code", True, False, batchServiceCode, 2)
        addField(5, 20, "Company name", True, True, "CompanyName", 2, "", GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Left, textFormat)
        addField(21, 40, "Company discretionary data", False, False, companyDiscretionaryData, 2, "", GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Left, textFormat)
        addField(41, 50, "Company identification", True, True, "ACHID", 2)
        addField(51, 53, "Standard entry class code", True, False, "CCD", 2)
        addField(54, 63, "Company entry description", False, False, "ACH Payment", 2, "", GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Left, textFormat)
        addField(64, 69, "Company descriptive date", True, False, Today, 2, "", GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Left, GALTEVIO.Reports.Framework.FixedWidthReport.DataFormat.DATE_YYMMDD)
        ' Uses the weekend-adjusted date computed above, while the descriptive date is today.
        addField(70, 75, "Effective entry date", True, False, tomorrow, 2, "", GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Left, GALTEVIO.Reports.Framework.FixedWidthReport.DataFormat.DATE_YYMMDD)
        addField(76, 78, "Settlement date", False, False, "", 2)
        addField(79, 79, "Originator status code", True, False, "1", 2)
        addField(80, 87, "ODFI identification", True, True, "BankRoutingNumber", 2)
        addField(88, 94, "Batch number", True, True, "BatchNumber", 2, 0, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right)

        'DETAIL RECORD
        addField(1, 1, "Record type code", True, False, "6", 3)
        ' TransactionCode, BankRoutingNumber, BankAccountNumber and TraceNumber are set on each
        ' detail object in loadData; the other keys come from the payment row's own columns.
        addField(2, 3, "Transaction code", True, True, "TransactionCode", 3)
        addField(4, 12, "RDFI identification", True, True, "BankRoutingNumber", 3)
        addField(13, 29, "DFI account number", True, True, "BankAccountNumber", 3)
        addField(30, 39, "Amount", True, True, "PaymentAmount", 3, 0, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right, GALTEVIO.Reports.Framework.FixedWidthReport.DataFormat.NUMERIC_ONLY)
        addField(40, 54, "Individual identification number", True, True, "VendorKey", 3, 0, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right)
        addField(55, 76, "Individual name", True, True, "VendorName", 3, "", GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Left, textFormat)
        addField(77, 78, "Discretionary data", False, False, "", 3, "", GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Left, textFormat)
        addField(79, 79, "Addenda record indicator", True, False, "0", 3)
        ' Trace number is the OBankRoutingNumber value followed by the sequential TraceNumber,
        ' right-aligned in seven columns.
        addField(80, 87, "Trace Number A", True, True, "OBankRoutingNumber", 3)
        addField(88, 94, "Trace number B", True, True, "TraceNumber", 3, 0, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right)


        ' BATCH  CONTROL
        addField(1, 1, "Record type code", True, False, "8", 4)
        addField(2, 4, "Service code", True, False, batchServiceCode, 4)
        addField(5, 10, "Entry count", True, True, "EntryCount", 4, 0, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right)
        ' EntryHash is accumulated in loadData from the first eight digits of each entry's routing
        ' number.
        addField(11, 20, "Entry hash", True, True, "EntryHash", 4, 0, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right)
        addField(21, 32, "Total debit entry dollar amount", True, True, "DebitAmountSum", 4, 0, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right, GALTEVIO.Reports.Framework.FixedWidthReport.DataFormat.NUMERIC_ONLY)
        addField(33, 44, "Total credit entry dollar amount", True, True, "CreditAmountSum", 4, 0, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right, GALTEVIO.Reports.Framework.FixedWidthReport.DataFormat.NUMERIC_ONLY)
        addField(45, 54, "Company identification", True, True, "ACHID", 4)
        addField(55, 73, "Message authentication code", False, False, "", 4)
        addField(74, 79, "Reserved", False, False, "", 4)
        addField(80, 87, "ODFI identification", True, True, "BankRoutingNumber", 4)
        addField(88, 94, "Batch number", True, True, "BatchNumber", 4, 0, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right)

        'I REALLY HOPE WE NEVER HAVE TO DEAL WITH RECORD TYPE 7

        'FILE CONTROL RECORD
        addField(1, 1, "Record type code", True, False, "9", 5)
        addField(2, 7, "Batch count", True, True, "BatchCount", 5, 0, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right)
        ' BlockCount is the number of ten-line blocks, set in loadData after the filler count is
        ' known.
        addField(8, 13, "Block count", True, True, "BlockCount", 5, 0, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right)
        addField(14, 21, "Entry count", True, True, "EntryCount", 5, 0, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right)
        addField(22, 31, "Entry hash", True, True, "EntryHash", 5, 0, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right)
        addField(32, 43, "Total debit entry dollar amount in file", True, True, "DebitAmountSum", 5, 0, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right, GALTEVIO.Reports.Framework.FixedWidthReport.DataFormat.NUMERIC_ONLY)
        addField(44, 55, "Total credit entry dollar amount in file", True, True, "CreditAmountSum", 5, 0, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right, GALTEVIO.Reports.Framework.FixedWidthReport.DataFormat.NUMERIC_ONLY)
        addField(56, 94, "Reserved", False, False, "", 5)

        'BLOCK
        addField(1, 94, "Block", False, False, "", 6, "9")

    End Sub

#End Region

    ''' <summary>
    ''' Writes the whole file from records, where every row is one payment and the first row also
    ''' supplies company-level values (origin bank, ACHID, batch number, PaymentKey, ACHUnbalanced).
    ''' On an invalid routing number it appends an error and returns before writing the control
    ''' records. Any exception, including an empty table at Rows(0), ends in one generic error.
    ''' </summary>
    Public Overrides Sub loadData(records As DataTable)

        Try
            Dim header As New ASObject()
            Dim batchHeader As New ASObject()
            Dim batchControl As New ASObject()
            Dim fileControl As New ASObject()
            Dim companyInfo As DataRow = records.Rows(0)
            ' Counts entries written so far and doubles as each entry's sequence number.
            Dim traceNumber As Integer = 0
            Dim remainder As Integer = 0
            Dim lineNum As Integer = 0

            ' Output is rebuilt from scratch on each call, so calling loadData twice does not
            ' append to an earlier file.
            Me.fileContent = New StringBuilder()

            header.Add("BankRoutingNumber", companyInfo("OBankRoutingNumber"))
            header.Add("ACHID", companyInfo("ACHID"))
            header.Add("FIName", companyInfo("FIName"))
            header.Add("CompanyName", companyInfo("CompanyName"))
            header.Add("PaymentKey", companyInfo("PaymentKey"))

            batchHeader.Add("ACHID", companyInfo("ACHID"))
            batchHeader.Add("BankRoutingNumber", companyInfo("OBankRoutingNumber"))
            batchHeader.Add("BatchNumber", companyInfo("BatchNumber"))
            batchHeader.Add("CompanyName", companyInfo("CompanyName"))

            ' Running totals shared by the detail loop and the balance entry; the same sums are
            ' kept separately for the batch and the file, which match because there is one batch.
            batchControl.Add("EntryCount", 0)
            batchControl.Add("EntryHash", 0)
            batchControl.Add("DebitAmountSum", 0)
            batchControl.Add("CreditAmountSum", 0)
            batchControl.Add("ACHID", companyInfo("ACHID"))
            batchControl.Add("BatchNumber", companyInfo("BatchNumber"))
            batchControl.Add("BankRoutingNumber", companyInfo("OBankRoutingNumber"))

            ' Only one batch is ever written, so the batch count is fixed at 1.
            fileControl.Add("BatchCount", 1)
            fileControl.Add("BlockCount", 0)
            fileControl.Add("EntryCount", 0)
            fileControl.Add("EntryHash", 0)
            fileControl.Add("DebitAmountSum", 0)
            fileControl.Add("CreditAmountSum", 0)

            ' Header rows go out first; the control rows are added only after the loop has filled
            ' their totals.
            MyBase.addRow(1, header)
            MyBase.addRow(2, batchHeader)

            For Each dr As DataRow In records.Rows
                Dim detail As New ASObject
                traceNumber += 1
                detail = u.getASObjectFromDataRow(dr, False)
                ' Savings accounts get 32; every other account type gets detailTransactionCode.
                If u.OverrideBlank(dr("bankAccountType")) = "Saving" Then
                    detail("TransactionCode") = "32"
                Else
                    detail("TransactionCode") = detailTransactionCode
                End If
                ' Routing and account numbers are read from the row through u.Decrypt before they
                ' are checked and written.
                detail("BankRoutingNumber") = u.Decrypt(dr("BankRoutingNumber"), True, False)
                detail("BankAccountNumber") = u.Decrypt(dr("BankAccountNumber"), True, False)
                detail("TraceNumber") = traceNumber

                ' A routing number must be exactly nine characters; on failure, the rows already
                ' added stay in fileContent and no control records follow.
                If detail("BankRoutingNumber").ToString().Length <> 9 Then
                    MyBase.appendError("Invalid Bank Routing Number for " & detail("VendorName"), "", 0, "")
                    Return
                End If

                ' Entry hash adds only the first eight digits; the ninth is the routing check
                ' digit.
                batchControl("EntryHash") += detail("BankRoutingNumber").Substring(0, 8)
                ' Debits are tracked only when the file is balanced, because DebitAmountSum later
                ' becomes the amount of the offsetting entry.
                If Not unbalanced AndAlso u.OverrideBlank(companyInfo("ACHUnbalanced"), 0, "") <> 1 Then
                    batchControl("DebitAmountSum") += dr("PaymentAmount")
                End If
                ' Every payment counts as a credit whatever its transaction code, so
                ' CreditAmountSum is the total paid out.
                batchControl("CreditAmountSum") += dr("PaymentAmount")


                fileControl("EntryHash") += detail("BankRoutingNumber").Substring(0, 8)
                If Not unbalanced AndAlso u.OverrideBlank(companyInfo("ACHUnbalanced"), 0, "") <> 1 Then
                    fileControl("DebitAmountSum") += dr("PaymentAmount")
                End If
                fileControl("CreditAmountSum") += dr("PaymentAmount")


                MyBase.addRow(3, detail)
            Next

            ' The balancing entry draws the total back from the originator's own account, so
            ' debits equal credits.
            If Not unbalanced AndAlso u.OverrideBlank(companyInfo("ACHUnbalanced"), 0, "") <> 1 Then
                'add the balance record
                traceNumber += 1
                Dim balanceRecord As New ASObject
                ' Built by hand rather than from a data row, so it carries only the keys the
                ' detail layout reads.
                balanceRecord("TransactionCode") = balanceTransactionCode
                balanceRecord("BankRoutingNumber") = companyInfo("OBankRoutingNumber")
                balanceRecord("OBankRoutingNumber") = companyInfo("OBankRoutingNumber")
                balanceRecord("BankAccountNumber") = companyInfo("OBankAccountNumber")
                balanceRecord("TraceNumber") = traceNumber
                ' Example: payments of 100 and 250 give DebitAmountSum 350, so this entry debits
                ' 350 and the batch shows 350 each side.
                balanceRecord("PaymentAmount") = batchControl("DebitAmountSum")

                ' The company key and name fill the identification and name fields in place of a
                ' vendor.
                balanceRecord("VendorKey") = companyInfo("CompanyKey")
                balanceRecord("VendorName") = companyInfo("CompanyName")

                ' The origin routing number gets the same nine-character check as each detail
                ' entry.
                If balanceRecord("BankRoutingNumber").ToString().Length <> 9 Then
                    MyBase.appendError("Invalid Bank Routing Number for " & companyInfo("AccountNumber") & "-" & companyInfo("AccountName"), "", 0, "")
                    Return
                End If

                batchControl("EntryHash") += balanceRecord("BankRoutingNumber").Substring(0, 8)
                fileControl("EntryHash") += balanceRecord("BankRoutingNumber").Substring(0, 8)

                MyBase.addRow(3, balanceRecord)

            End If

            ' Total lines are the entries plus four fixed records: file header, batch header,
            ' batch control and file control.
            lineNum = traceNumber + 4

            ' traceNumber includes the balance entry when one was written, so both entry counts
            ' match the detail rows emitted.
            batchControl("EntryCount") = traceNumber

            'file must have a multiple of 10 rows
            remainder = Math.Ceiling(lineNum / 10)

            fileControl("EntryCount") = traceNumber
            ' Example: 7 payments plus a balance entry give 8 entries and 12 lines, so BlockCount
            ' is 2 and 8 filler rows follow; 6 entries give 10 lines, 1 block and no filler.
            fileControl("BlockCount") = remainder
            ' Control rows come after every detail row, and filler lines come last.
            MyBase.addRow(4, batchControl)
            MyBase.addRow(5, fileControl)

            ' Each filler row is the all-"9" BLOCK layout, which needs no data, hence Nothing.
            While lineNum < remainder * 10
                lineNum += 1
                MyBase.addRow(6, Nothing)
            End While

        Catch ex As Exception
            ' The exception detail is not recorded; only this fixed message reaches the error
            ' list.
            MyBase.appendError("There was a problem creating the ACH file", "", 0, "")
        End Try


    End Sub

End Class
End Namespace
