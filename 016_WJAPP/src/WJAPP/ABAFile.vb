' Builds a fixed-width ABA direct-entry payment file of 120-column lines from a table of payment
' rows. The constructor registers three record layouts (header 0, detail 1, footer 7) and the
' column span of each field. loadData then fills ASObject rows keyed by the names those fields
' refer to, and passes each to addRow with its record type. The layouts must be registered before
' loadData runs, because every row it adds is mapped onto those spans. A complete run emits one
' header, one detail line per payment, one balancing detail line and one footer.
Imports System.Text
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web

Namespace WJAPP
    Public Class ABAFile
        Inherits FixedWidthReport

        Dim fileContent As StringBuilder
        ''' <summary>
        ''' Kept here so loadData can limit the batch-numbering query to this company's payments.
        ''' </summary>
        Dim companyKey As Long

        Public Sub New(reportName As String, companyKey As Long, userKey As Long, Optional ByRef response As ASObject = Nothing, Optional fileExtension As String = "aba")
            MyBase.New(reportName, companyKey, userKey, response, fileExtension)
            Me.companyKey = companyKey
            ' The processing date is tomorrow, and loadData computes the same value to find
            ' earlier batches, so the two must stay in step.
            Dim dt As Date = DateAdd(DateInterval.Day, 1, Today)

            addRecordType(0, "File Header")
            addRecordType(1, "Detail")
            addRecordType(7, "File Footer")

            ' Header fields pass no record type, so they use the default layout. Their spans run
            ' from column 1 to 120 and hold either literals such as "0" or keys such as "Sequence"
            ' that loadData puts in the header row.
            addField(1, 1, "Record Type", True, False, "0")
            addField(2, 18, "Blank", True, False, "", , " ")
            addField(19, 20, "Reel Sequence Number", True, True, "Sequence", , 0, FieldAlignment.Right)
            addField(21, 23, "Financial Institution", True, True, "ABABankAbv")
            addField(24, 30, "Blank", True, False, "", , " ")
            addField(31, 56, "Payer Name", True, True, "ABACompanyName")
            addField(57, 62, "Payer User ID", True, True, "ABAUserID")
            addField(63, 74, "Description of entries", True, False, "Payment Data")
            addField(75, 80, "Date to be processed", True, False, dt, 0, "", FieldAlignment.Left, DataFormat.DATE_YYMMDD)
            addField(81, 120, "Blank", True, False, "", , " ")

            ' The key names here, such as "BankRoutingNumber", "PaymentAmount" and
            ' "OBankAccountNumber", must match the keys loadData writes into each detail ASObject.
            addField(1, 1, "Record Type", True, False, "1", 1)
            addField(2, 8, "BSB Number", True, True, "BankRoutingNumber", 1)
            addField(9, 17, "Account Number", True, True, "BankAccountNumber", 1)
            addField(18, 18, "Indictor", True, False, "", 1, "")
            addField(19, 20, "Transaction Code", True, True, "TransactionCode", 1)
            addField(21, 30, "Amount", True, True, "PaymentAmount", 1, 0, FieldAlignment.Right, DataFormat.NUMERIC_ONLY)
            addField(31, 62, "Individual name", True, True, "VendorName", 1)
            addField(63, 80, "Lodement Reference", False, False, "", 1)
            addField(81, 87, "Trace BSB", True, True, "OBankRoutingNumber", 1)
            addField(88, 96, "Trace AccountNumber", True, True, "OBankAccountNumber", 1, 0, FieldAlignment.Right)
            addField(97, 112, "Name of Remitter", True, True, "ABACompanyName", 1)
            addField(113, 120, "Amount of withholding tax", True, False, "", 1, 0, FieldAlignment.Right)

            ' The footer keys "CreditAmountSum", "DebitAmountSum" and "EntryCount" come from the
            ' running-totals object in loadData.
            addField(1, 1, "Record Type", True, False, "7", 7)
            addField(2, 8, "BSB Number", True, False, "999-999", 7)
            addField(9, 20, "Blank", True, False, "", 7)
            addField(21, 30, "Net Total", True, False, "", 7, 0, FieldAlignment.Right)
            addField(31, 40, "Credit Total", True, True, "CreditAmountSum", 7, 0, FieldAlignment.Right, DataFormat.NUMERIC_ONLY)
            addField(41, 50, "Debit Total", True, True, "DebitAmountSum", 7, 0, FieldAlignment.Right, DataFormat.NUMERIC_ONLY)
            addField(51, 74, "Blank", False, False, "", 7)
            addField(75, 80, "Record Count", True, True, "EntryCount", 7, 0, FieldAlignment.Right, DataFormat.NUMERIC_ONLY)
            addField(81, 120, "Blank", False, False, "", 7)

        End Sub

        ''' <summary>
        ''' Payer-level values (BSB, account and names) are read only from the first row, so the
        ''' rows are expected to share one paying company. An empty table makes Rows(0) throw, which
        ''' the catch turns into the generic error. A failed validation reports one error and
        ''' returns at once, after any rows already added, so no footer is written.
        ''' </summary>
        Public Overrides Sub loadData(records As System.Data.DataTable)

            Try
                Dim row7 As ASObject = New ASObject()
                Dim row1 As ASObject = New ASObject()
                Dim rowData As ASObject
                Dim detailRow As System.Data.DataRow = records.Rows(0)


                'VARIABLES
                Dim numberOfRecords As Integer = 0
                Dim numOfTransactions As Integer = 0
                Dim totalCreditValue As Double = 0
                Dim sequence As Integer = 0
                Dim dt As Date = DateAdd(DateInterval.Day, 1, Today)
                d.RemoveParameters()
                d.AddParameter("@paymentDate", u.getSQLDate(dt))
                d.AddParameter("@companyKey", companyKey.ToString())
                ' The reel sequence is one more than the number of distinct ABA batches already stored for
                ' this date and company. For example, two earlier batches give 3.
                Dim sql As String = "SELECT DISTINCT LEFT(CheckNumber, CHARINDEX('-', CheckNumber, 5)) AS Batch FROM tPayment (nolock) WHERE CheckNumber LIKE('ABA%') AND PaymentDate = @paymentDate  AND CompanyKey = @companyKey"

                Dim dt2 As DataView = d.ExecuteDataView(CommandType.Text, sql)
                ' Batches are told apart by the CheckNumber prefix up to and including the first
                ' '-' found from the fifth character onward; with no earlier batch the sequence is
                ' 1.
                sequence = dt2.Count + 1

                fileContent = New StringBuilder()


                'Batch Header Record
                row7.Add("BankRoutingNumber", numbersOnly(CStr(detailRow.Item("OBankRoutingNumber"))))
                ' The payer BSB must come out as exactly six characters and is then written as
                ' 3-3, so "123456" becomes "123-456" and fills the seven-column BSB span.
                If row7("BankRoutingNumber").ToString().Length <> 6 Then
                    appendError("Invalid BSB Number for " & detailRow.Item("CompanyName"))
                    Return
                Else
                    row7("BankRoutingNumber") = row7("BankRoutingNumber").Substring(0, 3) & "-" & row7("BankRoutingNumber").ToString().Substring(3)
                End If
                row7.Add("ABABankAbv", detailRow.Item("ABABankAbv"))
                row7.Add("ABAUserID", detailRow.Item("ABAUserID"))
                row7.Add("ABACompanyName", detailRow.Item("ABACompanyName"))
                row7.Add("FIName", detailRow.Item("FIName"))
                row7.Add("CompanyName", detailRow.Item("CompanyName"))
                row7.Add("PaymentKey", detailRow.Item("PaymentKey"))
                ' Despite its name, row7 holds the header data and is emitted as record type 0.
                row7.Add("Sequence", sequence)
                ' row1 accumulates the footer and is emitted as record type 7 at the end.
                ' Subtracting the first amount from itself starts both totals at zero.
                row1.Add("EntryCount", 0)
                row1.Add("DebitAmountSum", detailRow.Item("PaymentAmount") - detailRow.Item("PaymentAmount"))
                row1.Add("CreditAmountSum", detailRow.Item("PaymentAmount") - detailRow.Item("PaymentAmount"))

                addRow(0, row7)

                For Each paymentRow As System.Data.DataRow In records.Rows
                    numberOfRecords += 1
                    rowData = New ASObject
                    ' The new ASObject is replaced by the converted row, which makes every payment
                    ' column available to the detail layout by name.
                    rowData = u.getASObjectFromDataRow(paymentRow)
                    ' Code 50 marks each payee line; the balancing line below uses 13.
                    rowData("TransactionCode") = "50"
                    rowData("BankAccountNumber") = u.Decrypt(u.OverrideBlank(paymentRow("BankAccountNumber")))
                    ' If the account decrypts to an empty string, the file stops at this payee.
                    If rowData("BankAccountNumber").ToString().Length <= 0 Then
                        appendError("Invalid Bank Account Number for " & rowData("VendorName"))
                        Return
                    End If
                    rowData("BankRoutingNumber") = numbersOnly(u.Decrypt(u.OverrideBlank(paymentRow("BankRoutingNumber"))))
                    If rowData("BankRoutingNumber").ToString().Length <> 6 Then
                        appendError("Invalid BSB Number for " & rowData("VendorName"))
                        Return
                    Else
                        rowData("BankRoutingNumber") = rowData("BankRoutingNumber").ToString().Substring(0, 3) & "-" & rowData("BankRoutingNumber").ToString().Substring(3)
                    End If
                    ' Every payee line uses the payer's formatted BSB from the header as its trace
                    ' BSB.
                    rowData("OBankRoutingNumber") = row7("BankRoutingNumber")
                    ' Both totals get the same amount, so the footer shows equal credit and debit
                    ' totals. For example, payments of 100 and 50 leave both at 150.
                    row1("DebitAmountSum") += paymentRow.Item("PaymentAmount")
                    row1("CreditAmountSum") += paymentRow.Item("PaymentAmount")


                    addRow(1, rowData)

                Next

                ' The balancing line counts as a record, so two payments give an EntryCount of 3.
                numberOfRecords += 1
                rowData = New ASObject
                ' The balancing entry carries the whole payee total, 150 in the example above,
                ' against the payer's own account.
                rowData("TransactionCode") = "13"
                rowData("PaymentAmount") = row1("DebitAmountSum")

                ' Unlike the payee lines, the payer's BSB and account number are used as stored,
                ' without decrypting.
                rowData("BankRoutingNumber") = numbersOnly(CType(detailRow.Item("OBankRoutingNumber"), String))
                rowData("BankAccountNumber") = detailRow.Item("OBankAccountNumber")
                rowData("OBankAccountNumber") = detailRow.Item("OBankAccountNumber")
                rowData("VendorKey") = detailRow.Item("CompanyKey")
                rowData("VendorName") = detailRow.Item("CompanyName")
                rowData("ABACompanyName") = detailRow.Item("ABACompanyName")
                If rowData("BankAccountNumber").ToString().Length <= 0 Then
                    appendError("Invalid Bank Account Number for " & detailRow.Item("AccountNumber") & "-" & detailRow.Item("AccountName"))
                    Return
                End If
                If rowData("BankRoutingNumber").ToString().Length <> 6 Then
                    appendError("Invalid BSB Number for " & detailRow.Item("AccountNumber") & "-" & detailRow.Item("AccountName"))
                    Return
                Else
                    rowData("BankRoutingNumber") = rowData("BankRoutingNumber").ToString().Substring(0, 3) & "-" & rowData("BankRoutingNumber").ToString().Substring(3)
                End If
                ' On the balancing line the trace BSB is the payer's own formatted BSB.
                rowData("OBankRoutingNumber") = rowData("BankRoutingNumber")

                addRow(1, rowData)

                numOfTransactions = numberOfRecords + 4
                ' This is set only after every detail row, so the count includes the balancing
                ' line.
                row1("EntryCount") = numberOfRecords
                addRow(7, row1)
            Catch ex As Exception
                ' Any exception, including an empty table or a missing column, ends up as this
                ' single message, and its specific cause is not reported.
                appendError("There was a problem creating the ABA file")

            End Try

        End Sub


    End Class
End Namespace
