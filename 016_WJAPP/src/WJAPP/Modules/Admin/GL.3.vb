' Saves, deletes and attaches signatures to the current company's check print layouts for the GL
' admin screens. Each public method follows the same order: initRequest loads the request into
' parms, hasRight checks "adminsetup_GLSettings", and only then is the shared data object d
' cleared, filled with parameters and run. Results and errors go into the shared response state,
' which setResponse returns. The company key always comes from the session's companyKey, never
' from the client.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports com.TheSilentGroup
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Admin
Partial Public Class GL
  Inherits RemoteObjectHandler
  Implements GALTEVIO.Framework.IValidation

#Region " Check Format "

  Public Function updateCheckFormat(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
    ' When initRequest fails, the response it already prepared is returned and nothing touches the
    ' database.
    If Not initRequest(request, True) Then Return response

    ' The right is checked before any parameter is read, so callers without GL settings access
    ' reach no stored procedure.
    If Not hasRight("adminsetup_GLSettings") Then Return setResponseAccessDenied()

    ' d is shared by every method of the class, so parameters left from an earlier call must be
    ' cleared before this list is built.
    d.RemoveParameters()
    d.AddParameter("@CheckFormatKey", DBValue(parms("CheckFormatKey")))
    d.AddParameter("@CompanyKey", DBValue(companyKey))
    d.AddParameter("@FormatName", DBValue(parms("FormatName")))
    d.AddParameter("@PaymentDateShow", DBValue(parms("PaymentDateShow")))
    d.AddParameter("@PaymentDateX", DBValue(parms("PaymentDateX")))
    d.AddParameter("@PaymentDateY", DBValue(parms("PaymentDateY")))
    d.AddParameter("@PayToNameX", DBValue(parms("PayToNameX")))
    d.AddParameter("@PayToNameY", DBValue(parms("PayToNameY")))
    d.AddParameter("@PayToNameWidth", DBValue(parms("PayToNameWidth")))
    d.AddParameter("@AmountX", DBValue(parms("AmountX")))
    d.AddParameter("@AmountY", DBValue(parms("AmountY")))
    d.AddParameter("@AmountWidth", DBValue(parms("AmountWidth")))
    d.AddParameter("@AmountWordsX", DBValue(parms("AmountWordsX")))
    d.AddParameter("@AmountWordsY", DBValue(parms("AmountWordsY")))
    d.AddParameter("@AmountWordsWidth", DBValue(parms("AmountWordsWidth")))
    d.AddParameter("@AddressShow", DBValue(parms("AddressShow")))
    d.AddParameter("@AddressX", DBValue(parms("AddressX")))
    d.AddParameter("@AddressY", DBValue(parms("AddressY")))
    d.AddParameter("@AddressWidth", DBValue(parms("AddressWidth")))
    d.AddParameter("@MemoShow", DBValue(parms("MemoShow")))
    d.AddParameter("@MemoX", DBValue(parms("MemoX")))
    d.AddParameter("@MemoY", DBValue(parms("MemoY")))
    d.AddParameter("@MemoWidth", DBValue(parms("MemoWidth")))
    d.AddParameter("@ShowDetail1", DBValue(parms("ShowDetail1")))
    d.AddParameter("@Detail1X", DBValue(parms("Detail1X")))
    d.AddParameter("@Detail1Y", DBValue(parms("Detail1Y")))
    d.AddParameter("@Stub1Y", DBValue(parms("Stub1Y")))
    d.AddParameter("@Stub2Y", DBValue(parms("Stub2Y")))
    d.AddParameter("@ShowDetail2", DBValue(parms("ShowDetail2")))
    ' Whatever the client sends for the second detail position is ignored; these fixed values are
    ' what gets stored.
    d.AddParameter("@Detail2X", DBValue(0.5)) 'setting the default to something reasonable.
    d.AddParameter("@Detail2Y", DBValue(0.496)) 'setting the default to something reasonable.
    d.AddParameter("@GridHeight", DBValue(parms("GridHeight")))
    d.AddParameter("@ShowHeader", DBValue(parms("ShowHeader")))
    d.AddParameter("@ColName1", DBValue(parms("ColName1")))
    d.AddParameter("@ColWidth1", DBValue(parms("ColWidth1")))
    d.AddParameter("@ColName2", DBValue(parms("ColName2")))
    d.AddParameter("@ColWidth2", DBValue(parms("ColWidth2")))
    d.AddParameter("@ColName3", DBValue(parms("ColName3")))
    d.AddParameter("@ColWidth3", DBValue(parms("ColWidth3")))
    d.AddParameter("@ColName4", DBValue(parms("ColName4")))
    d.AddParameter("@ColWidth4", DBValue(parms("ColWidth4")))
    d.AddParameter("@ColName5", DBValue(parms("ColName5")))
    d.AddParameter("@ColWidth5", DBValue(parms("ColWidth5")))
    d.AddParameter("@ColName6", DBValue(parms("ColName6")))
    d.AddParameter("@ColWidth6", DBValue(parms("ColWidth6")))
    ' Only six grid columns come from the client; columns 7 and 8 are always written as a null
    ' name with zero width.
    d.AddParameter("@ColName7", DBValue(Nothing))
    d.AddParameter("@ColWidth7", DBValue(0))
    d.AddParameter("@ColName8", DBValue(Nothing))
    d.AddParameter("@ColWidth8", DBValue(0))
    d.AddParameter("@DetPayToShow", DBValue(parms("DetPayToShow")))
    d.AddParameter("@DetPayToX", DBValue(parms("DetPayToX")))
    d.AddParameter("@DetPayToY", DBValue(parms("DetPayToY")))
    d.AddParameter("@DetPayToWidth", DBValue(parms("DetPayToWidth")))
    d.AddParameter("@DetPaymentDateShow", DBValue(parms("DetPaymentDateShow")))
    d.AddParameter("@DetPaymentDateX", DBValue(parms("DetPaymentDateX")))
    d.AddParameter("@DetPaymentDateY", DBValue(parms("DetPaymentDateY")))
    d.AddParameter("@DetPaymentWidth", DBValue(parms("DetPaymentWidth")))
    d.AddParameter("@DetCheckNumShow", DBValue(parms("DetCheckNumShow")))
    d.AddParameter("@DetCheckNumX", DBValue(parms("DetCheckNumX")))
    d.AddParameter("@DetCheckNumY", DBValue(parms("DetCheckNumY")))
    d.AddParameter("@DetCheckNumWidth", DBValue(parms("DetCheckNumWidth")))
    d.AddParameter("@DetMemoShow", DBValue(parms("DetMemoShow")))
    d.AddParameter("@DetMemoX", DBValue(parms("DetMemoX")))
    d.AddParameter("@DetMemoY", DBValue(parms("DetMemoY")))
    d.AddParameter("@DetMemoWidth", DBValue(parms("DetMemoWidth")))
    d.AddParameter("@DetCheckAmtShow", DBValue(parms("DetCheckAmtShow")))
    d.AddParameter("@DetCheckAmtX", DBValue(parms("DetCheckAmtX")))
    d.AddParameter("@DetCheckAmtY", DBValue(parms("DetCheckAmtY")))
    d.AddParameter("@DetCheckAmtWidth", DBValue(parms("DetCheckAmtWidth")))
    d.AddParameter("@FontName", DBValue(parms("FontName")))
    d.AddParameter("@FontSize", DBValue(parms("FontSize")))
    d.AddParameter("@ShowCurrencySymbol", DBValue(parms("ShowCurrencySymbol")))
    ' The client's "SystemFormat" choice is stored as an empty string, for example "SystemFormat"
    ' becomes "" while "MM/dd/yyyy" is kept as sent.
    d.AddParameter("@PaymentDateFormat", DBValue(IIf(parms("PaymentDateFormat") = "SystemFormat", "", parms("PaymentDateFormat"))))
    d.AddParameter("@ShowDateFormat", OverrideBlank(parms("ShowDateFormat"), 0, ""))
    d.AddParameter("@SignatureX", DBValue(parms("SignatureX")))
    d.AddParameter("@SignatureY", DBValue(parms("SignatureY")))
    d.AddParameter("@SignatureWidth", DBValue(parms("SignatureWidth")))
    d.AddParameter("@SignatureHeight", DBValue(parms("SignatureHeight")))
    d.AddParameter("@SignatureFile", DBValue(OverrideBlank(parms("SignatureFile"), "")))
    d.AddParameter("@SignaturePassword", DBValue(parms("SignaturePassword")))
    d.AddParameter("@FlatFileKey", DBValue(parms("FlatFileKey")))
    d.ExecNonQuery("sptCheckFormatUpdate")

    ' The procedure's return value does double duty: a negative number is an error code, and
    ' anything else is the key of the saved layout.
    If d.ReturnValue < 0 Then
      If d.ReturnValue < 0 Then appendError(d.ReturnValue.ToString, "row", d.ReturnValue, "adminCheckFormat")
    Else
      ' The key is passed back so a newly inserted layout can be addressed by later calls, for
      ' example a return of 42 sends CheckFormatKey = 42.
      data.Add("CheckFormatKey", d.ReturnValue)

    End If
    ' The reply holds either the saved key or the appended error, never both.
    Return setResponse()
  End Function

  Public Function deleteCheckFormat(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("adminsetup_GLSettings") Then Return setResponseAccessDenied()

    Dim key As Long
    ' The key from the client is converted to a Long before the ownership check uses it.
    key = OverrideBlank(parms("checkFormatKey"))

    ' The layout must belong to the current company before it is deleted.
    If Not checkFormatIsOwned(key) Then Return setResponseAccessDenied()

    ' Only the key is sent to the delete procedure, so the ownership check above is what limits
    ' deletion to the current company.
    d.RemoveParameters()
    d.AddParameter("@CheckFormatKey", key)
    d.ExecNonQuery("sptCheckFormatDelete")

    ' A negative return value is reported only when the data layer itself raised no error, so a
    ' failed call does not also add a row error.
    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        If d.ReturnValue < 0 Then appendError(d.ReturnValue.ToString, "row", key, "adminCheckFormat")
      End If
    End If
    Return setResponse()
  End Function

  Public Function saveSignature(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
    If Not initRequest(request, True) Then Return response

    If Not hasRight("adminsetup_GLSettings") Then Return setResponseAccessDenied()

    Dim sSQLCommand As String
    Dim sFileName As String = OverrideBlank(parms("SignatureFile"), "")
    ' A missing or blank key falls back to 0.
    Dim iCheckFormatKey As Long = OverrideBlank(parms("CheckFormatKey"), 0, "")

    ' An empty file name clears the stored signature by writing NULL instead of an empty value.
    If sFileName.Length > 0 Then
      sSQLCommand = "UPDATE tCheckFormat SET SignatureFile = @SignatureFile "
    Else
      sSQLCommand = "UPDATE tCheckFormat SET SignatureFile = NULL "
    End If
    ' Filtering on CompanyKey as well as the layout key means a key from another company matches
    ' no row and changes nothing.
    sSQLCommand &= "WHERE CheckFormatKey = @CheckFormatKey AND CompanyKey = @CompanyKey"

    d.RemoveParameters()
    ' The @SignatureFile parameter is added only when the SQL text refers to it, keeping the
    ' parameter list and the statement in step.
    If sFileName.Length > 0 Then
      d.AddParameter("@SignatureFile", sFileName, , )
    End If
    d.AddParameter("@CheckFormatKey", iCheckFormatKey, , )
    d.AddParameter("@CompanyKey", companyKey, , )
    d.ExecNonQuery(CommandType.Text, sSQLCommand, True)

    ' No row count is checked, so the response does not show whether a layout was actually
    ' updated.
    Return setResponse()
  End Function

#End Region

End Class
End Namespace
