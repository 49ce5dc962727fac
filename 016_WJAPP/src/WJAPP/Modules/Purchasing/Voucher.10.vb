' Applies vendor prepayments and credits to a voucher and lists the ones that could still be
' applied. Every public handler first calls initRequest, then clears and refills the parameters on
' the shared QDS object, runs one stored procedure, and reports failures through appendError
' before returning setResponse. The "get unapplied" handlers return tables named
' "unappliedPrepayments" and "unappliedCredits", which are the same names the insert handlers read
' back from parms as arrays. For credits, the CreditVoucher value from sptVoucherGetAppliedAmounts
' decides which side of the credit pairing the current voucher takes.
Imports System.Web.HttpContext
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Data
Imports EBANKLib
Imports com.TheSilentGroup.Fluorine

Imports WorkFlow.Framework.ORM
Imports Aspose


Namespace WJAPP.Modules.Purchasing
Partial Public Class Voucher
    Inherits TransactionEntryBase
    Implements IValidation

    ''' <summary>
    ''' Saves one existing prepayment line on the voucher through sptPaymentDetailUpdate. The caller
    ''' supplies the line as the "prepayment" object, and VoucherKey comes from the top-level
    ''' parameters. GL account, office and department are always sent as null, and quantity and unit
    ''' amount as 0. This means only the keys, description, class, amounts, 1099 exclusion and the
    ''' Prepay flag come from the client.
    ''' </summary>
    Public Function updatePrepayment(ByVal request As ASObject) As ASObject
        ' When initRequest fails, the response it already prepared is returned and no database
        ' work is done.
        If Not initRequest(request, True, False) Then Return response

        Dim p As ASObject = parms.Item("prepayment")
        Dim voucherKey As Long = OverrideBlank(parms.Item("VoucherKey"), 0)

        ' Every command on the shared QDS is preceded by this reset before its own parameters are
        ' added. The same pattern repeats in each handler.
        QDS.RemoveParameters(False)

        QDS.AddParameter("@PaymentDetailKey", SqlDbType.Int, 16, OverrideBlank(p.Item("PaymentDetailKey"), 0), 0, 0)
        QDS.AddParameter("@PaymentKey", SqlDbType.Int, 16, OverrideBlank(p.Item("PaymentKey"), 0), 0, 0)
        QDS.AddParameter("@GLAccountKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
        QDS.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(p.Item("ClassKey"), 0), 0, 0)
        QDS.AddParameter("@VoucherKey", SqlDbType.Int, 16, voucherKey)
        QDS.AddParameter("@Description", OverrideBlank(p.Item("Description"), ""))
        QDS.AddParameter("@Quantity", SqlDbType.Decimal, 16, 0)
        QDS.AddParameter("@UnitAmount", SqlDbType.Money, 16, 0)
        QDS.AddParameter("@DiscAmount", SqlDbType.Money, 16, OverrideBlank(p.Item("DiscAmount"), 0, , 2))
        QDS.AddParameter("@Amount", SqlDbType.Money, 16, OverrideBlank(p.Item("Amount"), 0, , 2))
        QDS.AddParameter("@OfficeKey", DBNull.Value)
        QDS.AddParameter("@DepartmentKey", DBNull.Value)
        QDS.AddParameter("@Exclude1099", SqlDbType.Money, 16, OverrideBlank(p.Item("Exclude1099"), 0, , 2))
        QDS.AddParameter("@NoOverApplyCheck", SqlDbType.TinyInt, 16, 0)
        ' Prepay defaults to 1 when the client leaves it blank, so a line saved here counts as a
        ' prepayment unless the client says otherwise.
        QDS.AddParameter("@Prepay", SqlDbType.TinyInt, 16, OverrideBlank(p.Item("Prepay"), 1))

        QDS.ExecNonQuery("sptPaymentDetailUpdate")

        ' Only negative return values count as errors. Each error is tied to the line's
        ' PaymentDetailKey under "voucherPrepayments" so the client can mark that row.
        If QDS.ReturnValue < 0 Then
            ' -2 and -1 are passed on as bare codes. Any other negative value gets a message with
            ' the number, so -5 becomes "Error saving a payment: error -5".
            Select Case QDS.ReturnValue
                Case -2
                    appendError("-2", "row", OverrideBlank(p.Item("PaymentDetailKey"), 0), "voucherPrepayments")
                Case -1
                    appendError("-1", "row", OverrideBlank(p.Item("PaymentDetailKey"), 0), "voucherPrepayments")
                Case Else
                    appendError("Error saving a payment: error " & QDS.ReturnValue, "row", OverrideBlank(p.Item("PaymentDetailKey"), 0), "voucherPrepayments")
            End Select
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Removes one prepayment line, identified by the top-level PaymentDetailKey, through
    ''' sptPaymentDetailDelete. Errors are filed under "voucherPrepaymentsDelete", which keeps them
    ''' apart from the save errors.
    ''' </summary>
    Public Function deletePrepayment(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        ' This key is read once for error reporting. The parameter below reads the same value from
        ' parms again.
        Dim paymentDetailKey As Long = OverrideBlank(parms.Item("PaymentDetailKey"), 0)

        QDS.RemoveParameters(False)

        QDS.AddParameter("@PaymentDetailKey", OverrideBlank(parms.Item("PaymentDetailKey"), 0))
        QDS.ExecNonQuery("sptPaymentDetailDelete")

        If QDS.ReturnValue < 0 Then
            Select Case QDS.ReturnValue
                Case -2
                    appendError("-2", "row", paymentDetailKey, "voucherPrepaymentsDelete")
                Case -1
                    appendError("-1", "row", paymentDetailKey, "voucherPrepaymentsDelete")
                Case Else
                    appendError("An unexpected error occurred, error " & QDS.ReturnValue, "row", paymentDetailKey, "voucherPrepaymentsDelete")
            End Select
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Applies each prepayment in the "unappliedPrepayments" array to the voucher as a new line. It
    ''' sends a null PaymentDetailKey to the same procedure updatePrepayment uses. An empty array
    ''' makes no database calls and returns a plain response.
    ''' </summary>
    Public Function insertPrepayments(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim prepayments As Array = parms.Item("unappliedPrepayments")
        Dim voucherKey As Long = OverrideBlank(parms.Item("VoucherKey"), 0)

        Dim paymentKey As Long
        Dim paymentDescription As String
        Dim paymentAmount As Double

        For Each p As ASObject In prepayments
            paymentKey = OverrideBlank(p.Item("PaymentKey"), 0)
            paymentDescription = OverrideBlank(p.Item("Description"), "")
            paymentAmount = OverrideBlank(p.Item("Amount"), 0, , 2)

            ' Rows whose amount is 0 are skipped. For example, with amounts 0, 150.00 and 0, only
            ' the 150.00 prepayment is sent.
            If paymentAmount = 0 Then Continue For

            QDS.RemoveParameters(False)

            QDS.AddParameter("@PaymentDetailKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
            QDS.AddParameter("@PaymentKey", SqlDbType.Int, 16, paymentKey, 0, 0)
            QDS.AddParameter("@GLAccountKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
            QDS.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(p.Item("ClassKey"), 0), 0, 0)
            QDS.AddParameter("@VoucherKey", SqlDbType.Int, 16, voucherKey)
            QDS.AddParameter("@Description", OverrideBlank(p.Item("Description"), ""))
            QDS.AddParameter("@Quantity", SqlDbType.Decimal, 16, 0)
            QDS.AddParameter("@UnitAmount", SqlDbType.Money, 16, 0)
            QDS.AddParameter("@DiscAmount", SqlDbType.Money, 16, OverrideBlank(p.Item("DiscAmount"), 0, , 2))
            QDS.AddParameter("@Amount", SqlDbType.Money, 16, paymentAmount)
            QDS.AddParameter("@OfficeKey", DBNull.Value)
            QDS.AddParameter("@DepartmentKey", DBNull.Value)
            QDS.AddParameter("@Exclude1099", SqlDbType.Money, 16, OverrideBlank(p.Item("Exclude1099"), 0, , 2))
            QDS.AddParameter("@NoOverApplyCheck", SqlDbType.TinyInt, 16, 0)
            QDS.AddParameter("@Prepay", SqlDbType.TinyInt, 16, OverrideBlank(p.Item("Prepay"), 1))

            ' A failure on one row is recorded and the loop goes on, so later rows are still
            ' attempted in the same request.
            QDS.ExecNonQuery("sptPaymentDetailUpdate")

            ' Errors are keyed by PaymentKey rather than PaymentDetailKey, because a new line has
            ' no detail key on the client yet.
            If QDS.ReturnValue < 0 Then
                Select Case QDS.ReturnValue
                    Case -2
                        appendError("-2", "row", OverrideBlank(p.Item("PaymentKey"), 0), "voucherPrepayments")
                    Case -1
                        appendError("-1", "row", OverrideBlank(p.Item("PaymentKey"), 0), "voucherPrepayments")
                    Case Else
                        appendError("Error saving a payment: error " & QDS.ReturnValue, "row", OverrideBlank(p.Item("PaymentKey"), 0), "voucherPrepayments")
                End Select
            End If
        Next

        Return setResponse()
    End Function

    ''' <summary>
    ''' Lists prepayments for the voucher's vendor that can still be applied. VoucherKey is read
    ''' from the top level, while vendor, GL company and currency are read from the nested "voucher"
    ''' object. The current userKey is also passed to the procedure.
    ''' </summary>
    Public Function getUnappliedPrepayments(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim voucher As ASObject = parms.Item("voucher")
        Dim voucherKey As Long = OverrideBlank(parms.Item("VoucherKey"), 0)
        Dim vendorKey As Long = OverrideBlank(voucher.Item("VendorKey"), 0)
        Dim glCompanyKey As Long = OverrideBlank(voucher.Item("GLCompanyKey"), 0)
        Dim currencyID As String = OverrideBlank(voucher.Item("CurrencyID"), "")

        QDS.RemoveParameters(False)
        QDS.AddParameter("@VoucherKey", SqlDbType.Int, 16, voucherKey)
        QDS.AddParameter("@VendorKey", SqlDbType.Int, 16, vendorKey)
        QDS.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, glCompanyKey)
        QDS.AddParameter("@CurrencyID", currencyID)
        QDS.AddParameter("@UserKey", userKey)

        ' The table is returned under "unappliedPrepayments", the same name insertPrepayments
        ' reads its array from.
        Dim dt As DataTable = QDS.ExecuteDataTable("sptVoucherGetPrepaymentsForVendor")
        addTable(dt, "unappliedPrepayments")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Loads the credits already applied to a voucher, plus the amount still open. The call is
    ''' refused unless checkAccess grants "purch_editvoucher" on that tVoucher row.
    ''' </summary>
    Public Function loadCredits(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim voucherKey As Long = OverrideBlank(parms.Item("VoucherKey"), 0)        

        If Not checkAccess("tVoucher", voucherKey, "purch_editvoucher") Then Return setResponseAccessDenied()

        Dim sp As String = ""
        Dim perm As String = "purch_editvoucher,accteditanytime"
        Dim temp As String = ""

        ' The package setup with the credit-edit permissions runs only while the "loaded" flag is
        ' not yet set.
        If Not loaded("loaded") Then packageSetup(data, sp, perm, temp, "voucherCredits")
        Dim row As DataRow
        Dim openAmount As Double
        QDS.RemoveParameters(False)
        QDS.AddParameter("@VoucherKey", voucherKey)
        row = QDS.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGetAppliedAmounts")

        Dim creditVoucherKey As Long
        Dim vendorKey As Long
        Dim glCompanyKey As Long

        ' If sptVoucherGetAppliedAmounts returns no row, the credit voucher, vendor and GL company
        ' keys all stay 0.
        If QDS.Populated Then
            creditVoucherKey = OverrideNull(row.Item("CreditVoucher"), 0)
            vendorKey = OverrideNull(row.Item("VendorKey"), 0)
            glCompanyKey = OverrideNull(row.Item("GLCompanyKey"), 0)
        End If

        ' A CreditVoucher of 0 selects side 0, and any other value selects side 1. Both branches
        ' ask only for applied credits (appliedOnly 1) with no currency filter.
        If creditVoucherKey = 0 Then
            addTable(getCredits(voucherKey, vendorKey, glCompanyKey, 0, 1, ""), "credits")
        Else
            addTable(getCredits(voucherKey, vendorKey, glCompanyKey, 1, 1, ""), "credits")
        End If


        QDS.RemoveParameters(False)
        QDS.AddParameter("@voucherKey", OverrideBlank(parms.Item("VoucherKey"), 0))
        row = QDS.ExecuteDataRow(CommandType.Text, "select * from tVoucher (nolock) where VoucherKey = @voucherKey")
        ' The open amount is the voucher total minus the amount paid. For example, 500.00 - 120.00
        ' gives 380.00. If no tVoucher row is found, it stays 0.
        If (QDS.Populated) Then openAmount = OverrideNull(row.Item("VoucherTotal"), 0, 2) - OverrideNull(row.Item("AmountPaid"), 0, 2)
        data.Add("OpenAmount", openAmount)
        Return setResponse()
    End Function

    ''' <summary>
    ''' Lists voucher credits for one vendor, voucher, side and GL company. The appliedOnly flag and
    ''' currency narrow the list further. The result is stored in the class-level dt before it is
    ''' returned, so it replaces whatever dt held before.
    ''' </summary>
    Private Function getCredits(ByVal voucherKey As Long, ByVal vendorKey As Long, ByVal glCompanyKey As Long, ByVal side As Integer, ByVal appliedOnly As Integer, ByVal currencyID As String) As DataTable
        QDS.RemoveParameters(False)
        QDS.AddParameter("@VendorKey", vendorKey)
        QDS.AddParameter("@VoucherKey", voucherKey)
        QDS.AddParameter("@Side", side)
        QDS.AddParameter("@GLCompanyKey", glCompanyKey)
        QDS.AddParameter("@AppliedOnly", appliedOnly)
        QDS.AddParameter("@CurrencyID", currencyID)

        dt = QDS.ExecuteDataTable("sptVoucherCreditGetList")

        Return dt
    End Function

    ''' <summary>
    ''' Changes the description and amount of one existing voucher credit, taken from the "credit"
    ''' object, through sptVoucherCreditUpdate.
    ''' </summary>
    Public Function updateCredit(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim v As ASObject = parms.Item("credit")

        Dim voucherKey As Long = OverrideBlank(parms.Item("VoucherKey"), 0)
        Dim voucherCreditKey As Long = OverrideBlank(v.Item("VoucherCreditKey"), 0)
        Dim amount As Double = OverrideBlank(v.Item("Amount"), 0, , 2)

        Dim description As String = OverrideBlank(v.Item("Description"), "")

        QDS.RemoveParameters(False)
        QDS.AddParameter("@VoucherCreditKey", SqlDbType.Int, 16, voucherCreditKey)
        QDS.AddParameter("@Description", DBValue(description))
        QDS.AddParameter("@Amount", SqlDbType.Money, 16, amount)

        QDS.ExecNonQuery("sptVoucherCreditUpdate")

        ' Unlike the prepayment handlers, a return value of 0 also counts as a failure here. Any
        ' value other than -4, -2 or -1 is reported as "-3", under "voucherCredits" and keyed by
        ' VoucherCreditKey.
        If QDS.ReturnValue <= 0 Then
            Select Case QDS.ReturnValue
                Case -4
                    appendError("-4", "row", OverrideBlank(v.Item("VoucherCreditKey"), 0), "voucherCredits")
                Case -2
                    appendError("-2", "row", OverrideBlank(v.Item("VoucherCreditKey"), 0), "voucherCredits")
                Case -1
                    appendError("-1", "row", OverrideBlank(v.Item("VoucherCreditKey"), 0), "voucherCredits")
                Case Else
                    appendError("-3", "row", OverrideBlank(v.Item("VoucherCreditKey"), 0), "voucherCredits")
            End Select
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Deletes one voucher credit. The command timeout is raised to 300 before the delete. Any
    ''' negative return value is reported as "-1" under "voucherCreditsDelete".
    ''' </summary>
    Public Function deleteCredit(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim voucherKey As Long = OverrideBlank(parms.Item("VoucherKey"), 0)
        Dim voucherCreditKey As Long = OverrideBlank(parms.Item("VoucherCreditKey"), 0)

        QDS.CommandTimeOut = 300
        QDS.RemoveParameters(False)
        QDS.AddParameter("@VoucherCreditKey", voucherCreditKey)
        QDS.ExecNonQuery("sptVoucherCreditDelete")
        If QDS.ReturnValue < 0 Then
            appendError("-1", "row", voucherCreditKey, "voucherCreditsDelete")
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Creates a credit pairing between the current voucher and each voucher in "unappliedCredits"
    ''' that has a nonzero amount. CreditVoucher is looked up once before the loop, and that decides
    ''' the direction of every row.
    ''' </summary>
    Public Function insertCredits(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim credits As Array = parms.Item("unappliedCredits")
        Dim creditVoucherKey As Long
        QDS.RemoveParameters(False)
        QDS.AddParameter("@VoucherKey", OverrideBlank(parms.Item("VoucherKey"), 0))
        Dim row As DataRow = QDS.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGetAppliedAmounts")

        ' If no row comes back, creditVoucherKey keeps its default of 0, and every insert puts the
        ' current voucher in the VoucherKey slot.
        If QDS.Populated Then creditVoucherKey = OverrideNull(row.Item("CreditVoucher"))

        Dim vk As Long
        Dim desc As String
        Dim amount As Double
        QDS.CommandTimeOut = 300
        For Each c As ASObject In credits
            vk = OverrideBlank(c.Item("VoucherKey"), 0)
            desc = OverrideBlank(c.Item("Description"), "")
            amount = OverrideBlank(c.Item("Amount"), 0, , 2)

            If amount = 0 Then Continue For
            QDS.RemoveParameters(False)
            ' The two keys swap roles with CreditVoucher. With current voucher 10 and listed
            ' voucher 25, a CreditVoucher of 0 sends VoucherKey 10 and CreditVoucherKey 25. Any
            ' other value sends VoucherKey 25 and CreditVoucherKey 10.
            If creditVoucherKey = 0 Then
                QDS.AddParameter("@VoucherKey", SqlDbType.Int, 16, OverrideBlank(parms.Item("VoucherKey"), 0))
                QDS.AddParameter("@CreditVoucherKey", SqlDbType.Int, 16, vk)
            Else
                QDS.AddParameter("@VoucherKey", SqlDbType.Int, 16, vk)
                QDS.AddParameter("@CreditVoucherKey", SqlDbType.Int, 16, OverrideBlank(parms.Item("VoucherKey"), 0))
            End If

            QDS.AddParameter("@Description", SqlDbType.VarChar, 500, desc)
            QDS.AddParameter("@Amount", SqlDbType.Money, 16, amount)

            QDS.ExecNonQuery("sptVoucherCreditInsert")

            ' As in updateCredit, 0 and unlisted codes count as failures, with unlisted codes
            ' reported as "-3". Errors are keyed by the listed voucher's key, and the loop
            ' continues with the next row.
            If QDS.ReturnValue <= 0 Then
                Select Case QDS.ReturnValue
                    Case -4
                        appendError("-4", "row", OverrideBlank(c.Item("VoucherKey"), 0), "voucherCredits")
                    Case -2
                        appendError("-2", "row", OverrideBlank(c.Item("VoucherKey"), 0), "voucherCredits")
                    Case -1
                        appendError("-1", "row", OverrideBlank(c.Item("VoucherKey"), 0), "voucherCredits")
                    Case Else
                        appendError("-3", "row", OverrideBlank(c.Item("VoucherKey"), 0), "voucherCredits")
                End Select
            End If

        Next
        Return setResponse()
    End Function

    ''' <summary>
    ''' Lists credits not yet applied (appliedOnly 0) for the voucher's vendor, GL company and
    ''' currency, and returns them as "unappliedCredits" for insertCredits.
    ''' </summary>
    Public Function getUnappliedCredits(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim voucher As ASObject = parms.Item("voucher")
        Dim voucherKey As Long = OverrideBlank(parms.Item("VoucherKey"), 0)
        Dim vendorKey As Long = OverrideBlank(voucher.Item("VendorKey"), 0)
        Dim glCompanyKey As Long = OverrideBlank(voucher.Item("GLCompanyKey"), 0)
        Dim currencyID As String = OverrideBlank(voucher.Item("CurrencyID"), "")

        Dim creditVoucherKey As Long

        QDS.RemoveParameters(False)
        QDS.AddParameter("@VoucherKey", OverrideBlank(parms.Item("VoucherKey"), 0))
        Dim row As DataRow = QDS.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGetAppliedAmounts")

        If QDS.Populated Then creditVoucherKey = OverrideNull(row.Item("CreditVoucher"))

        QDS.RemoveParameters(False)
        QDS.AddParameter("@VendorKey", vendorKey)
        QDS.AddParameter("@VoucherKey", voucherKey)
        ' @Side receives the CreditVoucher value as it stands, not the 0/1 choice loadCredits
        ' makes. It is 0 when the applied-amounts lookup returns no row.
        QDS.AddParameter("@Side", creditVoucherKey)
        QDS.AddParameter("@GLCompanyKey", glCompanyKey)
        QDS.AddParameter("@AppliedOnly", 0)
        QDS.AddParameter("@CurrencyID", currencyID)
        Dim dt As DataTable = QDS.ExecuteDataTable("sptVoucherCreditGetList")
        addTable(dt, "unappliedCredits")

        Return setResponse()
    End Function

    ' End Prepayment and Credit 
End Class
End Namespace
