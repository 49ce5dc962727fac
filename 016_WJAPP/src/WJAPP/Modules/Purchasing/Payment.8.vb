' Builds bank payment files (ACH, Canadian ACH, ABA) for selected payments and writes each
' payment's resulting reference back to tPayment. Every public method follows the same order:
' initRequest, turn the PaymentKeys parameter into a comma-separated key list, check
' purch_editpayment access on every key through canEditPayments, then query and act. The file
' builders pass the queried rows to a writer object and create the text file and update
' CheckNumberTemp only while errorsExist is false. markAsACH and emailACHFile instead set
' CheckNumber, CheckNumberTemp and PaymentType per key and call post, and emailACHFile also mails
' each vendor. All methods share the members parms, d, dt and response, plus the error list that
' setResponse returns.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Purchasing
Partial Public Class Payment
    Inherits RemoteObjectHandler
    Implements IValidation

#Region " Public Methods "

#Region " AddToBatch (ASO) " '----------------------------------------------------------------------------------------------

	''' <summary>
	''' Reads ACH rows for the selected payments and builds one ACH file from them. Only the first
	''' row's ACH settings are read, so those settings apply to the whole file.
	''' </summary>
	Public Function createACHFile(request As ASObject) As ASObject
		' When initRequest fails, the response it prepared is returned unchanged.
		If Not initRequest(request, True) Then Return response

		Dim achAccount As String = ""
		' Here the GL account number is used only in the file name.
		Dim accountNumber As String = u.OverrideBlank(parms("GLAccountNumber"))
		' The key list is later split on commas and placed in IN clauses. canEditPayments treats
		' the literal "NULL" as having nothing to check.
		Dim paymentKeys As String = u.KeyList(parms("PaymentKeys"))

		'-- security
		If Not canEditPayments(paymentKeys) Then Return setResponseAccessDenied()

		' Filtering on companyKey as well as the keys keeps rows of other companies out of the
		' file.
		Dim sql As String = "SELECT * FROM vPaymentACH WHERE PaymentKey IN (" & paymentKeys & ") AND CompanyKey = " & companyKey

		' Each date part is padded to two digits, so month 3 becomes "03" while month 11 stays
		' "11".
		Dim month As String = IIf(Now.Month.ToString().Length = 1, "0", "") & Now.Month.ToString()
		Dim day As String = IIf(Now.Day.ToString().Length = 1, "0", "") & Now.Day.ToString()
		Dim hour As String = IIf(Now.Hour.ToString().Length = 1, "0", "") & Now.Hour.ToString()
		Dim minute As String = IIf(Now.Minute.ToString().Length = 1, "0", "") & Now.Minute.ToString()
		Dim second As String = IIf(Now.Second.ToString().Length = 1, "0", "") & Now.Second.ToString()
		Dim dbDateNumeric As String = Now.Year.ToString() & "-" & month & "-" & day
		Dim uniqueSession As String = userKey & "_" & dbDateNumeric & "-" & hour & minute & second & Now.Millisecond.ToString()
		' For a run at 09:05:07, hour, minute and second join as "090507", giving a name like
		' "ACH_<account>_<yyyy-MM-dd>-090507".
		Dim achFileName As String = "ACH_" & accountNumber & "_" & dbDateNumeric & "-" & hour & minute & second

		' Clears parameters left on the shared data object by earlier calls before running a plain
		' text query.
		d.RemoveParameters()
		dt = d.ExecuteDataTable(CommandType.Text, sql)

		' With no matching rows, no file is built and the "No data found" error is returned
		' instead.
		If d.Populated Then
			Dim achRow As DataRow = dt.Rows(0)

			Dim properties As ASObject = New ASObject
			properties("allCaps") = u.OverrideBlank(achRow("ACHAllCaps"), False)
			' A blank ACHLeftAlignIDNumbers defaults to False, so ID numbers are right-aligned
			' unless the flag is set.
			properties("idAlignment") = IIf(u.OverrideBlank(achRow("ACHLeftAlignIDNumbers"), False), GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Left, GALTEVIO.Reports.Framework.FixedWidthReport.FieldAlignment.Right)
			' Stores a column name, "ACHID" or "BankRoutingNumber", rather than a value, telling
			' the writer which field supplies the origin.
			properties("originID") = IIf(u.OverrideBlank(achRow("ACHUseCompanyIDAsOrigin"), False), "ACHID", "BankRoutingNumber")
			properties("blankFileReference") = u.OverrideBlank(achRow("ACHDoNotUseFileReference"), False)
			properties("alternateFileOriginID") = u.OverrideBlank(achRow("ACHAlternateFileOriginID"))
			properties("saturdayBusiness") = u.OverrideBlank(achRow("ACHSaturdayBusiness"), False)
			properties("companyDiscretionaryData") = u.OverrideBlank(achRow("ACHCompanyDiscretionaryData"))
			properties("unbalanced") = u.OverrideBlank(achRow("ACHUnbalanced"), False)
			' A blank account type defaults to "Checking", and blank extended options default to
			' the text "{}".
			properties("bankAccountType") = u.OverrideBlank(achRow("BankAccountType"), "Checking")
            properties("extendedOptions") = u.OverrideBlank(achRow("ACHExtendedOptions"), "{}")

            ' The Customizations preference is split on "|", and the first entry starting with
            ' "achoverride" is passed to the writer whole.
            If hasCustomization("achoverride") Then
                Dim customizations As String = f.GetPreference(companyKey, "Customizations")
                Dim custs As String() = Split(customizations, "|")
                For Each cust As String In custs
                    If cust.StartsWith("achoverride") Then
                        properties("overrideCustomization") = cust
                        Exit For
                    End If
                Next
            End If

            ' When ACHStandardFileName is 1, the fixed name "ACH_File" replaces the timestamped
            ' name.
            If u.OverrideBlank(achRow("ACHStandardFileName"), 0, "") = 1 Then achFileName = "ACH_File"

            ' errorsExist is checked right after loadData, so any error recorded while loading
            ' stops both file creation and the update.
            Dim achf As ACHFile = New ACHFile(achFileName, companyKey, userKey, response, "ach", properties)
			achf.loadData(dt)

			If Not errorsExist Then
				achf.createTextFile()

				'-- set the CheckNumber to be the ACH-[file number from above]-[paymentKey].
				achAccount = paymentKeys.Split(",")(0)
				' The middle part is the first selected payment key, and the last part is each
				' row's own PaymentKey. For keys "12,15" the results are ACH-12-12 and ACH-12-15.
				sql = "UPDATE tPayment SET CheckNumberTemp = 'ACH-" + achAccount + "-' + LTRIM(STR(PaymentKey)) WHERE PaymentKey IN (" & paymentKeys & ") AND CompanyKey = " & companyKey
				d.RemoveParameters()
				d.ExecNonQuery(CommandType.Text, sql, True)
			End If
		Else
			appendError("No data found", "row")
		End If
		Return setResponse()
	End Function

	''' <summary>
	''' Same flow as createACHFile, but the writer receives only the caps flag, the Saturday flag
	''' and a CPA code.
	''' </summary>
	Public Function createCanadianACHFile(request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response
		' Here GLAccountNumber feeds only the file name. The update below takes the first payment
		' key directly from the list.
		Dim achAccount As String = u.OverrideBlank(parms("GLAccountNumber"))
		Dim paymentKeys As String = u.KeyList(parms("PaymentKeys"))

		'-- security
		If Not canEditPayments(paymentKeys) Then Return setResponseAccessDenied()

		Dim sql As String = "SELECT * FROM vPaymentACH WHERE PaymentKey IN (" & paymentKeys & ") AND CompanyKey = " & companyKey
		Dim month As String = IIf(Now.Month.ToString().Length = 1, "0", "") & Now.Month.ToString()
		Dim day As String = IIf(Now.Day.ToString().Length = 1, "0", "") & Now.Day.ToString()
		Dim hour As String = IIf(Now.Hour.ToString().Length = 1, "0", "") & Now.Hour.ToString()
		Dim minute As String = IIf(Now.Minute.ToString().Length = 1, "0", "") & Now.Minute.ToString()
		Dim second As String = IIf(Now.Second.ToString().Length = 1, "0", "") & Now.Second.ToString()
		Dim dbDateNumeric As String = Now.Year.ToString() & "-" & month & "-" & day
		Dim uniqueSession As String = userKey & "_" & dbDateNumeric & "-" & hour & minute & second & Now.Millisecond.ToString()
		Dim achFileName As String = "ACH_" & achAccount & "_" & dbDateNumeric & "-" & hour & minute & second

		d.RemoveParameters()
		dt = d.ExecuteDataTable(CommandType.Text, sql)
		If d.Populated Then
			Dim achRow As DataRow = dt.Rows(0)

			Dim properties As ASObject = New ASObject
			properties("allCaps") = u.OverrideBlank(achRow("ACHAllCaps"), False)
			properties("saturdayBusiness") = u.OverrideBlank(achRow("ACHSaturdayBusiness"), False)
			' The CPA code comes from the request, not from the payment row, and defaults to 460
			' when blank.
			properties("cpaCode") = u.OverrideBlank(parms("CPACode"), 460)

			' A value of 1 again replaces the timestamped name with "ACH_File".
			If u.OverrideBlank(achRow("ACHStandardFileName"), 0, "") = 1 Then achFileName = "ACH_File"

			Dim achf As CanadianACHFile = New CanadianACHFile(achFileName, companyKey, userKey, response, "ach", properties)
			achf.loadData(dt)

			If Not errorsExist Then
				achf.createTextFile()

				'-- set the CheckNumber to be the ACH-[file number from above]-[paymentKey].
				sql = "UPDATE tPayment SET CheckNumberTemp = '" & "ACH-" & paymentKeys.Split(",")(0) & "-' + LTRIM(STR(PaymentKey)) " & "WHERE PaymentKey IN (" & paymentKeys & ") AND CompanyKey = " & companyKey
				d.RemoveParameters()
				d.ExecNonQuery(CommandType.Text, sql, True)
			End If
		Else
			appendError("No data found", "row")
		End If
		Return setResponse()
	End Function

	''' <summary>
	''' Marks payments as ACH without building a file. Each key is updated and posted on its own.
	''' </summary>
	Public Function markAsACH(request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response

		Dim paymentKeys As String = u.KeyList(parms("PaymentKeys"))
		Dim accountNumber As String = u.OverrideBlank(parms("GLAccountNumber"))
		Dim glAccount As Long = u.OverrideBlank(parms("GLAccountKey"), 0)
		Dim sql As String = ""

		' An empty selection is rejected here, before the access check. canEditPayments would
		' otherwise accept "NULL".
		If paymentKeys = "NULL" Then
			appendError("No payments have been selected", "row")
			Return setResponse()
		End If

		'-- security
		If Not canEditPayments(paymentKeys) Then Return setResponseAccessDenied()

		Dim keys As String() = paymentKeys.Split(",")
		' All keys share the first key as the middle part, matching the references the file
		' builders write.
		Dim firstKey As String = paymentKeys.Split(",")(0)

		For Each key In keys
			Dim newCheckNumber As String = "ACH-" & firstKey & "-" & key
			' CheckNumber and CheckNumberTemp both get the same value, and PaymentType is set to
			' the ACH enum value.
			sql = "UPDATE tPayment SET CheckNumberTemp = '" & newCheckNumber & "' , CheckNumber = '" & newCheckNumber & "' , PaymentType = " & PaymentType.ACH & " WHERE PaymentKey IN (" & key & ") AND CompanyKey = " & companyKey
			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, sql, True)

			' post runs after the update, so the history record gets the new check number.
			post(key, newCheckNumber)
		Next

		Return setResponse()
	End Function

#End Region ' AddToBatch (ASO) '--------------------------------------------------------------------------------------------

	''' <summary>
	''' Builds an ABA file from a direct join of payment, cash GL account, own company and vendor
	''' company, with no per-company file options.
	''' </summary>
	Public Function createABAFile(request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response

		Dim achAccount As String = ""
		Dim accountNumber As String = u.OverrideBlank(parms("GLAccountNumber"))
		Dim paymentKeys As String = u.KeyList(parms("PaymentKeys"))

		'-- security
		If Not canEditPayments(paymentKeys) Then Return setResponseAccessDenied()

		' The cash account's bank fields are aliased with an O prefix so they are not confused
		' with the vendor's BankRoutingNumber and BankAccountNumber. The vendor name uses the DBA
		' when UseDBAForPayment is 1.
		Dim sql As String = "Select " &
			"	p.PaymentKey, " &
			"	p.PaymentAmount, " &
			"	gla.AccountName, " &
			"	gla.AccountNumber, " &
			"   gla.FIName, " &
			"	gla.BankAccountNumber As OBankAccountNumber, " &
			"	gla.BankRoutingNumber As OBankRoutingNumber, " &
			"   gla.ABAUserID, " &
			"   gla.ABABankAbv, " &
			"   gla.ABACompanyName, " &
			"	c.CompanyKey, " &
			"	c.CompanyName,  " &
			" 	v.BankRoutingNumber, " &
			" 	v.BankAccountNumber, " &
			"	v.CompanyKey As VendorKey, " &
			"	Case When ISNULL(v.UseDBAForPayment, 0) = 1 Then v.DBA Else v.CompanyName End As VendorName "

		sql = sql & "FROM    tPayment p (nolock)   " &
			"	INNER JOIN tGLAccount gla (nolock) On p.CashAccountKey = gla.GLAccountKey   " &
			"	INNER JOIN tCompany c (nolock) On p.CompanyKey = c.CompanyKey   " &
			"	INNER JOIN tCompany v (nolock) On p.VendorKey = v.CompanyKey " &
			"WHERE p.PaymentKey In (" & paymentKeys & ") AND p.CompanyKey = " & companyKey

		Dim month As String = IIf(Now.Month.ToString().Length = 1, "0", "") & Now.Month.ToString()
		Dim day As String = IIf(Now.Day.ToString().Length = 1, "0", "") & Now.Day.ToString()
		Dim hour As String = IIf(Now.Hour.ToString().Length = 1, "0", "") & Now.Hour.ToString()
		Dim minute As String = IIf(Now.Minute.ToString().Length = 1, "0", "") & Now.Minute.ToString()
		Dim second As String = IIf(Now.Second.ToString().Length = 1, "0", "") & Now.Second.ToString()
		Dim dbDateNumeric As String = Now.Year.ToString() & "-" & month & "-" & day
		Dim uniqueSession As String = userKey & "_" & dbDateNumeric & "-" & hour & minute & second & Now.Millisecond.ToString()
		' Same timestamp scheme as the ACH files, with an "ABA_" prefix.
		Dim abaFileName As String = "ABA_" & accountNumber & "_" & dbDateNumeric & "-" & hour & minute & second

		d.RemoveParameters()
		dt = d.ExecuteDataTable(CommandType.Text, sql)

		If d.Populated Then
			Dim abaRow As DataRow = dt.Rows(0)
			Dim abaf As ABAFile = New ABAFile(abaFileName, companyKey, userKey, response, "aba")
			abaf.loadData(dt)

			' The file is written and references stamped only if loadData recorded no errors.
			If Not errorsExist Then
				abaf.createTextFile()

				'-- set the CheckNumber to be the ABA-[file number from above]-[paymentKey].
				achAccount = paymentKeys.Split(",")(0)
				' Uses the same reference scheme as ACH but with an "ABA-" prefix, e.g. ABA-12-15.
				sql = "UPDATE tPayment Set CheckNumberTemp = 'ABA-" + achAccount + "-' + LTRIM(STR(PaymentKey)) WHERE PaymentKey IN (" & paymentKeys & ") AND CompanyKey = " & companyKey
				d.RemoveParameters()
				d.ExecNonQuery(CommandType.Text, sql, True)
			End If
		Else
			appendError("No data found", "row")
		End If
		Return setResponse()
	End Function

#End Region ' Public Methods '--------------------------------------------------------------------------------------------

#Region " Email " '-----------------------------------------------------------------------------------

	''' <summary>
	''' For each selected payment this marks it as ACH, posts it, and emails the vendor. The whole
	''' loop sits in one Try, so an exception stops the remaining keys and gives one generic error.
	''' Keys already processed stay updated and posted.
	''' </summary>
	Public Function emailACHFile(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim paymentKeys As String = u.KeyList(parms("PaymentKeys"))

        If paymentKeys = "NULL" Then
            appendError("No payments have been selected", "row")
            Return setResponse()
        End If

        '-- security
        If Not canEditPayments(paymentKeys) Then Return setResponseAccessDenied()

        Try
            Dim objDbSession As New DBSession()
            ' The user's session supplies the fallback sender address used further down.
            objDbSession.Load("user", userKey)

            Dim keys As String() = paymentKeys.Split(",")
            ' The request's VendorKey is only a starting value. It is replaced whenever a payment
            ' row is found and otherwise keeps its last value.
            Dim vendorKey As Long = u.OverrideBlank(parms("VendorKey"), 0)

            Dim primaryContact As String = u.OverrideBlank(parms("UserID"), permissions.user("UserID"))
            Dim address As String = ""
            Dim from As String = ""
            Dim vPrimaryContact As Long = 0
            Dim sql As String = ""
            Dim glCompanyKey As Long = 0
            Dim firstKey As String = keys(0)
            Dim payment As Long

            Dim ae As New EmailV2(companyKey, userKey)

            For Each key In keys            'send email for each key separately

                With ae
                    ' The one EmailV2 instance is reused, so recipients and content are cleared,
                    ' and address and sender reset, before each payment.
                    .clearAll()
                    address = ""
                    from = ""
                    ' A non-numeric key throws here and ends in the catch below.
                    payment = Long.Parse(key)

                    Dim newCheckNumber As String = "ACH-" & firstKey & "-" & key
                    sql = "UPDATE tPayment SET CheckNumberTemp = '" & newCheckNumber & "' , CheckNumber = '" & newCheckNumber & "' , PaymentType = " & PaymentType.ACH & " WHERE PaymentKey IN (" & key & ") AND CompanyKey = " & companyKey
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, sql, True)

                    post(key, newCheckNumber)

                    d.RemoveParameters()
                    ' When the payment carries a GL company, that company's email becomes the
                    ' sender.
                    Dim drVendorData As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT VendorKey, GLCompanyKey from tPayment (nolock) WHERE PaymentKey = " & payment.ToString() & " AND CompanyKey = " & companyKey)
                    If drVendorData IsNot Nothing Then
                        vendorKey = u.OverrideNull(drVendorData("VendorKey"), 0)
                        glCompanyKey = u.OverrideNull(drVendorData("GLCompanyKey"), 0)

                        If glCompanyKey > 0 Then
                            from = u.OverrideNull(d.ExecScalar(CommandType.Text, "SELECT Email from tGLCompany WHERE GLCompanyKey = " & glCompanyKey & " AND CompanyKey = " & companyKey), "")
                        End If
                    End If

                    ' The recipient is the vendor's EmailACHToAddress, or else the email of its
                    ' primary contact through the left join.
                    Dim drVendor As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT ISNULL(EmailACHToAddress, u.Email) as Email, u.UserKey FROM tCompany c (nolock) Left Outer Join tUser u ON c.PrimaryContact = u.UserKey where c.CompanyKey = " & vendorKey.ToString())
                    If drVendor IsNot Nothing Then
                        address = u.OverrideNull(drVendor("Email"))
                        vPrimaryContact = u.OverrideNull(drVendor("UserKey"), 0)
                    End If

                    ' Mail is sent only when processEmailPage returns a positive result for this
                    ' payment.
                    If .processEmailPage(EmailV2.EmailType.NewACHFile, payment) > 0 Then
                        .addTo(u.OverrideNull(address), "")
                        If glCompanyKey > 0 Then
                            ' The subject starts with the GL company name when the payment has
                            ' one, otherwise with the company name.
                            .subject = f.GetGLCompanyName(glCompanyKey) & .localizeSubject("|36874| is sending you a payment|", EmailV2.EmailType.NewACHFile)
                        Else
                            .subject = f.GetCompanyName(companyKey) & .localizeSubject("|36874| is sending you a payment|", EmailV2.EmailType.NewACHFile)
                        End If
                        ' A blank sender falls back to the session's system address.
                        .from = u.OverrideBlank(from, objDbSession.SystemEmail("system@mailer.example"))
                        .sendMail("", "tPayment", payment.ToString(), "", 0, True, True)
                    End If
                End With
            Next

        Catch ex As Exception
            appendError("Error sending email to Vendor", "row")
        End Try

        Return setResponse()

    End Function

#End Region ' Email ' ------------------------------------------------------------------------------------------------------

#Region " Private Methods "

    ''' <summary>
    ''' Returns True for "NULL". Otherwise every key must pass the purch_editpayment check, and the
    ''' first failure returns False.
    ''' </summary>
    Private Function canEditPayments(paymentKeys As String) As Boolean

		If paymentKeys = "NULL" Then Return True

		Dim keys As String() = paymentKeys.Split(",")

		For Each key In keys
			If Not checkAccess("tPayment", key, "purch_editpayment") Then Return False
		Next

		Return True
	End Function

	''' <summary>
	''' Loads the payment through sptPaymentGet to get its GL company and vendor ID, then calls the
	''' four-argument post overload.
	''' </summary>
	Private Sub post(key As String, checkNumber As String)
		Dim k As Long = Long.Parse(key)

		'-- get the payment data
		d.RemoveParameters()
		d.AddParameter("@PaymentKey", k)
		Dim drPayment As DataRow = d.ExecuteDataRow("sptPaymentGet")

		'-- create the history record
		Dim glCompanyKey As Long = u.OverrideBlank(drPayment("GLCompanyKey"), 0)
		Dim vendorID As String = u.OverrideBlank(drPayment("VendorID"), "")
		' The history record is created only while no errors have been recorded in this request.
		If Not errorsExist Then post(k, glCompanyKey, checkNumber, vendorID)
	End Sub

#End Region ' Private Methods '---------------------------------------------------------------------------------------------

End Class ' Payment
End Namespace
