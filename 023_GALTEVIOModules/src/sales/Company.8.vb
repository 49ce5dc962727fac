' Vendor-scoped listing endpoints for Fluorine remoting calls, all built on one pattern. Each
' method initializes the request, reads VendorKey from the request parameters, and builds a SELECT
' on a listing view limited to the current companyKey and that vendor. When the company's
' RestrictToGLCompany preference is 1, the query is further limited to GL companies the current
' userKey has access rows for. The rows are added to the response under the name "table".
' initRequest must succeed before companyKey, userKey or parms are used.
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Web
Imports GALTEVIO.Framework

Namespace sales
Partial Public Class Company
  Inherits Framework.RemoteObjectHandler
  Implements Framework.IValidation

  Function getIOs(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    ' When initRequest fails, the response it prepared is returned and no query runs.
    If Not initRequest(request, True, False) Then Return response
    ' CLng throws if the value it receives cannot be read as a number.
    Dim vendorKey As Long = CLng(u.OverrideBlank(parms("VendorKey")))
    Dim sql As String = ""
    Dim fb As New Framework.Functions

    sql = "select * from vListing_InsertionOrder (nolock) " & _
          "Where CompanyKey = " & companyKey
    sql &= " AND VendorKey = " & vendorKey

    ' The preference is compared to 1, so any other value leaves every GL company visible.
    If u.OverrideBlank(fb.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
      ' isnull maps rows with no GL company to 0, so those rows pass only if the user has an
      ' access row with GLCompanyKey 0.
      sql &= " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
    End If

    d.RemoveParameters(False)
    Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sql)
    ' The client reads the result under the fixed name "table"; the other listing methods use the
    ' same name.
    addTable(dt, "table", "")
    Return setResponse()
  End Function

  Function getInteractiveOrders(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not initRequest(request, True, False) Then Return response
    Dim vendorKey As Long = CLng(u.OverrideBlank(parms("VendorKey")))
    Dim sql As String = ""
    Dim fb As New Framework.Functions

    sql = "select * from vListing_InteractiveOrder (nolock) " & _
          "Where CompanyKey = " & companyKey
    sql &= " AND VendorKey = " & vendorKey

    If u.OverrideBlank(fb.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
      sql &= " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
    End If

    d.RemoveParameters(False)
    Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sql)
    addTable(dt, "table", "")
    Return setResponse()
  End Function

  Function getVendorInvoices(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not initRequest(request, True, False) Then Return response
    Dim vendorKey As Long = CLng(u.OverrideBlank(parms("VendorKey")))
    Dim sql As String = ""
    Dim fb As New Framework.Functions

    sql = "select * from vListing_Voucher (nolock) " & _
          "Where CompanyKey = " & companyKey
    sql &= " AND VendorKey = " & vendorKey

    If u.OverrideBlank(fb.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
      sql &= " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
    End If

    d.RemoveParameters(False)
    Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sql)
    addTable(dt, "table", "")
    Return setResponse()
  End Function

  Function getPayments(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not initRequest(request, True, False) Then Return response
    Dim vendorKey As Long = CLng(u.OverrideBlank(parms("VendorKey")))
    Dim sql As String = ""
    Dim fb As New Framework.Functions

    ' The same filters as the other listings are applied here, but the rows are returned sorted.
    sql = "select * from vListing_Payment (nolock) Where CompanyKey = " & companyKey
    sql &= " AND VendorKey = " & vendorKey

    If u.OverrideBlank(fb.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
      sql &= " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
    End If

    ' ORDER BY is appended after the optional GL filter because it must end the statement.
    sql = sql & " order by [Check Number]"

    d.RemoveParameters(False)
    Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sql)
    addTable(dt, "table", "")
    Return setResponse()
  End Function

  Function getCCCharges(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not initRequest(request, True, False) Then Return response

    Dim fb As New Framework.Functions
    ' The value is converted implicitly on assignment to Long, not through CLng as in the other
    ' methods.
    Dim vendorKey As Long = u.OverrideBlank(parms("VendorKey"), 0, "")
    ' The vbCrLf breaks only format the SQL text and do not affect the result.
    Dim sql As String = "SELECT * FROM vListing_CCCharge WHERE CompanyKey = " & companyKey & vbCrLf

    sql &= " AND ( " & vbCrLf
    sql &= " BoughtFromKey = " & vendorKey.ToString & vbCrLf
    ' A charge matches on BoughtFromKey or on a Purchased From name equal to the vendor's company
    ' name. If the vendor has no tCompany row, the subquery yields NULL and only the key branch
    ' can match.
    sql &= " or [Purchased From] = (select CompanyName from tCompany (nolock) where CompanyKey = " & vendorKey.ToString & ") " & vbCrLf
    sql &= " ) " & vbCrLf

    If u.OverrideBlank(fb.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
      sql &= " AND ISNULL(GLCompanyKey, 0) IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey & ") "
    End If

    d.RemoveParameters(False)
    ' dt is not declared in this method, so this assigns to a dt declared outside it.
    dt = d.ExecuteDataTable(CommandType.Text, sql)
    addTable(dt, "table", "")
    Return setResponse()
  End Function

End Class
End Namespace
