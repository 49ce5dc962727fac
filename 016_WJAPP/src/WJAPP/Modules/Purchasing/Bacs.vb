' Builds a BACS payment text file for payments picked on the client, and later logs that the file
' was accepted. createFile reads the request parameters, calls setBacsNumbers in temporary mode,
' then loads the chosen payments through a #SelectedKeys temp table. It writes a header block, one
' $LS…$LE block per payment and a $DE trailer into a fresh per-request folder, and returns a
' download link. confirmPrinting calls setBacsNumbers again with temporary 0 and the post flag,
' then logs one event per payment. Temp tables rely on AutoCloseConnection staying False between
' statements, so each path sets it back to True before returning.
Imports System.IO
Imports System.Text
Namespace WJAPP.Modules.Purchasing
	Public Class Bacs
		Inherits GALTEVIO.Framework.RemoteObjectHandler
		Function createFile(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If initRequest(request, True, False) Then
				Dim glAccountKey As Long
				Dim currencyID As String = ""
				Dim valueDate As Date
				Dim selectedKeys As String = ""
				Dim referenceForYourAccount As String = ""
				Dim sql As String = ""
				Dim r As DataRow
				Dim dv As DataView
				Dim totalPaymentAmount As Double = 0
				Dim paymentCount As Long
				Dim accountNumber As String
				Dim sortCode As String
				Dim accountName As String
				Dim paymentAmount As Double = 0
				Dim description As String
				Dim glAccountNumber As String = ""
				Dim sb As New StringBuilder
				' The date parts are not zero-padded, so month 3 and day 5 give "3-5", not
				' "03-05".
				Dim fileName As String = "BACS_" & MyBase.Today.Month & "-" & MyBase.Today.Day & "-" & MyBase.Today.Year & "-" & Now.Hour & "-" & Now.Minute & "-" & Now.Second & ".txt"

				'create a folder to hold this stuff
				Dim folderName As String = userKey & "_" & Now.Month & Now.Day & Now.Year & Now.Hour & Now.Minute & Now.Second & Now.Millisecond
				Dim folderPath As String = ""
				Try

					folderPath = System.Web.HttpContext.Current.Server.MapPath("report_files/" & folderName)
					If Not Directory.Exists(folderPath) Then
						Directory.CreateDirectory(folderPath)
					End If
					glAccountKey = u.OverrideBlank(parms.Item("GLAccountKey"), 0, "")
					currencyID = u.OverrideBlank(parms.Item("CurrencyID"), "")
					valueDate = u.OverrideBlank(parms.Item("ValueDate"))
					selectedKeys = u.OverrideBlank(parms.Item("SelectedKeys"), "")
					referenceForYourAccount = u.OverrideBlank(parms.Item("ReferenceForYourAccount"), "")

					' An empty SelectedKeys string still splits into one empty element.
					Dim selectedKeysArray As System.Array = selectedKeys.Split(","c)


					'assign next bacs numbers
					setBacsNumbers(glAccountKey, selectedKeys, 1, 0)

					'set the valuedate string
					Dim valueDateString As String = Format(valueDate, "ddMMyy")

					'create a table with the selected paymentKeys
					d.RemoveParameters(False)
					d.AddParameter("@glAccountKey", glAccountKey, 0, 0)
					' ISNULL turns a missing bank account number into an empty string, so F01 is
					' written blank rather than failing.
					sql = "SELECT ISNULL(BankAccountNumber, '') AS BankAccountNumber FROM tGLAccount (nolock) WHERE GLAccountKey = @glAccountKey"
					glAccountNumber = d.ExecScalar(CommandType.Text, sql)
					' The connection must stay open: a # temp table exists only for the session
					' that created it, so #SelectedKeys would vanish if the connection closed.
					d.AutoCloseConnection = False
					d.RemoveParameters(False)
					sql = "CREATE TABLE #SelectedKeys (SelectedKey int NULL)"
					d.ExecNonQuery(CommandType.Text, sql, True)


					' Each key goes in as its own parameterised insert rather than being pasted
					' into the SQL.
					For Each key As Object In selectedKeysArray
						d.RemoveParameters(False)
						d.AddParameter("@selectedKey", u.OverrideBlank(key, 0, ""), 0, 0)
						sql = " INSERT #SelectedKeys (SelectedKey) VALUES (@selectedKey)"
						d.ExecNonQuery(CommandType.Text, sql, True)
					Next

					'now use the temporary table that I just populated
					sql = "SELECT count(*) AS PaymentCount, Sum(PaymentAmount) AS TotalAmount FROM vPayment "
					sql += "inner join #SelectedKeys (nolock) ON vPayment.PaymentKey = #SelectedKeys.SelectedKey"
					r = d.ExecuteDataRow(CommandType.Text, sql)
					' If no selected key matches a vPayment row, the count is 0 and the request
					' ends with an error before any file is written.
					If d.Populated AndAlso u.OverrideNull(r.Item("PaymentCount"), 0) > 0 Then
						totalPaymentAmount = u.OverrideNull(r.Item("TotalAmount"), 0, 2)
						paymentCount = u.OverrideNull(r.Item("PaymentCount"), 0)
					Else
						appendError("No payments have been selected", "row", "", "")
						' Restored before the early return, so later requests do not inherit the
						' open-connection setting.
						d.AutoCloseConnection = True
						Return setResponse()
					End If
					sql = "SELECT BankAccountNumber, BankRoutingNumber, BankAccountName, PaymentAmount, CheckNumberTemp AS BacsNumber  "
					sql += " , VendorID, PaymentDate, PaymentKey "
					sql += " FROM vPayment "
					sql += "inner join #SelectedKeys (nolock) ON vPayment.PaymentKey = #SelectedKeys.SelectedKey"
					' Sorting by date, vendor and then key gives the same line order each time for
					' the same selection.
					sql += " ORDER BY PaymentDate, VendorID, PaymentKey "
					dv = d.ExecuteDataView(CommandType.Text, sql)

					' Each record ends in CRLF. $FT and F05 both carry the same total, and F04 the
					' count. Doubles use default string conversion, so 1500.50 prints as "1500.5".
					sb.Append("$FN:1" & CHR(13) & CHR(10))
					sb.Append("$FT:" & totalPaymentAmount & CHR(13) & CHR(10))
					sb.Append("$FC:" & currencyID & CHR(13) & CHR(10))
					sb.Append("$DS" & CHR(13) & CHR(10))
					sb.Append("F01:" & glAccountNumber & CHR(13) & CHR(10))
					sb.Append("F02:" & valueDateString & CHR(13) & CHR(10))
					sb.Append("F03:" & referenceForYourAccount & CHR(13) & CHR(10))
					sb.Append("F04:" & paymentCount & CHR(13) & CHR(10))
					sb.Append("F05:" & totalPaymentAmount & CHR(13) & CHR(10))

					For Each row As Object In dv
						sb.Append("$LS" & CHR(13) & CHR(10))

						accountNumber = u.OverrideNull(row("BankAccountNumber"), "")
						sortCode = u.OverrideNull(row("BankRoutingNumber"), "")
						accountName = u.OverrideNull(row("BankAccountName"), "")
						' Only non-empty values are passed to Decrypt; empty ones stay empty in
						' S01 and S02.
						If accountNumber.Length > 0 Then accountNumber = u.Decrypt(accountNumber, True, False)
						If sortCode.Length > 0 Then sortCode = u.Decrypt(sortCode, True, False)
						paymentAmount = u.OverrideNull(row("PaymentAmount"), 0, 2)
						description = "Bacs-" & u.OverrideNull(row("BacsNumber"), "")
						sb.Append("S01:" & accountNumber & CHR(13) & CHR(10))
						sb.Append("S02:" & sortCode & CHR(13) & CHR(10))
						sb.Append("S03:" & accountName & CHR(13) & CHR(10))
						sb.Append("S04:" & paymentAmount & CHR(13) & CHR(10))
						sb.Append("S05:" & description & CHR(13) & CHR(10))
						sb.Append("$LE" & CHR(13) & CHR(10))

					Next
					sb.Append("$DE" & CHR(13) & CHR(10))

					' WriteLine adds one more CRLF after the $DE line.
					Dim fileWriter As New StreamWriter(folderPath & "\" & fileName)
					fileWriter.WriteLine(sb.ToString)
					fileWriter.Close()
					fileWriter = Nothing

				Catch ex As Exception
					appendError(ex.Message, "row", "", "")
				End Try

				' These are set whether or not the Try block completed, so the link is returned
				' even after an exception.
				response.Item("FolderPath") = folderPath
				response.Item("fileDownload") = "reports/fileDownload.aspx?ReportFileName=../report_files/" & folderName & "/" & fileName
				d.AutoCloseConnection = True
				Return setResponse()
			End If
			' Reached only when initRequest returns False; the response goes back without a
			' setResponse call.
			Return response
		End Function

		''' <summary>
		''' Fills #bacs with the comma-separated keys on a connection kept open, then runs
		''' sptPaymentTempAssignNextBacsNumber on that same session. The procedure receives the
		''' company, cash account, user and the two flags.
		''' </summary>
		Private Sub setBacsNumbers(cashAccountKey As Long, paymentKeys As String, temporary As Integer, Optional postPayment As Integer = 0)
			d.AutoCloseConnection = False
			Dim paymentArray As System.Array = paymentKeys.Split(","c)
			d.RemoveParameters(False)
			Dim sql As String = "create table #bacs (PaymentKey int null) "
			d.ExecNonQuery(CommandType.Text, sql, True)

			For Each key As Object In paymentArray
				d.RemoveParameters(False)
				d.AddParameter("@paymentKey", u.OverrideBlank(key, 0, ""), 0, 0)
				sql = " INSERT #bacs (PaymentKey) VALUES (@paymentKey)"
				d.ExecNonQuery(CommandType.Text, sql, True)
			Next

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@CashAccountKey", cashAccountKey, 0, 0)
			d.AddParameter("@Temporary", CLng(temporary), 0, 0)
			d.AddParameter("@PostPayment", CLng(postPayment), 0, 0)
			' UserKey uses the overload that takes an explicit SqlDbType.Int.
			d.AddParameter("@UserKey", SqlDbType.Int, userKey)
			d.ExecNonQuery("sptPaymentTempAssignNextBacsNumber")
			d.AutoCloseConnection = True

		End Sub

		Function confirmPrinting(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If initRequest(request, True, False) Then
				Dim glAccountKey As Long
				Dim selectedKeys As String = ""
				Dim postPayment As Long = 0
				glAccountKey = u.OverrideBlank(parms.Item("GLAccountKey"), 0, "")
				selectedKeys = u.OverrideBlank(parms.Item("SelectedKeys"), "")
				postPayment = u.OverrideBlank(parms.Item("PostPayment"), 0, "")

				setBacsNumbers(glAccountKey, selectedKeys, 0, postPayment)
				Dim selectedKeysArray As String() = selectedKeys.Split(","c)

				Dim paymentKey As String
				Dim r As DataRow
				Dim vendorId As String = Nothing
				Dim description As String
				Dim checkNumber As String = Nothing
				Dim dbUser As New GALTEVIO.Framework.DBSession
				' The user session is loaded once and reused for every event logged in the loop.
				dbUser.Load("user", userKey, False)
				For Each paymentKey In selectedKeysArray
					d.RemoveParameters(False)
					d.AddParameter("@PaymentKey", paymentKey, 0, 0)
					r = d.ExecuteDataRow(CommandType.StoredProcedure, "sptPaymentGet")
					' A key with no matching payment still gets an event, logged with an empty
					' vendor and check number.
					If d.Populated Then
						vendorId = u.OverrideNull(r("VendorID"), "")
						checkNumber = u.OverrideNull(r("CheckNumber"), "")
					Else
						vendorId = ""
						checkNumber = ""
					End If
					description = "Bacs file created for Payment " & checkNumber
					' With check number "123" and PostPayment 1, this gives "Bacs file created for
					' Payment 123 and payment posted".
					If postPayment > 0 Then description &= " and payment posted"
					f.LogEvent(dbUser, "Payment", paymentKey, "Bacs Payment", 0, description, checkNumber, vendorId, 0)
				Next
				Return setResponse()
			End If
			Return response
		End Function
	End Class
End Namespace
