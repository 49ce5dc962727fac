' Copies the rows of the dataset's Preferences table into the current company's tPreference
' record. Each row issues three UPDATE statements: numbering settings, then option settings, then
' a payment-terms lookup. Every column value passes through OverrideNull with a fallback. Numbers
' are normalised by ToSqlNumber, and text has its quotes doubled before being spliced into the
' SQL. The outcome is reported by appending HTML to msbStatus.
Imports System.Text
Imports System.Globalization

Namespace DataExchange
	Partial Class load_standard
		Inherits GALTEVIO.Framework.Page

		''' <summary>
		''' Round-trips the value through invariant-culture text and Decimal, so only a plain number
		''' reaches the SQL; for example "  12.50 " becomes "12.50". Text that is not numeric throws
		''' here and aborts the caller's loop.
		''' </summary>
		Private Function ToSqlNumber(ByVal value As Object) As String
			Return Decimal.Parse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
		End Function

		Protected Sub InsertPreferencesOld()
			Dim dr As DataRow
			Dim dt As DataTable = gDS.Tables("Preferences")
			Dim mySQL As String

			Try
				' Every row targets the same CompanyKey, so if the table holds several rows, the
				' last one's values are the ones left in tPreference.
				For Each dr In dt.Rows

					mySQL = "Update tPreference "
					mySQL = mySQL & " set ProjectNumStyle = " & ToSqlNumber(OverrideNull(dr("ProjectNumStyle"), 4))

					' Doubling single quotes keeps the value inside its SQL string literal; for
					' example O'Brien is written as 'O''Brien'.
					mySQL = mySQL & " ,ProjectNumPrefix = '" & Replace(OverrideNull(dr("ProjectNumPrefix"), "04"), "'", "''") & "' "
					mySQL = mySQL & " ,NextProjectNum = " & ToSqlNumber(OverrideNull(dr("NextProjectNum"), 1000)) & " "
					mySQL = mySQL & " ,ProjectNumPlaces = " & ToSqlNumber(OverrideNull(dr("ProjectNumPlaces"), 4)) & " "
					mySQL = mySQL & " ,ProjectNumSep = '" & Replace(OverrideNull(dr("ProjectNumSep"), "-"), "'", "''") & "' "
					mySQL = mySQL & " ,ProjectNumPrefixUseYear = " & ToSqlNumber(OverrideNull(dr("ProjectNumPrefixUseYear"), 1)) & " "

					mySQL = mySQL & " ,PONumPrefix = '" & Replace(OverrideNull(dr("PONumPrefix"), "PO"), "'", "''") & "' "
					mySQL = mySQL & " ,NextPONum = " & ToSqlNumber(OverrideNull(dr("NextPONum"), 1000)) & " "
					mySQL = mySQL & " ,PONumPlaces = " & ToSqlNumber(OverrideNull(dr("PONumPlaces"), 4)) & " "

					mySQL = mySQL & " ,IONumPrefix = '" & Replace(OverrideNull(dr("IONumPrefix"), "IO"), "'", "''") & "' "
					mySQL = mySQL & " ,NextIONum = " & ToSqlNumber(OverrideNull(dr("NextIONum"), 1000)) & " "
					mySQL = mySQL & " ,IONumPlaces = " & ToSqlNumber(OverrideNull(dr("IONumPlaces"), 4)) & " "

					mySQL = mySQL & " ,BCNumPrefix = '" & Replace(OverrideNull(dr("BCNumPrefix"), "BO"), "'", "''") & "' "
					mySQL = mySQL & " ,NextBCNum = " & ToSqlNumber(OverrideNull(dr("NextBCNum"), 1000)) & " "
					mySQL = mySQL & " ,BCNumPlaces = " & ToSqlNumber(OverrideNull(dr("BCNumPlaces"), 4)) & " "

					mySQL = mySQL & " ,ARNumPrefix = '" & Replace(OverrideNull(dr("ARNumPrefix"), "AR"), "'", "''") & "' "
					mySQL = mySQL & " ,NextARNum = " & ToSqlNumber(OverrideNull(dr("NextARNum"), 1000)) & " "
					mySQL = mySQL & " ,ARNumPlaces = " & ToSqlNumber(OverrideNull(dr("ARNumPlaces"), 4)) & " "
					mySQL = mySQL & " ,DefaultARApprover = " & ToSqlNumber(OverrideNull(dr("DefaultARApprover"), 1)) & " "

					mySQL = mySQL & " ,ExpenseNumPrefix = '" & Replace(OverrideNull(dr("ExpenseNumPrefix"), "EXP"), "'", "''") & "' "
					mySQL = mySQL & " ,NextExpenseNum = " & ToSqlNumber(OverrideNull(dr("NextExpenseNum"), 1000)) & " "
					mySQL = mySQL & " ,ExpenseNumPlaces = " & ToSqlNumber(OverrideNull(dr("ExpenseNumPlaces"), 4)) & " "

					' This WHERE clause limits the update to the company being loaded; without it,
					' every company's preferences would be overwritten.
					mySQL = mySQL & " where CompanyKey = " & mlCompanyKey
					d.ExecNonQuery(CommandType.Text, mySQL, True)


					mySQL = "Update tPreference "
					mySQL = mySQL & " set RequireRequest = " & ToSqlNumber(OverrideNull(dr("RequireRequest"), 0)) & " "
					mySQL = mySQL & " ,NotifyExpenseReport = " & ToSqlNumber(OverrideNull(dr("NotifyExpenseReport"), 0)) & " "
					mySQL = mySQL & " ,GetRateFrom = " & ToSqlNumber(OverrideNull(dr("GetRateFrom"), 4)) & " "
					mySQL = mySQL & " ,GetMarkupFrom = " & ToSqlNumber(OverrideNull(dr("GetMarkupFrom"), 3)) & " "
					mySQL = mySQL & " ,ItemMarkup = " & ToSqlNumber(OverrideNull(dr("ItemMarkup"), 0, 2)) & " "
					mySQL = mySQL & " ,IOCommission = " & ToSqlNumber(OverrideNull(dr("IOCommission"), 0, 2)) & " "
					mySQL = mySQL & " ,BCCommission = " & ToSqlNumber(OverrideNull(dr("BCCommission"), 0, 2)) & " "
					mySQL = mySQL & " ,GetItemRate = " & ToSqlNumber(OverrideNull(dr("GetItemRate"), 1)) & " "
					mySQL = mySQL & " ,DefaultPrintPOType = " & ToSqlNumber(OverrideNull(dr("DefaultPrintPOType"), 0)) & " "
					mySQL = mySQL & " ,DefaultBCPOType = " & ToSqlNumber(OverrideNull(dr("DefaultBCPOType"), 0)) & " "
					mySQL = mySQL & " ,IOOrderDisplayMode = " & ToSqlNumber(OverrideNull(dr("IOOrderDisplayMode"), 1)) & " "
					mySQL = mySQL & " ,BCOrderDisplayMode = " & ToSqlNumber(OverrideNull(dr("BCOrderDisplayMode"), 1)) & " "
					' These flags are forced to 1 whatever the incoming row contains.
					mySQL = mySQL & " ,UseItems = 1, RequireItems = 1, DefaultExpenseAccountFromItem = 1, EnableLogging = 1"
					mySQL = mySQL & " ,UseTasks = 1 "
					mySQL = mySQL & " ,RequireTasks = 1 "
					mySQL = mySQL & " where CompanyKey = " & mlCompanyKey
					d.ExecNonQuery(CommandType.Text, mySQL, True)

					''Terms
					mySQL = "Update tPreference "
					' An UPDATE ... FROM join picks the terms whose description matches. If the
					' company has no such terms, the join matches nothing and PaymentTermsKey
					' keeps its old value. If descriptions repeat, the row picks one of the
					' matches.
					mySQL = mySQL & " set    PaymentTermsKey = b.PaymentTermsKey "
					mySQL = mySQL & " from   tPaymentTerms b (nolock) "
					mySQL = mySQL & " where tPreference.CompanyKey = " & mlCompanyKey
					mySQL = mySQL & " and    b.CompanyKey = " & mlCompanyKey
					mySQL = mySQL & " and    b.TermsDescription = '" & Replace(OverrideNull(dr("TermsDescription"), "Net 30"), "'", "''") & "' "
					d.ExecNonQuery(CommandType.Text, mySQL, True)
				Next
				' Reached only when every row's statements ran without an exception.
				msbStatus.Append("<br>Loaded Preferences")
			Catch ex As Exception
				' Any failure, including a bad number in ToSqlNumber, stops the remaining rows.
				' Statements already executed are not undone by this code, and only the error
				' message is reported.
				msbStatus.Append("<br>Preferences Error: " & ex.Message)
			End Try

		End Sub

	End Class
End Namespace
