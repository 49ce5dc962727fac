' Answers a remote request for general-ledger transaction detail by reading filter parameters,
' loading them into session temp tables, and returning stored-procedure results as named response
' tables. getGLTransactions creates #revaluerate and four key tables on one connection, then calls
' the procedures, so the connection is kept open until its Finally block. GenerateRevalueRates
' must run after #revaluerate exists, because it truncates and refills it. Two optional steps add
' a beginning balance for one account and a list of transactions dated before the start date.
Namespace GL

	Public Class GLTransactions
		Inherits Framework.RemoteObjectHandler


		Public Function getGLTransactions(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			' When initRequest returns False, the current response is returned at once and no
			' database work is done.
			If Not initRequest(request, True, False) Then Return response

		' A blank account key becomes -1, so the beginning-balance step below runs only for an
		' explicit positive key.
		Dim glAccountKey As Long = u.OverrideBlank(parms("GLAccountKey"), -1L, "")
		Dim startDate As String = u.OverrideBlank(parms("StartDate"), "")
		Dim endDate As String = u.OverrideBlank(parms("EndDate"), "")
		Dim gLCompanyKeys As String = u.OverrideBlank(parms("GLCompanyKeys"), "")
		Dim classKeys As String = u.OverrideBlank(parms("ClassKeys"), "")
		Dim departmentKeys As String = u.OverrideBlank(parms("DepartmentKeys"), "")
		Dim officeKeys As String = u.OverrideBlank(parms("OfficeKeys"), "")
		Dim cashBasis As Integer = u.OverrideBlank(parms("CashBasis"), 0L, "")
		Dim cashBasisLegacy As Integer = u.OverrideBlank(parms("CashBasisLegacy"), 0L, "")
		' Any nonzero value, after blanks default to 0, turns on unposting history.
		Dim includeUnpostingHistory As Boolean = u.OverrideBlank(parms("IncludeUnpostingHistory"), 0L, "") <> 0
		Dim revalueRates As Array = parms("RevalueRates")

		' The temp tables created below last only as long as this connection, so auto-close stays
		' off until the Finally block restores it.
		d.AutoCloseConnection = False
		Try

		Dim sql As String = ""

			' The table is always created, even when no rates are supplied, so later steps always
			' find it.
			sql = "create table #revaluerate (CurrencyID varchar(30) null, PreviousRate decimal(24,7) null, CurrentRate decimal(24,7) null) "
			d.RemoveParameters(False)
			d.ExecNonQuery(CommandType.Text, sql, True)

			If revalueRates IsNot Nothing Then
				GenerateRevalueRates(revalueRates)
			End If

			d.RemoveParameters(False)
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)

			Dim ids As String()
			Dim id As Long

			' Keys arrive pipe-delimited, and each piece is inlined as a Long literal. For
			' example, "3|-1|7" inserts 3 and 7, while an empty piece defaults to 0 and is
			' inserted because 0 passes the >= 0 test.
			If classKeys <> "" Then
				ids = classKeys.Split("|"c)

				For i As Integer = 0 To ids.Length - 1
					id = u.OverrideBlank(ids(i), 0L, "")
					If id >= 0 Then
						d.RemoveParameters(False)
						d.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & id.ToString & ")", True)
					End If
				Next
			End If

			d.RemoveParameters(False)
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)

			If gLCompanyKeys <> "" Then
				ids = gLCompanyKeys.Split("|"c)

				For i As Integer = 0 To ids.Length - 1
					id = u.OverrideBlank(ids(i), 0L, "")
					If id >= 0 Then
						d.RemoveParameters(False)
						d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & id.ToString & ")", True)
					End If
				Next
			End If

			d.RemoveParameters(False)
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)", True)

			If officeKeys <> "" Then
				ids = officeKeys.Split("|"c)

				For i As Integer = 0 To ids.Length - 1
					id = u.OverrideBlank(ids(i), 0L, "")
					If id >= 0 Then
						d.RemoveParameters(False)
						d.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" & id.ToString & ")", True)
					End If
				Next
			End If

			d.RemoveParameters(False)
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #DepartmentKeys (DepartmentKey int NULL)", True)

			If departmentKeys <> "" Then
				ids = departmentKeys.Split("|"c)

				For i As Integer = 0 To ids.Length - 1
					id = u.OverrideBlank(ids(i), 0L, "")
					If id >= 0 Then
						d.RemoveParameters(False)
						d.ExecNonQuery(CommandType.Text, "INSERT #DepartmentKeys (DepartmentKey) VALUES (" & id.ToString & ")", True)
					End If
				Next
			End If

			' The beginning balance is only fetched for a single positive account key, using just
			' the start date, never the end date.
			If glAccountKey > 0 Then
				'-- get beginning balance
				d.RemoveParameters(False)
				d.AddParameter("@GLAccountKey", glAccountKey, 0, 0)
				d.AddParameter("@StartDate", startDate, 0, 0)
				d.AddParameter("@CashBasis", cashBasis, 0, 0)
				d.AddParameter("@CashBasisLegacy", cashBasisLegacy, 0, 0)
				d.AddParameter("@UserKey", userKey, 0, 0)

				dt = d.ExecuteDataTable("sptTransactionCorpPLDrillDownBeginBalance")
				' Result tables are added to the response only when the query returned rows, so
				' the client may receive none of these table names.
				If d.Populated Then addTable(dt, "BeginningBalance", "")
			End If

			'-- get transactions
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			' Unlike the beginning-balance call, the detail list is always requested, even when
			' the account key is -1.
			d.AddParameter("@GLAccountKey", u.DBValue(glAccountKey, -1L), 0, 0)
			d.AddParameter("@StartDate", startDate, 0, 0)
			d.AddParameter("@EndDate", endDate, 0, 0)
			d.AddParameter("@CashBasis", cashBasis, 0, 0)
			d.AddParameter("@CashBasisLegacy", cashBasisLegacy, 0, 0)
			d.AddParameter("@Entity", u.OverrideBlank(parms("Entity")), 0, 0)
			d.AddParameter("@Reference", u.OverrideBlank(parms("Reference")), 0, 0)
			d.AddParameter("@IncludeUnpostingHistory", includeUnpostingHistory, 0, 0)
			d.AddParameter("@UserKey", userKey, 0, 0)

			dt = d.ExecuteDataTable("sptTransactionDetailList")
			If d.Populated Then addTable(dt, "GLTransactions", "")

			' Previous transactions cover everything from the fixed earliest date through the day
			' before StartDate.
			If u.OverrideBlank(parms("GetPreviousTransactions"), 0L, "") > 0 Then
				'-- get previous transactions
				Dim prevDate As Date = If(startDate = "", Date.MinValue, Date.Parse(startDate, System.Globalization.CultureInfo.InvariantCulture))
				Dim prevStartDate As String
				' A year before 2000, including the blank case, uses the fixed earliest date as
				' the end too, so the range collapses to that single day.
				If prevDate.Year < 2000 Then
					prevStartDate = "01/01/1950"
				Else
					prevDate = prevDate.AddDays(-1)
					' The day before StartDate is formatted as MM/dd/yyyy under the invariant
					' culture, the same form as the fixed bound.
					prevStartDate = prevDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
				End If

				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@GLAccountKey", u.DBValue(glAccountKey, -1L), 0, 0)
				d.AddParameter("@StartDate", "01/01/1950", 0, 0)
				d.AddParameter("@EndDate", prevStartDate, 0, 0)
				d.AddParameter("@CashBasis", cashBasis, 0, 0)
				d.AddParameter("@CashBasisLegacy", cashBasisLegacy, 0, 0)
				d.AddParameter("@Entity", u.OverrideBlank(parms("Entity")), 0, 0)
				d.AddParameter("@Reference", u.OverrideBlank(parms("Reference")), 0, 0)
				d.AddParameter("@IncludeUnpostingHistory", includeUnpostingHistory, 0, 0)
				d.AddParameter("@UserKey", userKey, 0, 0)

				dt = d.ExecuteDataTable("sptTransactionDetailList")
				If d.Populated Then addTable(dt, "PreviousGLTransactions", "")
			End If

		Finally
			d.AutoCloseConnection = True
		End Try

			' The end time is recorded only after the connection setting is restored.
			setEndTime()

		Return response

		End Function


		#Region " Private Functions "


		''' <summary>
		''' Each element is indexed by name, so every item in revalueRates must support
		''' r("PreviousRate"), r("CurrentRate") and r("CurrencyID") lookups.
		''' </summary>
		Private Sub GenerateRevalueRates(revalueRates As Array)

		' Truncating first means repeated calls never accumulate duplicate rate rows.
		Dim sql As String = "truncate table #revaluerate"
		Dim r As Object, previousRate As Double, currentRate As Double
		Dim currencyID As String

			d.RemoveParameters(False)
			d.ExecNonQuery(CommandType.Text, sql, True)

			For Each r In revalueRates
				' A blank rate defaults to 1.0.
				previousRate = u.OverrideBlank(r("PreviousRate"), 1.0#, "", 7)
				currentRate = u.OverrideBlank(r("CurrentRate"), 1.0#, "", 7)
				currencyID = u.OverrideBlank(r("CurrencyID"), "")

				sql = "insert #revaluerate (CurrencyID , PreviousRate, CurrentRate) values ( "
				' Single quotes are doubled so the currency ID stays inside its SQL string
				' literal.
				sql += "'" & currencyID.Replace("'", "''") & "'"
				' The invariant culture makes the decimal separator a period whatever the server
				' locale, keeping the inlined number valid SQL.
				sql += ", " & previousRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
				sql += ", " & currentRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
				sql += ")"
				d.RemoveParameters(False)
				d.ExecNonQuery(CommandType.Text, sql, True)
			Next

		End Sub


		#End Region

	End Class

End Namespace
