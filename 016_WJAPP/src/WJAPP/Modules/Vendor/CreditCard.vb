' Builds the view data for a vendor credit card voucher identified by VoucherKey. After the access
' check, it records that the voucher was viewed, then loads the voucher and attaches the company
' name and, when one can be resolved, the company address. Card details are decrypted into a
' separate ccInfo object, and are masked once the voucher has an amount paid. Expense lines and
' applied invoices are added last.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports System.Data.SqlClient

Namespace WJAPP.Modules.Vendor

Public Class CreditCard
  Inherits RemoteObjectHandler

  Public Function loadModule(ByVal request As ASObject) As ASObject
    ' Unlike the ACH handler, this one passes False as the third initRequest flag and has no
    ' init-data branch. Every call returns the full voucher set.
    If Not initRequest(request, True, False) Then Return response

    'Get parameters
    Dim voucherKey As Long = OverrideBlank(parms("VoucherKey"), 0, "")
    Dim userName As String = OverrideBlank(parms("UserName"), "No Name")
    Dim companyAddressKey As Long = 0
    Dim ccNumber As String = ""

    'Check permissions

    If Not checkAccess("vPayment", voucherKey, "", True, True, False, "") Then Return setResponseAccessDenied()

    'Update Viewed status - do this even if they don't have add permissions

    d.RemoveParameters(False)
    d.AddParameter("@VoucherKey", voucherKey, 0, 0)
    d.AddParameter("@ViewedByName", userName, 0, 0)
    ' This update runs after the access check but before any data is read, so a view is recorded
    ' even if a later lookup fails.
    d.ExecNonQuery("sptVoucherUpdateViewedStatus")

    'Get information

    d.RemoveParameters(False)
    d.AddParameter("@VoucherKey", voucherKey, 0, 0)
    Dim oVoucher As ASObject = d.ExecuteASObject("sptVoucherGet")

    'Get company address
    Dim oGLCompany As DataRow
    ' With a GL company, the name and address come from sptGLCompanyGet. If that company has no
    ' address key, the voucher company's DefaultAddressKey is used instead. Without a GL company,
    ' both the name and the default address come from the voucher company.
    If OverrideNull(oVoucher("GLCompanyKey"), 0) > 0 Then
      d.RemoveParameters(False)
      d.AddParameter("@GLCompanyKey", SqlDbType.Int, OverrideNull(oVoucher("GLCompanyKey"), 0))
      oGLCompany = d.ExecuteDataRow("sptGLCompanyGet")

      oVoucher("CompanyName") = oGLCompany("CompanyName")
      companyAddressKey = OverrideNull(oGLCompany("AddressKey"), 0)
      If companyAddressKey = 0 Then
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, OverrideNull(oVoucher("CompanyKey"), 0))
        Dim oCmp As DataRow = d.ExecuteDataRow("sptCompanyGet")
        companyAddressKey = OverrideNull(oCmp("DefaultAddressKey"), 0)
      End If
    Else
      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", SqlDbType.Int, OverrideNull(oVoucher("CompanyKey"), 0))
      oGLCompany = d.ExecuteDataRow("sptCompanyGet")

      oVoucher("CompanyName") = oGLCompany("CompanyName")
      companyAddressKey = OverrideNull(oGLCompany("DefaultAddressKey"), 0)
    End If
    ' The "address" entry is added only when the chain above ends with a positive key. Otherwise
    ' the voucher has no address member.
    If companyAddressKey > 0 Then
      d.RemoveParameters(False)
      d.AddParameter("@AddressKey", companyAddressKey, 0, 0)
      oVoucher.Add("address", d.ExecuteASObject("sptAddressGet"))
    End If

    data.Add("voucher", oVoucher)

    ' Credit Card information
    Dim vendorccNumber As String = Decrypt(OverrideNull(oVoucher("CCNumber")), True, False)
    Dim vendorccV As String = Decrypt(OverrideNull(oVoucher("CCV")), True, False)
    ' The expiration date is built as month, a slash and year, taken from the voucher fields as
    ' stored.
    Dim vendorcCExpDate As String = OverrideNull(oVoucher("CCExpMonth")) & "/" & OverrideNull(oVoucher("CCExpYear"))
    ' A voucher with any amount paid gets its card number passed through maskCCData with 4, and
    ' its CCV replaced by "***". An unpaid voucher returns the decrypted values as they are.
    If oVoucher("AmountPaid") > 0 Then
      vendorccNumber = maskCCData(vendorccNumber, 4)
      vendorccV = "***"
    End If

    Dim ccInfo As New ASObject
    ccInfo.Add("CCNumber", vendorccNumber)
    ccInfo.Add("CCV", vendorccV)
    ccInfo.Add("ExpirationDate", vendorcCExpDate)
    ccInfo.Add("VoucherID", OverrideNull(oVoucher("VoucherID")))
    ccInfo.Add("PreAuthCCExpDate", oVoucher("PreAuthCCExpDate"))
    data.Add("ccInfo", ccInfo)

    ' get vendor credit card expense lines
    d.RemoveParameters(False)
    d.AddParameter("@VoucherKey", voucherKey, 0, 0)
    dt = d.ExecuteDataTable("sptVoucherDetailGetList")
    ' "expenses" and "invoices" are added as raw DataTables, unlike the voucher, which comes back
    ' as an ASObject.
    data.Add("expenses", dt)

    ' invoices
    d.RemoveParameters(False)
    d.AddParameter("@VoucherKey", voucherKey, 0, 0)
    dt = d.ExecuteDataTable("sptVoucherCCGetList")
    data.Add("invoices", dt)

    Return setResponse()
  End Function

End Class

End Namespace
