' Serves a remote client, through Fluorine's ASObject, that edits check print layouts: it loads
' lookup lists, reads one layout, saves it, stores its signature file name and deletes it. Each
' public entry point first calls initRequest and returns the inherited response early if that
' fails. Otherwise it reads values from parms and calls a stored procedure, or in one case an
' inline SQL statement. Results go back as named tables added to the response, and a save hands
' the key back under "CheckFormatKey". updateCheckFormat writes into response itself, so it relies
' on initRequest having run before it.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine

Namespace Admin
Public Class GLCheckFormat
	Inherits GALTEVIO.Framework.RemoteObjectHandler

	''' <summary>
	''' Builds the two lookup lists the layout editor needs: the font list from Framework.Functions
	''' under "font", and this company's flat-file layouts of type 1 under "PositivePayLayouts".
	''' </summary>
	Public Function getLists(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return Me.response

		Dim f As New Framework.Functions
		addTable(f.getFontList, "font")

		' RemoveParameters comes first so that only @CompanyKey and @Type are added for
		' sptFlatFileGetList.
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@Type", 1)
		dt = d.ExecuteDataTable("sptFlatFileGetList")
		addTable(dt, "PositivePayLayouts")

		Return setResponse()
	End Function
	''' <summary>
	''' Returns the stored layout for one key as the "CheckData" table; a blank CheckFormatKey goes
	''' through OverrideBlank with 0 as the fallback instead of being sent empty.
	''' </summary>
	Public Function getData(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		d.RemoveParameters()
		d.AddParameter("@CheckFormatKey", u.OverrideBlank(parms.Item("CheckFormatKey"), 0))
		dt = d.ExecuteDataTable("sptCheckFormatGet")
		addTable(dt, "CheckData")

		Return setResponse()
	End Function
	''' <summary>
	''' Saves the layout sent in parms "data". It returns response as updateCheckFormat left it,
	''' without calling setResponse.
	''' </summary>
	Public Function update(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		updateCheckFormat(parms.Item("data"))

		Return Me.response
	End Function
	''' <summary>
	''' Maps each layout value in data onto a parameter of sptCheckFormatUpdate. The mapping covers
	''' positions, widths and show flags for the check face and the detail stub, the grid columns,
	''' font, date format, signature placement and flat-file key; a few values are fixed here and
	''' not taken from data.
	''' </summary>
	Public Function updateCheckFormat(ByVal data As Object)
		' "SystemFormat" is a marker meaning no explicit format, so it is turned into Nothing
		' before being sent. For example, "SystemFormat" reaches DBValue as Nothing, while
		' "MM/dd/yyyy" is passed on unchanged.
		Dim paymentdateformat As String = data("PaymentDateFormat")
		If paymentdateformat = "SystemFormat" Then
			paymentdateformat = Nothing
		End If

		d.RemoveParameters()
		d.AddParameter("@CheckFormatKey", SqlDbType.Int, 16, u.DBValue(data("CheckFormatKey")))
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey))
		d.AddParameter("@FormatName", SqlDbType.VarChar, 100, u.DBValue(data("FormatName")))
		d.AddParameter("@PaymentDateShow", SqlDbType.TinyInt, 16, u.DBValue(data("PaymentDateShow")))
		d.AddParameter("@PaymentDateX", SqlDbType.Decimal, 16, u.DBValue(data("PaymentDateX")), 9, 3)
		d.AddParameter("@PaymentDateY", SqlDbType.Decimal, 16, u.DBValue(data("PaymentDateY")), 9, 3)
		d.AddParameter("@PayToNameX", SqlDbType.Decimal, 16, u.DBValue(data("PayToNameX")), 9, 3)
		d.AddParameter("@PayToNameY", SqlDbType.Decimal, 16, u.DBValue(data("PayToNameY")), 9, 3)
		d.AddParameter("@PayToNameWidth", SqlDbType.Decimal, 16, u.DBValue(data("PayToNameWidth")), 9, 3)
		d.AddParameter("@AmountX", SqlDbType.Decimal, 16, u.DBValue(data("AmountX")), 9, 3)
		d.AddParameter("@AmountY", SqlDbType.Decimal, 16, u.DBValue(data("AmountY")), 9, 3)
		d.AddParameter("@AmountWidth", SqlDbType.Decimal, 16, u.DBValue(data("AmountWidth")), 9, 3)
		d.AddParameter("@AmountWordsX", SqlDbType.Decimal, 16, u.DBValue(data("AmountWordsX")), 9, 3)
		d.AddParameter("@AmountWordsY", SqlDbType.Decimal, 16, u.DBValue(data("AmountWordsY")), 9, 3)
		d.AddParameter("@AmountWordsWidth", SqlDbType.Decimal, 16, u.DBValue(data("AmountWordsWidth")), 9, 3)
		d.AddParameter("@AddressShow", SqlDbType.TinyInt, 16, u.DBValue(data("AddressShow")))
		d.AddParameter("@AddressX", SqlDbType.Decimal, 16, u.DBValue(data("AddressX")), 9, 3)
		d.AddParameter("@AddressY", SqlDbType.Decimal, 16, u.DBValue(data("AddressY")), 9, 3)
		d.AddParameter("@AddressWidth", SqlDbType.Decimal, 16, u.DBValue(data("AddressWidth")), 9, 3)
		d.AddParameter("@MemoShow", SqlDbType.TinyInt, 16, u.DBValue(data("MemoShow")))
		d.AddParameter("@MemoX", SqlDbType.Decimal, 16, u.DBValue(data("MemoX")), 9, 3)
		d.AddParameter("@MemoY", SqlDbType.Decimal, 16, u.DBValue(data("MemoY")), 9, 3)
		d.AddParameter("@MemoWidth", SqlDbType.Decimal, 16, u.DBValue(data("MemoWidth")), 9, 3)
		d.AddParameter("@ShowDetail1", SqlDbType.TinyInt, 16, u.DBValue(data("ShowDetail1")))
		d.AddParameter("@Detail1X", SqlDbType.Decimal, 16, u.DBValue(data("Detail1X")), 9, 3)
		d.AddParameter("@Detail1Y", SqlDbType.Decimal, 16, u.DBValue(data("Detail1Y")), 9, 3)
		d.AddParameter("@Stub1Y", SqlDbType.Decimal, 16, u.DBValue(data("Stub1Y")), 9, 3)
		d.AddParameter("@Stub2Y", SqlDbType.Decimal, 16, u.DBValue(data("Stub2Y")), 9, 3)
		d.AddParameter("@ShowDetail2", SqlDbType.TinyInt, 16, u.DBValue(data("ShowDetail2")))

		' The second detail block's position is never taken from the client; the fixed values 0.5
		' and 0.496 are sent on every save.
		d.AddParameter("@Detail2X", SqlDbType.Decimal, 16, u.DBValue(0.5), 9, 3)
		d.AddParameter("@Detail2Y", SqlDbType.Decimal, 16, u.DBValue(0.496), 9, 3)

		d.AddParameter("@GridHeight", SqlDbType.Decimal, 16, u.DBValue(data("GridHeight")), 9, 3)
		d.AddParameter("@ShowHeader", SqlDbType.TinyInt, 16, u.DBValue(data("ShowHeader")), 9, 3)
		d.AddParameter("@ColName1", SqlDbType.VarChar, 60, u.DBValue(data("ColName1")))
		d.AddParameter("@ColWidth1", SqlDbType.Decimal, 16, u.DBValue(data("ColWidth1")), 9, 3)
		d.AddParameter("@ColName2", SqlDbType.VarChar, 60, u.DBValue(data("ColName2")))
		d.AddParameter("@ColWidth2", SqlDbType.Decimal, 16, u.DBValue(data("ColWidth2")), 9, 3)
		d.AddParameter("@ColName3", SqlDbType.VarChar, 60, u.DBValue(data("ColName3")))
		d.AddParameter("@ColWidth3", SqlDbType.Decimal, 16, u.DBValue(data("ColWidth3")), 9, 3)
		d.AddParameter("@ColName4", SqlDbType.VarChar, 60, u.DBValue(data("ColName4")))
		d.AddParameter("@ColWidth4", SqlDbType.Decimal, 16, u.DBValue(data("ColWidth4")), 9, 3)
		d.AddParameter("@ColName5", SqlDbType.VarChar, 60, u.DBValue(data("ColName5")))
		d.AddParameter("@ColWidth5", SqlDbType.Decimal, 16, u.DBValue(data("ColWidth5")), 9, 3)
		d.AddParameter("@ColName6", SqlDbType.VarChar, 60, u.DBValue(data("ColName6")))
		d.AddParameter("@ColWidth6", SqlDbType.Decimal, 16, u.DBValue(data("ColWidth6")), 9, 3)
		' Only six grid columns come from the client; columns 7 and 8 are always sent with no name
		' and a width of 0.
		d.AddParameter("@ColName7", SqlDbType.VarChar, 60, u.DBValue(Nothing))
		d.AddParameter("@ColWidth7", SqlDbType.Decimal, 16, u.DBValue(0), 9, 3)
		d.AddParameter("@ColName8", SqlDbType.VarChar, 60, u.DBValue(Nothing))
		d.AddParameter("@ColWidth8", SqlDbType.Decimal, 16, u.DBValue(0), 9, 3)
		d.AddParameter("@DetPayToShow", SqlDbType.TinyInt, 16, u.DBValue(data("DetPayToShow")))
		d.AddParameter("@DetPayToX", SqlDbType.Decimal, 16, u.DBValue(data("DetPayToX")), 9, 3)
		d.AddParameter("@DetPayToY", SqlDbType.Decimal, 16, u.DBValue(data("DetPayToY")), 9, 3)
		d.AddParameter("@DetPayToWidth", SqlDbType.Decimal, 16, u.DBValue(data("DetPayToWidth")), 9, 3)
		d.AddParameter("@DetPaymentDateShow", SqlDbType.TinyInt, 16, u.DBValue(data("DetPaymentDateShow")))
		d.AddParameter("@DetPaymentDateX", SqlDbType.Decimal, 16, u.DBValue(data("DetPaymentDateX")), 9, 3)
		d.AddParameter("@DetPaymentDateY", SqlDbType.Decimal, 16, u.DBValue(data("DetPaymentDateY")), 9, 3)
		d.AddParameter("@DetPaymentWidth", SqlDbType.Decimal, 16, u.DBValue(data("DetPaymentWidth")), 9, 3)
		d.AddParameter("@DetCheckNumShow", SqlDbType.TinyInt, 16, u.DBValue(data("DetCheckNumShow")))
		d.AddParameter("@DetCheckNumX", SqlDbType.Decimal, 16, u.DBValue(data("DetCheckNumX")), 9, 3)
		d.AddParameter("@DetCheckNumY", SqlDbType.Decimal, 16, u.DBValue(data("DetCheckNumY")), 9, 3)
		d.AddParameter("@DetCheckNumWidth", SqlDbType.Decimal, 16, u.DBValue(data("DetCheckNumWidth")), 9, 3)
		d.AddParameter("@DetMemoShow", SqlDbType.TinyInt, 16, u.DBValue(data("DetMemoShow")))
		d.AddParameter("@DetMemoX", SqlDbType.Decimal, 16, u.DBValue(data("DetMemoX")), 9, 3)
		d.AddParameter("@DetMemoY", SqlDbType.Decimal, 16, u.DBValue(data("DetMemoY")), 9, 3)
		d.AddParameter("@DetMemoWidth", SqlDbType.Decimal, 16, u.DBValue(data("DetMemoWidth")), 9, 3)
		d.AddParameter("@DetCheckAmtShow", SqlDbType.TinyInt, 16, u.DBValue(data("DetCheckAmtShow")))
		d.AddParameter("@DetCheckAmtX", SqlDbType.Decimal, 16, u.DBValue(data("DetCheckAmtX")), 9, 3)
		d.AddParameter("@DetCheckAmtY", SqlDbType.Decimal, 16, u.DBValue(data("DetCheckAmtY")), 9, 3)
		d.AddParameter("@DetCheckAmtWidth", SqlDbType.Decimal, 16, u.DBValue(data("DetCheckAmtWidth")), 9, 3)
		d.AddParameter("@FontName", SqlDbType.VarChar, 100, u.DBValue(data("FontName")))
		d.AddParameter("@FontSize", SqlDbType.Int, 16, u.DBValue(data("FontSize")))
		d.AddParameter("@ShowCurrencySymbol", SqlDbType.TinyInt, 16, u.DBValue(data("ShowCurrencySymbol")))
		d.AddParameter("@PaymentDateFormat", SqlDbType.VarChar, 100, u.DBValue(paymentdateformat))
		' ShowDateFormat goes through OverrideBlank with 0 and not through DBValue, so a blank
		' entry is sent as 0.
		d.AddParameter("@ShowDateFormat", SqlDbType.TinyInt, 16, u.OverrideBlank(data("ShowDateFormat"), 0))
		d.AddParameter("@SignatureX", SqlDbType.Decimal, 16, u.DBValue(data("SignatureX")), 9, 3)
		d.AddParameter("@SignatureY", SqlDbType.Decimal, 16, u.DBValue(data("SignatureY")), 9, 3)
		d.AddParameter("@SignatureWidth", SqlDbType.Decimal, 16, u.DBValue(data("SignatureWidth")), 9, 3)
		d.AddParameter("@SignatureHeight", SqlDbType.Decimal, 16, u.DBValue(data("SignatureHeight")), 9, 3)
		' SignatureFile passes through OverrideBlank with an empty-string fallback before DBValue,
		' unlike the other text fields here.
		d.AddParameter("@SignatureFile", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(data("SignatureFile"), "")))
		d.AddParameter("@SignaturePassword", SqlDbType.VarChar, 50, u.DBValue(data("SignaturePassword")))
		d.AddParameter("@FlatFileKey", SqlDbType.Int, 16, u.DBValue(data("FlatFileKey")))

		' The procedure's return value decides the outcome. A negative value means the save
		' failed, and only -1 adds a message. Zero or more is taken as the saved key and written
		' back into data. For example, a new layout sent with key 0 that returns 57 leaves 57 in
		' both data and response, while a return of -2 adds no error and echoes the key that was
		' sent.
		d.ExecNonQuery("sptCheckFormatUpdate")
		If d.ReturnValue < 0 Then
			If d.ReturnValue = -1 Then appendError("This value could not be updated")
		Else
			data("CheckFormatKey") = d.ReturnValue
		End If
		' This runs on every path, so the client always gets a CheckFormatKey back, even after a
		' failed save.
		response("CheckFormatKey") = data("CheckFormatKey")
	End Function
	''' <summary>
	''' Sets or clears only the signature file name of one layout with a parameterized UPDATE,
	''' leaving the rest of the row as it was.
	''' </summary>
	Public Function saveSignature(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim sql As String
		Dim signaturefile As String = u.OverrideBlank(parms.Item("SignatureFile"), "")
		' A blank key falls back to 0, so the UPDATE then matches rows whose CheckFormatKey is 0.
		Dim checkformatkey As Long = u.OverrideBlank(parms.Item("CheckFormatKey"), 0)

		sql = "Update tCheckFormat Set SignatureFile = @SignatureFile Where CheckFormatKey = @CheckFormatKey"

		d.RemoveParameters()
		' An empty name is stored as NULL rather than as an empty string. For example, "" clears
		' the column while "sig.png" is stored as is. The 50-character size matches @SignatureFile
		' in updateCheckFormat.
		If signaturefile.Length > 0 Then
			d.AddParameter("@SignatureFile", SqlDbType.VarChar, 50, signaturefile)
		Else
			d.AddParameter("@SignatureFile", SqlDbType.VarChar, 50, DBNull.Value)
		End If
		d.AddParameter("@CheckFormatKey", checkformatkey)
		d.ExecNonQuery(CommandType.Text, sql, True)

		Return setResponse()
	End Function
	''' <summary>
	''' Deletes one layout by key through sptCheckFormatDelete, returning response without calling
	''' setResponse, as update does.
	''' </summary>
	Public Function deleteData(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		d.RemoveParameters()
		d.AddParameter("@CheckFormatKey", SqlDbType.Int, 16, u.OverrideBlank(parms.Item("CheckFormatKey")))
		d.ExecNonQuery("sptCheckFormatDelete")
		' The return value is checked only when ErrorCount is 0. Of the negative codes, only -1
		' adds the "could not be deleted" message; other negative values return with no error
		' text.
		If d.ErrorCount = 0 Then
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then appendError("This value could not be deleted")
			End If
		End If

		Return Me.response
	End Function

End Class
End Namespace
