' Copies default settings rows into the database for the current CompanyKey. Each Load method
' takes a named entry from tables, casts it to an Array of ASObject rows and hands each row's
' fields to a matching Insert method, then writes a "<br>"-prefixed success or error line to
' msbStatus. Each Insert method calls d.RemoveParameters before adding its own parameters,
' including CompanyKey, and ends with one d.ExecNonQuery call naming a stored procedure. Because
' every Insert method works through the same d member, the reset must come first in each one.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Text
Imports System

Namespace WJAPP.Modules.Admin
Partial Public Class LoadSettingsX
	Inherits RemoteObjectHandler

	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'Start CheckFormat
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Protected Sub InsertCheckFormat(msFormatName As String, miPaymentDateShow As Integer, mdPaymentDateX As Double, mdPaymentDateY As Double, mdPayToNameX As Double, mdPayToNameY As Double, mdPayToNameWidth As Double, mdAmountX As Double, mdAmountY As Double, mdAmountWidth As Double, mdAmountWordsX As Double, mdAmountWordsY As Double, mdAmountWordsWidth As Double, miAddressShow As Integer, mdAddressX As Double, mdAddressY As Double, mdAddressWidth As Double, miMemoShow As Integer, mdMemoX As Double, mdMemoY As Double, mdMemoWidth As Double, miShowDetail1 As Integer, mdDetail1X As Double, mdDetail1Y As Double, mdStub1Y As Double, mdStub2Y As Double, miShowDetail2 As Integer, mdDetail2X As Double, mdDetail2Y As Double, mdGridHeight As Double, miShowHeader As Integer, msColName1 As String, mdColWidth1 As Double, msColName2 As String, mdColWidth2 As Double, msColName3 As String, mdColWidth3 As Double, msColName4 As String, mdColWidth4 As Double, msColName5 As String, mdColWidth5 As Double, msColName6 As String, mdColWidth6 As Double, msColName7 As String, mdColWidth7 As Double, msColName8 As String, mdColWidth8 As Double, miDetPayToShow As Integer, mdDetPayToX As Double, mdDetPayToY As Double, mdDetPayToWidth As Double, miDetPaymentDateShow As Integer, mdDetPaymentDateX As Double, mdDetPaymentDateY As Double, mdDetPaymentWidth As Double, miDetCheckNumShow As Integer, mdDetCheckNumX As Double, mdDetCheckNumY As Double, mdDetCheckNumWidth As Double, miDetMemoShow As Integer, mdDetMemoX As Double, mdDetMemoY As Double, mdDetMemoWidth As Double, miDetCheckAmtShow As Integer, mdDetCheckAmtX As Double, mdDetCheckAmtY As Double, mdDetCheckAmtWidth As Double, msFontName As String, mlFontSize As Integer, miShowCurrencySymbol As Integer, msPaymentDateFormat As String,miShowDateFormat as Integer)

		' The parameter reset comes before any AddParameter call so this call's parameters are the
		' only ones sent to sptCheckFormatInsert.
		d.RemoveParameters
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, CompanyKey)
		d.AddParameter("@FormatName", SqlDbType.VarChar, 100, u.DBValue(msFormatName))
		d.AddParameter("@PaymentDateShow", SqlDbType.TinyInt, 16, u.DBValue(miPaymentDateShow))
		' The trailing 9, 3 arguments on the position and width parameters match a SQL
		' decimal(9,3) shape: six digits before the point and three after, so 2.5 fits as 2.500
		' and 123456.789 is the largest positive value.
		d.AddParameter("@PaymentDateX", SqlDbType.Decimal, 16, u.DBValue(mdPaymentDateX), 9, 3)
		d.AddParameter("@PaymentDateY", SqlDbType.Decimal, 16, u.DBValue(mdPaymentDateY), 9, 3)
		d.AddParameter("@PayToNameX", SqlDbType.Decimal, 16, u.DBValue(mdPayToNameX), 9, 3)
		d.AddParameter("@PayToNameY", SqlDbType.Decimal, 16, u.DBValue(mdPayToNameY), 9, 3)
		d.AddParameter("@PayToNameWidth", SqlDbType.Decimal, 16, u.DBValue(mdPayToNameWidth), 9, 3)
		d.AddParameter("@AmountX", SqlDbType.Decimal, 16, u.DBValue(mdAmountX), 9, 3)
		d.AddParameter("@AmountY", SqlDbType.Decimal, 16, u.DBValue(mdAmountY), 9, 3)
		d.AddParameter("@AmountWidth", SqlDbType.Decimal, 16, u.DBValue(mdAmountWidth), 9, 3)
		d.AddParameter("@AmountWordsX", SqlDbType.Decimal, 16, u.DBValue(mdAmountWordsX), 9, 3)
		d.AddParameter("@AmountWordsY", SqlDbType.Decimal, 16, u.DBValue(mdAmountWordsY), 9, 3)
		d.AddParameter("@AmountWordsWidth", SqlDbType.Decimal, 16, u.DBValue(mdAmountWordsWidth), 9, 3)
		d.AddParameter("@AddressShow", SqlDbType.TinyInt, 16, u.DBValue(miAddressShow))
		d.AddParameter("@AddressX", SqlDbType.Decimal, 16, u.DBValue(mdAddressX), 9, 3)
		d.AddParameter("@AddressY", SqlDbType.Decimal, 16, u.DBValue(mdAddressY), 9, 3)
		d.AddParameter("@AddressWidth", SqlDbType.Decimal, 16, u.DBValue(mdAddressWidth), 9, 3)
		d.AddParameter("@MemoShow", SqlDbType.TinyInt, 16, u.DBValue(miMemoShow))
		d.AddParameter("@MemoX", SqlDbType.Decimal, 16, u.DBValue(mdMemoX), 9, 3)
		d.AddParameter("@MemoY", SqlDbType.Decimal, 16, u.DBValue(mdMemoY), 9, 3)
		d.AddParameter("@MemoWidth", SqlDbType.Decimal, 16, u.DBValue(mdMemoWidth), 9, 3)
		d.AddParameter("@ShowDetail1", SqlDbType.TinyInt, 16, u.DBValue(miShowDetail1))
		d.AddParameter("@Detail1X", SqlDbType.Decimal, 16, u.DBValue(mdDetail1X), 9, 3)
		d.AddParameter("@Detail1Y", SqlDbType.Decimal, 16, u.DBValue(mdDetail1Y), 9, 3)
		d.AddParameter("@Stub1Y", SqlDbType.Decimal, 16, u.DBValue(mdStub1Y), 9, 3)
		d.AddParameter("@Stub2Y", SqlDbType.Decimal, 16, u.DBValue(mdStub2Y), 9, 3)
		d.AddParameter("@ShowDetail2", SqlDbType.TinyInt, 16, u.DBValue(miShowDetail2))
		d.AddParameter("@Detail2X", SqlDbType.Decimal, 16, u.DBValue(mdDetail2X), 9, 3)
		d.AddParameter("@Detail2Y", SqlDbType.Decimal, 16, u.DBValue(mdDetail2Y), 9, 3)
		d.AddParameter("@GridHeight", SqlDbType.Decimal, 16, u.DBValue(mdGridHeight), 9, 3)
		d.AddParameter("@ShowHeader", SqlDbType.TinyInt, 16, u.DBValue(miShowHeader), 9, 3)
		' The eight column name and width pairs are added in order, ColName1 and ColWidth1 through
		' ColName8 and ColWidth8.
		d.AddParameter("@ColName1", SqlDbType.VarChar, 60, u.DBValue(msColName1))
		d.AddParameter("@ColWidth1", SqlDbType.Decimal, 16, u.DBValue(mdColWidth1), 9, 3)
		d.AddParameter("@ColName2", SqlDbType.VarChar, 60, u.DBValue(msColName2))
		d.AddParameter("@ColWidth2", SqlDbType.Decimal, 16, u.DBValue(mdColWidth2), 9, 3)
		d.AddParameter("@ColName3", SqlDbType.VarChar, 60, u.DBValue(msColName3))
		d.AddParameter("@ColWidth3", SqlDbType.Decimal, 16, u.DBValue(mdColWidth3), 9, 3)
		d.AddParameter("@ColName4", SqlDbType.VarChar, 60, u.DBValue(msColName4))
		d.AddParameter("@ColWidth4", SqlDbType.Decimal, 16, u.DBValue(mdColWidth4), 9, 3)
		d.AddParameter("@ColName5", SqlDbType.VarChar, 60, u.DBValue(msColName5))
		d.AddParameter("@ColWidth5", SqlDbType.Decimal, 16, u.DBValue(mdColWidth5), 9, 3)
		d.AddParameter("@ColName6", SqlDbType.VarChar, 60, u.DBValue(msColName6))
		d.AddParameter("@ColWidth6", SqlDbType.Decimal, 16, u.DBValue(mdColWidth6), 9, 3)
		d.AddParameter("@ColName7", SqlDbType.VarChar, 60, u.DBValue(msColName7))
		d.AddParameter("@ColWidth7", SqlDbType.Decimal, 16, u.DBValue(mdColWidth7), 9, 3)
		d.AddParameter("@ColName8", SqlDbType.VarChar, 60, u.DBValue(msColName8))
		d.AddParameter("@ColWidth8", SqlDbType.Decimal, 16, u.DBValue(mdColWidth8), 9, 3)
		d.AddParameter("@DetPayToShow", SqlDbType.TinyInt, 16, u.DBValue(miDetPayToShow))
		d.AddParameter("@DetPayToX", SqlDbType.Decimal, 16, u.DBValue(mdDetPayToX), 9, 3)
		d.AddParameter("@DetPayToY", SqlDbType.Decimal, 16, u.DBValue(mdDetPayToY), 9, 3)
		d.AddParameter("@DetPayToWidth", SqlDbType.Decimal, 16, u.DBValue(mdDetPayToWidth), 9, 3)
		d.AddParameter("@DetPaymentDateShow", SqlDbType.TinyInt, 16, u.DBValue(miDetPaymentDateShow))
		d.AddParameter("@DetPaymentDateX", SqlDbType.Decimal, 16, u.DBValue(mdDetPaymentDateX), 9, 3)
		d.AddParameter("@DetPaymentDateY", SqlDbType.Decimal, 16, u.DBValue(mdDetPaymentDateY), 9, 3)
		d.AddParameter("@DetPaymentWidth", SqlDbType.Decimal, 16, u.DBValue(mdDetPaymentWidth), 9, 3)
		d.AddParameter("@DetCheckNumShow", SqlDbType.TinyInt, 16, u.DBValue(miDetCheckNumShow))
		d.AddParameter("@DetCheckNumX", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckNumX), 9, 3)
		d.AddParameter("@DetCheckNumY", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckNumY), 9, 3)
		d.AddParameter("@DetCheckNumWidth", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckNumWidth), 9, 3)
		d.AddParameter("@DetMemoShow", SqlDbType.TinyInt, 16, u.DBValue(miDetMemoShow))
		d.AddParameter("@DetMemoX", SqlDbType.Decimal, 16, u.DBValue(mdDetMemoX), 9, 3)
		d.AddParameter("@DetMemoY", SqlDbType.Decimal, 16, u.DBValue(mdDetMemoY), 9, 3)
		d.AddParameter("@DetMemoWidth", SqlDbType.Decimal, 16, u.DBValue(mdDetMemoWidth), 9, 3)
		d.AddParameter("@DetCheckAmtShow", SqlDbType.TinyInt, 16, u.DBValue(miDetCheckAmtShow))
		d.AddParameter("@DetCheckAmtX", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckAmtX), 9, 3)
		d.AddParameter("@DetCheckAmtY", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckAmtY), 9, 3)
		d.AddParameter("@DetCheckAmtWidth", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckAmtWidth), 9, 3)
		d.AddParameter("@FontName", SqlDbType.VarChar, 100, u.DBValue(msFontName))
		d.AddParameter("@FontSize", SqlDbType.Int, 16, u.DBValue(mlFontSize))
		' ShowCurrencySymbol is passed directly, without the u.DBValue call used on most other
		' inputs.
		d.AddParameter("@ShowCurrencySymbol", SqlDbType.TinyInt, 16, miShowCurrencySymbol)
		d.AddParameter("@PaymentDateFormat", SqlDbType.VarChar, 100, u.DBValue(msPaymentDateFormat))
		' @oIdentity is added as an output parameter, and @ShowDateFormat is added after it.
		d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
		d.AddParameter("@ShowDateFormat", SqlDbType.TinyInt, 16, miShowDateFormat)
		d.ExecNonQuery("sptCheckFormatInsert")
	End Sub
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'Start Media Revision reasons	
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Protected Sub LoadMediaRevisionReasons()
		Dim moASO As ASObject	
		Try
			' The Try covers the whole loop, so an exception on any row skips the rest of the
			' rows. An exception is also caught if the MediaRevisionReason entry is not an Array,
			' or if it is Nothing, because For Each over Nothing throws NullReferenceException.
			' Rows inserted before the failure stay inserted.
			For Each moASO In CType(tables("MediaRevisionReason"), Array)
				' Each field is paired with an empty-string default before it is passed on.
				InsertMediaRevisionReason(u.OverrideNull(moASO("ReasonID"), ""), u.OverrideNull(moASO("Description"), ""))
			Next
			' The success line is reached only when every row has been processed.
			msbStatus.Append("<br>Loaded Media Rev Reasons")
		Catch ex As Exception
			' On failure the exception message is appended after this label instead of the success
			' line.
			msbStatus.Append("<br>Media Rev Reasons Error: ")
			msbStatus.Append(ex.Message)
		End Try
	End Sub
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'Insert Media Revision reasons
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Protected Sub InsertMediaRevisionReason(msReasonID As String, msDescription As String)
		
		' The reset is needed because d is also used by the other Insert methods in this class.
		d.RemoveParameters
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, CompanyKey)
		d.AddParameter("@ReasonID", SqlDbType.VarChar, 50, u.DBValue(msReasonID))
		d.AddParameter("@Description", SqlDbType.VarChar, 200, u.DBValue(msDescription))
		' Every reason is inserted with Active fixed at 1, whatever the incoming row holds.
		d.AddParameter("@Active", SqlDbType.TinyInt, 16, 1)
		' An identity output parameter named @oIdentity is requested before the procedure runs.
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptMediaRevisionReasonInsert")
		
	End Sub
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'Start WidgetCompany
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Protected Sub LoadWidgetCompany()
		' WidgetCompany rows are processed first and WidgetSecurity rows second.
		Dim moASO As ASObject
		' This loop and the WidgetSecurity loop below sit outside their Try blocks. An exception
		' while reading or inserting a row leaves the method at once, so no WidgetSecurity rows
		' are processed after a WidgetCompany failure.
		For Each moASO In CType(tables("WidgetCompany"), Array)
			' WidgetKey is paired with a default of 0 and Settings with an empty string.
			InsertWidgetCompany(u.OverrideNull(moASO("WidgetKey"), 0), u.OverrideNull(moASO("Settings"), ""))
		Next
		' The Try here covers only the status append that follows the loop.
		Try
			msbStatus.Append("<br>Loaded Default Widget Company")
		Catch ex As Exception
			msbStatus.Append("<br>Default Widget Company Error: ")
			msbStatus.Append(ex.Message)
		End Try
	
		For Each moASO In CType(tables("WidgetSecurity"), Array)
			' CanView and CanEdit are paired with a default of 0. GroupName is paired with an
			' empty string.
			InsertWidgetSecurity(u.OverrideNull(moASO("WidgetKey"), 0), u.OverrideNull(moASO("GroupName"), ""), u.OverrideNull(moASO("CanView"), 0), u.OverrideNull(moASO("CanEdit"), 0))
		Next
		Try
			msbStatus.Append("<br>Loaded Default Widget Settings")
		Catch ex As Exception
			msbStatus.Append("<br>Default Widget Settings Error: ")
			msbStatus.Append(ex.Message)
		End Try
	
	End Sub
	''''''''''''''''''''''''''''''''''''''''''''
	'End WidgetCompany
	''''''''''''''''''''''''''''''''''''''''''''
	''''''''''''''''''''''''''''''''''''''''''''
	'Start Insert WidgetCompany
	''''''''''''''''''''''''''''''''''''''''''''
	Protected Sub InsertWidgetCompany(mlWidgetKey As String, msSettings As String)

		d.RemoveParameters()
		' mlWidgetKey is declared as String but is sent with SqlDbType.Int, so the text has to
		' convert to an integer, for example "12" to 12.
		d.AddParameter("@WidgetKey", SqlDbType.Int, 16, mlWidgetKey)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, CompanyKey)
		' The size comes from Len(msSettings), so "abc" gives 3. Len returns 0 for an empty string
		' and for Nothing.
		d.AddParameter("@Settings", SqlDbType.Text, Len(msSettings), u.DBValue(msSettings))
		' The stored procedure named here is sptWidgetCompanyUpdate.
		d.ExecNonQuery("sptWidgetCompanyUpdate")

	End Sub
	''''''''''''''''''''''''''''''''''''''''''''
	'End Insert WidgetCompany
	''''''''''''''''''''''''''''''''''''''''''''
	Protected Sub InsertWidgetSecurity(mlWidgetKey As String, msGroupName As String, miCanView As Integer, miCanEdit As Integer)
		
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, CompanyKey)
		d.AddParameter("@WidgetKey", SqlDbType.Int, 16, mlWidgetKey)
		' GroupName and the two permission values are passed as given, without the u.DBValue call
		' used elsewhere.
		d.AddParameter("@GroupName", SqlDbType.VarChar, 100, msGroupName)
		d.AddParameter("@CanView", SqlDbType.Int, 16, miCanView)
		d.AddParameter("@CanEdit", SqlDbType.Int, 16, miCanEdit)
		' Each call writes one group's CanView and CanEdit values for one widget under the current
		' CompanyKey.
		d.ExecNonQuery("spLoadStandardWidgetSecurity")
		
	End Sub
	''''''''''''''''''''''''''''''''''''''''''''
	'Start Layout
	''''''''''''''''''''''''''''''''''''''''''''
	Public Sub LoadLayouts()
		Dim moASO As ASObject		
		Try
			' As with the media revision reasons, one Try covers the whole loop, so a failing row
			' stops all later rows and the error text replaces the success line.
			For Each moASO In CType(tables("Layout"), Array)
				' TaskDetailOption is paired with the Long default 0L and then narrowed by CInt. A
				' value outside the Int32 range throws OverflowException, which ends the loop
				' through the Catch below.
				InsertLayout(u.OverrideNull(moASO("LayoutName"), ""), u.OverrideNull(moASO("Entity"), ""), CInt(u.OverrideNull(moASO("TaskDetailOption"), 0L)))
			Next
			msbStatus.Append("<br>Loaded Layout")            
		Catch ex As Exception
			msbStatus.Append("<br>Default Layout Error: ")
			msbStatus.Append(ex.Message)
		End Try

		''''''''''''''''''''''''''''''''''''''''''''
		'End Layout
		''''''''''''''''''''''''''''''''''''''''''''
		
	End Sub
	''''''''''''''''''''''''''''''''''''''''''''
	'Start InsertLayout
	''''''''''''''''''''''''''''''''''''''''''''
	Protected Sub InsertLayout(msLayoutName As String, msEntity As String, miTaskDetailOption As Integer)
	
		d.RemoveParameters()
		' CompanyKey, Entity, Active and TaskDetailOption use the short AddParameter form with
		' only a name and a value, while LayoutName gets an explicit VarChar type and size.
		d.AddParameter("@CompanyKey", CompanyKey)
		' The size equals the string length, so "Standard" is sent with size 8.
		d.AddParameter("@LayoutName", SqlDbType.VarChar, Len(msLayoutName), msLayoutName)
		d.AddParameter("@Entity", msEntity)
		' Active is always 1, passed as a Long literal.
		d.AddParameter("@Active", 1L)
		' CLng widens the Integer to Long, matching the Long literal used for Active.
		d.AddParameter("@TaskDetailOption", CLng(miTaskDetailOption))
		d.ExecNonQuery("spLoadLayout")
		
	End Sub
	''''''''''''''''''''''''''''''''''''''''''''
	'Start InsertLayoutBilling
	''''''''''''''''''''''''''''''''''''''''''''
	Protected Sub InsertLayoutBilling(msLayoutName As String, msWorkTypeID As String, msItemID As String, msServiceCode As String, msParentWorkTypeID As String, msEntity As String, msParentEntity As String, miDisplayOption As Integer, miDisplayOrder As Integer, miLayoutOrder As Integer, miLayoutLevel As Integer)

		' The parameters are reset first for the same reason as in the other Insert methods.
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", CompanyKey)
		' Each VarChar size is the length of its own string, so an empty string gets size 0.
		d.AddParameter("@LayoutName", SqlDbType.VarChar, Len(msLayoutName), msLayoutName)
		d.AddParameter("@WorkTypeID", SqlDbType.VarChar, Len(msWorkTypeID), msWorkTypeID)
		d.AddParameter("@ItemID", SqlDbType.VarChar, Len(msItemID), msItemID)
		d.AddParameter("@ServiceCode", SqlDbType.VarChar, Len(msServiceCode), msServiceCode)
		d.AddParameter("@ParentWorkTypeID", SqlDbType.VarChar, Len(msParentWorkTypeID), msParentWorkTypeID)
		' Entity and ParentEntity use the short form with only a name and a value, with no
		' explicit type or size.
		d.AddParameter("@Entity", msEntity)
		d.AddParameter("@ParentEntity", msParentEntity)
		' The four ordering and display integers are each widened to Long before they are added.
		d.AddParameter("@DisplayOption", CLng(miDisplayOption))
		d.AddParameter("@DisplayOrder", CLng(miDisplayOrder))
		d.AddParameter("@LayoutOrder", CLng(miLayoutOrder))
		d.AddParameter("@LayoutLevel", CLng(miLayoutLevel))
		' The stored procedure runs once per call, so the caller makes one call for each billing
		' row of a layout.
		d.ExecNonQuery("spLoadLayoutBilling")
		
	End Sub

End Class
End Namespace
