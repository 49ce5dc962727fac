Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data
Imports System.Text

Namespace WJAPP
Public Class CanadianACHFile
    Inherits FixedWidthReport

    ''' <summary>
    '''  Constructor, sets up the fixed-width record layout of the report
    '''  PARAM: reportName - the name of the report
    '''  PARAM: companyKey - the company key
    '''  PARAM: userKey - the user key
    '''  PARAM: response - data to be sent to client browser
    '''  PARAM: fileExtension - the extension to be used for the report
    '''  PARAM: options - possible report options
    ''' </summary>
    Public Sub New(ByVal reportName As String, ByVal companyKey As Long, ByVal userKey As Long, Optional ByRef response As ASObject = Nothing, Optional ByVal fileExtension As String = "txt", Optional ByVal options As ASObject = Nothing)
        MyBase.New(reportName, companyKey, userKey, response, fileExtension)
        Dim session As New AppSession("company", companyKey)

        ' Initialize the options argument if not passed in
        If options Is Nothing Then
            options = New ASObject()
        End If

        ' The sequence number defaults to 1 for a company with no stored value, and it is advanced
        ' and saved in this constructor, so each construction uses up a number even if loadData
        ' later fails.
        fileSequenceNumber = session.getValue("fileSequenceNumber", 1, "CanadianACH")
        textFormat = IIf(u.OverrideBlank(options.Item("allCaps"), False), DataFormat.ALL_CAPS, DataFormat.NONE)

        tomorrow = DateAdd(DateInterval.Day, 1, Today)
        saturdayBusiness = u.OverrideBlank(options.Item("saturdayBusiness"), False)
        cpaCode = u.OverrideBlank(options.Item("cpaCode"), 460)

        'Move it to Monday if necessary
        Select Case tomorrow.DayOfWeek
            ' A Saturday due date moves two days to Monday unless Saturday is a business day. For
            ' example, a Friday run gives Saturday, which becomes Monday. A Saturday run gives
            ' Sunday, which becomes Monday.
            Case DayOfWeek.Sunday
                tomorrow = DateAdd(DateInterval.Day, 1, tomorrow)
            Case DayOfWeek.Saturday
                If Not saturdayBusiness Then
                    tomorrow = DateAdd(DateInterval.Day, 2, tomorrow)
                End If
        End Select

        ' Record types 1, 2 and 4 are the keys used by the addField and addRow calls. Each record
        ' covers positions 1 to 80.
        addRecordType(1, "File Header")
        addRecordType(2, "Detail")
        addRecordType(4, "File Trailer")

        'Record Type H Header
        addField(1, 1, "Record Type", , , "H")
        addField(2, 11, "Originator ID Number", True, True, "ACHID", , , FieldAlignment.Left, DataFormat.ALL_CAPS)
        addField(12, 12, "Payment Type", , , "C")
        addField(13, 15, "CPA Code", , , cpaCode)
        addField(16, 21, "Payment Due Date", , , tomorrow, , , , DataFormat.DATE_YYMMDD)
        addField(22, 36, "Originator Short Name", True, True, "CompanyName", , " ", FieldAlignment.Left, textFormat)
        addField(37, 45, "Financial Institution ID/Transit Number for returned payments ", True, True, "BankRoutingNumber")
        addField(46, 57, "Account Number for returned payments", True, True, "BankAccountNumber")
        addField(58, 61, "File Creation Number", , , fileSequenceNumber.ToString(), , 0, FieldAlignment.Right)
        addField(62, 80, "Filler", , , "")

        'Record Type D Detail
        addField(1, 1, "Record Type", , , "D", 2)
        addField(2, 24, "Payor/Payee Name", True, True, "VendorName", 2, , , textFormat)
        addField(25, 30, "Payment Due Date", , , tomorrow, 2, , , DataFormat.DATE_YYMMDD)
        addField(31, 49, "Originator Reference Number", False, True, "CheckNumber", 2, , , textFormat)
        addField(50, 58, "Financial Institution ID and Transit Number ", True, True, "BankRoutingNumber", 2)
        addField(59, 70, "Payor/Payee Account Number", True, True, "BankAccountNumber", 2)
        addField(71, 80, "Payment Amount", , True, "PaymentAmount", 2, 0, FieldAlignment.Right, DataFormat.NUMERIC_ONLY)

        'Record Type T Trailer
        addField(1, 1, "Record Type", , , "T", 4)
        addField(2, 9, "Total Number of Payments", True, True, "EntryCount", 4, 0, FieldAlignment.Right)
        addField(10, 23, "Total Value of Payments", True, True, "DebitAmountSum", 4, 0, FieldAlignment.Right, DataFormat.NUMERIC_ONLY)
        addField(24, 80, "Filler", , , "", 4)

        fileSequenceNumber += 1
        ' This keeps the number within the four-digit File Creation Number field: after 9999 it
        ' goes back to 1.
        If fileSequenceNumber = 10000 Then
            fileSequenceNumber = 1
        End If

        session.setValue("fileSequenceNumber", fileSequenceNumber, "CanadianACH")

        session.setValue("cpaCode", cpaCode, "CanadianACH")

    End Sub

    Public Overrides Sub loadData(ByVal records As System.Data.DataTable)
        ' An empty table makes Rows(0) throw, and that is reported only through the generic error
        ' below.
        Try
            Dim row As New ASObject
            Dim rowFileTotals As New ASObject
            Dim rowCount As Integer = 0
            Dim totalAmount As Double

            'Instantiate fileContent
            fileContent = New StringBuilder

            'Get the record header from the first row of the records
            Dim rowTemp As DataRow = records.Rows(0)

            'Push in to the header row object
            row.Add("BankRoutingNumber", rowTemp.Item("OBankRoutingNumber"))
            ' The header reads the originator's bank details from the O-prefixed columns of the
            ' first row only, and they are not passed through Decrypt.
            row.Add("BankAccountNumber", rowTemp.Item("OBankAccountNumber"))
            row.Add("ACHID", rowTemp.Item("ACHID"))
            row.Add("CompanyName", rowTemp.Item("CompanyName"))
            'Add the first row to the report, which will be the header
            addRow(1, row)

            'for each row of data
            For Each rowTemp In records.Rows()
                rowCount += 1
                row = New ASObject
                row("BankRoutingNumber") = u.Decrypt(rowTemp.Item("BankRoutingNumber"))
                row("BankAccountNumber") = u.Decrypt(rowTemp.Item("BankAccountNumber"))
                row("VendorName") = rowTemp.Item("VendorName")
                ' Payment key 123 becomes "ACH_123", which has to fit in the 19-character field at
                ' positions 31 to 49.
                row("CheckNumber") = "ACH_" & rowTemp.Item("PaymentKey").ToString
                row("PaymentAmount") = rowTemp.Item("PaymentAmount")
                ' For example, payments of 100.25 and 50 give a trailer DebitAmountSum of 150.25.
                totalAmount += rowTemp.Item("PaymentAmount")
                addRow(2, row)
            Next
            ' The count covers detail rows only, not the header.
            rowFileTotals.Add("EntryCount", rowCount)
            rowFileTotals.Add("DebitAmountSum", Format(totalAmount, "0.00"))
            addRow(4, rowFileTotals)
        Catch ex As Exception
            appendError("There was a problem creating the ACH file")
        End Try
    End Sub

    Dim fileSequenceNumber As Integer
    Dim textFormat As DataFormat
    Dim tomorrow As Date
    Dim saturdayBusiness As Boolean
    Dim cpaCode As Integer
End Class
End Namespace
