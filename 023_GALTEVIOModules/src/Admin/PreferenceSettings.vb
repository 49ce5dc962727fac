' Serves preference-screen requests. Each public entry point calls initRequest first and returns
' the bare response if it fails; otherwise it works through d, data and response and ends with
' setResponse. The mail checks build a POP or IMAP client from the submitted settings and report a
' status text or an error. The other entry points post conversion journal entries, issue a company
' API access token and give tokens to active users lacking one.
Imports GALTEVIO.Framework.Utilities
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace Admin

Public Class PreferenceSettings
	Inherits GALTEVIO.Framework.RemoteObjectHandler

	Public Function verifyMailSettings(request As ASObject) As ASObject

		If Not initRequest(request, True, False) Then
			Return response
		End If

		' A blank action falls back to 101, so the connection test is the default. 102 runs the
		' login test, and any other number matches no case and only returns the response.
		Select Case CShort(u.OverrideBlank(parms("action"), 101, ""))
			Case 101
				verifyConnection()
			Case 102
				verifyLogin()
		End Select

		Return setResponse()

	End Function

	Private Sub verifyConnection()

		Dim MailSettings As ASObject = parms("data")

		Dim Pop3 As Pop3

		Dim MailProtocol As String
		' EmailProtocol 1 selects the IMAP client; any other value uses the POP client.
		' MailProtocol only feeds the messages.
		If MailSettings("EmailProtocol") = 1 Then
			Pop3 = New Pop3Imap
			MailProtocol = "IMAP"
		Else
			Pop3 = New Pop3Core
			MailProtocol = "POP"
		End If

		Pop3.Server = u.OverrideBlank(MailSettings("PopServer"), "")
		Pop3.UseSSL = (u.OverrideBlank(MailSettings("PopUseSSL"), 0, "") = 1)

		' The port is set only when the text is non-blank and numeric: "993" sets Port to 993,
		' while "" or "abc" leaves the client's own port.
		Dim portAsString As String = u.OverrideBlank(MailSettings("PopPort"))
		If portAsString.Length > 0 Then
			If IsNumeric(portAsString) Then
				Pop3.Port = CLng(portAsString)
			End If
		End If

		If Pop3.CanConnect() Then
			response("status") = "The connection with the " & MailProtocol & " Server was successful"
		Else
			appendError("A connection with the " & MailProtocol & " Server could not be established. <br><br>" & Pop3.ErrorString, "row", "", "")
		End If

	End Sub

	Private Sub verifyLogin()

		Dim MailSettings As ASObject = parms("data")

		Dim Pop3 As Pop3

		Dim MailProtocol As String
		If MailSettings("EmailProtocol") = 1 Then
			Pop3 = New Pop3Imap
			MailProtocol = "IMAP"
		Else
			Pop3 = New Pop3Core
			MailProtocol = "POP"
		End If

		Pop3.Server = u.OverrideBlank(MailSettings("PopServer"), "")
		Pop3.UserID = u.OverrideBlank(MailSettings("PopUserID"), "")
		Pop3.Password = u.OverrideBlank(MailSettings("PopPassword"), "")
		Pop3.UseSSL = (u.OverrideBlank(MailSettings("PopUseSSL"), 0, "") = 1)

		Dim portAsString As String = u.OverrideBlank(MailSettings("PopPort"))
		If portAsString.Length > 0 Then
			If IsNumeric(portAsString) Then
				Pop3.Port = CLng(portAsString)
			End If
		End If

		' Unlike verifyConnection, this also sends the user ID and password and needs both the
		' connection and the login to succeed.
		If Pop3.CanConnect() And Pop3.CanLogin() Then
			response("status") = "The login to the " & MailProtocol & " Server was successful"
		Else
			appendError("The login to the " & MailProtocol & " Server failed <br><br>Technical Details:<br>" & Pop3.ErrorString, "row", "", "")
		End If

	End Sub

	Public Function createConversionJournalEntry(request As ASObject) As ASObject

		If Not initRequest(request, True, False) Then
			Return response
		End If

		' With no journal entry yet, max yields NULL, which is taken as 0.
		Dim prevJEKey As Long
		Dim sql As String = "select max(JournalEntryKey) as JournalEntryKey from tJournalEntry (nolock) where CompanyKey = " & CStr(companyKey)
		With d
			.RemoveParameters(False)
			prevJEKey = u.OverrideNull(.ExecScalar(CommandType.Text, sql), CLng(0))

			' The key read above marks a boundary. If it was 500 and the procedure adds 501 and
			' 502, the later query returns those two rows as JournalEntryKeys.
			.RemoveParameters(False)
			.AddParameter("CompanyKey", companyKey, 0, 0)
			.AddParameter("UserKey", userKey, 0, 0)
			.ExecNonQuery("spGLPostWIPConvertExpenseGross")

			sql = "select JournalEntryKey from tJournalEntry (nolock) where CompanyKey = " & CStr(companyKey) & " and JournalEntryKey > " & CStr(prevJEKey)
			.RemoveParameters(False)
			Dim dt As DataTable = .ExecuteDataTable(CommandType.Text, sql)
			data.Add("JournalEntryKeys", dt)
			Return setResponse()
		End With

	End Function

	Public Function generateAccessToken(request As ASObject) As ASObject

		If Not initRequest(request, True, False) Then
			Return response
		End If

		' Built from the current tick count and the company key, passed through u.Encrypt and then
		' u.ComputeHash. The result is returned in data and written over this company's stored
		' APIAccessToken.
		Dim APIAccessToken As String = u.ComputeHash(u.Encrypt(CStr(Now.Ticks) & "|" & CStr(companyKey), True, False, False))

		data.Add("APIAccessToken", APIAccessToken)

		d.ExecNonQuery(CommandType.Text, "UPDATE tPreference SET APIAccessToken = '" & APIAccessToken & "' WHERE CompanyKey = " & CStr(companyKey), True)

		Return setResponse()

	End Function

	Public Function generateUserTokens(request As ASObject) As ASObject

		If Not initRequest(request, True, False) Then
			Return response
		End If

		With d
			.RemoveParameters(False)
			.AddParameter("CompanyKey", companyKey, 0, 0)
			Dim dt As DataTable = .ExecuteDataTable("sptCompanyGetUserList")
			For loop1 As Integer = 0 To dt.Rows.Count - 1
				' Only users with Active = 1 and a blank PublicUserToken get a token, so existing
				' tokens are kept and a repeated call skips those users.
				If dt.Rows(loop1).Item("Active") = 1 Then
					Dim onerow As DataRow = f.GetUserRow(CLng(dt.Rows(loop1).Item("UserKey")))
					If u.OverrideBlank(onerow("PublicUserToken")).Length = 0 Then
						f.CreateUserToken(CLng(dt.Rows(loop1).Item("UserKey")), companyKey)
					End If
				End If
			Next
			Return setResponse()
		End With

	End Function

End Class


End Namespace
