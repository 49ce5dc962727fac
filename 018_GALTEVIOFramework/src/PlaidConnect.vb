' Links bank items from the Plaid service to companies, keeps their credit card accounts and
' per-owner sub-accounts in the database, and imports posted card transactions as credit card
' entries. Every Plaid call is built as an ASObject carrying the client credentials and posted as
' JSON through sendPlaidRequest. That method retries once and turns an unreadable failure into a
' PlaidException, which the public methods catch and return as a PlaidResponse. Access tokens are
' stored encrypted and decrypted just before a request. The one DAL in d is shared by all methods,
' so each database call first clears its parameters. Transaction downloads page through
' /transactions/get 500 at a time, then use existingSubAccount and the GL links to decide which
' account each transaction belongs to.
Imports GALTEVIO.Framework.Converters
Imports com.TheSilentGroup.Fluorine

Public Class PlaidConnect

    ''' <summary>
    ''' Shared by every method, each of which clears its parameters before adding its own; the
    ''' constructor replaces this instance.
    ''' </summary>
    Private d As New DAL()
    Private u As New Utilities()
    Private jsonSer As New WJsonSerializer
    ''' <summary>
    ''' Date pattern handed to the JSON serializer for date values in request bodies; start_date and
    ''' end_date are sent as preformatted yyyy-MM-dd strings and do not go through it.
    ''' </summary>
    Private timeFormat As String = "yyyy'-'MM'-'dd'T'HH':'mm':'ssZ"

    ''' <summary>
    ''' Base address that every endpoint path in this class is appended to.
    ''' </summary>
    Private Const PLAID_BASE_URL As String = "https://production.plaid.com"
    ''' <summary>
    ''' Sent as client_id and secret in the body of every request built below.
    ''' </summary>
    Private Const PLAID_CLIENT_ID As String = "YOUR_PLAID_CLIENT_ID"
    Private Const PLAID_SECRET As String = "YOUR_PLAID_SECRET"

    ''' <summary>
    ''' Replaces the DAL from the field initializer, so an omitted or empty connection string keeps
    ''' the default DAL constructor and a non-empty one targets that database.
    ''' </summary>
    Public Sub New(Optional connectionString As String = "")
        d = getDAL(connectionString)
    End Sub

    ''' <summary>
    ''' Chooses between the two DAL constructors by whether connectionString has any characters.
    ''' </summary>
    Private Function getDAL(Optional connectionString As String = "") As DAL
        If connectionString.Length > 0 Then
            Return New DAL(connectionString)
        End If
        Return New DAL
    End Function

    ''' <summary>
    ''' Completes linking: exchanges the Link public_token for an access token, then stores the item
    ''' and its credit card accounts. accounts is read with the keys id, name, mask, subtype and
    ''' type. A Plaid failure returns that error status, and any later exception returns
    ''' UNABLE_TO_ADD_PLAID_ACCOUNT_ERROR. On success the response holds only item, the saved row as
    ''' read back through sptPlaidItemGet.
    ''' </summary>
    Public Function createPlaidItem(companyKey As Long, public_token As String, institution As String, accounts As Array) As PlaidResponse
        Dim url As String = PLAID_BASE_URL & "/item/public_token/exchange"
        Dim resp As New PlaidResponse(Nothing)
        Dim errObj As New ASObject
        Dim plaidItemKey As Long = 0
        Try
            Dim req As New ASObject
            req.Add("client_id", PLAID_CLIENT_ID)
            req.Add("secret", PLAID_SECRET)
            req.Add("public_token", public_token)
            resp = sendPlaidRequest(req, url)
        Catch ex As PlaidException
            Return New PlaidResponse(ex.status)
        End Try

        Try
            ' The token is encrypted before it reaches the database; every reader of AccessToken
            ' in this class calls Decrypt with the matching flags.
            Dim plaidAccessToken As String = u.Encrypt(resp.resp("access_token"), True, False, False)

            ' Make sure the provided accounts are credit cards
            Dim acct As ASObject
            ' The item is refused unless at least one account has subtype credit card. For
            ' example, a checking account plus a credit card passes, but checking alone does not.
            ' Nothing is written in the refused case.
            Dim hasValidItem As Boolean = False
            For Each acct In accounts
                If (u.OverrideBlank(acct("subtype")) = "credit card") Then
                    hasValidItem = True
                    Exit For
                End If
            Next
            If Not hasValidItem Then
                errObj.Add("error_code", "UNABLE_TO_ADD_PLAID_ACCOUNT_ERROR")
                errObj.Add("error_message", "Unable to find a credit card account for this Plaid Item")
                Return New PlaidResponse(errObj)
            End If

            ' Save the Plaid Item
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@AccessToken", plaidAccessToken, 0, 0)
            d.AddParameter("@Institution", institution, 0, 0)
            d.AddParameter("@ItemID", resp.resp("item_id"), 0, 0)
            d.AddParameter("@RequestID", resp.resp("request_id"), 0, 0)
            d.ExecNonQuery("sptPlaidItemUpdate")
            ' The procedure's return value is taken as the new item key; accounts are saved only
            ' when it is positive.
            plaidItemKey = d.ReturnValue

            ' Save the plaid accounts
            If plaidItemKey > 0 Then
                ' Only credit card accounts get rows, so other account types in the same item are
                ' never stored.
                For Each acct In accounts
                    If (u.OverrideBlank(acct("subtype")) = "credit card") Then
                        d.RemoveParameters(False)
                        d.AddParameter("@PlaidItemKey", plaidItemKey, 0, 0)
                        d.AddParameter("@Name", u.OverrideBlank(acct("name")), 0, 0)
                        d.AddParameter("@PlaidAccountID", u.OverrideBlank(acct("id")), 0, 0)
                        d.AddParameter("@Mask", u.OverrideBlank(acct("mask")), 0, 0)
                        d.AddParameter("@SubType", u.OverrideBlank(acct("subtype")), 0, 0)
                        d.AddParameter("@Type", u.OverrideBlank(acct("type")), 0, 0)
                        d.ExecNonQuery("sptPlaidAccountUpdate")
                    End If
                Next
            End If

            ' Get the Item
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@PlaidItemKey", plaidItemKey, 0, 0)
            ' Reads back the saved item scoped to the company, so the caller gets the stored row
            ' rather than the raw Plaid reply.
            errObj.Add("item", u.getASObjectFromDataRow(d.ExecuteDataRow("sptPlaidItemGet"), False))
        Catch ex As Exception
            errObj.Add("error_code", "UNABLE_TO_ADD_PLAID_ACCOUNT_ERROR")
            errObj.Add("error_message", "Unable to create a link with Plaid Item")
            Return New PlaidResponse(errObj)
        End Try
        Return New PlaidResponse(errObj)
    End Function

    ''' <summary>
    ''' Looks up the item by company and key, so a key belonging to another company yields
    ''' MISSING_ACCESS_TOKEN_ERROR. It then asks Plaid to remove the item using the decrypted token.
    ''' Success is reported as empty error_code and error_message, and a Plaid failure returns the
    ''' exception status.
    ''' </summary>
    Public Function removePlaidItem(companyKey As Long, plaidItemKey As Long) As PlaidResponse
        Dim url As String = PLAID_BASE_URL & "/item/remove"
        Dim resp As New PlaidResponse(Nothing)
        Dim errObj As New ASObject
        Dim plaidAccessToken As String
        Try
            ' Get the access token for the company and itemID
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@PlaidItemKey", plaidItemKey, 0, 0)
            Dim plaidItem As DataRow = d.ExecuteDataRow("sptPlaidItemGet")
            ' Checked before plaidItem is read, so a missing row stops here with the missing token
            ' error.
            If Not d.Populated Then
                errObj.Add("error_code", "MISSING_ACCESS_TOKEN_ERROR")
                errObj.Add("error_message", "Unable to find the access_token")
                Return New PlaidResponse(errObj)
            End If
            plaidAccessToken = u.Decrypt(plaidItem.Item("AccessToken"), True, False)

            Dim req As New ASObject
            req.Add("client_id", PLAID_CLIENT_ID)
            req.Add("secret", PLAID_SECRET)
            req.Add("access_token", plaidAccessToken)

            resp = sendPlaidRequest(req, url)
        Catch ex As PlaidException
            Return New PlaidResponse(ex.status)
        End Try
        errObj.Add("error_code", "")
        errObj.Add("error_message", "")
        Return New PlaidResponse(errObj)
    End Function

    ''' <summary>
    ''' Refreshes an existing item's credit card accounts from /accounts/get, then runs
    ''' updateSubAccounts and returns its result, so the caller also sees sub-account errors.
    ''' </summary>
    Public Function updatePlaidItemAccounts(plaidItemKey As Long) As PlaidResponse
        Dim url As String = PLAID_BASE_URL & "/accounts/get"
        Dim resp As New PlaidResponse(Nothing)
        Dim errObj As New ASObject

        ' Reads the token by item key alone; no company check is applied on this path.
        Dim sqlCredentials As String = "SELECT AccessToken FROM tPlaidItem (nolock) WHERE PlaidItemKey = " & plaidItemKey.ToString

        ' Get the access token for the company and itemID
        d.RemoveParameters(False)
        Dim plaidItem As DataRow = d.ExecuteDataRow(CommandType.Text, sqlCredentials)

        ' A missing row and a null or empty AccessToken both give the same
        ' MISSING_ACCESS_TOKEN_ERROR.
        If plaidItem Is Nothing OrElse u.OverrideNull(plaidItem("AccessToken")) = "" Then
            errObj.Add("error_code", "MISSING_ACCESS_TOKEN_ERROR")
            errObj.Add("error_message", "Unable to find the access_token")
            Return New PlaidResponse(errObj)
        End If
        Dim plaidAccessToken As String = u.Decrypt(plaidItem("AccessToken"), True, False)

        Try
            Dim req As New ASObject
            req.Add("client_id", PLAID_CLIENT_ID)
            req.Add("secret", PLAID_SECRET)
            req.Add("access_token", plaidAccessToken)
            resp = sendPlaidRequest(req, url)
        Catch ex As PlaidException
            Return New PlaidResponse(ex.status)
        End Try

        ' Update the primary account as needed, but only for credit card accounts
        Try
            Dim acct As ASObject

            ' The accounts/get reply names the id account_id, unlike the Link account list read by
            ' createPlaidItem, which uses id.
            Dim acctArr As Array = resp.resp("accounts")
            For Each acct In acctArr
                ' Uses the same credit card filter as at creation and the same
                ' sptPlaidAccountUpdate procedure, so accounts added to the item since linking
                ' reach it here too.
                If (u.OverrideBlank(acct("subtype")) = "credit card") Then

                    d.RemoveParameters(False)
                    d.AddParameter("@PlaidItemKey", plaidItemKey, 0, 0)
                    d.AddParameter("@Name", u.OverrideBlank(acct("name")), 0, 0)
                    d.AddParameter("@PlaidAccountID", u.OverrideBlank(acct("account_id")), 0, 0)
                    d.AddParameter("@Mask", u.OverrideBlank(acct("mask")), 0, 0)
                    d.AddParameter("@SubType", u.OverrideBlank(acct("subtype")), 0, 0)
                    d.AddParameter("@Type", u.OverrideBlank(acct("type")), 0, 0)
                    d.ExecNonQuery("sptPlaidAccountUpdate")
                End If
            Next
        Catch ex As Exception
            ' When Plaid returned an error body instead of accounts, its own code and message are
            ' passed on; otherwise a generic link error is reported.
            If (Not resp.resp Is Nothing) Then
                errObj.Add("error_code", resp.resp("error_code"))
                errObj.Add("error_message", resp.resp("error_message"))
            Else
                errObj.Add("error_code", "UNABLE_TO_ADD_PLAID_ACCOUNT_ERROR")
                errObj.Add("error_message", "Unable to create a link with Plaid Item")
            End If

            Return New PlaidResponse(errObj)
        End Try

        Return updateSubAccounts(plaidAccessToken, plaidItemKey)
    End Function

    ''' <summary>
    ''' Requests a Link token for the transactions product in the US and Canada. client_user_id is
    ''' the company key, so every user of a company shares one Plaid user id; userKey is not sent.
    ''' Returns link_token with empty error fields.
    ''' </summary>
    Public Function retrieveLinkToken(userKey As Long, companyKey As Long) As PlaidResponse
        Dim url As String = PLAID_BASE_URL & "/link/token/create"
        Dim resp As New PlaidResponse(Nothing)
        Dim errObj As New ASObject
        Try
            'Specific to the credit card screen for now so just wanting transactions for US and Canada
            Dim countryCodes As String() = {"US", "CA"}
            Dim products As String() = {"transactions"}

            Dim req As New ASObject
            req.Add("client_id", PLAID_CLIENT_ID)
            req.Add("secret", PLAID_SECRET)
            req.Add("client_name", "Evrebex")
            req.Add("language", "en")
            req.Add("country_codes", countryCodes)
            req.Add("products", products)
            Dim user As New ASObject
            user.Add("client_user_id", companyKey.ToString())
            req.Add("user", user)

            resp = sendPlaidRequest(req, url)
        Catch ex As PlaidException
            Return New PlaidResponse(ex.status)
        End Try
        errObj.Add("error_code", "")
        errObj.Add("error_message", "")
        errObj.Add("link_token", resp.resp("link_token"))
        Return New PlaidResponse(errObj)
    End Function

    ''' <summary>
    ''' Creates a Link token for an existing item by passing its access_token and no products, which
    ''' Plaid uses to open Link in update mode. The token comes back under the public_token key. Any
    ''' error_message in Plaid's reply is copied out through OverrideBlank.
    ''' </summary>
    Public Function renewPublicToken(accessToken As String, companyKey As Long) As PlaidResponse
        Dim url As String = PLAID_BASE_URL & "/link/token/create"
        Dim resp As New PlaidResponse(Nothing)
        Dim errObj As New ASObject
        Try
            'Specific to the credit card screen for now so just wanting transactions for US and Canada
            Dim countryCodes As String() = {"US", "CA"}

            Dim req As New ASObject
            req.Add("client_id", PLAID_CLIENT_ID)
            req.Add("secret", PLAID_SECRET)
            req.Add("client_name", "Evrebex")
            req.Add("language", "en")
            req.Add("country_codes", countryCodes)
            req.Add("access_token", accessToken)
            Dim user As New ASObject
            user.Add("client_user_id", companyKey.ToString())
            req.Add("user", user)

            resp = sendPlaidRequest(req, url)
        Catch ex As PlaidException
            Return New PlaidResponse(ex.status)
        End Try
        errObj.Add("error_code", "")
        errObj.Add("error_message", u.OverrideBlank(resp.resp("error_message"), ""))
        errObj.Add("public_token", resp.resp("link_token"))
        Return New PlaidResponse(errObj)
    End Function

    ''' <summary>
    ''' Discovers card holders on an item by pulling the last 60 days of transactions. For each
    ''' primary account row, meaning one with no AccountOwner, it adds a sub-account for every
    ''' account_owner seen on that account's transactions that existingSubAccount cannot match. It
    ''' returns empty error fields on success, Plaid's error body if a page reports an error, or
    ''' DATABASE_ERROR if a write fails.
    ''' </summary>
    Private Function updateSubAccounts(plaidAccessToken As String, plaidItemKey As Long) As PlaidResponse
        Dim url As String = PLAID_BASE_URL & "/transactions/get"
        Dim resp As PlaidResponse
        Dim errObj As New ASObject
        Dim req As New ASObject
        Dim accounts As New ArrayList

        Try
            Dim offset As Integer = 0
            ' Starts at 1 so the loop makes at least one request; after each page it becomes
            ' Plaid's total_transactions.
            Dim totalAccounts As Integer = 1

            req.Add("client_id", PLAID_CLIENT_ID)
            req.Add("secret", PLAID_SECRET)
            req.Add("access_token", plaidAccessToken)
            req.Add("start_date", DateAdd(DateInterval.Day, -60, Now).ToString("yyyy-MM-dd"))
            req.Add("end_date", Now.ToString("yyyy-MM-dd"))

            ' Paging example: with 1234 transactions the requests use offsets 0, 500 and 1000, and
            ' the loop ends once all 1234 are collected. A total of 0 stops after the first
            ' request.
            Do While (accounts.Count < totalAccounts)
                Dim options As New ASObject
                options.Add("count", 500)
                options.Add("offset", offset)
                ' The previous page's options are removed first, so the request carries exactly
                ' one options entry with the new offset.
                If Not req("options") Is Nothing Then
                    req.Remove("options")
                End If
                req.Add("options", options)

                resp = sendPlaidRequest(req, url)

                ' A reply can carry an error without throwing when sendPlaidRequest parsed an
                ' error body; that body is returned as is.
                If resp.hasError Then
                    Return New PlaidResponse(resp.resp)
                End If

                offset += 500
                ' total_transactions counts the whole date range, not the page, which is why it
                ' bounds the loop.
                totalAccounts = CInt(u.OverrideBlank(resp.resp("total_transactions"), 0L, ""))
                Dim tran As Object
                For Each tran In resp.resp("transactions")
                    accounts.Add(tran)
                Next
            Loop
        Catch ex As PlaidException
            Return New PlaidResponse(ex.status)
        End Try

        ' Get all the GLAccounts for this item
        Dim sqlAccounts As String = "SELECT pa.AccountOwner, pa.PlaidAccountID "
        sqlAccounts += " FROM tPlaidAccount pa (nolock) "
        sqlAccounts += " JOIN tPlaidItem pi (nolock) ON pi.PlaidItemKey = pa.PlaidItemKey "
        sqlAccounts += " WHERE pi.PlaidItemKey = " & plaidItemKey.ToString
        d.RemoveParameters(False)
        Dim dtPlaidAccounts As DataTable = d.ExecuteDataTable(CommandType.Text, sqlAccounts)

        ' dv is the table's default view; existingSubAccount changes its RowFilter on every call.
        Dim dv As DataView = dtPlaidAccounts.DefaultView

        ' The loop walks the table's rows, not dv, so the filters existingSubAccount sets on dv do
        ' not change which rows are visited.
        For Each drPlaidAccount As DataRow In dtPlaidAccounts.Rows
            ' Skip if there is an account owner
            If Not IsDBNull(drPlaidAccount("AccountOwner")) Then
                Continue For
            End If

            Dim plaidAccountID As String = u.OverrideNull(drPlaidAccount("PlaidAccountID"))

            ' Process all sub-accounts associated with that account ID
            Try
                For Each plaidAccount As ASObject In accounts
                    If plaidAccountID = plaidAccount("account_id") Then
                        ' Transactions without an account_owner never create sub-accounts.
                        If u.OverrideBlank(plaidAccount("account_owner")).Length > 0 Then
                            Dim accountOwnerName As String = Trim(u.DBSafe(plaidAccount("account_owner")))
                            ' dv holds the item's rows as read before the loop, so a sub-account
                            ' added here is not visible to later checks in this pass.
                            If (Not existingSubAccount(dv, accountOwnerName, plaidAccountID)) Then
                                d.RemoveParameters(False)
                                d.AddParameter("@PlaidItemKey", plaidItemKey, 0, 0)
                                d.AddParameter("@PlaidAccountID", plaidAccountID, 0, 0)
                                d.AddParameter("@AccountOwner", accountOwnerName, 0, 0)
                                ' The mask comes from the raw owner string. For example, OWNER A
                                ' 1234 gives 1234, and an owner with no trailing number gives
                                ' 0000.
                                d.AddParameter("@Mask", accountOwnerMaskedDigits(plaidAccount("account_owner")), 0, 0)
                                d.ExecNonQuery("sptPlaidAccountSubAccountUpdate")
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                errObj.Add("error_code", "DATABASE_ERROR")
                errObj.Add("error_message", "Error adding sub-accounts to Evrebex")
                Return New PlaidResponse(errObj)
            End Try
        Next

        errObj.Add("error_code", "")
        errObj.Add("error_message", "")
        Return New PlaidResponse(errObj)
    End Function

    ''' <summary>
    ''' Imports posted transactions of one linked Plaid account into one GL card account. It reads
    ''' the item token and the account's Plaid id by plaidAccountKey, then pages through goBackDays
    ''' of transactions. Only transactions on that account are kept, and each one is checked for
    ''' whether it belongs to glAccountKey before sptCCEntryUpdate writes it. Errors come back as
    ''' MISSING_ACCESS_TOKEN_ERROR, Plaid's own code, or DATABASE_ERROR; success returns an empty
    ''' object.
    ''' </summary>
    Public Function downloadCCTransactions(companyKey As Long, glAccountKey As Long, plaidAccountKey As Long, Optional goBackDays As Long = 60) As PlaidResponse
        Dim url As String = PLAID_BASE_URL & "/transactions/get"
        Dim resp As New PlaidResponse(Nothing)
        Dim errObj As New ASObject
        Dim glCompanyKey As Long

        Dim accounts As New ArrayList
        Dim sqlCredentials As String = "SELECT pi.PlaidItemKey, pi.AccessToken, pa.PlaidAccountID FROM tPlaidItem pi (nolock) JOIN tPlaidAccount pa (nolock) on pa.PlaidItemKey = pi.PlaidItemKey WHERE pa.PlaidAccountKey = " & plaidAccountKey.ToString
        ' Get the credentials for the company and user
        d.RemoveParameters(False)
        Dim plaidItem As DataRow = d.ExecuteDataRow(CommandType.Text, sqlCredentials)

        If plaidItem Is Nothing OrElse u.OverrideNull(plaidItem("AccessToken")) = "" Then
            errObj.Add("error_code", "MISSING_ACCESS_TOKEN_ERROR")
            errObj.Add("error_message", "Unable to find the access_token")
            Return New PlaidResponse(errObj)
        End If
        Dim primaryPlaidAccountID As String = u.OverrideNull(plaidItem("PlaidAccountID"))
        ' DataRow column lookup ignores case, so plaidItemKey finds the PlaidItemKey column.
        Dim plaidItemKey As Long = CLng(u.OverrideNull(plaidItem.Item("plaidItemKey")))
        Dim plaidAccessToken As String = u.Decrypt(plaidItem("AccessToken"), True, False)

        Try

            Dim req1 As New ASObject
            req1.Add("client_id", PLAID_CLIENT_ID)
            req1.Add("secret", PLAID_SECRET)
            req1.Add("access_token", u.Decrypt(plaidItem("AccessToken"), True, False))
            req1.Add("start_date", DateAdd(DateInterval.Day, goBackDays * -1, Now).ToString("yyyy-MM-dd"))
            req1.Add("end_date", Now.ToString("yyyy-MM-dd"))

            Do While (accounts.Count < u.OverrideBlank(resp.resp("total_transactions"), 1L, ""))
                Dim options As New ASObject
                options.Add("include_original_description", True)
                options.Add("count", 500)
                ' The offset is the number of transactions already collected, so each page starts
                ' where the last one ended.
                options.Add("offset", accounts.Count)
                If Not req1("options") Is Nothing Then
                    req1.Remove("options")
                End If
                req1.Add("options", options)

                resp = sendPlaidRequest(req1, url)

                If resp.hasError Then
                    errObj.Add("error_code", resp.resp("error_code"))
                    errObj.Add("error_message", resp.resp("error_message"))
                    Return New PlaidResponse(errObj)
                End If

                Dim tran As Object
                For Each tran In resp.resp("transactions")
                    accounts.Add(tran)
                Next
            Loop

        Catch ex As PlaidException
            Return New PlaidResponse(ex.status)
        End Try

        'Get ChargedByUserKey
        Dim chargedByUserKey As Long = getChargeByUser(glAccountKey)

        ' Update the accounts and transactions
        Try
            Dim accountDv As DataTable

            ' Get all the GLAccounts for this item
            Dim sqlAccounts As String = "SELECT pa.AccountOwner AS AccountOwner, pa.PlaidAccountID, pal.GLAccountKey AS GLAccountKey "
            sqlAccounts += " FROM tPlaidAccount pa (nolock) "
            sqlAccounts += " JOIN tPlaidItem pi (nolock) on pi.PlaidItemKey = pa.PlaidItemKey "
            sqlAccounts += " LEFT JOIN tPlaidAccountLink pal (nolock) on pal.PlaidAccountKey = pa.PlaidAccountKey "
            sqlAccounts += " WHERE pi.CompanyKey = " & companyKey.ToString
            sqlAccounts += " ORDER BY AccountOwner ASC "
            d.RemoveParameters(False)

            accountDv = d.ExecuteDataTable(CommandType.Text, sqlAccounts)

            Dim tran As ASObject
            For Each tran In accounts
                ' Transactions on the item's other accounts are ignored here.
                If (primaryPlaidAccountID = tran("account_id")) Then
                    Dim temp As DataView = accountDv.DefaultView
                    If u.OverrideBlank(tran("account_owner")).Length > 0 Then
                        Dim accountOwnerName As String = Trim(u.DBSafe(tran("account_owner")))
                        ' A newly seen owner gets a sub-account row, and its transaction is not
                        ' imported in this run.
                        If (Not Me.existingSubAccount(temp, accountOwnerName, primaryPlaidAccountID)) Then
                            d.RemoveParameters(False)
                            d.AddParameter("@PlaidItemKey", plaidItemKey, 0, 0)
                            d.AddParameter("@PlaidAccountID", primaryPlaidAccountID, 0, 0)
                            d.AddParameter("@AccountOwner", accountOwnerName, 0, 0)
                            d.AddParameter("@Mask", accountOwnerMaskedDigits(tran("account_owner")), 0, 0)
                            d.ExecNonQuery("sptPlaidAccountSubAccountUpdate")
                            Continue For
                        Else

                            'We need to make sure this sub-account goes into the proper account
                            If (u.OverrideNull(temp(0).Item("GLAccountKey"), 0L) <> glAccountKey) Then
                                Continue For
                            End If

                        End If
                    Else
                        'No account owner so if the link to this GL account belongs to a sub-account then skip
                        temp.RowFilter = "PlaidAccountID = '" & u.DBSafe(tran("account_id")) & "' AND GLAccountKey = " & glAccountKey
                        If temp.Count > 0 AndAlso u.OverrideNull(temp(0).Item("AccountOwner")).Length > 0 Then
                            Continue For
                        End If
                    End If

                    ' Only posted transactions are written; pending ones are left out.
                    If Not u.OverrideBlank(tran("pending"), True, "") Then
                        d.RemoveParameters(False)
                        d.AddParameter("@CCEntryKey", DBNull.Value, 0, 0)
                        d.AddParameter("@CompanyKey", companyKey, 0, 0)
                        d.AddParameter("@GLAccountKey", glAccountKey, 0, 0)
                        d.AddParameter("@ProjectKey", DBNull.Value, 0, 0)
                        d.AddParameter("@VendorKey", DBNull.Value, 0, 0)
                        d.AddParameter("@ItemKey", DBNull.Value, 0, 0)
                        d.AddParameter("@VoucherKey", DBNull.Value, 0, 0)
                        d.AddParameter("@TaskKey", DBNull.Value, 0, 0)
                        d.AddParameter("@ChargedByKey", u.DBValue(chargedByUserKey, 0L), 0, 0)
                        d.AddParameter("@Amount", tran("amount"), 0, 0)
                        ' TransactionDate is the import day, while Plaid's date goes to
                        ' TransactionPostedDate and transaction_id becomes the FITID.
                        d.AddParameter("@TransactionDate", Today, 0, 0)
                        d.AddParameter("@FITID", tran("transaction_id"), 0, 0)
                        d.AddParameter("@PayeeName", u.OverrideBlank(tran("name")), 0, 0)
                        d.AddParameter("@Memo", u.OverrideBlank(tran("original_description")), 0, 0)
                        d.AddParameter("@TransactionPostedDate", tran("date"), 0, 0)
                        d.AddParameter("@TransactionAccountID", u.OverrideBlank(tran("account_id")), 0, 0)
                        d.AddParameter("@TransactionType", u.OverrideBlank(tran("transaction_type")), 0, 0)
                        d.AddParameter("@OfficeKey", DBNull.Value, 0, 0)
                        d.AddParameter("@GLCompanyKey", u.DBValue(glCompanyKey, 0L), 0, 0)
                        d.AddParameter("@DepartmentKey", DBNull.Value, 0, 0)
                        d.AddParameter("@ExpenseAccountKey", DBNull.Value, 0, 0)
                        d.AddParameter("@NumberOfDigitsToCheck", 20, 0, 0)
                        d.AddParameter("@AccountOwner", u.DBValue(tran("account_owner")), 0, 0)
                        d.ExecNonQuery("sptCCEntryUpdate")
                    End If
                End If
            Next
        Catch ex As Exception
            errObj.Add("error_code", "DATABASE_ERROR")
            errObj.Add("error_message", "Error adding transaction to Evrebex")
            Return New PlaidResponse(errObj)
        End Try

        Return New PlaidResponse(errObj)
    End Function

    ''' <summary>
    ''' Imports an item's posted transactions into every qualifying GL account linked to one of its
    ''' Plaid accounts, using accessToken as passed in without decrypting it. It fetches 90 days of
    ''' transactions, then for each linked row applies the same owner and link rules as
    ''' downloadCCTransactions. A Plaid exception is reported as EXCEPTION with its message, and a
    ''' database error also carries the glAccountKey being processed.
    ''' </summary>
    Public Function downloadPlaidItemCCTransactions(plaidItemKey As Long, accessToken As String, companyKey As Long) As PlaidResponse
        Dim url As String = PLAID_BASE_URL & "/transactions/get"
        Dim resp As New PlaidResponse(Nothing)
        Dim errObj As New ASObject
        Dim accounts As New ArrayList
        Dim glAccountKey As Long
        Dim glCompanyKey As Long

        Try
            Dim offset As Integer = 0
            Dim totalAccounts As Integer = 1

            Dim req1 As New ASObject
            req1.Add("client_id", PLAID_CLIENT_ID)
            req1.Add("secret", PLAID_SECRET)
            req1.Add("access_token", accessToken)
            req1.Add("start_date", DateAdd(DateInterval.Day, -90, Now).ToString("yyyy-MM-dd"))
            req1.Add("end_date", Now.ToString("yyyy-MM-dd"))

            Do While (accounts.Count < totalAccounts)
                Dim options As New ASObject
                options.Add("include_original_description", True)
                options.Add("count", 500)
                options.Add("offset", offset)
                If Not req1("options") Is Nothing Then
                    req1.Remove("options")
                End If
                req1.Add("options", options)
                offset += 500
                totalAccounts = resp.resp("total_transactions")
                resp = sendPlaidRequest(req1, url)

                If resp.hasError Then
                    errObj.Add("error_code", resp.resp("error_code"))
                    errObj.Add("error_message", resp.resp("error_message"))
                    Return New PlaidResponse(errObj)
                End If

                Dim tran As Object
                For Each tran In resp.resp("transactions")
                    accounts.Add(tran)
                Next
            Loop
        Catch ex As PlaidException
            errObj.Add("error_code", "EXCEPTION")
            errObj.Add("error_message", ex.Message)
            Return New PlaidResponse(errObj)
        End Try

        ' Update the accounts and transactions
        Try
            ' Get all the GLAccounts for this item
            Dim sqlAccounts As String = "SELECT pa.AccountOwner AS AccountOwner, pa.PlaidAccountID AS PlaidAccountID, pal.GLAccountKey AS GLAccountKey "
            sqlAccounts += " FROM tPlaidAccount pa (nolock) "
            sqlAccounts += " JOIN tPlaidItem pi (nolock) on pi.PlaidItemKey = pa.PlaidItemKey "
            sqlAccounts += " LEFT JOIN tPlaidAccountLink pal (nolock) on pal.PlaidAccountKey = pa.PlaidAccountKey "
            sqlAccounts += " WHERE pa.AccountOwner Is Not NULL And pi.CompanyKey = " & companyKey.ToString
            sqlAccounts += " ORDER BY AccountOwner ASC "
            d.RemoveParameters(False)

            Dim accountDv As DataTable = d.ExecuteDataTable(CommandType.Text, sqlAccounts)

            ' Get all the GLAccounts for this item
            sqlAccounts = "SELECT pa.AccountOwner, pa.PlaidAccountID, pal.GLAccountKey "
            sqlAccounts += "FROM tPlaidItem pi (NOLOCK) "
            sqlAccounts += "JOIN tPlaidAccount pa (NOLOCK) ON pa.PlaidItemKey = pi.PlaidItemKey "
            sqlAccounts += "JOIN tPlaidAccountLink pal (NOLOCK) ON pal.PlaidAccountKey = pa.PlaidAccountKey "
            sqlAccounts += "JOIN tGLAccount gla (NOLOCK) on gla.GLAccountKey = pal.GLAccountKey "
            ' if the account is deleted - it shouldn't be mapped... and if done - should not be used here.
            sqlAccounts += "WHERE pi.PlaidItemKey = " & plaidItemKey.ToString
            sqlAccounts += "AND gla.AccountType = 23 AND gla.Active = 1 AND isnull(gla.CCDeliveryOption,0) = 0 "
            sqlAccounts += "ORDER BY AccountOwner ASC"
            d.RemoveParameters(False)
            Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sqlAccounts)

            Dim tran As ASObject
            Dim chargedByUserKey As Long
            Dim dRow As DataRowView
            Dim primaryPlaidAccountID As String

            ' A Plaid account linked to two GL accounts is processed once for each of them, and
            ' the owner checks decide which GL account takes each transaction.
            For Each dRow In dv

                primaryPlaidAccountID = u.OverrideNull(dRow.Item("PlaidAccountID"))

                glAccountKey = u.OverrideNull(dRow.Item("GLAccountKey"))

                ' Looked up per linked row, since each GL account can have its own single assigned
                ' user.
                chargedByUserKey = getChargeByUser(glAccountKey)
                For Each tran In accounts
                    'Code below allow users to change the primary account - but the link exists at the time of download
                    If primaryPlaidAccountID = tran("account_id") Then
                        Dim temp As DataView = accountDv.DefaultView
                        If u.OverrideBlank(tran("account_owner")).Length > 0 Then
                            Dim accountOwnerName As String = Trim(u.DBSafe(tran("account_owner")))
                            If Not Me.existingSubAccount(temp, accountOwnerName, primaryPlaidAccountID) Then
                                d.RemoveParameters(False)
                                d.AddParameter("@PlaidItemKey", plaidItemKey, 0, 0)
                                d.AddParameter("@PlaidAccountID", primaryPlaidAccountID, 0, 0)
                                d.AddParameter("@AccountOwner", accountOwnerName, 0, 0)
                                d.AddParameter("@Mask", accountOwnerMaskedDigits(tran("account_owner")), 0, 0)
                                d.ExecNonQuery("sptPlaidAccountSubAccountUpdate")
                                Continue For
                            Else

                                'We need to make sure this sub-account goes into the proper account
                                If (u.OverrideNull(temp(0).Item("GLAccountKey"), 0L) <> glAccountKey) Then
                                    Continue For
                                End If

                            End If

                        Else
                            'No account owner so if the link to this GL account belongs to a sub-account then skip
                            temp.RowFilter = "PlaidAccountID = '" & u.DBSafe(tran("account_id")) & "' AND GLAccountKey = " & glAccountKey
                            If temp.Count > 0 AndAlso u.OverrideNull(temp(0).Item("AccountOwner")).Length > 0 Then
                                Continue For
                            End If
                        End If


                        If Not u.OverrideBlank(tran("pending"), True, "") Then
                            d.RemoveParameters(False)
                            d.AddParameter("@CCEntryKey", DBNull.Value, 0, 0)
                            d.AddParameter("@CompanyKey", companyKey, 0, 0)
                            d.AddParameter("@GLAccountKey", glAccountKey, 0, 0)
                            d.AddParameter("@ProjectKey", DBNull.Value, 0, 0)
                            d.AddParameter("@VendorKey", DBNull.Value, 0, 0)
                            d.AddParameter("@ItemKey", DBNull.Value, 0, 0)
                            d.AddParameter("@VoucherKey", DBNull.Value, 0, 0)
                            d.AddParameter("@TaskKey", DBNull.Value, 0, 0)
                            d.AddParameter("@ChargedByKey", u.DBValue(chargedByUserKey, 0L), 0, 0)
                            d.AddParameter("@Amount", tran("amount"), 0, 0)
                            d.AddParameter("@TransactionDate", Today, 0, 0)
                            d.AddParameter("@FITID", tran("transaction_id"), 0, 0)
                            d.AddParameter("@PayeeName", u.OverrideBlank(tran("name")), 0, 0)
                            d.AddParameter("@Memo", u.OverrideBlank(tran("original_description")), 0, 0)
                            d.AddParameter("@TransactionPostedDate", tran("date"), 0, 0)
                            d.AddParameter("@TransactionAccountID", u.OverrideBlank(tran("account_id")), 0, 0)
                            d.AddParameter("@TransactionType", u.OverrideBlank(tran("transaction_type")), 0, 0)
                            d.AddParameter("@OfficeKey", DBNull.Value, 0, 0)
                            'Potential Error: the glCompanyKey may not exist in PlaidData 
                            d.AddParameter("@GLCompanyKey", u.DBValue(glCompanyKey, 0L), 0, 0)
                            d.AddParameter("@DepartmentKey", DBNull.Value, 0, 0)
                            d.AddParameter("@ExpenseAccountKey", DBNull.Value, 0, 0)
                            d.AddParameter("@NumberOfDigitsToCheck", 20, 0, 0)
                            d.AddParameter("@AccountOwner", u.DBValue(tran("account_owner")), 0, 0)
                            d.ExecNonQuery("sptCCEntryUpdate")
                        End If
                    End If

                Next
            Next


        Catch ex As Exception
            errObj.Add("error_code", "DATABASE_ERROR")
            errObj.Add("glAccountKey", glAccountKey)
            errObj.Add("error_message", "Error adding transaction to Evrebex")
            Return New PlaidResponse(errObj)
        End Try

        Return New PlaidResponse(errObj)
    End Function

    ''' <summary>
    ''' Returns the UserKey of the single user assigned to the GL account, or 0 when none or several
    ''' are assigned; for example, two assigned users give 0.
    ''' </summary>
    Private Function getChargeByUser(glAccountKey As Long) As Long
        Dim chargedByUserKey As Long = 0
        Dim glAccountSql As String
        glAccountSql = "SELECT glau.*, u.GLCompanyKey FROM tGLAccountUser glau (nolock) INNER JOIN tUser u (nolock) ON glau.UserKey = u.UserKey WHERE glau.GLAccountKey = " & glAccountKey.ToString
        d.RemoveParameters(False)
        Dim userDV As DataView = d.ExecuteDataView(CommandType.Text, glAccountSql)
        If d.Populated Then
            If userDV.Count = 1 Then
                chargedByUserKey = u.OverrideNull(userDV.Item(0)("UserKey"), 0L)
            End If
        End If
        Return chargedByUserKey
    End Function

    ''' <summary>
    ''' Returns goBackDays of an item's credit card transactions without writing entries, together
    ''' with the decrypted access token and the first Plaid request_id. Each page's transactions are
    ''' matched by account_id to that page's accounts list and kept only when the account subtype is
    ''' credit card. updateSubAccounts then runs to record new card holders.
    ''' </summary>
    Public Function retrievePlaidItemTransactions(plaidItemKey As Long, Optional goBackDays As Long = 90) As PlaidResponse
        Dim url As String = PLAID_BASE_URL & "/transactions/get"
        Dim resp As New PlaidResponse(Nothing)
        Dim errObj As New ASObject
        Dim accounts As New ArrayList

        Dim requestID As String = ""

        ' Get the credentials for the company and user
        Dim sqlCredentials As String = "SELECT pi.PlaidItemKey, pi.AccessToken FROM tPlaidItem pi (nolock) WHERE pi.PlaidItemKey = " & plaidItemKey.ToString
        d.RemoveParameters(False)
        Dim plaidItem As DataRow = d.ExecuteDataRow(CommandType.Text, sqlCredentials)

        If plaidItem Is Nothing OrElse u.OverrideNull(plaidItem("AccessToken")) = "" Then
            errObj.Add("error_code", "MISSING_ACCESS_TOKEN_ERROR")
            errObj.Add("error_message", "Unable to find the access_token")
            Return New PlaidResponse(errObj)
        End If
        Dim plaidAccessToken As String = u.Decrypt(plaidItem("AccessToken"), True, False)


        Try
            Dim offset As Integer = 0
            Dim totalAccounts As Integer = 1

            Dim req1 As New ASObject
            req1.Add("client_id", PLAID_CLIENT_ID)
            req1.Add("secret", PLAID_SECRET)
            req1.Add("access_token", u.Decrypt(plaidItem("AccessToken"), True, False))
            req1.Add("start_date", DateAdd(DateInterval.Day, goBackDays * -1, Now).ToString("yyyy-MM-dd"))
            req1.Add("end_date", Now.ToString("yyyy-MM-dd"))

            Do While (accounts.Count < totalAccounts)
                Dim options As New ASObject
                options.Add("include_original_description", True)
                options.Add("count", 500)
                options.Add("offset", offset)
                If Not req1("options") Is Nothing Then
                    req1.Remove("options")
                End If
                req1.Add("options", options)
                offset += 500
                totalAccounts = resp.resp("total_transactions")
                resp = sendPlaidRequest(req1, url)

                If resp.hasError Then
                    errObj.Add("error_code", resp.resp("error_code"))
                    errObj.Add("error_message", resp.resp("error_message"))
                    Return New PlaidResponse(errObj)
                End If

                'Store the requestID to be written into the item - we can monitor how many request we make to Plaid (for billing purposes)
                If requestID.Length = 0 Then
                    requestID = resp.resp("request_id")
                End If

                Dim SubAccounts As New List(Of ASObject)

                For Each acct As ASObject In resp.resp("accounts")
                    SubAccounts.Add(acct)
                Next

                For Each tran As Object In resp.resp("transactions")
                    ' A transaction whose account is missing from the page's accounts list is
                    ' dropped.
                    Dim item As ASObject = SubAccounts.Find(Function(f) f("account_id") = tran("account_id"))
                    If Not IsNothing(item) Then
                        If (item("subtype") = "credit card") Then accounts.Add(tran)
                    End If
                Next
            Loop
        Catch ex As PlaidException
            Return New PlaidResponse(ex.status)
        End Try

        ' Update the accounts and transactions
        updateSubAccounts(plaidAccessToken, plaidItemKey)

        errObj.Add("transactions", accounts)
        errObj.Add("access_token", plaidAccessToken)
        errObj.Add("request_id", requestID)

        Return New PlaidResponse(errObj)
    End Function

    ''' <summary>
    ''' Checks an encrypted access token by requesting the last 10 days of transactions with default
    ''' paging. Plaid's reply is returned unchanged, so the caller reads hasError. An empty token
    ''' returns MISSING_ACCESS_TOKEN_ERROR without making a request.
    ''' </summary>
    Public Function testConnection(accessToken As String) As PlaidResponse
        Dim url As String = PLAID_BASE_URL & "/transactions/get"
        Dim resp As PlaidResponse
        Dim errObj As New ASObject

        If u.OverrideBlank(accessToken) = "" Then
            errObj.Add("error_code", "MISSING_ACCESS_TOKEN_ERROR")
            errObj.Add("error_message", "Unable to find the access_token")
            Return New PlaidResponse(errObj)
        End If

        Dim req As New ASObject
        req.Add("client_id", PLAID_CLIENT_ID)
        req.Add("secret", PLAID_SECRET)
        req.Add("access_token", u.Decrypt(accessToken, True, False))
        req.Add("start_date", DateAdd(DateInterval.Day, -10, Now).ToString("yyyy-MM-dd"))
        req.Add("end_date", Now.ToString("yyyy-MM-dd"))

        Try
            resp = sendPlaidRequest(req, url)

        Catch ex As PlaidException
            Return New PlaidResponse(ex.status)
        End Try

        Return resp
    End Function

    ''' <summary>
    ''' Serializes the request to JSON, posts it, and parses the reply into a PlaidResponse,
    ''' retrying once with the same body if the first attempt fails. If the retry also fails, the
    ''' exception message is parsed as JSON so that Plaid's error body comes back as a normal
    ''' response. Only when that parse fails is a PlaidException thrown, carrying
    ''' UNKNOWN_PLAID_CONNECT_ERROR and the parse error's message.
    ''' </summary>
    Private Function sendPlaidRequest(req As ASObject, url As String) As PlaidResponse
        Dim contentType As String = "application/json"
        Dim resp As ASObject
        Dim errObj As New ASObject

        Try
            resp = jsonSer.DeserializeObject(HTTPService.Send(url, jsonSer.SerializeASObject(req, timeFormat), HTTPService.HTTPMethod.HTTP_POST, contentType, "", False, "", "", False, True, True, True, False, ""))
            Return New PlaidResponse(resp)
        Catch ex As Exception
            ' Sometimes, the first request fails with either an empty message or an error from IPWorks
            ' Try once more to see if it goes through - a bit hackish, but until the times resolves, 
            ' it is needed 
            Try
                resp = jsonSer.DeserializeObject(HTTPService.Send(url, jsonSer.SerializeASObject(req, timeFormat), HTTPService.HTTPMethod.HTTP_POST, contentType, "", False, "", "", False, True, True, True, False, ""))
                Return New PlaidResponse(resp)
            Catch ex2 As Exception
                ' Return the error as an object, if parseable
                Try
                    ' Returning the parsed body lets callers read error_code through hasError
                    ' instead of the exception path.
                    Return New PlaidResponse(jsonSer.DeserializeObject(ex2.Message))
                Catch ex3 As Exception
                    errObj.Add("error_code", "UNKNOWN_PLAID_CONNECT_ERROR")
                    errObj.Add("error_message", ex3.Message)
                End Try
                Throw New PlaidException(errObj)
            End Try

        End Try
    End Function

    ''' <summary>
    ''' Strips a trailing numeric word from an owner string: OWNER A 1234 gives OWNER A, OWNER A
    ''' stays OWNER A, and 1234 alone gives an empty string. Empty input is returned as is.
    ''' </summary>
    Private Function nonMaskedAccountOwner(accountOwner As String) As String
        If Not accountOwner.Length > 0 Then Return accountOwner

        Dim pcs As String() = accountOwner.Split(" ")
        If pcs.Length > 0 Then
            ' Remove the masked value
            If IsNumeric(pcs(pcs.Length - 1)) Then
                System.Array.Resize(pcs, pcs.Length - 1)
            End If
            ' Join with no delimiter rejoins the pieces with single spaces, and Trim clears the
            ' gap left by doubled spaces. For example, OWNER A plus two spaces plus 1234 becomes
            ' OWNER A.
            accountOwner = Join(pcs)
        End If
        Return Trim(accountOwner)
    End Function

    ''' <summary>
    ''' Returns the trailing numeric word of an owner string, such as 1234 from OWNER A 1234. It
    ''' returns 0000 when the string is empty or its last word is not numeric.
    ''' </summary>
    Private Function accountOwnerMaskedDigits(accountOwner As String) As String
        If Not accountOwner.Length > 0 Then Return "0000"

        Dim pcs As String() = accountOwner.Split(" ")
        If pcs.Length > 0 Then
            ' If the last set of numbers
            If IsNumeric(pcs(pcs.Length - 1)) Then
                Return Trim(pcs(pcs.Length - 1))
            End If
        End If
        Return "0000"
    End Function

    ''' <summary>
    ''' Decides whether an owner already has a sub-account row for accountID by trying three filters
    ''' on dv in turn. They match the exact owner name, then an owner starting with the name without
    ''' its digits, then an owner ending with the digits. It returns False only when all three find
    ''' nothing. dv is left filtered by the last filter tried, and callers rely on this when they
    ''' read its first row.
    ''' </summary>
    Private Function existingSubAccount(dv As DataView, accountOwnerName As String, accountID As String) As Boolean
        Dim rtnVal As Boolean = True
        dv.RowFilter = "AccountOwner = '" & accountOwnerName & "' AND PlaidAccountID = '" & accountID & "'"
        If dv.Count = 0 Then

            Dim nonMaskedName As String = nonMaskedAccountOwner(accountOwnerName)
            Dim maskedDigits As String = accountOwnerMaskedDigits(accountOwnerName)

            ' If the name exists, but the masked digits differ, see if you can match by name
            If nonMaskedName.Length > 0 Then
                ' Example: stored OWNER A 1234 and incoming OWNER A 5678 fail the exact match but
                ' match here through OWNER A%.
                dv.RowFilter = "AccountOwner Like '" & nonMaskedName & "%' AND PlaidAccountID = '" & accountID & "'"
            End If

            'If still empty - look by the masked digits
            If dv.Count = 0 Then
                ' Reached when the name part is empty or matched nothing. For example, incoming
                ' 1234 matches stored OWNER B 1234 through %1234, and an owner with no trailing
                ' number searches for 0000.
                dv.RowFilter = "AccountOwner Like '%" & maskedDigits & "' AND PlaidAccountID = '" & accountID & "'"
            End If

            If dv.Count = 0 Then
                'If still not found then null out rtnVal as this is a new account
                rtnVal = False
            End If
        End If

        Return rtnVal
    End Function

End Class
