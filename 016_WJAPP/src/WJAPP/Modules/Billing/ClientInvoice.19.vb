' Reduces a check's applied amounts so they fit a lower approved amount, then rewrites the check
' header with that approved amount. The shortfall between total and approved is taken out of the
' check's applications in the order the database returns them. Each application is re-read so
' every column except Amount goes back unchanged. The header is then re-read and resent in full
' through sptCheckUpdate. Every call first clears the shared parameter list on GetDBContext, so
' each stored procedure sees only its own parameters.
Imports System.Web
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Billing
	Partial Public Class ClientInvoice
		Inherits RemoteObjectHandler
		Implements IValidation

		Public Function updateCheckWithDifferentApprovedAmount(ByVal checkKey As Long,
		ByVal approvedAmount As Decimal,
		ByVal totalAmount As Decimal) As Boolean


			Dim checkApplKey As Long = 0
			' Shortfall to remove, for example total 100 and approved 70 give 30. If approved is
			' equal to or above total, this is zero or less, the loop exits on its first row, and
			' only the header is rewritten.
			Dim difference As Decimal = Decimal.Round((totalAmount - approvedAmount), 4)

			GetDBContext.RemoveParameters()
			GetDBContext.AddParameter("@CheckKey", SqlDbType.Int, 16, checkKey)
			Dim checkApplTbl As DataTable = GetDBContext.ExecuteDataTable("sptCheckGetApplied")


			' Applications 20 and 80 with a shortfall of 30 become 0, since 30 is not below 20 and
			' 10 remains. The second then becomes 70 and the shortfall reaches 0. The rows then
			' sum to the approved 70.
			For Each checkApplRow As DataRow In checkApplTbl.Rows
				If difference > 0 Then
					checkApplKey = checkApplRow("CheckApplKey")

					GetDBContext.RemoveParameters()
					GetDBContext.AddParameter("@CheckApplKey", SqlDbType.Int, 16, checkApplKey)
					' The full application record supplies the invoice, account, office,
					' department, class and description values that the update sends back
					' unchanged.
					Dim checkApplicationRow As DataRow = GetDBContext.ExecuteDataRow("sptCheckApplGet")
					Dim amount As Decimal = Math.Round(checkApplRow("Amount"), 4)

					' When the shortfall equals the amount, the else branch runs, the application
					' drops to 0 and the shortfall ends at 0.
					If difference < amount Then
						amount = amount - difference
						difference = 0
					Else
						amount = 0
						' This subtracts the unrounded column value, while the comparison above
						' used the value rounded to four places.
						difference = difference - checkApplRow("Amount")
					End If

					GetDBContext.RemoveParameters()
					GetDBContext.AddParameter("@CheckApplKey", SqlDbType.Int, 16, checkApplKey)
					GetDBContext.AddParameter("@InvoiceKey", SqlDbType.Int, 16, DBValue(checkApplicationRow("InvoiceKey")))
					GetDBContext.AddParameter("@SalesAccountKey", SqlDbType.Int, 16, DBValue(checkApplicationRow("SalesAccountKey")))
					GetDBContext.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(checkApplicationRow("OfficeKey")))
					GetDBContext.AddParameter("@DepartmentKey", SqlDbType.Int, 16, DBValue(checkApplicationRow("DepartmentKey")))
					GetDBContext.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(checkApplicationRow("ClassKey")))
					GetDBContext.AddParameter("@Description", DBValue(checkApplicationRow("Description")))
					GetDBContext.AddParameter("@Amount", SqlDbType.Money, 16, amount)
					GetDBContext.ExecNonQuery("sptCheckApplUpdate")
				Else
					' Once the shortfall is used up, later applications keep their amounts.
					Exit For
				End If
			Next

			GetDBContext.RemoveParameters()
			GetDBContext.AddParameter("@CheckKey", SqlDbType.Int, 16, checkKey)
			' The check is re-read so that the update below resends its stored values and changes
			' only CheckAmount.
			Dim dtrCheck As DataRow = GetDBContext.ExecuteDataRow("sptCheckGet")

			GetDBContext.RemoveParameters()
			GetDBContext.AddParameter("@CheckKey", SqlDbType.Int, 16, OverrideBlank(checkKey, 0, ""))
			GetDBContext.AddParameter("@CheckAmount", SqlDbType.Money, 16, OverrideBlank(approvedAmount, 0.00, "", 2))

			GetDBContext.AddParameter("@CheckDate", SqlDbType.SmallDateTime, 16, DBDateValue(dtrCheck("CheckDate"), True))
			GetDBContext.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, DBDateValue(dtrCheck("PostingDate"), True))
			GetDBContext.AddParameter("@ReferenceNumber", SqlDbType.VarChar, 100, DBValue(dtrCheck("ReferenceNumber")))
			GetDBContext.AddParameter("@Description", DBValue(dtrCheck("Description")))
			' Null key columns are sent as the second argument of DBValue, here -1, and the
			' exchange-rate columns below use 1.00 through OverrideBlank.
			GetDBContext.AddParameter("@CashAccountKey", SqlDbType.Int, 16, DBValue(dtrCheck("CashAccountKey"), -1))
			GetDBContext.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(dtrCheck("ClassKey"), -1))
			GetDBContext.AddParameter("@PrepayAccountKey", SqlDbType.Int, 16, DBValue(dtrCheck("PrepayAccountKey"), -1))
			GetDBContext.AddParameter("@DepositID", SqlDbType.VarChar, 50, DBValue(dtrCheck("DepositID")))
			GetDBContext.AddParameter("@CheckMethodKey", SqlDbType.Int, 16, DBValue(dtrCheck("CheckMethodKey"), 0))
			GetDBContext.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, DBValue(dtrCheck("GLCompanyKey"), 0))
			GetDBContext.AddParameter("@ClientKey", SqlDbType.Int, 16, DBValue(dtrCheck("ClientKey"), 0))
			GetDBContext.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, OverrideBlank(dtrCheck("OpeningTransaction"), 0, ""))
			GetDBContext.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(dtrCheck("CurrencyID")))
			GetDBContext.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(dtrCheck("ExchangeRate"), 1.00, "", 6), 24, 7)
			GetDBContext.AddParameter("@CreatedDate", DBValue(dtrCheck("CreatedDate")))
			GetDBContext.AddParameter("@CreatedByKey", DBValue(dtrCheck("CreatedByKey")))
			GetDBContext.AddParameter("@CashCurrencyID", SqlDbType.VarChar, 10, DBValue(dtrCheck("CashCurrencyID")))
			GetDBContext.AddParameter("@CashExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(dtrCheck("CashExchangeRate"), 1.00, "", 6), 24, 7)
			GetDBContext.AddParameter("@CashAmount", SqlDbType.Money, 16, OverrideBlank(dtrCheck("CashAmount"), 0.00, "", 2))
			GetDBContext.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(dtrCheck("GLCExchangeRate"), 1.00, "", 6), 24, 7)
			GetDBContext.AddParameter("@CashGLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(dtrCheck("CashGLCExchangeRate"), 1.00, "", 6), 24, 7)
			GetDBContext.AddParameter("@FeeAmount", SqlDbType.Money, 16, OverrideBlank(dtrCheck("FeeAmount"), 0.0, "", 2))
			GetDBContext.AddParameter("@FeeDepartmentKey", SqlDbType.Int, 16, DBValue(dtrCheck("FeeDepartmentKey"), 0))
			GetDBContext.AddParameter("@FeeOfficeKey", SqlDbType.Int, 16, DBValue(dtrCheck("FeeOfficeKey"), 0))

			GetDBContext.AddParameter("@DepositKey", SqlDbType.Int, ParameterDirection.Output)
			GetDBContext.ExecNonQuery("sptCheckUpdate")

			Dim depositKey As Long = GetDBContext.ReturnValue
			' No path in this code returns False.
			Return True

		End Function

	End Class
End Namespace
