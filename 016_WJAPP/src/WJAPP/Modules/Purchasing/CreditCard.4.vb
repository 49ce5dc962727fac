' Saves a credit card charge voucher header and adds, updates or deletes its detail lines for a
' remote client. updateVoucherHeader reads the stored voucher first and flags which recalculations
' a change needs. It then saves through sptVoucherUpdateCC, runs the flagged recalculation
' procedures and sets response("refreshLines") so the client knows to reload lines. Each public
' detail method calls initRequest and checks the purch_usecreditcard right on the voucher before
' delegating to a line method. All of them share d, parms and response, so d's parameters are
' cleared before each command.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports WJAPP.Modules.Shared
Imports com.TheSilentGroup.Fluorine
Imports System.Web.Mail
Imports WJAPP.Modules.Reporting
Imports System.Web.UI
Imports System.Linq
Imports GALTEVIO.Framework
Imports System.Math


Imports ComponentSpace.SAML2
Imports System.Web
Imports System.Web.Configuration
Imports System.Data
Imports System.Drawing.Image
Imports AuthorizeNet
Imports AuthorizeNet.Api.Contracts.V1
Imports AuthorizeNet.Api.Controllers
Imports AuthorizeNet.Api.Contracts.V1.MerchantAuthenticationType
Imports WNV.PDF.WNVHTMLtoPDF
Imports System.Security.Cryptography.X509Certificates
Imports ChilkatDotNet45
Imports nsoftware.InEBank
Imports System.Collections
Imports Aspose.PDF
Imports WJAPP.MapPoint
Imports System.Threading.Thread
Imports System.Web.Script.Serialization
Imports WJAPP.Modules.Shipping
Imports System.IO.Compression
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Web.UI.HtmlControls
Imports System.Runtime.Remoting.Metadata
Imports Google.Ads.Common

Imports QRCoder

Imports System.Data.SqlClient.SqlCommand
Imports GALTEVIO.ConfigurationData
Imports GALTEVIO.DataAbstraction.Data
Imports WJAPP.Modules.Common
Imports WJAPP.Modules.Items

Namespace WJAPP.Modules.Purchasing
Partial Public Class CreditCard
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

#Region "Update Credit Cards"

    ''' <summary>
    ''' Returns the value read from d.ReturnValue after sptVoucherUpdateCC: a positive voucher key
    ''' on success, otherwise that value, or -9999 if any step throws.
    ''' </summary>
    Private Function updateVoucherHeader(val As ASObject) As Long
        Dim refreshLines As Integer
        Dim refreshHeader As Integer
        Dim refreshLineTaxes As Integer
        Dim dbSession As New DBSession
        Dim _rtn As Long = -9999
        ' A blank or missing VoucherKey gives 0, so the comparison with the stored voucher is
        ' skipped and 0 is sent as @VoucherKey.
        Dim oldVoucherKey As Long = u.OverrideBlank(val("VoucherKey"), 0L, "")
        Dim oldReceiptNumber As String = ""
        Dim oldInvoiceNumber As String = ""


        dbSession.Load("user", Me.userKey, False)

        If oldVoucherKey > 0 Then
            Dim sql = "Select SalesTaxKey, SalesTax2Key, ExchangeRate, VoucherType from tVoucher (nolock) where VoucherKey = " & oldVoucherKey
            ' d still holds parameters from earlier commands, and this plain select takes none.
            d.RemoveParameters()
            Dim oldVoucher As DataRow
            oldVoucher = _
                d.ExecuteDataRow(System.Data.CommandType.Text, _
                                         sql)
            ' If no stored row comes back, no refresh flag is set and the save goes ahead without
            ' any follow-up recalculation.
            If d.Populated Then

                ' A different primary or secondary tax key sets refreshHeader, which makes
                ' sptVoucherRecalcAmounts run on the saved voucher.
                If Not u.OverrideBlank(val("SalesTaxKey"), 0L, "") = u.OverrideNull(oldVoucher("SalesTaxKey"), 0L) Then refreshHeader = 1
                If Not u.OverrideBlank(val("SalesTax2Key"), 0L, "") = u.OverrideNull(oldVoucher("SalesTax2Key"), 0L) Then refreshHeader = 1
                ' A changed exchange rate sets refreshLineTaxes, which later refreshes line
                ' exchange rates and calls orderCalcAmountoBillOnApplied.
                If Not u.OverrideBlank(val("ExchangeRate"), 0.0R, "", 7) = u.OverrideNull(oldVoucher("ExchangeRate"), 0.0R, 7) Then refreshLineTaxes = 1
                ' Only a change from VoucherType 0 to 1 sets refreshLines; a change from 1 back to
                ' 0 sets nothing.
                If u.OverrideBlank(val("VoucherType"), 0L, "") = 1 And u.OverrideNull(oldVoucher("VoucherType"), 0L) = 0 Then refreshLines = 1 'header changed from non-po to po
            End If
        End If

        Try
            ' Parameters left over from the select above must be cleared before the save
            ' parameters are added.
            d.RemoveParameters()
            d.AddParameter("@VoucherKey", SqlDbType.Int, 16, oldVoucherKey)
            d.AddParameter("@CompanyKey", Me.companyKey)
            d.AddParameter("@CreatedByKey", Me.userKey)
            d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.OverrideBlank(val("VendorKey"), 0L, ""))
            d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(val("InvoiceDate"), True))
            d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(val("PostingDate"), True))
            d.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(val("InvoiceNumber"))))
            d.AddParameter("@DateReceived", SqlDbType.SmallDateTime, 16, u.DBValue(val("DateReceived")))
            d.AddParameterDec("@TermsPercent", u.DBValue(u.OverrideBlank(val("TermsPercent"), 0.0R, "", 2)))
            d.AddParameter("@TermsDays", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("TermsDays"), 0L, "")))
            d.AddParameter("@TermsNet", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("TermsNet"), 0L, "")))
            d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(val("DueDate"), True))
            d.AddParameter("@Description", u.DBValue(u.OverrideBlank(val("Description"), "")))
            d.AddParameter("@Comment", u.DBValue(u.OverrideBlank(val("Comment"), "")))
            d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("ApprovedByKey"), 0L, ""), 0L))
            d.AddParameter("@APAccountKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("APAccountKey"), 0L, ""), 0L))
            d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("ClassKey"), 0L, ""), 0L))
            d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("ProjectKey"), 0L, ""), 0L))
            d.AddParameter("@Downloaded", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(val("Downloaded"), 0L, ""))) ' tiny int will not take a blank value
            d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("SalesTaxKey"), 0L, "")))
            d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("SalesTax2Key"), 0L, "")))
            d.AddParameter("@SalesTax1Amount", SqlDbType.Money, u.OverrideBlank(val("SalesTax1Amount"), 0.0R, "", 2))
            d.AddParameter("@SalesTax2Amount", SqlDbType.Money, u.OverrideBlank(val("SalesTax2Amount"), 0.0R, "", 2))
            d.AddParameter("@VoucherTotal", SqlDbType.Money, u.OverrideBlank(val("VoucherTotal"), 0.0R, "", 2))
            d.AddParameter("@GLCompanyKey", u.DBValue(u.OverrideBlank(val("GLCompanyKey"), 0L, ""), 0L))
            d.AddParameter("@OfficeKey", u.DBValue(u.OverrideBlank(val("OfficeKey"), 0L, ""), 0L))
            d.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, u.OverrideBlank(val("OpeningTransaction"), 0L, ""))
            d.AddParameter("@BoughtFromKey", SqlDbType.Int, 16, u.OverrideBlank(val("BoughtFromKey"), 0L, ""))
            d.AddParameter("@BoughtFrom", SqlDbType.VarChar, 250, u.OverrideBlank(val("BoughtFrom"), ""))
            d.AddParameter("@BoughtByKey", SqlDbType.Int, 16, u.OverrideBlank(val("BoughtByKey"), 0L, ""))
            d.AddParameter("@VoucherType", SqlDbType.Int, 16, u.OverrideBlank(val("VoucherType"), 0L, ""))
            d.AddParameter("@Receipt", SqlDbType.Int, 16, u.OverrideBlank(val("Receipt"), 0L, ""))
            d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(val("CurrencyID"), "")))
            ' Exchange rates default to 1.0 rather than 0 when blank, so a missing rate leaves
            ' amounts unchanged instead of zeroing them.
            d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(val("ExchangeRate"), 1.0R, "", 6), 24, 7)
            ' Every save made from this method sends @WJAPP as 1.
            d.AddParameter("@WJAPP", SqlDbType.Int, 16, 1)
            d.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(val("GLCExchangeRate"), 1.0R, "", 6), 24, 7)
            d.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(val("PCurrencyID"), "")))
            d.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(val("PExchangeRate"), 1.0R, "", 6), 24, 7)
            d.ExecNonQuery("sptVoucherUpdateCC")

            _rtn = d.ReturnValue
            ' The follow-up procedures receive _rtn, the saved key. The flags can only be set when
            ' a stored voucher was found, so they never run for a voucher key of 0.
            If _rtn > 0 Then
                If refreshHeader = 1 Then
                    d.RemoveParameters()
                    d.AddParameter("@VoucherKey", _rtn)
                    d.ExecNonQuery("sptVoucherRecalcAmounts")
                End If
                If refreshLineTaxes = 1 Then
                    d.RemoveParameters()
                    d.AddParameter("@Entity", "tVoucher")
                    d.AddParameter("@EntityKey", _rtn)
                    d.ExecNonQuery("spCurrencyRefreshExchangeRateOnLines")

                    ' Runs only after the line exchange rates have been refreshed, and never after
                    ' a header-only recalculation.
                    Me.orderCalcAmountoBillOnApplied(_rtn)
                End If
            Else
                ' Codes -1 to -4 are passed as the bare code text. Any other value gets a message
                ' with the number, so -7 gives "Error saving the credit card charge: error -7".
                Select Case d.ReturnValue
                    Case -1
                        appendError("-1", "row")
                    Case -2
                        appendError("-2", "row")
                    Case -3
                        appendError("-3", "row")
                    Case -4
                        appendError("-4", "row")
                    Case Else
                        appendError("Error saving the credit card charge: error " & _rtn, "row")
                End Select
            End If
        Catch ex As Exception
            appendError("Error saving the credit card charge: " & ex.Message, "row")
            ' A failure in a recalculation procedure after a successful save also lands here, so
            ' -9999 is returned even though the voucher row was written.
            _rtn = -9999
        End Try

        ' The flags are set before the save, so refreshLines can be 1 even when the save failed.
        If refreshLines + refreshHeader + refreshLineTaxes > 0 Then
            response("refreshLines") = 1
        Else
            response("refreshLines") = 0
        End If

        Return _rtn
    End Function

    Public Function updateDetail(request As ASObject) As ASObject
        ' When initRequest fails, its response is returned unchanged and no access check or save
        ' happens.
        If Not initRequest(request, True) Then Return response
        Dim _dataItem As ASObject = parms("dataItem")
        Dim _lineTaxes As Array = parms("lineTaxes")

        ' Access is checked on the parent voucher, not on the line; a blank VoucherKey is checked
        ' as 0.
        If Not checkAccess("tVoucher",
                   u.OverrideBlank(_dataItem("VoucherKey"), 0L, ""), "purch_usecreditcard", True) Then Return setResponseAccessDenied()

        ' The line is saved first so that updateExclude1099 and updateTaxes receive its key,
        ' including a newly assigned one.
        Dim _key As Long = Me.updateLine(_dataItem)
        Me.updateExclude1099(_key, _dataItem)
        Me.updateTaxes(_key, _dataItem, _lineTaxes)
      

        Dim keyMap As New ArrayList
        ' Pairs the client's VoucherDetailKey with the saved key, so the client can replace its
        ' own key with the saved one; the map always holds exactly one entry.
        keyMap.Add(Me.createMapItem(u.OverrideBlank(_dataItem("VoucherDetailKey")), _key))
        response("keyMap") = keyMap.ToArray
        response("key") = _key

        Return setResponse()
    End Function

    ''' <summary>
    ''' Follows the same steps as updateDetail but saves the line through insertLine.
    ''' </summary>
    Public Function insertDetail(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim _dataItem As ASObject = parms("dataItem")
        Dim _lineTaxes As Array = parms("lineTaxes")

        If Not checkAccess("tVoucher",
                   u.OverrideBlank(_dataItem("VoucherKey"), 0L, ""), "purch_usecreditcard", True) Then Return setResponseAccessDenied()

        ' The key returned by insertLine is the one passed to updateExclude1099 and updateTaxes
        ' and sent back in keyMap and key.
        Dim _key As Long = Me.insertLine(_dataItem)
        Me.updateExclude1099(_key, _dataItem)
        Me.updateTaxes(_key, _dataItem, _lineTaxes)

        Dim keyMap As New ArrayList
        keyMap.Add(Me.createMapItem(u.OverrideBlank(_dataItem("VoucherDetailKey")), _key))
        response("keyMap") = keyMap.ToArray
        response("key") = _key

        Return setResponse()
    End Function

    ''' <summary>
    ''' Reads VoucherKey and VoucherDetailKey straight from parms instead of a dataItem, and returns
    ''' no key map.
    ''' </summary>
    Public Function deleteDetail(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        If Not checkAccess("tVoucher",
                   u.OverrideBlank(parms("VoucherKey"), 0L, ""), "purch_usecreditcard", True) Then Return setResponseAccessDenied()

        ' A blank VoucherDetailKey is passed through OverrideBlank with no default, unlike the
        ' keys above, which default to 0.
        Dim _key As Long = u.OverrideBlank(parms("VoucherDetailKey"))
        Me.deleteLine(_key)
      
        Return setResponse()
    End Function

   
#End Region

End Class


End Namespace
