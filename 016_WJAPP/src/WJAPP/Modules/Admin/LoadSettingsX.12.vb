' Seeds a company's setup data. InsertPrefAccounts copies the rows of the "Preferences" table into
' the company's tPreference record as text SQL: first the numeric flags and the closed date, then
' each default GL account, found by account number in tGLAccount. NumericLiteral turns each flag
' into an invariant-culture number string before it is joined into that SQL. Each remaining helper
' calls one stored procedure to insert a single lookup row, scoped by the shared companyKey.
' InsertSkill returns the new key so that InsertSpecialty can attach specialties to that skill.
Imports GALTEVIO.Framework
Imports System.Web
Imports System.Text
Imports com.TheSilentGroup.Fluorine
Imports System.Data
Imports System.Data.SqlClient
Imports WJAPI.Utility

Namespace WJAPP.Modules.Admin
Partial Public Class LoadSettingsX
	Inherits RemoteObjectHandler

	''' <summary>
	''' Writes the preference rows in two phases per row. One UPDATE sets the flags and optional
	''' closed date. Then a separate UPDATE ... FROM runs for each non-empty account number to
	''' resolve it to a GLAccountKey. Progress or failure is reported only by appending to
	''' msbStatus.
	''' </summary>
	Protected Sub InsertPrefAccounts()

		Dim oTable As ASObject
		Dim aTable As Array
		Dim sSQL As String
		Dim sAccountNumber As String

		aTable = tables("Preferences")

		Try
			' Every row targets the same tPreference row (CompanyKey = companyKey). If the array
			' holds several rows, the flags of the last row processed remain. An account key or
			' closed date that a later row leaves blank keeps the value an earlier row wrote.
			For Each oTable In aTable

				sSQL = "Update tPreference "
				' Each flag goes through NumericLiteral, so only a parsed number reaches the SQL
				' text. A value that does not parse throws, lands in the Catch below, and stops
				' every remaining row.
				sSQL = sSQL & " set RequireGLAccounts = " & NumericLiteral(oTable("RequireGLAccounts"), "0")
				sSQL = sSQL & " , PostToGL = " & NumericLiteral(oTable("PostToGL"), "0")
				sSQL = sSQL & " , TrackWIP = " & NumericLiteral(oTable("TrackWIP"), "0")
				sSQL = sSQL & " , RequireItems = " & NumericLiteral(oTable("RequireItems"), "0")
				sSQL = sSQL & " , TrackQuantityOnHand = " & NumericLiteral(oTable("TrackQuantityOnHand"), "0")
				sSQL = sSQL & " , DefaultExpenseAccountFromItem = " & NumericLiteral(oTable("DefaultExpenseAccountFromItem"), "0")
				' The closed date is added only when non-empty, so a blank value leaves the stored
				' date unchanged rather than clearing it. Single quotes are doubled so a quote
				' inside the value stays within the SQL string literal.
				If u.OverrideNull(oTable("GLClosedDate"), "") <> "" Then
					sSQL = sSQL & " , GLClosedDate = '" & u.OverrideNull(oTable("GLClosedDate"), "").Replace("'", "''") & "' "
				End If
				' FirstMonth is the only flag whose fallback is "1" rather than "0".
				sSQL = sSQL & " , FirstMonth = " & NumericLiteral(oTable("FirstMonth"), "1")
				sSQL = sSQL & " , NextJournalNumber = " & NumericLiteral(oTable("NextJournalNumber"), "0")
				sSQL = sSQL & " , PostSalesUsingDetail = " & NumericLiteral(oTable("PostSalesUsingDetail"), "0")
				sSQL = sSQL & " , TrackOverUnder = " & NumericLiteral(oTable("TrackOverUnder"), "0")
				' Without this filter the UPDATE would touch every company's preference row.
				sSQL = sSQL & " where CompanyKey = " & companyKey

				' The flag update runs before the account lookups. Each lookup below is a separate
				' statement, so they do not depend on this one beyond running after it.
				d.ExecNonQuery(CommandType.Text, sSQL, True)

				'Now that we have the default ar account number, let's update the record with the account key
				sAccountNumber = u.OverrideNull(oTable("DefaultARAccountNumber"), "")
				' Every account block follows this pattern. An empty account number skips the
				' block and keeps the existing key. Otherwise tPreference is joined to tGLAccount
				' on AccountNumber and the matching GLAccountKey is copied. If no account matches,
				' the join produces no rows and the key is left unchanged without an error.
				' Example: DefaultARAccountNumber "1200" sets DefaultARAccountKey to the
				' GLAccountKey of this company's account "1200".
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.DefaultARAccountKey = b.GLAccountKey "
					' The NOLOCK hint reads tGLAccount without waiting on locks held by other
					' transactions.
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					' Both sides are restricted to companyKey, so an account number that exists in
					' several companies resolves to this company's account only.
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					' Quotes are doubled for the same reason as the closed date: an account number
					' such as O'Neil stays one literal.
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("DefaultSalesAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.DefaultSalesAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("DefaultAPAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.DefaultAPAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("DefaultExpenseAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.DefaultExpenseAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("DefaultCashAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.DefaultCashAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				' This block and each one after it repeats the lookup for a different key column.
				' Each column is set on its own, so any subset of account numbers may be supplied.
				sAccountNumber = u.OverrideNull(oTable("WriteOffAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.WriteOffAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("AdvBillAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.AdvBillAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("UnappliedCashAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.UnappliedCashAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("UnappliedPaymentAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.UnappliedPaymentAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("DiscountAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.DiscountAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				' The WIP columns from here through WIPVoucherWOAccountKey use the identical
				' lookup. Adding a new account column means copying a block and changing both the
				' field name read from the row and the column set.
				sAccountNumber = u.OverrideNull(oTable("WIPLaborAssetAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.WIPLaborAssetAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("WIPLaborIncomeAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.WIPLaborIncomeAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("WIPLaborWOAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.WIPLaborWOAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("WIPExpenseAssetAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.WIPExpenseAssetAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("WIPExpenseIncomeAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.WIPExpenseIncomeAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("WIPExpenseWOAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.WIPExpenseWOAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("WIPMediaAssetAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.WIPMediaAssetAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("WIPMediaWOAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.WIPMediaWOAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("WIPVoucherAssetAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.WIPVoucherAssetAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("WIPVoucherWOAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.WIPVoucherWOAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("LaborOverUnderAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.LaborOverUnderAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("ExpenseOverUnderAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.ExpenseOverUnderAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				sAccountNumber = u.OverrideNull(oTable("POAccruedExpenseAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.POAccruedExpenseAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

				' Last lookup for this row; the loop then moves to the next preference row.
				sAccountNumber = u.OverrideNull(oTable("POPrebillAccrualAccountNumber"), "")
				If sAccountNumber.Length > 0 Then
					sSQL = "Update tPreference "
					sSQL += " set tPreference.POPrebillAccrualAccountKey = b.GLAccountKey "
					sSQL += " from tGLAccount b (nolock) "
					sSQL = sSQL & " where tPreference.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.CompanyKey = " & companyKey
					sSQL = sSQL & " and b.AccountNumber = '" & sAccountNumber.Replace("'", "''") & "' "

					d.ExecNonQuery(CommandType.Text, sSQL, True)
				End If

			Next oTable

			' Appended only when every row and every statement completed without an exception.
			msbStatus.Append("<br>Loaded Control Accounts")

		Catch ex As Exception
			' Any exception from parsing or from a statement ends up here. Its message is appended
			' to the status, and the method returns normally, so the caller sees no exception.
			' Rows and lookups after the failing statement are not attempted.
			msbStatus.Append("<br>Control Accounts Error: ")
			msbStatus.Append(ex.Message)
			Exit Sub
		End Try

	End Sub

	''' <summary>
	''' Validates and normalizes a flag value so it can be concatenated into SQL as a bare number.
	''' Nothing becomes the supplied default string through OverrideNull. The result is parsed as a
	''' Decimal and reformatted, so the output holds only a sign, digits and a decimal point.
	''' </summary>
	Private Function NumericLiteral(ByVal oValue As Object, ByVal sDefault As String) As String
		' Float style allows a sign, a decimal point and an exponent, but not thousands
		' separators. "1e2" parses to 100 and "-3" to -3. "1,5" throws FormatException because the
		' invariant culture has no comma decimal, and the caller's Catch reports that.
		Dim dValue As Decimal = Decimal.Parse(u.OverrideNull(oValue, sDefault), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture)
		' Formatting with the invariant culture keeps "." as the separator whatever the server
		' culture. Decimal keeps its scale, so "1.50" comes back as "1.50".
		Return dValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
	End Function

	''' <summary>
	''' Adds a payment term for this company; iDueDays is passed through unchanged.
	''' </summary>
	Protected Sub InsertTerm(ByVal sDescription As String, ByVal iDueDays As Integer)

		' Every helper below follows the same sequence: RemoveParameters(False), the AddParameter
		' calls, AddIdentity("@oIdentity"), then ExecNonQuery with the procedure name. A new
		' helper should keep that order.
		d.RemoveParameters(False)
		d.AddParameter("@TermsDescription", SqlDbType.VarChar, 100, sDescription, 0, 0)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
		d.AddParameter("@DueDays", SqlDbType.Int, 16, iDueDays, 0, 0)
		d.AddIdentity("@oIdentity")
		' The identity output is declared but not read here, so the caller cannot learn the new
		' term's key.
		d.ExecNonQuery("sptPaymentTermsInsert")

	End Sub

	''' <summary>
	''' Adds a check method for this company.
	''' </summary>
	Protected Sub InsertCheckMethod(ByVal sCheckMethod As String)

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
		d.AddParameter("@CheckMethod", SqlDbType.VarChar, 100, sCheckMethod, 0, 0)
		' Active is always sent as 1, so every method inserted here starts active.
		d.AddParameter("@Active", SqlDbType.Int, 16, 1, 0, 0)
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptCheckMethodInsert")

	End Sub

	''' <summary>
	''' Adds a company type name (up to 50 characters as declared) for this company.
	''' </summary>
	Protected Sub InsertCompanyType(ByVal sCompanyTypeName As String)

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
		d.AddParameter("@CompanyTypeName", SqlDbType.VarChar, 50, sCompanyTypeName, 0, 0)
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptCompanyTypeInsert")

	End Sub

	''' <summary>
	''' Inserts a skill and returns its new key, which is the only value InsertSpecialty needs to
	''' link a specialty to it.
	''' </summary>
	Protected Function InsertSkill(ByVal sSkillName As String) As Long

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
		d.AddParameter("@SkillName", SqlDbType.VarChar, 300, sSkillName, 0, 0)
		' Keywords and Description are always inserted empty as DBNull; only the name comes from
		' the caller.
		d.AddParameter("@Keywords", SqlDbType.VarChar, 300, DBNull.Value, 0, 0)
		d.AddParameter("@Description", SqlDbType.VarChar, 1000, DBNull.Value, 0, 0)
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptSkillInsert")
		' Reads the "@oIdentity" output declared above; it must run after ExecNonQuery for the
		' value to exist.
		Return d.GetIdentity("@oIdentity")

	End Function

	''' <summary>
	''' lSkillKey must come from InsertSkill (or another existing skill), so a skill has to be
	''' inserted before its specialties. No companyKey is sent; the company follows from the skill.
	''' </summary>
	Protected Sub InsertSpecialty(ByVal lSkillKey As Long, ByVal sSpecialityName As String)

		d.RemoveParameters(False)
		d.AddParameter("@SkillKey", SqlDbType.Int, 16, lSkillKey, 0, 0)
		d.AddParameter("@SpecialtyName", SqlDbType.VarChar, 300, sSpecialityName, 0, 0)
		d.AddParameter("@Keywords", SqlDbType.VarChar, 300, DBNull.Value, 0, 0)
		' As with skills, only the name is supplied, and Keywords and Description go in as DBNull.
		d.AddParameter("@Description", SqlDbType.VarChar, 1000, DBNull.Value, 0, 0)
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptSkillSpecialtyInsert")

	End Sub

	''' <summary>
	''' Adds a calendar type with its color and display order for this company.
	''' </summary>
	Protected Sub InsertCalendarType(ByVal sTypeName As String, ByVal sTypeColor As String, ByVal iDisplayOrder As Integer)

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
		' Unlike most helpers, these values are passed through u.DBValue before being added,
		' rather than directly.
		d.AddParameter("@TypeName", SqlDbType.VarChar, 200, u.DBValue(sTypeName), 0, 0)
		d.AddParameter("@TypeColor", SqlDbType.VarChar, 50, u.DBValue(sTypeColor), 0, 0)
		d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, u.DBValue(iDisplayOrder), 0, 0)
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptCalendarTypeInsert")

	End Sub

	''' <summary>
	''' Adds a named calendar resource for this company, also passing the name through u.DBValue.
	''' </summary>
	Protected Sub InsertCalendarResource(ByVal sResourceName As String)

		d.RemoveParameters(False)
		d.AddParameter("@ResourceName", SqlDbType.VarChar, 200, u.DBValue(sResourceName), 0, 0)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptCalendarResourceInsert")

	End Sub

	''' <summary>
	''' Adds a lead stage at the given display order.
	''' </summary>
	Protected Sub InsertLeadStage(ByVal sLeadStageName As String, ByVal lDisplayOrder As Long)

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
		d.AddParameter("@LeadStageName", SqlDbType.VarChar, 200, sLeadStageName, 0, 0)
		d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, lDisplayOrder, 0, 0)
		' DefaultProbability is always 0 for stages inserted here.
		d.AddParameter("@DefaultProbability", SqlDbType.Int, 16, 0, 0, 0)
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptLeadStageInsert")

	End Sub

	''' <summary>
	''' Adds a lead status with an explicit active flag.
	''' </summary>
	Protected Sub InsertLeadStatus(sLeadStatusName As String, lDisplayOrder As Long, lActive As Long)
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
		d.AddParameter("@LeadStatusName", SqlDbType.VarChar, 200, sLeadStatusName, 0, 0)
		d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, lDisplayOrder, 0, 0)
		' Active is declared TinyInt, so lActive must fit 0 to 255 even though it is passed as a
		' Long.
		d.AddParameter("@Active", SqlDbType.TinyInt, 16, lActive, 0, 0)
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptLeadStatusInsert")
	End Sub

	''' <summary>
	''' Adds a lead outcome; positiveOutcome marks whether the outcome counts as positive.
	''' </summary>
	Protected Sub InsertLeadOutcome(sOutcome As String, positiveOutcome As Integer)
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
		d.AddParameter("@Outcome", SqlDbType.VarChar, 200, sOutcome, 0, 0)
		' Uses the shorter AddParameter overload with only name, type and value, unlike every
		' other call here, which also passes a size and two zeros.
		d.AddParameter("@PositiveOutcome", SqlDbType.TinyInt, positiveOutcome)
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptLeadOutcomeInsert")
	End Sub

End Class
End Namespace
