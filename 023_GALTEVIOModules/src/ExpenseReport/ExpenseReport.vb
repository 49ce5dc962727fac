' Serves expense reports, made of an envelope header and its receipt lines, to a remote client
' through stored procedures on the shared db object. prepImport and validateData check and
' normalize imported rows, and fieldScope tells header rows from receipt lines. Header validation
' pushes ExchangeRate, UserKey, both tax keys and DefaultGLCompanyKey onto every detail row, and
' line validation then reads them, so a header must be prepared before its lines. update saves the
' header first so lines have an envelope key, then inserts, updates and deletes lines, and finally
' rolls up every affected project. approve can chain into createInvoice when the company
' preference for automatic vouchers is 1.
Option Explicit On

Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace ExpenseReport


	''' <summary>
	''' Works through request state that is not declared in this class: parms, db, dt, data,
	''' response, companyKey and userKey. It also implements the two IValidation checks, prepImport
	''' and validateData.
	''' </summary>
	Public Class ExpenseReport
		Inherits GALTEVIO.Framework.RemoteObjectHandler
		Implements GALTEVIO.Framework.IValidation

		''' <summary>
		''' Normalizes one imported row in place and returns False when the row has any row error.
		''' Lookups are written back with setEntityKey so later steps and validateData see resolved
		''' keys. The header branch also stamps values onto every detail row, and the line branch
		''' depends on them.
		''' </summary>
		Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
			Dim fn As New GALTEVIO.Framework.Functions

			' projectKey and nameKey carry the resolved project and task from the line lookups
			' into the percent-complete check further down.
			Dim projectKey As Long
			Dim nameKey As Long
			Dim restrictToGLCompany As Boolean = False
			Dim currencyID As String = ""
			Dim exchangeRate As Double = 0
			Dim projectCurrencyID As String = ""

			With validation
				Dim v As Long
				Dim v1 As Long = 0
				Dim dr As DataRow

				' Read once up front, but only the line branch uses it, to decide whether the item
				' lookup is limited to a GL company.
				restrictToGLCompany = .s.RestrictToGLCompany
				If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.Header Then
					'V auto vendor
					.setEntityKey("VendorKey", fn.ValidVendor(.companyKey, .getFieldValue("VendorKey"), 0, -1))
					' Header comments allow 4000 characters; line comments are held to 500 in the
					' other branch.
					.validLength("EnvelopeNumber", 100)

					' The user must resolve as an Employee-type user. v holds the resolved key,
					' and only a positive v is treated as found.
					v = fn.validUser(.companyKey, .getFieldValue("UserKey"), GALTEVIO.Framework.UserType.Employee, -1, 0)
					.setEntityKey("UserKey", v)

					' When the user resolves, that user's GL company (0 when blank) goes into v1,
					' which is copied to every line as DefaultGLCompanyKey at the end of this
					' branch. Otherwise v1 stays 0.
					If v > 0 Then
						dr = fn.GetUserRow(v)
						v1 = OverrideBlank(dr("GLCompanyKey"), 0)
					End If


					'If multicurrency
					If .s.Session("MultiCurrency") = 1 Then
						' Currency codes are uppercased before lookup. validCurrency returns -3
						' (no bank account for the currency), -2 (blank currency: clear the code
						' and force rate 1) or -1 (unknown code). Any other return leaves the row
						' as it is.
						currencyID = UCase(.getFieldValue("CurrencyID"))
						If currencyID.Length > 0 Then
							Select Case fn.validCurrency(.companyKey, currencyID)

								'must have bankacct
								Case -3
									.addRowError("You must have a bank account for this currency")
								'blank currency
								Case -2
									.setFieldValue("CurrencyID", "")
									.setFieldValue("ExchangeRate", 1)
								'invalid currency
								Case -1
									.addRowError("Invalid currency")
							End Select
						Else
							' An empty currency code pins the rate to 1.
							.setFieldValue("ExchangeRate", 1)
						End If
					End If
					' The header rate, with 1 as its default, is copied onto every line. Line
					' conversion in the other branch reads ExchangeRate from the line, so this is
					' how lines get the header's rate.
					exchangeRate = .getFieldValue("ExchangeRate", 1, 6)
					.setValueOnEveryDetailRow("ExchangeRate", exchangeRate)

					' Both tax keys are resolved independently. The next check rejects the header
					' when both resolve to the same positive key, for example 12 and 12, while 0
					' and 0 passes.
					.setEntityKey("SalesTaxKey", fn.ValidSalesTax(.companyKey, .getFieldValue("SalesTaxKey")))
					.setEntityKey("SalesTax2Key", fn.ValidSalesTax(.companyKey, .getFieldValue("SalesTax2Key")))

					If .getFieldValue("SalesTaxKey", 0) > 0 And .getFieldValue("SalesTaxKey", 0) = .getFieldValue("SalesTax2Key", 0) Then .addRowError("You may not use the same value for Sales Tax 1 and 2")

					.validLength("Comments", 4000)

					' Every line gets ExpenseReceiptKey -1 and lineDirty True. update inserts any
					' line with a negative receipt key, so imported lines take the insert path.
					.setValueOnEveryDetailRow("ExpenseReceiptKey", -1)
					.setValueOnEveryDetailRow("lineDirty", True)
					' Header user and tax keys are pushed down so each line's project lookup and
					' tax-key checks use the envelope's values.
					.setValueOnEveryDetailRow("UserKey", .getFieldValue("UserKey", 0))
					.setValueOnEveryDetailRow("SalesTaxKey", .getFieldValue("SalesTaxKey", 0))
					.setValueOnEveryDetailRow("SalesTax2Key", .getFieldValue("SalesTax2Key", 0))

					' update reads this flag and rebuilds the header tax totals from the taxable
					' lines.
					.setFieldValue("calculateSalesTaxHeader", True)
					.setValueOnEveryDetailRow("DefaultGLCompanyKey", v1)
				Else
					.validDate("ExpenseDate")

					' Is Project Key Valid
					projectKey = fn.ValidProject(.companyKey, .getFieldValue("ProjectKey"), .getFieldValue("UserKey"), GALTEVIO.Framework.ProjectActiveStatus.Any, , 1, 0)
					.setEntityKey("ProjectKey", projectKey)
					nameKey = fn.ValidTask(projectKey, .getFieldValue("TaskKey"), GALTEVIO.Framework.TaskRestriction.Any)
					.setEntityKey("TaskKey", nameKey)

					Dim nv As Long = 0

					' Only a resolved project supplies a GL company (nv) and a project currency,
					' which is stored on the line as PCurrencyID.
					If projectKey > 0 Then
						dr = fn.GetProjectRow(projectKey)

						nv = OverrideBlank(dr("GLCompanyKey"), 0)
						projectCurrencyID = OverrideBlank(dr("CurrencyID"), "")
						.setFieldValue("PCurrencyID", projectCurrencyID)
					End If
					' The project rate falls back to 1 when it is zero or negative, or when there
					' is no project currency. Example: PExchangeRate 0 with PCurrencyID "EUR"
					' becomes 1, and PExchangeRate 0.8 with an empty PCurrencyID also becomes 1.
					If .getFieldValue("PExchangeRate", 1R) <= 0 Or .getFieldValue("PCurrencyID").Length = 0 Then .setFieldValue("PExchangeRate", 1)

					' v1 now holds the GL company the header stamped on this line, taken from the
					' header user.
					v1 = .getFieldValue("DefaultGLCompanyKey", 0)

					' With the GL-company restriction on, the project's GL company is used first,
					' and the header user's company only when nv is 0. Example: nv 7 restricts
					' items to company 7; nv 0 with v1 4 restricts them to 4.
					If restrictToGLCompany Then
						If nv > 0 Then
							.setEntityKey("ItemKey", fn.ValidItemRestrict(.companyKey, .getFieldValue("ItemKey"), GALTEVIO.Framework.ItemType.Expense, -1, nv, 0, "transactions"))
						Else
							.setEntityKey("ItemKey", fn.ValidItemRestrict(.companyKey, .getFieldValue("ItemKey"), GALTEVIO.Framework.ItemType.Expense, -1, v1, 0, "transactions"))

						End If

					Else
						' Without the restriction, any Expense-type item for the company is
						' accepted.
						.setEntityKey("ItemKey", fn.ValidItem(.companyKey, .getFieldValue("ItemKey"), GALTEVIO.Framework.ItemType.Expense, -1))

					End If
					.validLength("Description", 100)

					' A line tax amount needs a matching header tax key: a positive
					' SalesTax1Amount while the header SalesTaxKey is 0 is an error. The amount
					' test runs only when the value passes validNumber, and SalesTax2 follows the
					' same rule.
					If .validNumber("SalesTax1Amount", 0) Then If .getFieldValue("SalesTax1Amount", 0R) > 0 And .getFieldValue("SalesTaxKey", 0) = 0 Then .addRowError("There is no Sales Tax 1 ID on this Expense Report to apply to the tax amount on this line")
					If .validNumber("SalesTax2Amount", 0) Then If .getFieldValue("SalesTax2Amount", 0R) > 0 And .getFieldValue("SalesTax2Key", 0) = 0 Then .addRowError("There is no Sales Tax 2 ID on this Expense Report to apply to the tax amount on this line")

					'is Task Percent Complete Valid
					If projectKey > 0 And nameKey > 0 Then
						' Runs only when both project and task resolved. A positive result passes;
						' -3 and -2 report completed-task rights, and -1 or any other non-positive
						' result, including 0, reports an invalid task.
						Select Case fn.ValidTaskPercentComplete("'tExpenseReceipt", .getFieldValue("ExpenseReceiptKey", 0), "", nameKey, .getFieldValue("UserKey"))
							Case Is > 0

							'invalid task restrictions and previous task is not 100% complete
							Case -3
								.addRowError("The previous task is 100% complete and you do not have the rights to modify completed tasks.")
							'invalid task restrictions and task 100 complete
							Case -2
								.addRowError("The task is 100% complete and you do not have the rights to charge completed tasks.")
							'invalid TaskKey
							Case -1
								.addRowError("The Task ID is invalid")
							Case Else
								.addRowError("The Task ID is invalid")
						End Select
					End If

					' Flags default to False and numeric columns to 0 when they are checked.
					.validBoolean("PaperReceipt", False)
					.validNumber("ActualQty", 0)
					.validNumber("ActualUnitCost", 0)
					.validNumber("ActualCost", 0)
					.validNumber("Markup", 0)
					.validNumber("UnitRate", 0)
					.validNumber("GrossAmount", 0)
					.validBoolean("Billable", False)
					.validBoolean("Taxable", False)
					.validBoolean("Taxable2", False)
					.validLength("Comments", 500)

					'currencies must have matching currencies
					Dim dActualCost As Double = .convertLineAmount("ActualCost", "ExchangeRate", "PExchangeRate")
					Dim dGrossAmount As Double = .convertLineAmount("GrossAmount", "ExchangeRate", "PExchangeRate")

					.setFieldValue("PTotalCost", dActualCost)
					.setFieldValue("BillableCost", dGrossAmount)

				End If
				' True only when no row error exists for this row, whichever branch ran.
				Return Not (.rowErrorsExist)
			End With
		End Function

		''' <summary>
		''' ensures data meets requirements
		''' </summary>
		''' <param name="validation"></param>
		''' <returns>
		''' <list>
		''' <item>false - data failed required test, invalid reference or invalid length</item>
		''' <item>true - data is ok</item>
		''' </list>
		''' </returns>
		Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData

			' Only presence is checked here; lookups, lengths and number formats are handled in
			' prepImport.
			With validation
				If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.Header Then
					' A header needs both an envelope number and a user.
					.required("EnvelopeNumber")
					.required("UserKey")
				Else
					.required("ExpenseDate")
					.required("Description")

					' Item and task requirements follow the company settings. A task is required
					' only when the line has a positive ProjectKey, so a line without a project
					' passes even with RequireTasks on.
					If .s.RequireItems Then .required("ItemKey")
					If .getFieldValue("ProjectKey", 0) > 0 Then
						If .s.RequireTasks Then .required("TaskKey")
					End If

				End If
				Return Not (.rowErrorsExist)
			End With
		End Function

		''' <summary>
		''' Loads everything the client needs to show one envelope: the header, receipts,
		''' attachments, action-log comments and the calling user's row. A missing or blank
		''' ExpenseEnvelopeKey becomes 0. Each query clears parameters first so earlier ones are not
		''' sent again.
		''' </summary>
		Function getData(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Dim ExpenseEnvelopeKey As Long = OverrideBlank(parms("ExpenseEnvelopeKey"), 0)

			db.RemoveParameters()
			db.AddParameter("@ExpenseEnvelopeKey", ExpenseEnvelopeKey)
			dt = db.ExecuteDataTable("sptExpenseEnvelopeGet")

			' Each table is added under its own name only when db.Populated is set after the
			' query.
			If db.Populated Then addTable(dt, "tExpenseEnvelope")


			db.RemoveParameters()
			db.AddParameter("@ExpenseEnvelopeKey", ExpenseEnvelopeKey)
			dt = db.ExecuteDataTable("sptExpenseReceiptsGet")

			If db.Populated Then addTable(dt, "tExpenseReceipt")

			db.RemoveParameters()
			db.AddParameter("@ExpenseEnvelopeKey", ExpenseEnvelopeKey)
			dt = db.ExecuteDataTable("sptExpenseReportLoadAttachments")

			If db.Populated Then addTable(dt, "attachments")

			'add any comments sent
			db.RemoveParameters()
			db.AddParameter("@CompanyKey", companyKey)
			db.AddParameter("@Entity", "Expense Report")
			db.AddParameter("@EntityKey", ExpenseEnvelopeKey)
			' Comments are looked up by company, the entity name "Expense Report" and the envelope
			' key, the same values LogEvent is given elsewhere in this class.
			dt = db.ExecuteDataTable("sptActionLogGetUserComments")
			If db.Populated Then addTable(dt, "comments")

			'get active user preferences for tl
			db.RemoveParameters()
			db.AddParameter("@UserKey", userKey)
			dt = db.ExecuteDataTable("sptUserGet")
			' The user row goes straight into data under userDetails rather than through addTable.
			If db.Populated Then data.Add("userDetails", dt)

			setEndTime()
			Return response
		End Function

		''' <summary>
		''' Saves a whole envelope from the client in one call. The header is inserted when the key
		''' is 0 and updated otherwise. Lines with negative keys are inserted and positive keys
		''' updated, unless they are listed in DeleteKeys; listed keys are deleted with their
		''' attachments. Dates are then recalculated, the refreshed receipts are returned, and every
		''' project on the envelope before or after the save is rolled up.
		''' </summary>
		Function update(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Dim fn As New GALTEVIO.Framework.Functions


			' Header fields arrive nested under "header" and are flattened into parms so the reads
			' below find them at the top level. Add is used, so a key present in both places
			' raises an exception.
			If parms.ContainsKey("header") Then
				For Each h As DictionaryEntry In parms("header")
					parms.Add(h.Key, h.Value)
				Next
			End If

			' Only the grid's insertedItems become the line list, and they replace any gridData
			' already in parms.
			If parms.ContainsKey("lines") Then
				Dim objectArr As New ArrayList()
				For Each insertedLine As ASObject In parms("lines")("insertedItems")
					objectArr.Add(insertedLine)
				Next
				parms("gridData") = objectArr.ToArray
			End If

			Dim ExpenseEnvelopeKey As Long = OverrideBlank(parms("ExpenseEnvelopeKey"), 0)
			Dim envelopeUserKey As Long = OverrideBlank(parms("UserKey"), 0)
			Dim EnvelopeNumber As String = OverrideBlank(parms("EnvelopeNumber"))
			Dim VendorKey As Long = OverrideBlank(parms("VendorKey"), 0)
			Dim SalesTaxKey As Long = OverrideBlank(parms("SalesTaxKey"), 0)
			Dim SalesTax2Key As Long = OverrideBlank(parms("SalesTax2Key"), 0)
			' Header tax amounts start from the client's values; taxable lines are added on top of
			' them below.
			Dim SalesTax1Amount As Double = OverrideBlank(parms("SalesTax1Amount"), 0)
			Dim SalesTax2Amount As Double = OverrideBlank(parms("SalesTax2Amount"), 0)
			Dim SalesTaxAmount As Double = OverrideBlank(parms("SalesTaxAmount"), 0)
			Dim Comments As String = OverrideBlank(parms("Comments"))

			Dim DeleteKeys As String = OverrideBlank(parms("DeleteKeys"))

			Dim data As Array = parms("gridData")


			Dim ht As New Hashtable
			Dim sSQL As String
			Dim expenseReceiptKey As Long
			Dim expenseReceiptHash As Hashtable
			' DeleteKeys is a comma-separated list of receipt keys. Lines whose key string is in
			' the table are skipped during saving, and the table's values drive the delete loop
			' afterwards.
			Dim deleteKeyHash As Hashtable = DelimitedListToHashTable(DeleteKeys, ",")
			Dim projectKey As Long
			Dim cnt As Integer
			Dim line As Object
			Dim expenseKey As Long
			Dim dv As DataView
			Dim prefRow As DataRow = fn.GetPreferenceRow(companyKey)
			' Set by prepImport on imported headers; when False, the header tax amounts are saved
			' exactly as sent.
			Dim calculateSalesTaxHeader As Boolean = OverrideBlank(parms("calculateSalesTaxHeader"), False)
			Dim id As String
			Dim rowNo As Integer
			Dim anyLineTaxable As Boolean = False

			id = "grdReceipts"
			rowNo = -1

			' First pass over the lines. When header tax is recalculated, each taxable line's
			' amounts are added to the header totals. Example: a header SalesTax1Amount of 5 plus
			' taxable lines of 2.50 and 1.25 gives 8.75.
			If Not (data Is Nothing) Then
				For Each line In data
					rowNo += 1
					If OverrideBlank(line("lineDirty"), False) Then
						expenseReceiptKey = OverrideBlank(line("ExpenseReceiptKey"), 0)
					End If

					If calculateSalesTaxHeader Then

						' Taxable must equal 1 to count. Taxable2 controls the second tax
						' independently, so one line can feed both totals.
						If OverrideBlank(line("Taxable"), 0) = 1 Then
							SalesTax1Amount += OverrideBlank(line("SalesTax1Amount"), 0, "", 2)
							anyLineTaxable = True
						End If

						If OverrideBlank(line("Taxable2"), 0) = 1 Then
							SalesTax2Amount += OverrideBlank(line("SalesTax2Amount"), 0, "", 2)
							anyLineTaxable = True
						End If

					End If
				Next
			End If
			' SalesTaxAmount is replaced by the sum only when at least one line was taxable;
			' otherwise it keeps the client's value. Example: totals of 8.75 and 3.00 give 11.75.
			If calculateSalesTaxHeader Then
				If anyLineTaxable Then
					SalesTaxAmount = SalesTax1Amount + SalesTax2Amount
				End If
			End If

			' Nothing is written when errors are already recorded for this request.
			If errorsExist Then Return response

			'treat ExpenseEnvelopeKey = 0 as new expense envelope
			If ExpenseEnvelopeKey = 0 Then
				db.RemoveParameters()
				db.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(envelopeUserKey))
				db.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
				db.AddParameter("@EnvelopeNumber", SqlDbType.VarChar, 100, DBValue(EnvelopeNumber))
				' Start and end dates are sent blank here; sptExpenseEnvelopeUpdateDates is called
				' after all line changes.
				db.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, DBValue(""))
				db.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, DBValue(""))
				db.AddParameter("@Comments", SqlDbType.VarChar, 4000, DBValue(Comments))
				db.AddParameter("@VendorKey", SqlDbType.Int, 16, DBValue(VendorKey, 0))
				db.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBValue(SalesTaxKey, 0))
				db.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, DBValue(SalesTax2Key, 0))
				db.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, DBValue(OverrideBlank(SalesTax1Amount, 0, "", 2)))
				db.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, DBValue(OverrideBlank(SalesTax2Amount, 0, "", 2)))
				db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, DBValue(OverrideBlank(SalesTaxAmount, 0, "", 2)))

				db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(parms("CurrencyID"), "")))
				db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(parms("ExchangeRate"), 1, "", 6), 24, 7)

				' The output @NextTranNo is trimmed and returned to the client as EnvelopeNumber.
				db.AddParameter("@NextTranNo", SqlDbType.VarChar, ParameterDirection.Output, 100)
				db.AddIdentity("@oIdentity")
				db.ExecNonQuery("sptExpenseEnvelopeInsert")
				' The new identity must replace ExpenseEnvelopeKey before the line loop, which
				' runs only for a positive key.
				ExpenseEnvelopeKey = addIdentity("@oIdentity")

				response("EnvelopeNumber") = OverrideNull(db.GetParameterValue("@NextTranNo")).Trim()

				' Returns -1 and 0 are recorded as row errors, and the method carries on to the
				' later steps.
				Select Case db.ReturnValue
					Case -1
						appendError("The Envelope/Report Number could not be set", "row")
					Case 0
						appendError("This Envelope/Report Number already exists and may not be repeated in the system", "row")
				End Select

			Else  ' envelopekey <> 0

				' An existing envelope is updated with the same header values; unlike the insert,
				' the vendor and tax keys are passed without a 0 default.
				db.RemoveParameters()
				db.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(envelopeUserKey))
				db.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
				db.AddParameter("@ExpenseEnvelopeKey", SqlDbType.Int, 16, DBValue(ExpenseEnvelopeKey))
				db.AddParameter("@EnvelopeNumber", SqlDbType.VarChar, 100, DBValue(EnvelopeNumber))
				db.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, DBValue(""))
				db.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, DBValue(""))
				db.AddParameter("@Comments", SqlDbType.VarChar, 4000, DBValue(Comments))
				db.AddParameter("@VendorKey", SqlDbType.Int, 16, DBValue(VendorKey))
				db.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBValue(SalesTaxKey))
				db.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, DBValue(SalesTax2Key))
				db.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, DBValue(OverrideBlank(SalesTax1Amount, 0, "", 2)))
				db.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, DBValue(OverrideBlank(SalesTax2Amount, 0, "", 2)))
				db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, DBValue(OverrideBlank(SalesTaxAmount, 0, "", 2)))
				db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(parms("CurrencyID"), "")))
				db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(parms("ExchangeRate"), 1, "", 6), 24, 7)
				db.AddParameter("@NextTranNo", SqlDbType.VarChar, ParameterDirection.Output, 100)
				db.AddIdentity("@oIdentity")
				db.ExecNonQuery("sptExpenseEnvelopeUpdate")

				'add unique list of project keys
				sSQL = "select distinct er.ProjectKey from tExpenseReceipt er (nolock) "
				sSQL &= " inner join tExpenseEnvelope ee (nolock) on er.ExpenseEnvelopeKey = ee.ExpenseEnvelopeKey "
				sSQL &= " where ee.ExpenseEnvelopeKey = " & ExpenseEnvelopeKey

				db.RemoveParameters()

				dv = db.ExecuteDataView(CommandType.Text, sSQL)

				' Projects on the envelope before the lines change are collected into ht, so a
				' project that loses all its lines is still rolled up at the end.
				If db.Populated Then

					For cnt = 0 To dv.Count - 1
						projectKey = OverrideNull(dv(cnt)("ProjectKey"), 0)
						' ht is keyed by project key so each project appears once. A null
						' ProjectKey becomes 0 and is collected too.
						If Not ht.ContainsKey(projectKey) Then ht.Add(projectKey, projectKey)
					Next
				End If

			End If ' envelopekey = 0

			' Maps each new receipt key to an object holding the client's temporary key and the
			' new key; it is returned as NewKeys.
			Dim ehExpenseLines As New Hashtable

			' Lines are saved only when the envelope key is positive. Key 0 lines are skipped,
			' negative keys are inserted and positive keys are updated.
			If Not (data Is Nothing) And ExpenseEnvelopeKey > 0 Then
				For Each line In data
					expenseReceiptKey = OverrideBlank(line("ExpenseReceiptKey"), 0)

					If Not (deleteKeyHash.Contains(expenseReceiptKey.ToString)) Then
						If expenseReceiptKey <> 0 Then
							If expenseReceiptKey < 0 Then
								' The insert uses the envelope owner's key, while the update path
								' below sends the caller's userKey.
								db.RemoveParameters()

								db.AddParameter("@ExpenseEnvelopeKey", DBValue(ExpenseEnvelopeKey))
								db.AddParameter("@UserKey", DBValue(envelopeUserKey))

								db.AddParameter("@ExpenseDate", SqlDbType.SmallDateTime, 16, DBValue(OverrideBlank(line("ExpenseDate"))))

								db.AddParameter("@ItemKey", SqlDbType.Int, 16, DBValue(OverrideBlank(line("ItemKey"), 0)))
								db.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(OverrideBlank(line("ProjectKey"), 0)))
								db.AddParameter("@TaskKey", SqlDbType.Int, 16, DBValue(OverrideBlank(line("TaskKey"), 0, ""), 0))
								db.AddParameter("@PaperReceipt", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(line("PaperReceipt"), 0)))
								db.AddParameter("@Taxable", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(line("Taxable"), 0)))
								db.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(line("Taxable2"), 0)))
								db.AddParameterDec("@ActualQty", DBValue(OverrideBlank(line("ActualQty"), 0, "", 4)))
								db.AddParameterDec("@ActualUnitCost", DBValue(OverrideBlank(line("ActualUnitCost"), 0, "", 4)))
								db.AddParameter("@ActualCost", SqlDbType.Money, 16, DBValue(OverrideBlank(line("ActualCost"), 0, "", 2)))
								db.AddParameter("@Description", DBValue(OverrideBlank(line("Description"))))
								db.AddParameter("@Comments", DBValue(OverrideBlank(line("Comments"))))
								db.AddParameterDec("@UnitRate", DBValue(OverrideBlank(line("UnitRate"), 0, "", 4)))
								db.AddParameterDec("@Markup", DBValue(OverrideBlank(line("Markup"), 0, "", 4)))
								db.AddParameter("@Billable", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(line("Billable"), 0)))
								db.AddParameter("@BillableCost", SqlDbType.Money, 16, DBValue(OverrideBlank(line("BillableCost"), 0, "", 2)))
								db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, DBValue(OverrideBlank(line("SalesTaxAmount"), 0, "", 2)))
								db.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, DBValue(OverrideBlank(line("SalesTax1Amount"), 0, "", 2)))
								db.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, DBValue(OverrideBlank(line("SalesTax2Amount"), 0, "", 2)))

								' Per-line project rollup is off; all collected projects are
								' rolled up once at the end through ProjectRollup.
								db.AddParameter("@DoProjectRollup", SqlDbType.Int, 16, 0)

								db.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(line("PCurrencyID"), "")))
								db.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(line("PExchangeRate"), 1, "", 6), 24, 7)
								db.AddParameter("@PTotalCost", SqlDbType.Money, 16, DBValue(OverrideBlank(line("PTotalCost"), 0, "", 2)))

								db.AddParameter("@GrossAmount", SqlDbType.Money, 16, DBValue(OverrideBlank(line("GrossAmount"), 0, "", 2)))

								db.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(OverrideBlank(line("OfficeKey"), 0)))
								db.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(OverrideBlank(line("ClassKey"), 0)))

								db.AddIdentity("@oIdentity")
								db.ExecNonQuery("sptExpenseReceiptInsert")

								' Recorded under the new receipt key, with tempKey holding the
								' client's negative key; for example, tempKey -3 with newKey 1042.
								expenseKey = db.GetIdentity("@oIdentity")
								expenseReceiptHash = New ASObject
								expenseReceiptHash("tempKey") = expenseReceiptKey
								expenseReceiptHash("newKey") = expenseKey
								ehExpenseLines.Add(expenseKey, expenseReceiptHash)

							Else
								db.RemoveParameters()

								' An existing receipt is identified by its own key; the envelope
								' key is passed as 0.
								db.AddParameter("@ExpenseReceiptKey", DBValue(expenseReceiptKey))
								db.AddParameter("@ExpenseEnvelopeKey", 0)

								db.AddParameter("@UserKey", userKey)

								db.AddParameter("@ExpenseDate", SqlDbType.SmallDateTime, 16, DBValue(OverrideBlank(line("ExpenseDate"))))

								db.AddParameter("@ItemKey", SqlDbType.Int, 16, DBValue(OverrideBlank(line("ItemKey"), 0)))
								db.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(OverrideBlank(line("ProjectKey"), 0)))
								db.AddParameter("@TaskKey", SqlDbType.Int, 16, DBValue(OverrideBlank(line("TaskKey"), 0, ""), 0))
								db.AddParameter("@PaperReceipt", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(line("PaperReceipt"), 0)))
								db.AddParameter("@Taxable", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(line("Taxable"), 0)))
								db.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(line("Taxable2"), 0)))
								db.AddParameterDec("@ActualQty", DBValue(OverrideBlank(line("ActualQty"), 0, "", 4)))
								db.AddParameterDec("@ActualUnitCost", DBValue(OverrideBlank(line("ActualUnitCost"), 0, "", 4)))
								db.AddParameter("@ActualCost", SqlDbType.Money, 16, DBValue(OverrideBlank(line("ActualCost"), 0, "", 2)))
								db.AddParameter("@Description", DBValue(OverrideBlank(line("Description"))))
								db.AddParameter("@Comments", DBValue(OverrideBlank(line("Comments"))))
								db.AddParameterDec("@UnitRate", DBValue(OverrideBlank(line("UnitRate"), 0, "", 4)))
								db.AddParameterDec("@Markup", DBValue(OverrideBlank(line("Markup"), 0, "", 4)))
								db.AddParameter("@Billable", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(line("Billable"), 0)))
								db.AddParameter("@BillableCost", SqlDbType.Money, 16, DBValue(OverrideBlank(line("BillableCost"), 0, "", 2)))
								db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, DBValue(OverrideBlank(line("SalesTaxAmount"), 0, "", 2)))
								db.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, DBValue(OverrideBlank(line("SalesTax1Amount"), 0, "", 2)))
								db.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, DBValue(OverrideBlank(line("SalesTax2Amount"), 0, "", 2)))

								db.AddParameter("@DoProjectRollup", SqlDbType.Int, 16, 0)

								db.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(line("PCurrencyID"), "")))
								db.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(line("PExchangeRate"), 1, "", 6), 24, 7)
								db.AddParameter("@PTotalCost", SqlDbType.Money, 16, DBValue(OverrideBlank(line("PTotalCost"), 0, "", 2)))

								db.AddParameter("@GrossAmount", SqlDbType.Money, 16, DBValue(OverrideBlank(line("GrossAmount"), 0, "", 2)))

								db.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(OverrideBlank(line("OfficeKey"), 0)))
								db.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(OverrideBlank(line("ClassKey"), 0)))

								db.AddIdentity("@oIdentity")
								db.ExecNonQuery("sptExpenseReceiptUpdate")
							End If
						End If


					End If
				Next

			End If
			' Always set, and empty when no line was inserted.
			response("NewKeys") = ehExpenseLines


			' Deletions run after the saves. Each value is converted with CLng, so a non-numeric
			' entry throws. Only positive keys are deleted, which ignores blanks and negative
			' temporary keys.
			Dim enu As IDictionaryEnumerator = CType(deleteKeyHash.GetEnumerator, IDictionaryEnumerator)
			Dim e As DictionaryEntry
			Dim attachmentKey As Long

			Do While enu.MoveNext

				e = enu.Current
				If (e.Value.ToString.Length > 0) Then
					expenseReceiptKey = CLng(e.Value)
					If expenseReceiptKey > 0 Then
						db.RemoveParameters()
						db.AddParameter("@ExpenseReceiptKey", expenseReceiptKey)
						' Rollup is deferred to the single ProjectRollup call at the end.
						db.AddParameter("@DoProjectRollup", SqlDbType.Int, 16, 0)
						db.ExecNonQuery("sptExpenseReceiptDelete")

						' Attachments of the deleted receipt are found by entity name and receipt
						' key, then removed one at a time through DeleteAttachment.
						sSQL = "SELECT AttachmentKey FROM tAttachment (NOLOCK) WHERE AssociatedEntity = 'ExpenseReceipt' AND EntityKey = " & expenseReceiptKey

						db.RemoveParameters()
						dv = db.ExecuteDataView(CommandType.Text, sSQL)
						If db.Populated Then

							For Each drv As DataRowView In dv
								attachmentKey = OverrideNull(drv("AttachmentKey"), 0)
								fn.DeleteAttachment(attachmentKey, companyKey, userKey)
							Next
						End If

					End If
				End If

			Loop

			' Projects still on the envelope after saving are added to ht, which covers projects
			' that new or edited lines brought in.
			sSQL = "select distinct er.ProjectKey from tExpenseReceipt er (nolock) "
			sSQL &= " inner join tExpenseEnvelope ee (nolock) on er.ExpenseEnvelopeKey = ee.ExpenseEnvelopeKey "
			sSQL &= " where ee.ExpenseEnvelopeKey = " & ExpenseEnvelopeKey

			db.RemoveParameters()

			dv = db.ExecuteDataView(CommandType.Text, sSQL)
			If db.Populated Then

				For cnt = 0 To dv.Count - 1

					projectKey = OverrideNull(dv(cnt)("ProjectKey"), 0)
					If Not ht.ContainsKey(projectKey) Then ht.Add(projectKey, projectKey)
				Next
			End If

			db.RemoveParameters()
			db.AddParameter("@ExpenseEnvelopeKey", ExpenseEnvelopeKey)
			' Runs only after all inserts, updates and deletes, so it sees the final set of
			' receipts.
			db.ExecNonQuery("sptExpenseEnvelopeUpdateDates")

			db.RemoveParameters()
			db.AddParameter("@ExpenseEnvelopeKey", ExpenseEnvelopeKey)
			' The refreshed receipt list is returned so the client gets the stored keys and values
			' after the save.
			dt = db.ExecuteDataTable("sptExpenseReceiptsGet")

			If db.Populated Then addTable(dt, "tExpenseReceipt")

			' Project keys are joined with "|" for ProjectRollup. Keys 10, 0 and 25 give something
			' like "10|0|25" in hashtable order, which is not sorted.
			Dim prStr As String = ""
			enu = ht.GetEnumerator
			Do While enu.MoveNext
				e = CType(enu.Current, DictionaryEntry)
				If prStr.Length > 0 Then
					prStr &= "|"
				End If
				prStr &= e.Key
			Loop

			fn.ProjectRollup(0, prStr, GALTEVIO.Framework.ProjectRollupTranType.syncAll, 1, 1, 1, 1, 1)

			setEndTime()
			Return response
		End Function

		''' <summary>
		''' Submits an envelope and, on success, e-mails the owner's expense approver. The
		''' approver's address is looked up from the owner's user row before the submit runs. Any
		''' negative return stops the method before mail is sent.
		''' </summary>
		Function submitForApproval(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Dim fn As New GALTEVIO.Framework.Functions

			Dim ExpenseEnvelopeKey As Long = OverrideBlank(parms("ExpenseEnvelopeKey"), 0)
			Dim envelopeUserKey As Long = OverrideBlank(parms("UserKey"), 0)
			Dim EnvelopeNumber As String = OverrideBlank(parms("EnvelopeNumber"))
			Dim ApproverEmail As String = ""
			Dim UserEmail As String = ""
			Dim ExpenseApprover As Long
			Dim dr As DataRow

			dr = fn.GetUserRow(envelopeUserKey)
			' A missing user row or an approver of 0 leaves ApproverEmail empty, and then no mail
			' is sent.
			If Not IsNothing(dr) Then
				ExpenseApprover = OverrideNull(dr("ExpenseApprover"), 0)
				UserEmail = OverrideNull(dr("Email"))
				If ExpenseApprover > 0 Then
					dr = fn.GetUserRow(ExpenseApprover)
					If Not (IsNothing(dr)) Then ApproverEmail = OverrideNull(dr("Email"))
				End If
			End If

			db.RemoveParameters()

			db.AddParameter("@ExpenseEnvelopeKey", ExpenseEnvelopeKey)
			db.ExecNonQuery("sptExpenseEnvelopeSubmit")

			' -1 means missing start or end dates and -2 means no receipts; other negative values
			' get a generic message.
			If db.ReturnValue < 0 Then
				If db.ReturnValue = -1 Then
					appendError("You must have a Start Date and End Date to submit an Expense Report", "row")
				ElseIf db.ReturnValue = -2 Then
					appendError("You must have at least one receipt to submit an Expense Report", "row")
				Else
					appendError("Error submitting Expense Report", "row")
				End If
				Return response
			End If

			Dim smtp As New GALTEVIO.Framework.SMTP(companyKey)

			If ApproverEmail.Length > 0 Then
				' No mail is sent when the approver and the owner share an address.
				If (ApproverEmail <> UserEmail) Then
					With smtp
						' The body comes from GetBodyFromPage for the email_expensereport.aspx
						' link with Action=1. The mail is sent only when that call returns True,
						' and it goes out from the owner's address.
						If .GetBodyFromPage(companyKey, "expensereport", BuildLink("email_expensereport.aspx", "UserKey=" & userKey & "&ExpenseEnvelopeKey=" & ExpenseEnvelopeKey & "&CompanyKey=" & companyKey & "&Action=1"), True) Then
							.Subject = "An expense report has been sent to you for your approval"
							.AddTo(OverrideNull(ApproverEmail))
							.From = UserEmail
							.SendMail()
						End If
					End With
				End If
			End If

			setEndTime()
			Return response
		End Function

		''' <summary>
		''' Unapproves an envelope, logs the event under the caller's session, and mails the
		''' envelope owner unless the owner and the caller share an address.
		''' </summary>
		Function unapprove(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Dim fn As New GALTEVIO.Framework.Functions
			Dim session As New GALTEVIO.Framework.DBSession
			' The session is loaded only for the LogEvent call.
			session.Load("user", userKey)

			Dim ExpenseEnvelopeKey As Long = OverrideBlank(parms("ExpenseEnvelopeKey"), 0)
			Dim EnvelopeNumber As String = OverrideBlank(parms("EnvelopeNumber"))
			Dim ApprovalComments As String = OverrideBlank(parms("ApprovalComments"))
			Dim envelopeUserKey As Long = OverrideBlank(parms("UserKey"), 0)
			Dim Message As String = ""

			Dim UserEmail As String = ""


			Dim dr As DataRow
			dr = fn.GetUserRow(envelopeUserKey)
			' The owner's address is the recipient and the caller's address is the sender.
			If Not IsNothing(dr) Then UserEmail = OverrideNull(dr("Email"))

			Dim EmailFromAddress As String = ""

			dr = fn.GetUserRow(userKey)
			If Not IsNothing(dr) Then EmailFromAddress = OverrideNull(dr("Email"))

			db.RemoveParameters()

			db.AddParameter("@ExpenseEnvelopeKey", ExpenseEnvelopeKey)
			db.AddParameter("@ApprovalComments", ApprovalComments)
			db.ExecNonQuery("sptExpenseEnvelopeUnapprove")

			' A -1 return records the error and ends the method. Other negative returns skip the
			' log entry and go on to the mail step.
			If db.ReturnValue < 0 Then
				If db.ReturnValue = -1 Then
					appendError("An item on the report has either been billed or posted to WIP and can not be unapproved", "row")
					Return response
				End If
			Else
				' The log message includes the comment only when one was given, for example "ER-12
				' was unapproved with comment: wrong date".
				If ApprovalComments.Length > 0 Then
					Message = EnvelopeNumber & " was unapproved with comment: " & ApprovalComments
				Else
					Message = EnvelopeNumber & " was unapproved."
				End If

				fn.LogEvent(session, "Expense Report", ExpenseEnvelopeKey, "Unapproved", 0, Message, EnvelopeNumber)
			End If

			Dim smtp As New GALTEVIO.Framework.SMTP(companyKey)
			If UserEmail.Length > 0 Then
				If (UserEmail <> EmailFromAddress) Then
					With smtp
						Dim MessageBody As String = "Your expense envelope has been unapproved.<br>"
						MessageBody &= "<b>Envelope:</b> " & EnvelopeNumber & "<br>"
						' Line breaks in the comments become <br> because the body is sent as
						' HTML.
						MessageBody &= "<b>Comments:</b> " & Replace(OverrideNull(ApprovalComments), vbCrLf, "<br>")
						.Subject = "Your expense report has been unapproved"
						.AddTo(OverrideNull(UserEmail))
						.From = EmailFromAddress
						.SetHTMLBody(MessageBody)
						.SendIndividual = True
						.SendMail()
					End With
				End If
			End If

			setEndTime()
			Return response
		End Function

		''' <summary>
		''' Approves an envelope and logs it. The envelope row's Email and NotifyEmail addresses are
		''' each mailed separately, from the caller's address. When the AutoGenVoucherFromER
		''' preference is 1, the same request is handed on to createInvoice.
		''' </summary>
		Function approve(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Dim fn As New GALTEVIO.Framework.Functions
			Dim session As New GALTEVIO.Framework.DBSession
			session.Load("user", userKey)

			Dim ExpenseEnvelopeKey As Long = OverrideBlank(parms("ExpenseEnvelopeKey"), 0)
			Dim EnvelopeNumber As String = OverrideBlank(parms("EnvelopeNumber"))
			Dim ApprovalComments As String = OverrideBlank(parms("ApprovalComments"))
			Dim envelopeUserKey As Long = OverrideBlank(parms("UserKey"), 0)
			Dim Message As String = ""

			db.RemoveParameters()

			db.AddParameter("@ExpenseEnvelopeKey", ExpenseEnvelopeKey)
			db.AddParameter("@ApprovalComments", ApprovalComments)
			db.ExecNonQuery("sptExpenseEnvelopeApprove")

			' Any negative return ends the method before logging or mail; -1 means missing start
			' or end dates.
			If db.ReturnValue < 0 Then
				If db.ReturnValue = -1 Then
					appendError("You must have a Start Date and End Date to approve an Expense Report", "row")
				Else
					appendError("Error approving Expense Report", "row")
				End If
				Return response
			End If
			If ApprovalComments.Length > 0 Then
				Message = EnvelopeNumber & " was approved with comment: " & ApprovalComments
			Else
				Message = EnvelopeNumber & " was approved."
			End If

			fn.LogEvent(session, "Expense Report", ExpenseEnvelopeKey, "Approved", 0, Message, EnvelopeNumber)

			db.RemoveParameters()
			db.AddParameter("@ExpenseEnvelopeKey", ExpenseEnvelopeKey)
			' The envelope is reloaded so the mail uses the stored EnvelopeNumber and
			' ApprovalComments, plus the Email and NotifyEmail columns.
			Dim dr As DataRow = db.ExecuteDataRow("sptExpenseEnvelopeGet")

			Dim UserEmail As String = ""

			Dim userRow As DataRow = fn.GetUserRow(userKey)
			If Not IsNothing(userRow) Then UserEmail = OverrideNull(userRow("Email"))

			Dim smtp As New GALTEVIO.Framework.SMTP(companyKey)
			Dim MessageBody As String

			' Each message is sent only when its address column is non-empty.
			If OverrideNull(dr("Email")).Length > 0 Then

				MessageBody = "Your expense report has been approved.<br>"
				MessageBody &= "<b>Expense Report:</b> " & OverrideNull(dr("EnvelopeNumber")) & "<br>"
				MessageBody &= "<b>Comments:</b> " & Replace(OverrideNull(dr("ApprovalComments")), vbCrLf, "<br>")

				With smtp
					.Subject = "Your expense report has been approved"
					.AddTo(OverrideNull(dr("Email")))
					.From = UserEmail
					.SetHTMLBody(MessageBody)
					.SendIndividual = True
					.SendMail()
				End With
			End If

			smtp = New GALTEVIO.Framework.SMTP(companyKey)

			If OverrideNull(dr("NotifyEmail")).Length > 0 Then
				MessageBody = "The following expense report has been approved.<br>"
				MessageBody &= "<b>Expense Report:</b> " & OverrideNull(dr("EnvelopeNumber")) & "<br>"
				MessageBody &= "<b>Comments:</b> " & Replace(OverrideNull(dr("ApprovalComments")), vbCrLf, "<br>")
				With smtp
					.Subject = "An expense report has been approved"
					.AddTo(OverrideNull(dr("NotifyEmail")))
					.From = UserEmail
					.SetHTMLBody(MessageBody)
					.SendIndividual = True
					.SendMail()
				End With
			End If
			' createInvoice calls initRequest on the same request again, and its result becomes
			' this method's return value.
			If OverrideBlank(fn.GetPreference(companyKey, "AutoGenVoucherFromER"), 0) = 1 Then
				'AP Voucher create code
				Return createInvoice(request)
			Else
				setEndTime()
				Return response
			End If


		End Function

		''' <summary>
		''' Rejects an envelope, logs it and mails the owner. When the client omits UserKey, the
		''' owner is read from the stored envelope so the mail can still reach them.
		''' </summary>
		Function reject(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Dim fn As New GALTEVIO.Framework.Functions
			Dim session As New GALTEVIO.Framework.DBSession
			session.Load("user", userKey)

			Dim ExpenseEnvelopeKey As Long = OverrideBlank(parms("ExpenseEnvelopeKey"), 0)
			Dim EnvelopeNumber As String = OverrideBlank(parms("EnvelopeNumber"))
			Dim ApprovalComments As String = OverrideBlank(parms("ApprovalComments"))
			Dim envelopeUserKey As Long = OverrideBlank(parms("UserKey"), 0)
			Dim Message As String = ""
			Dim dr As DataRow

			If envelopeUserKey = 0 Then
				db.RemoveParameters()
				db.AddParameter("@ExpenseEnvelopeKey", ExpenseEnvelopeKey)
				' Used only when the request had no UserKey; a missing row leaves the key at 0,
				' and then no owner address is found.
				Dim dr2 As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptExpenseEnvelopeGet")
				If Not (IsNothing(dr2)) Then
					envelopeUserKey = OverrideNull(dr2("UserKey"), 0)
				End If
			End If

			Dim UserEmail As String = ""
			Dim EmailFromAddress As String = ""

			dr = fn.GetUserRow(envelopeUserKey)
			If Not IsNothing(dr) Then UserEmail = OverrideNull(dr("Email"))

			dr = fn.GetUserRow(userKey)
			If Not IsNothing(dr) Then EmailFromAddress = OverrideNull(dr("Email"))

			db.RemoveParameters()

			db.AddParameter("@ExpenseEnvelopeKey", ExpenseEnvelopeKey)
			db.AddParameter("@ApprovalComments", ApprovalComments)
			db.ExecNonQuery("sptExpenseEnvelopeReject")

			' Same flow as unapprove: only -1 stops the method, and a non-negative return logs the
			' rejection.
			If db.ReturnValue < 0 Then
				If db.ReturnValue = -1 Then
					appendError("An item on the report has either been billed or posted to WIP and can not be rejected", "row")
					Return response
				End If
			Else
				If ApprovalComments.Length > 0 Then
					Message = EnvelopeNumber & " was rejected with comment: " & ApprovalComments
				Else
					Message = EnvelopeNumber & " was rejected."
				End If

				fn.LogEvent(session, "Expense Report", ExpenseEnvelopeKey, "Rejected", 0, Message, EnvelopeNumber)
			End If

			Dim smtp As New GALTEVIO.Framework.SMTP(companyKey)
			If UserEmail.Length > 0 Then
				' No mail is sent when the caller is also the owner, judged by equal addresses.
				If (UserEmail <> EmailFromAddress) Then
					With smtp
						Dim MessageBody As String = "Your expense envelope has been rejected.<br>"
						MessageBody &= "<b>Envelope:</b> " & EnvelopeNumber & "<br>"
						MessageBody &= "<b>Comments:</b> " & Replace(OverrideNull(ApprovalComments), vbCrLf, "<br>")
						.Subject = "Your expense report has been rejected"
						.AddTo(OverrideNull(UserEmail))
						.From = EmailFromAddress
						.SetHTMLBody(MessageBody)
						.SendIndividual = True
						.SendMail()
					End With
				End If
			End If

			setEndTime()
			Return response
		End Function

		''' <summary>
		''' Turns an approved envelope into vendor vouchers through sptExpenseEnvelopeCreateVoucher
		''' and maps each negative return to a message. On success it returns the voucher key list,
		''' copies receipt attachments onto voucher details and logs the event.
		''' </summary>
		Function createInvoice(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Dim fn As New GALTEVIO.Framework.Functions
			Dim session As New GALTEVIO.Framework.DBSession
			session.Load("user", userKey)

			Dim ExpenseEnvelopeKey As Long = OverrideBlank(parms("ExpenseEnvelopeKey"), 0)

			Dim envelopeNumber As String = ""


			db.RemoveParameters()

			db.AddParameter("@ExpenseEnvelopeKey", ExpenseEnvelopeKey)
			db.AddParameter("@LoggedUserKey", userKey)
			' An output parameter of up to 1000 characters receives the voucher keys, which are
			' returned as voucherKeyList.
			db.AddParameter("@VoucherKeyList", SqlDbType.VarChar, ParameterDirection.Output, 1000)
			db.ExecNonQuery("sptExpenseEnvelopeCreateVoucher")

			If db.ReturnValue < 0 Then
				' Codes -1 to -15 cover vendor, account, inactive-record and approval problems,
				' and -101 to -105 cover missing required company, office, department, class or an
				' unbilled worksheet. Any other negative value gets a generic message.
				Select Case db.ReturnValue
					Case -1
						appendError("Invalid Vendor", "row")
					Case -2
						appendError("No Name specified on the Expense Report", "row")
					Case -3
						appendError("The AP Account is missing.  A 'Default AP GL Account' must be specified for the vendor or a 'Vendor Invoices Account (AP)' must be specified in System Setup/GL Settings/Control Accounts.", "row")
					Case -4
						appendError("At least one item specified has an invalid Expense Account", "row")
					Case -5
						appendError("The Invoice Number already exists", "row")
					Case -6
						appendError("An error occurred while creating the Vendor Invoice", "row")
					Case -7
						appendError("A GL Company is inactive", "row")
					Case -8
						appendError("An Office is inactive", "row")
					Case -9
						appendError("A GL Class is inactive", "row")
					Case -10
						appendError("The AP Account is inactive", "row")
					Case -11
						appendError("A Department is inactive", "row")
					Case -12
						appendError("An Expense Account is inactive", "row")
					Case -13
						appendError("The AP Account and the Expense Report have different currencies", "row")
					Case -14
						appendError("The expense report is not approved", "row")
					Case -15
						appendError("A project on the Expense Report is closed or does not accept expenses", "row")
					Case -101
						appendError("A Company is required and some projects on the report do not have a GL Company or one is not specified for the person", "row")
					Case -102
						appendError("An Office is required and some project on the report do not have an office or one is not specified for the person", "row")
					Case -103
						appendError("A Department is required and one is not specified on either the item or the person.", "row")
					Case -104
						appendError("A Class is required and one is not specified on either the item or the person.", "row")
					Case -105
						appendError("Cannot convert an Expense Report when attached to a Worksheet that has not been billed.", "row")
					Case Else
						appendError("An error happened when creating the invoice", "row")
				End Select
			Else

				response("voucherKeyList") = OverrideNull(db.GetParameterValue("@VoucherKeyList"))

				'copy attachments to invoice
				copyAttachmentsToInvoice(ExpenseEnvelopeKey, companyKey, userKey)

				db.RemoveParameters()
				' The stored envelope number is read back only for the log message, from the first
				' returned row.
				dt = db.ExecuteDataTable(CommandType.Text, "Select EnvelopeNumber from tExpenseEnvelope (NOLOCK) Where ExpenseEnvelopeKey = " & ExpenseEnvelopeKey.ToString)
				envelopeNumber = OverrideBlank(dt.Rows(0)("EnvelopeNumber"), "")

				fn.LogEvent(session, "Expense Report", ExpenseEnvelopeKey, "Vendor Invoice Created", 0, "Expense Report " & envelopeNumber & " had a voucher created", envelopeNumber)
			End If



			setEndTime()
			Return response
		End Function

		'Copy attachments from an Expense Report tSheet to the invoice
		Private Sub copyAttachmentsToInvoice(ByVal expenseEnvelopeKey As Long, ByVal companyKey As Long, ByVal userKey As Long)
			Dim dv As DataView
			Dim fn As New GALTEVIO.Framework.Functions
			Dim targetKey, sourceKey, newAttachmentKey As Long

			db.RemoveParameters()
			db.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey)
			' Runs after the vouchers exist. Each attachment row carries a VoucherDetailKey; rows
			' with 0 are skipped, and the others are copied onto that tVoucherDetail record.
			dv = db.ExecuteDataView("sptExpenseReportLoadAttachments")
			For Each drv As DataRowView In dv
				sourceKey = OverrideNull(drv("AttachmentKey"), 0)
				targetKey = OverrideNull(drv("VoucherDetailKey"), 0)
				If targetKey > 0 Then
					newAttachmentKey = fn.CopyAttachment(sourceKey, "tVoucherDetail", targetKey, companyKey, userKey)
				End If
			Next
		End Sub


		''' <summary>
		''' Deletes every attachment linked to any receipt of the envelope, one key at a time
		''' through DeleteAttachment. The receipts themselves are left in place.
		''' </summary>
		Function deleteAttachments(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Dim ExpenseEnvelopeKey As Long = OverrideBlank(parms("ExpenseEnvelopeKey"), 0)
			Dim fn As New GALTEVIO.Framework.Functions

			' The subquery selects the envelope's receipt keys, so only attachments stored under
			' the ExpenseReceipt entity are matched.
			Dim sSQL As String = "SELECT AttachmentKey FROM tAttachment (NOLOCK) WHERE AssociatedEntity = 'ExpenseReceipt' AND EntityKey in " _
			& "(Select ExpenseReceiptKey from tExpenseReceipt (nolock) where ExpenseEnvelopeKey = " & ExpenseEnvelopeKey & ") "

			db.RemoveParameters()
			Dim dv As DataView = db.ExecuteDataView(CommandType.Text, sSQL)
			Dim AttachmentKey As Long

			If db.Populated Then

				For Each dr As Object In dv
					AttachmentKey = OverrideNull(dr("AttachmentKey"), 0)
					fn.DeleteAttachment(AttachmentKey, companyKey, userKey)
				Next
			End If

			setEndTime()
			Return response
		End Function

		''' <summary>
		''' Runs the envelope delete procedure for the given key; no attachments or project rollup
		''' are handled in this method.
		''' </summary>
		Sub delete(ByVal ExpenseEnvelopeKey As Long)
			db.RemoveParameters()
			db.AddParameter("ExpenseEnvelopeKey", ExpenseEnvelopeKey)
			db.ExecNonQuery("sptExpenseEnvelopeDelete")
		End Sub

		''' <summary>
		''' Follows the same delete steps update uses for DeleteKeys: the receipt is removed with
		''' project rollup turned off, then its attachments are removed. Keys of 0 or below do
		''' nothing.
		''' </summary>
		Sub deleteReceiptItem(ByVal expenseReceiptKey As Long)
			Dim fn As New GALTEVIO.Framework.Functions
			Dim sSQL As String

			If expenseReceiptKey > 0 Then

				db.RemoveParameters()

				db.AddParameter("@ExpenseReceiptKey", expenseReceiptKey)
				db.AddParameter("@DoProjectRollup", SqlDbType.Int, 16, 0)
				db.ExecNonQuery("sptExpenseReceiptDelete")

				' Attachments are matched by the ExpenseReceipt entity name and this receipt's
				' key.
				sSQL = "SELECT AttachmentKey FROM tAttachment (NOLOCK) WHERE AssociatedEntity = 'ExpenseReceipt' AND EntityKey = " & expenseReceiptKey

				db.RemoveParameters()
				Dim dv As DataView = db.ExecuteDataView(CommandType.Text, sSQL)
				Dim AttachmentKey As Long

				If db.Populated Then

					For Each dr In dv
						AttachmentKey = OverrideNull(dr("AttachmentKey"), 0)
						fn.DeleteAttachment(AttachmentKey, companyKey, userKey)
					Next
				End If

			End If

		End Sub

		''' <summary>
		''' Marks the envelope paid through its stored procedure, passing the company and the
		''' calling user along with the envelope key and number.
		''' </summary>
		Sub setPaid(ByVal ExpenseEnvelopeKey As Long, ByVal EnvelopeNumber As Long)
			db.RemoveParameters()
			db.AddParameter("ExpenseEnvelopeKey", ExpenseEnvelopeKey)
			db.AddParameter("EnvelopeNumber", EnvelopeNumber)
			db.AddParameter("CompanyKey", companyKey)
			db.AddParameter("UserKey", userKey)
			db.ExecNonQuery("sptExpenseEnvelopeSetPaid")
		End Sub

		''' <summary>
		''' Mirrors setPaid with sptExpenseEnvelopeSetUnpaid and the same four parameters.
		''' </summary>
		Sub setUnpaid(ByVal ExpenseEnvelopeKey As Long, ByVal EnvelopeNumber As Long)
			db.RemoveParameters()
			db.AddParameter("ExpenseEnvelopeKey", ExpenseEnvelopeKey)
			db.AddParameter("EnvelopeNumber", EnvelopeNumber)
			db.AddParameter("CompanyKey", companyKey)
			db.AddParameter("UserKey", userKey)
			db.ExecNonQuery("sptExpenseEnvelopeSetUnpaid")
		End Sub


	End Class

End Namespace
