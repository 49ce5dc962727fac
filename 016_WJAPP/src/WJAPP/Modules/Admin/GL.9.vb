' Handles administration of general ledger accounts for the current company. It saves one account
' with its card, login and virtual-card fields encrypted, then rebuilds the account's card-user
' links. It can recompute display order and return the full account list with card data decrypted
' and masked, along with each account's users. It also reactivates accounts, batch-saves check
' settings for multi-company payments, and runs an account cleanup. Every public method calls
' initRequest first, clears the shared db parameters before each procedure call, and returns
' through setResponse, with results gathered in data.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DataManager

Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO
Imports GALTEVIO.Utilities.Search

Namespace WJAPP.Modules.Admin
Partial Public Class GL
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Saves one account row and returns its key from the update procedure, or that procedure's
    ''' negative return value on failure. When multiAdd is True, the method writes nothing to data
    ''' and skips the company-access update, so a batch caller can save many rows without each one
    ''' adding the same data keys.
    ''' </summary>
    Private Function updateGLAccountLine(item As ASObject, Optional ByVal multiAdd As Boolean = False) As Long

        '	Input record is in an ASObject.
        '		Key				Example Value
        '	---------------------------------
        '	CCKeys		            
        Dim pGLAccountKey As Long = OverrideBlank(item("GLAccountKey"), -1, "")
        Dim mCCKeys As String = OverrideBlank(item("CCKeys"))
        Dim addAccount As Integer = 0
        ' addAccount becomes 1 for a new account (key below zero) or when the incoming
        ' AccountNumber differs from the stored one, e.g. "4000" changed to "4010". The caller
        ' receives it as UpdateDisplayOrderNewAdd.
        If pGLAccountKey < 0 Then
            addAccount = 1
        Else
            Dim glAccountRow As DataRow = GLSetup.GetAccountRow(pGLAccountKey)
            If OverrideBlank(glAccountRow("AccountNumber"), "", "") <> OverrideBlank(item("AccountNumber"), "", "") Then
                addAccount = 1
            End If
        End If
        Dim mCreditCardNumber As String = OverrideBlank(item("CreditCardNumber"))
        If mCreditCardNumber.Length > 0 Then
            ' A value containing an asterisk is replaced by a lone "*" rather than encrypted, so
            ' the procedure gets that marker instead of a card number. The manual number and the
            ' CCV below follow the same rule, and empty input stays empty.
            If mCreditCardNumber.IndexOf("*") >= 0 Then
                mCreditCardNumber = "*"
            Else
                mCreditCardNumber = Encrypt(OverrideBlank(item("CreditCardNumber")))
            End If
        End If
        Dim mManualCCNumber As String = OverrideBlank(item("ManualCCNumber"))
        If mManualCCNumber.Length > 0 Then
            If mManualCCNumber.IndexOf("*") >= 0 Then
                mManualCCNumber = "*"
            Else
                mManualCCNumber = Encrypt(OverrideBlank(item("ManualCCNumber")))
            End If
        End If
        Dim mManualCCV As String = OverrideBlank(item("ManualCCV"))
        If mManualCCV.Length > 0 Then
            If mManualCCV.IndexOf("*") >= 0 Then
                mManualCCV = "*"
            Else
                mManualCCV = Encrypt(OverrideBlank(item("ManualCCV")))
            End If
        End If
        ' The virtual-card user ID and password are encrypted whenever they are non-empty, with no
        ' asterisk check. The login and password on the next lines are passed to Encrypt even when
        ' blank.
        Dim mVCardUserID As String = OverrideBlank(item("VCardUserID"))
        If mVCardUserID.Length > 0 Then
            mVCardUserID = Encrypt(mVCardUserID)
        End If
        Dim mVCardPW As String = OverrideBlank(item("VCardPW"))
        If mVCardPW.Length > 0 Then
            mVCardPW = Encrypt(mVCardPW)
        Else
            mVCardPW = ""
        End If
        Dim mCreditCardLogin As String = Encrypt(OverrideBlank(item("CreditCardLogin")))
        Dim mCreditCardPassword As String = Encrypt(OverrideBlank(item("CreditCardPassword")))

        ' Parameters are cleared first because db is shared, and values from an earlier call would
        ' otherwise be sent along.
        db.RemoveParameters(False)
        db.AddParameter("@CompanyKey", companyKey)
        ' This uses 0 as the blank fallback, not the -1 used for pGLAccountKey, so the procedure
        ' receives 0 for a new account.
        db.AddParameter("@GLAccountKey", OverrideBlank(item("GLAccountKey"), 0, ""))
        db.AddParameter("@AccountNumber", DBValue(item("AccountNumber")))
        db.AddParameter("@AccountName", DBValue(item("AccountName")))
        db.AddParameter("@Description", DBValue(item("Description")))
        db.AddParameter("@Active", OverrideBlank(item("Active"), 1, ""))
        db.AddParameter("@AccountType", OverrideBlank(item("AccountType"), 0, ""))
        db.AddParameter("@AccountTypeCash", DBValue(OverrideBlank(item("AccountTypeCash"), 0, ""), 0L))
        db.AddParameter("@Rollup", OverrideBlank(item("Rollup"), 0, ""))
        db.AddParameter("@ParentAccountKey", DBValue(item("ParentAccountKey"), 0L))
        db.AddParameter("@DisplayOrder", OverrideBlank(item("DisplayOrder"), 0, ""))
        db.AddParameter("@DisplayLevel", OverrideBlank(item("DisplayLevel"), 0, ""))
        db.AddParameter("@PayrollExpense", OverrideBlank(item("PayrollExpense"), 0, ""))
        db.AddParameter("@FacilityExpense", OverrideBlank(item("FacilityExpense"), 0, ""))
        db.AddParameter("@LaborIncome", OverrideBlank(item("LaborIncome"), 0, ""))
        db.AddParameter("@NoJournalEntries", OverrideBlank(item("NoJournalEntries"), 0, ""))
        db.AddParameter("@BankAccountNumber", DBValue(item("BankAccountNumber")))
        db.AddParameter("@NextCheckNumber", DBValue(item("NextCheckNumber")))
        db.AddParameter("@DefaultCheckFormatKey", DBValue(item("DefaultCheckFormatKey")))
        db.AddParameter("@MultiCompanyPayments", OverrideBlank(item("MultiCompanyPayments"), 0, ""))
        db.AddParameter("@CurrencyID", DBValue(item("CurrencyID")))
        db.AddParameter("@VendorKey", DBValue(item("VendorKey"), 0L))
        db.AddParameter("@FIName", DBValue(item("FIName")))
        db.AddParameter("@FIID", DBValue(item("FIID")))
        db.AddParameter("@FIOrg", DBValue(item("FIOrg")))
        db.AddParameter("@FIUrl", DBValue(item("FIUrl")))
        db.AddParameter("@DefaultCCGLCompanyKey", DBValue(item("DefaultCCGLCompanyKey")))

        db.AddParameter("@CreditCardNumber", DBValue(mCreditCardNumber))
        db.AddParameter("@CreditCardLogin", DBValue(mCreditCardLogin))
        db.AddParameter("@CreditCardPassword", DBValue(mCreditCardPassword))
        db.AddParameter("@CCType", DBValue(OverrideBlank(item("CCType"))))
        db.AddParameter("@CCExpMonth", DBValue(OverrideBlank(item("CCExpMonth"), 0L, ""), 0L))
        db.AddParameter("@CCExpYear", DBValue(OverrideBlank(item("CCExpYear"), 0L, ""), 0L))
        db.AddParameter("@RestrictToGLCompany", OverrideBlank(item("RestrictToGLCompany"), 0, ""))

        db.AddParameter("@ManualCCNumber", DBValue(mManualCCNumber))
        db.AddParameter("@ManualCCExpMonth", DBValue(OverrideBlank(item("ManualCCExpMonth"), 0L, "")))
        db.AddParameter("@ManualCCExpYear", DBValue(OverrideBlank(item("ManualCCExpYear"), 0L, "")))
        db.AddParameter("@ManualCCV", DBValue(mManualCCV))
        db.AddParameter("@CCDeliveryOption", OverrideBlank(item("CCDeliveryOption"), 0, ""))
        db.AddParameter("@VCardUserID", DBValue(mVCardUserID))
        db.AddParameter("@VCardPW", DBValue(mVCardPW))
        db.AddParameter("@RevalueCurrency", OverrideBlank(item("RevalueCurrency"), 0, ""))

        db.ExecNonQuery("sptGLAccountPlatinumUpdate")
        ' The error is recorded against the incoming GLAccountKey, and the method returns before
        ' any user links are touched.
        If db.ReturnValue < 0 Then
            'handle error condition with return value
            appendError(db.ReturnValue.ToString(), "row", CStr(item("GLAccountKey")), "glAccountUpdate")
            Return db.ReturnValue
        Else
            ' From here on, the key is the one the procedure returned, which for a new account is
            ' its newly assigned key.
            pGLAccountKey = db.ReturnValue
            ' The user links are always rebuilt: all existing links are deleted first, then each
            ' key in the comma list is inserted. For example, "12,15" gives one delete and two
            ' inserts. An empty list leaves the account with no card users.
            If mCCKeys.Length > 0 Then
                db.RemoveParameters(False)
                db.AddParameter("@GLAccountKey", pGLAccountKey)
                db.ExecNonQuery("sptGLAccountCCUserDeleteAll")

                Dim userKeys() = mCCKeys.Split(",")
                For Each userKey In userKeys
                    db.RemoveParameters(False)
                    db.AddParameter("@GLAccountKey", pGLAccountKey)
                    db.AddParameter("@UserKey", userKey)
                    db.AddParameter("@Action", "insert")
                    db.ExecNonQuery("sptGLAccountCCUserUpdate")
                Next
            Else
                db.RemoveParameters(False)
                db.AddParameter("@GLAccountKey", pGLAccountKey)
                db.ExecNonQuery("sptGLAccountCCUserDeleteAll")
            End If
            If multiAdd = False Then
                data.Add("UpdateDisplayOrderNewAdd", addAccount)
                data.Add("GLAccountKey", pGLAccountKey)
                ' Company access rows are rewritten only for a single save that has
                ' RestrictToGLCompany set to 1, using the comma list in GLCompanyKeys.
                If OverrideBlank(item("RestrictToGLCompany"), 0, "") = 1 Then
                    updateChildEntityTable("tGLCompanyAccess", "tGLAccount", pGLAccountKey, "GLCompanyKey", CStr(item("GLCompanyKeys")))
                End If
            End If

            Return pGLAccountKey
        End If
    End Function

    ''' <summary>
    ''' Recomputes display order for the whole chart, then returns every account, including inactive
    ''' ones, as glAccounts, together with all account-user rows for the company as accountUsers.
    ''' </summary>
    Public Function updateGlAccountDisplayOrder(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' The ordering procedure starts from the top of the tree: parent 0, order 0, level -1.
        db.RemoveParameters(False)
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@ParentAccountKey", 0)
        db.AddParameter("@CurrentOrder", 0)
        db.AddParameter("@CurrentLevel", -1)
        db.ExecNonQuery("sptGLAccountOrder")

        db.RemoveParameters(False)
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@ActiveOnly", 0)
        dt = db.ExecuteDataTable("sptGLAccountGetListTX")
        If db.Populated Then
            For Each row In dt.Rows
                ' Card numbers are decrypted and then masked with 4 passed to maskCCData. The CCV,
                ' card pool ID and sender ID are masked with the default argument. Only non-empty
                ' values are touched.
                If OverrideNull(row("CreditCardNumber")).Length > 0 Then
                    row("CreditCardNumber") = maskCCData(Decrypt(OverrideNull(row("CreditCardNumber"))), 4)
                End If
                If OverrideNull(row("CreditCardLogin")).Length > 0 Then
                    row("CreditCardLogin") = Decrypt(OverrideNull(row("CreditCardLogin")))
                End If
                If OverrideNull(row("CreditCardPassword")).Length > 0 Then
                    row("CreditCardPassword") = Decrypt(OverrideNull(row("CreditCardPassword")))
                End If
                If OverrideNull(row("ManualCCNumber")).Length > 0 Then
                    row("ManualCCNumber") = maskCCData(Decrypt(OverrideNull(row("ManualCCNumber"))), 4)
                End If
                If OverrideNull(row("ManualCCV")).Length > 0 Then
                    row("ManualCCV") = maskCCData(Decrypt(OverrideNull(row("ManualCCV"))))
                End If
                If OverrideNull(row("CardPoolID")).Length > 0 Then
                    row("CardPoolID") = maskCCData(Decrypt(OverrideNull(row("CardPoolID"))))
                End If
                If OverrideNull(row("SenderID")).Length > 0 Then
                    row("SenderID") = maskCCData(Decrypt(OverrideNull(row("SenderID"))))
                End If
                ' The login, password and virtual-card user ID are returned decrypted and
                ' unmasked. The virtual-card password is left as stored.
                If OverrideNull(row("VCardUserID")).Length > 0 Then
                    row("VCardUserID") = Decrypt(OverrideNull(row("VCardUserID")))
                End If
            Next
            data.Add("glAccounts", dt)
        End If

        'Get the access info for use in udpating.
        Dim sql As String = "Select glau.* "
        ' UserName joins the first and last name with a space. A missing part drops out, so "Ann"
        ' with no last name gives "Ann ".
        sql &= " , isnull(u.FirstName + ' ', '') + isnull(u.LastName, '') as UserName"
        sql &= " from   tGLAccountUser glau (nolock)"
        sql &= " inner  join tUser u (nolock) on glau.UserKey = u.UserKey"
        sql &= " inner  join tGLAccount gla (nolock) on glau.GLAccountKey = gla.GLAccountKey"
        ' The company key is a Long converted to text, so only digits are placed into the query.
        sql &= " where  gla.CompanyKey = " & CStr(companyKey)
        db.RemoveParameters(False)
        Dim accountUsers As DataTable = db.ExecuteDataTable(CommandType.Text, sql)
        data.Add("accountUsers", accountUsers)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Sets Active to 1 for each account in the accounts array, one statement per account. Accounts
    ''' not listed are left unchanged, and this method never deactivates one.
    ''' </summary>
    Public Function updateGLAccountActive(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim accounts As Array = CType(parms("accounts"), Array)
        Dim item As ASObject
        Dim glAccountKey As Long
        Dim sql As String = ""
        If accounts.Length > 0 Then
            For n As Integer = 0 To accounts.Length - 1
                item = accounts(n)
                ' A blank key becomes 0, and the update then targets GLAccountKey 0.
                glAccountKey = OverrideBlank(item("GLAccountKey"), 0, "")
                sql = "Update tGLAccount Set Active = 1 Where GLAccountKey = " & glAccountKey.ToString
                db.RemoveParameters(False)
                db.ExecNonQuery(CommandType.Text, sql)
            Next
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Requires the adminsetup_GLSettings right. updateDM receives the same function for all three
    ''' of its handlers, so every line goes through the same procedure. The key map it returns is
    ''' placed in response as keyMap.
    ''' </summary>
    Public Function updateMulitCompanyPayments(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not hasRight("adminsetup_GLSettings") Then
            Return setResponseAccessDenied()
        End If
        response("keyMap") = updateDM(parms("lines"), "lines", "GLAccountKey", AddressOf updateMulitCompanyPayment, AddressOf updateMulitCompanyPayment, AddressOf updateMulitCompanyPayment)
        Return setResponse()
    End Function
    ''' <summary>
    ''' Saves the next check number, default check format and GL company for one account line. The
    ''' procedure's return value comes back unchanged, including negative values.
    ''' </summary>
    Private Function updateMulitCompanyPayment(ByVal item As ASObject) As Long
        Dim pGLAccountKey As Long = item("GLAccountKey")

        db.RemoveParameters(False)
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@GLAccountKey", pGLAccountKey)

        db.AddParameter("@NextCheckNumber", OverrideBlank(item("NextCheckNumber"), 0, ""))
        ' A blank or zero check format key is sent as DBNull rather than 0.
        db.AddParameter("@DefaultCheckFormatKey", IIf(OverrideBlank(item("DefaultCheckFormatKey"), 0, "") = 0, DBNull.Value, item("DefaultCheckFormatKey")))
        db.AddParameter("@GLCompanyKey", OverrideBlank(item("GLCompanyKey")))
        ' ForceUpdate is always 1 for these batch saves.
        db.AddParameter("@ForceUpdate", 1)

        db.ExecNonQuery("sptGLAccountMultiCompanyPaymentsUpdate")
        If db.ReturnValue < 0 Then
            'handle error condition with return value
        End If
        Return db.ReturnValue
    End Function

    ''' <summary>
    ''' Runs the cleanup procedure for a single account key. A blank key is sent as 0. The result
    ''' carries only what setResponse builds, with no data added here.
    ''' </summary>
    Public Function cleanupGLAccount(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim glAccountKey As Long = OverrideBlank(parms("GLAccountKey"), 0, "")

        db.RemoveParameters(False)
        db.AddParameter("@GLAccountKey", glAccountKey)
        db.ExecNonQuery("sptGLAccountCleanup")

        Return setResponse()
    End Function

End Class
End Namespace
