' Saves a vendor invoice header received as an ASObject and returns its key, or zero or a negative
' code on failure. For an existing voucher it first compares the incoming sales tax keys and
' exchange rate with the stored row. After the save through sptVoucherUpdate, it runs follow-up
' procedures only for what changed: amount recalculation for tax keys, and line exchange-rate
' refresh for the rate. It sets response("refreshLines") so the caller knows whether lines must
' reload. When the save succeeded and no errors exist, it merges default custom field values from
' the purchase order type's header field set, then validates and saves them.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common

Imports com.TheSilentGroup.Fluorine
Imports WJApp.Modules.CustomFields


Namespace WJAPP.Modules.Purchasing
Partial Public Class Voucher
    Inherits GALTEVIO.Framework.TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

#Region "Methods/Functions"

    'update or create a new vendor invoice header
    Private Function updateVoucherHeader(ByVal val As ASObject) As Long

        ' Despite the names, each flag becomes 1 when the value differs from what is stored, and
        ' stays 0 otherwise; their sum decides refreshLines.
        Dim taxesMatch, exchangeRateMatch As Integer
        ' Failure sentinel, also restored if the save throws.
        Dim ret As Long = -9999

        ' A blank or missing key gives 0, meaning a new voucher, so the change checks below are
        ' skipped.
        Dim VoucherKey As Long = u.OverrideBlank(val("VoucherKey"), 0, "")
        Dim Number, Description As String
        Number = ""
        Description = ""

        If VoucherKey > 0 Then

            'get info from db to check if totals have changed
            d.RemoveParameters(False)
            d.AddParameter("@voucherKey", VoucherKey, 0, 0)
            Dim sqlString As String = "select SalesTaxKey, SalesTax2Key, ExchangeRate from tVoucher (nolock) where VoucherKey = @voucherKey"
            Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sqlString)

            ' If no stored row is found, neither flag is set.
            If d.Populated Then
                If u.OverrideBlank(val("SalesTaxKey"), 0, "") <> u.OverrideNull(dr("SalesTaxKey"), 0) Then
                    taxesMatch = 1
                End If
                If u.OverrideBlank(val("SalesTax2Key"), 0, "") <> u.OverrideNull(dr("SalesTax2Key"), 0) Then
                    taxesMatch = 1
                End If
                ' Both sides are rounded to 7 places, so 1.2345678 against 1.2345679 counts as a
                ' change.
                If u.OverrideBlank(val("ExchangeRate"), 0.0, "", 7) <> u.OverrideNull(dr("ExchangeRate"), 0.0, 7) Then
                    exchangeRateMatch = 1
                End If
            End If

            ' When the currency is unchanged but the rate differs from PExchangeRate, the rate is
            ' flagged and copied into PExchangeRate before the parameters below read it, so both
            ' are saved equal.
            If u.OverrideBlank(val("CurrencyID"), "") = u.OverrideBlank(val("PCurrencyID"), "") Then
                If u.OverrideBlank(val("ExchangeRate"), 0.0, "", 7) <> u.OverrideBlank(val("PExchangeRate"), 0.0, "", 7) Then
                    exchangeRateMatch = 1
                    val("PExchangeRate") = val("ExchangeRate")

                End If
            End If
        End If
        Dim Vendor As Long = u.OverrideBlank(val("VendorKey"), 0, "")

        'if it is a new bill or the vendor has changed from when the previous bill was created
        'we need to use the new vendor's terms
        Dim termsDays As Integer = 10
        Dim termsNet As Integer = 30
        Dim termsPercent As Decimal = 0.0
        ' With no vendor, the defaults of 10 days, 30 net and 0 percent stand; otherwise the
        ' vendor's terms replace them, with null columns becoming 0.
        If Vendor > 0 Then
            Dim drV As DataRow = f.GetCompanyRow(Vendor)
            termsDays = u.OverrideNull(drV("TermsDays"), 0)
            termsPercent = u.OverrideNull(drV("TermsPercent"), 0.0, 2)
            termsNet = u.OverrideNull(drV("TermsNet"), 0)

        End If
        Try
            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", SqlDbType.Int, 16, VoucherKey, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@CreatedByKey", userKey, 0, 0)
            d.AddParameter("@VendorKey", SqlDbType.Int, 16, Vendor, 0, 0)
            d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(val("InvoiceDate"), True), 0, 0)
            d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(val("PostingDate"), True), 0, 0)
            d.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(val("InvoiceNumber"))), 0, 0)
            d.AddParameter("@DateReceived", SqlDbType.SmallDateTime, 16, u.DBValue(val("DateReceived")), 0, 0)
            ' Terms sent by the client win; the vendor or default terms only fill blanks.
            d.AddParameterDec("@TermsPercent", u.DBValue(u.OverrideBlank(val("TermsPercent"), CType(termsPercent, Double), "", 2)))
            d.AddParameter("@TermsDays", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("TermsDays"), CType(termsDays, Long), "")), 0, 0)
            d.AddParameter("@TermsNet", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("TermsNet"), CType(termsNet, Long), "")), 0, 0)
            d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(val("DueDate"), True), 0, 0)
            d.AddParameter("@Description", u.DBValue(u.OverrideBlank(val("Description"), "")), 0, 0)
            d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("ApprovedByKey"), 0, ""), 0), 0, 0)
            d.AddParameter("@APAccountKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("APAccountKey"), 0, ""), 0), 0, 0)
            d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("ClassKey"), 0, ""), 0), 0, 0)
            d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("ProjectKey"), 0, ""), 0), 0, 0)
            d.AddParameter("@Downloaded", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(val("Downloaded"), 0, "")), 0, 0)
            d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("SalesTaxKey"), 0, "")), 0, 0)
            d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("SalesTax2Key"), 0, "")), 0, 0)
            ' The tax amount parameters are added without a value in this call.
            d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 0)
            d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 0)
            d.AddParameter("@GLCompanyKey", u.DBValue(u.OverrideBlank(val("GLCompanyKey"), 0, ""), 0), 0, 0)
            d.AddParameter("@OfficeKey", u.DBValue(u.OverrideBlank(val("OfficeKey"), 0, ""), 0), 0, 0)
            d.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, u.OverrideBlank(val("OpeningTransaction"), 0, ""), 0, 0)
            d.AddParameter("@VoucherType", SqlDbType.SmallInt, u.OverrideBlank(val("VoucherType"), 0, ""))
            ' Taxes are not recalculated during the update; that happens afterwards through
            ' sptVoucherRecalcAmounts, and only when a tax key changed.
            d.AddParameter("@RecalcTaxes", SqlDbType.TinyInt, 16, 0, 0, 0)
            d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(val("CurrencyID"), "")), 0, 0)
            ' A blank rate defaults to 1.0 and is rounded to 6 places, while the parameter is
            ' declared with precision 24 and scale 7.
            d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(val("ExchangeRate"), 1.0, "", 6), 24, 7)
            d.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(val("PCurrencyID"), "")), 0, 0)
            d.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(val("PExchangeRate"), 1.0, "", 6), 24, 7)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@CompanyMediaKey", u.DBValue(u.OverrideBlank(val("CompanyMediaKey"), 0, ""), 0), 0, 0)

            d.AddParameter("@SalesTax1AmountControl", SqlDbType.Money, u.OverrideBlank(val("SalesTax1AmountControl"), 0.0, "", 2))
            d.AddParameter("@SalesTax2AmountControl", SqlDbType.Money, u.OverrideBlank(val("SalesTax2AmountControl"), 0.0, "", 2))
            d.AddParameter("@VoucherTotalNoTaxesControl", SqlDbType.Money, u.OverrideBlank(val("VoucherTotalNoTaxesControl"), 0.0, "", 2))
            d.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(val("GLCExchangeRate"), 1.0, "", 6), 24, 7)
            d.AddParameter("@PurchaseOrderTypeKey", u.DBValue(u.OverrideBlank(val("PurchaseOrderTypeKey"), 0, ""), 0), 0, 0)
            d.AddParameter("@PaymentAddressKey", u.DBValue(u.OverrideBlank(val("PaymentAddressKey"), 0, ""), 0), 0, 0)

            d.ExecNonQuery("sptVoucherUpdate")
            ' A positive value is the saved voucher key, whether new or existing; zero or negative
            ' means the procedure refused the save.
            ret = d.ReturnValue

            If ret <= 0 Then
                ' Codes -1 through -6 are recorded as the bare code; any other value, such as 0,
                ' gives a message with the number, like "error 0".
                Select Case d.ReturnValue
                    Case -6
                        appendError("-6", "row", "", "")
                    Case -5
                        appendError("-5", "row", "", "")
                    Case -4
                        appendError("-4", "row", "", "")
                    Case -3
                        appendError("-3", "row", "", "")
                    Case -2
                        appendError("-2", "row", "", "")
                    Case -1
                        appendError("-1", "row", "", "")
                    Case Else
                        appendError("Error saving the vendor invoice: error " & ret, "row", "", "")
                End Select


            Else
                ' The flags can only be set for existing vouchers, so a newly created voucher
                ' never triggers these follow-up calls.
                If taxesMatch = 1 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@VoucherKey", ret, 0, 0)
                    d.ExecNonQuery("sptVoucherRecalcAmounts")
                End If
                If exchangeRateMatch = 1 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@Entity", "tVoucher", 0, 0)
                    d.AddParameter("@EntityKey", ret, 0, 0)
                    ' After the lines take the new rate, orderCalcAmountoBillOnApplied is called
                    ' with the same voucher key.
                    d.ExecNonQuery("spCurrencyRefreshExchangeRateOnLines")
                    orderCalcAmountoBillOnApplied(ret)
                End If
            End If
        Catch ex As Exception
            ' The exception is recorded as an error and ret is reset, so the caller sees a
            ' failure.
            appendError("Error saving the vendor invoice: " & ex.Message, "row", "", "")
            ret = -9999
        End Try

        ' refreshLines is driven by the flags alone, so it can be 1 even when the save failed.
        If (taxesMatch + exchangeRateMatch) > 0 Then
            'if taxes or the exchange rate changed on the header then we need to refresh the lines
            response("refreshLines") = 1
        Else
            response("refreshLines") = 0
        End If


        ' This check covers errors appended above as well as any recorded before this method ran.
        If Not errorsExist Then


            ' Custom fields are handled only after a successful save and only when the request
            ' carries a CF object.
            If ret > 0 And Not val("CF") Is Nothing Then

                'validate the CF in the POTYPE
                Dim POTypeKey As Long = u.OverrideBlank(val("PurchaseOrderTypeKey"), 0, "")
                ' Stays 0 when there is no purchase order type or its row is not found, and that 0
                ' is passed on to loadCF.
                Dim HFieldSetKey As Long = 0
                If POTypeKey > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@PurchaseOrderTypeKey", POTypeKey, 0, 0)
                    Dim poDR As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
                    If d.Populated Then
                        HFieldSetKey = u.OverrideNull(poDR("HeaderFieldSetKey"), 0)
                    End If
                End If

                Dim cf As New CFManager
                cf.DAL = d
                ' The loaded values serve as defaults, and the loaded fields as the definitions to
                ' validate against.
                Dim asOBJ As ASObject = cf.loadCF(HFieldSetKey, 0, False, userKey, "", False, 0)

                For Each entry As DictionaryEntry In asOBJ("values")
                    Dim cfValues As ASObject = val("CF")("values")
                    ' A default is added only for keys absent from the incoming values; a key that
                    ' is present keeps its value even when that value is Nothing.
                    If IsNothing(cfValues(entry.Key)) And Not cfValues.Contains(entry.Key) Then
                        val("CF")("values").Add(entry.Key, entry.Value) 'give a default value
                    End If
                Next

                ' Incoming field definitions are replaced by the type's, so validation follows the
                ' current field set.
                val("CF")("fields") = asOBJ("fields")

                If cf.validate(val("CF"), False) = True Then
                    ' Custom fields are stored under "VI_Header" against the voucher key; if
                    ' validation fails nothing is saved here, but the header save stands.
                    cf.save(val("CF"), "VI_Header", ret, userKey)
                End If

            End If

        End If

        ' Callers get the voucher key, zero, a negative procedure code, or -9999 after an
        ' exception.
        Return ret

    End Function


#End Region

End Class
End Namespace
