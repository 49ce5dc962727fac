' Maintains general-ledger accounts for one company. It validates imported rows, reads account
' lists, user links and financial institutions, saves one account or a whole grid batch, and tests
' a bank or card connection over OFX. Request handlers call initRequest first and return response
' early when it fails; otherwise they add result tables to data and finish with setResponse. Card,
' login and OFX fields are encrypted on the way in and decrypted on the way out, and an incoming
' value containing '*' is treated as an unchanged masked value. The batch save stages rows in
' session temp tables, so its database calls must run in order on one open connection.
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO
Imports GALTEVIO.ApplicationSpecific
Imports com.TheSilentGroup.Fluorine

Namespace Admin
    ''' <summary>
    ''' Also implements IValidation: prepImport normalizes an imported row and validateData enforces
    ''' required fields, and each returns True only when the row has no recorded errors.
    ''' </summary>
    Public Class GLAccount
        Inherits GridEntryBase
        Implements IValidation

        ''' <summary>
        ''' Configures the grid base for this entity: rows live in tGLAccount, are keyed by
        ''' GLAccountKey, are identified to users by AccountNumber, and dataItemParm is 'GLAccount'.
        ''' </summary>
        Public Sub New()
            tableName = "tGLAccount"
            primaryKeyField = "GLAccountKey"
            idField = "AccountNumber"
            dataItemParm = "GLAccount"
        End Sub

        ''' <summary>
        ''' Caps the free-text fields at 100 characters, turns type, parent account and vendor
        ''' values into keys through the Functions lookups, and normalizes the flag columns. A row
        ''' passes only if none of these steps recorded an error on it.
        ''' </summary>
        Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            Dim f As New GALTEVIO.Framework.Functions
            With validation

                ' NextCheckNumber is length-checked as text here, although updateData later sends
                ' it as a BigInt.
                .validLength("AccountNumber", 100)
                .validLength("AccountName", 100)
                .validLength("Description", 100)
                .validLength("BankAccountNumber", 100)
                .validLength("NextCheckNumber", 100)
                ' AccountType and AccountTypeCash go through the same ValidGLAccountType lookup,
                ' so both columns accept the same input forms.
                .setEntityKey("AccountType", f.ValidGLAccountType(.getFieldValue("AccountType")))
                .setEntityKey("AccountTypeCash", f.ValidGLAccountType(.getFieldValue("AccountTypeCash")))
                ' The parent is looked up within the validation's companyKey with
                ' GLAccountType.All, so a parent of any type passes this step; updateData reports
                ' a parent/child type mismatch when the update procedure returns -12.
                .setEntityKey("ParentAccountKey", f.ValidGLAccount(.companyKey, .getFieldValue("ParentAccountKey"), GLAccountType.All, True, -1, 0, 0))
                .setEntityKey("VendorKey", f.ValidVendor(.companyKey, .getFieldValue("VendorKey")))
                .validBoolean("PayrollExpense")
                .validBoolean("FacilityExpense")
                .validBoolean("LaborIncome")
                .validBoolean("Rollup")
                .validBoolean("Active", 1)
                ' Errors from every check above are collected first, so one failing row lists all
                ' of its problems together.
                Return Not (.rowErrorsExist)
            End With

        End Function

        ''' <summary>
        ''' Only the number, name and type are mandatory. AccountType is compared as a number, so
        ''' this expects the key that prepImport stores in that field.
        ''' </summary>
        Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            With validation
                .required("AccountNumber")
                .required("AccountName")
                .required("AccountType")
                ' Type 23 is the only type that also needs a vendor; a missing AccountType reads
                ' as 0 and so never triggers the vendor check.
                If .getFieldValue("AccountType", 0) = 23 Then
                    .required("VendorKey")
                End If
                Return Not (.rowErrorsExist)
            End With
        End Function

        ''' <summary>
        ''' Sends both the key and the account number to sptGLAccountGet together with the company.
        ''' With the defaults the key is 0 and the number empty, and the procedure decides which of
        ''' them it matches on.
        ''' </summary>
        Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
            With d
                .RemoveParameters()
                .AddParameter("@GLAccountKey", key)
                .AddParameter("@AccountNumber", id)
                .AddParameter("@CompanyKey", companyKey)
                Return .ExecuteDataTable("sptGLAccountGet")
            End With
        End Function

        Public Overrides Function getDataSet(key As Long, ByRef tables As System.Array) As DataSet

        End Function

        Public Function getGLAccounts(ByVal request As ASObject) As ASObject
            If Not (initRequest(request, True)) Then Return (response)

            ' ActiveOnly defaults to 0 when the client leaves it out of the parameters.
            Dim activeOnly As Integer = u.OverrideNull(request("parameters")("ActiveOnly"), 0)

            ' Any exception is recorded through appendError and setResponse still runs, so the
            ' client receives whatever tables were added before the failure.
            Try

                With d
                    .RemoveParameters()
                    .AddParameter("@CompanyKey", companyKey)
                    .AddParameter("@ActiveOnly", activeOnly)

                    Dim glAccounts As DataTable = .ExecuteDataTable("sptGLAccountGetListTX")
                    ' glAccounts is added only when the call reports rows; a company with no
                    ' accounts gets no glAccounts entry, while glCompanies is still requested
                    ' below.
                    If .Populated Then

                        'Decrypt CC Info before returning it to the Widget
                        For Each row As DataRow In glAccounts.Rows
                            ' Each column is length-checked first, so null and empty values are
                            ' left as they are and are never passed to Decrypt. CreditCardNumber
                            ' and ManualCCNumber are masked with a second argument of 4.
                            If u.OverrideNull(row("CreditCardNumber")).Length > 0 Then
                                row("CreditCardNumber") = u.maskCCData(u.Decrypt(u.OverrideNull(row("CreditCardNumber")), True), 4)
                            End If
                            If u.OverrideNull(row("CreditCardLogin")).Length > 0 Then
                                row("CreditCardLogin") = u.Decrypt(u.OverrideNull(row("CreditCardLogin")), True)
                            End If
                            If u.OverrideNull(row("CreditCardPassword")).Length > 0 Then
                                row("CreditCardPassword") = u.Decrypt(u.OverrideNull(row("CreditCardPassword")), True)
                            End If
                            If u.OverrideNull(row("ManualCCNumber")).Length > 0 Then
                                row("ManualCCNumber") = u.maskCCData(u.Decrypt(u.OverrideNull(row("ManualCCNumber")), True), 4)
                            End If
                            If u.OverrideNull(row("ManualCCV")).Length > 0 Then
                                ' ManualCCV, CardPoolID and SenderID are decrypted and then masked
                                ' with the one-argument form of maskCCData.
                                row("ManualCCV") = u.maskCCData(u.Decrypt(u.OverrideNull(row("ManualCCV")), True))
                            End If
                            If u.OverrideNull(row("CardPoolID")).Length > 0 Then
                                row("CardPoolID") = u.maskCCData(u.Decrypt(u.OverrideNull(row("CardPoolID")), True))
                            End If
                            If u.OverrideNull(row("SenderID")).Length > 0 Then
                                row("SenderID") = u.maskCCData(u.Decrypt(u.OverrideNull(row("SenderID")), True))
                            End If
                            If u.OverrideNull(row("VCardUserID")).Length > 0 Then
                                row("VCardUserID") = u.Decrypt(u.OverrideNull(row("VCardUserID")), True)
                            End If
                        Next

                        ' The decrypted and masked values replace the stored ones in the returned
                        ' table only; nothing is written back to the database here.
                        data.add("glAccounts", glAccounts)
                    End If

                    ' Parameters are reset before the second procedure so the account-list
                    ' parameters are not sent with it. Entity1 = tGLAccount asks for the GL
                    ' company access rows of accounts.
                    .RemoveParameters()
                    .AddParameter("@CompanyKey", companyKey)
                    .AddParameter("@Entity1", "tGLAccount")
                    data.add("glCompanies", .ExecuteDataTable(CommandType.StoredProcedure, "sptGLCompanyAccessGetList"))

                End With
            Catch ex As Exception
                ' The exception text becomes a response error instead of propagating to the
                ' caller.
                appendError(ex.Message)
            End Try
            Return (setResponse())
        End Function

        ''' <summary>
        ''' Lists the account-user links for all accounts of the company, each with a display name
        ''' built in SQL. The name is FirstName plus a space followed by LastName, with a null part
        ''' dropped: FirstName 'Ann' and a null LastName give 'Ann ', and a null FirstName with
        ''' LastName 'Lee' gives 'Lee'.
        ''' </summary>
        Public Function getUsers(ByVal request As ASObject) As ASObject
            If Not (initRequest(request, True)) Then Return (response)

            Dim sql As String = "select glau.* "
            sql &= " ,isnull(u.FirstName + ' ', '') + isnull(u.LastName, '') as UserName"
            sql &= " from   tGLAccountUser glau (nolock)"
            sql &= " inner  join tUser u (nolock) on glau.UserKey = u.UserKey"
            sql &= " inner  join tGLAccount gla (nolock) on glau.GLAccountKey = gla.GLAccountKey"
            ' The company filter goes through the joined tGLAccount row, and both joins are inner,
            ' so links whose account or user row is missing drop out.
            sql &= " where  gla.CompanyKey = " & companyKey

            ' There is no Try here, unlike getGLAccounts, so a failing query surfaces as an
            ' exception rather than as an appended error.
            Dim users As DataTable = d.ExecuteDataTable(CommandType.Text, sql)
            data.add("users", users)

            Return (setResponse())

        End Function

        Public Function getFinancialInstitutions(ByVal request As ASObject) As ASObject
            If Not (initRequest(request, True)) Then Return (response)

            ' The institution list is not filtered by company and comes back sorted by FIName.
            Dim sql As String = "SELECT * FROM tFinancialInstitution (nolock) ORDER BY FIName"
            Dim fis As DataTable = d.ExecuteDataTable(CommandType.Text, sql)
            data.add("financialInstitutions", fis)

            Return (setResponse())

        End Function

        ''' <summary>
        ''' Saves one account through sptGLAccountUpdate and returns the procedure's return value,
        ''' which is also written to data under the primary key field. Negative values are mapped to
        ''' user messages below; an exception appends its text and returns -1.
        ''' </summary>
        Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
            Try
                Dim ccNumber As String = u.OverrideBlank(dataItem("CreditCardNumber"))
                ' Same rule for CreditCardNumber, ManualCCNumber and ManualCCV: an empty value
                ' stays empty, a value containing '*' collapses to the single marker '*' so a
                ' masked value sent back from the grid is not encrypted as if it were new, and
                ' anything else is encrypted. For example '****5678' is sent as '*', while a fully
                ' typed '12345678' is encrypted.
                If ccNumber.Length > 0 Then
                    If ccNumber.IndexOf("*") >= 0 Then
                        ccNumber = "*"
                    Else
                        ccNumber = u.Encrypt(u.OverrideBlank(dataItem("CreditCardNumber")), True)
                    End If
                End If
                Dim manualCCNumber As String = u.OverrideBlank(dataItem("ManualCCNumber"))
                If manualCCNumber.Length > 0 Then
                    If manualCCNumber.IndexOf("*") >= 0 Then
                        manualCCNumber = "*"
                    Else
                        manualCCNumber = u.Encrypt(u.OverrideBlank(dataItem("ManualCCNumber")), True)
                    End If
                End If
                Dim manualCCV As String = u.OverrideBlank(dataItem("ManualCCV"))
                If manualCCV.Length > 0 Then
                    If manualCCV.IndexOf("*") >= 0 Then
                        manualCCV = "*"
                    Else
                        manualCCV = u.Encrypt(u.OverrideBlank(dataItem("ManualCCV")), True)
                    End If
                End If
                ' Login and password are encrypted without any '*' check or empty check, so the
                ' procedure always receives the encrypted form of whatever the client passed.
                Dim ccLogin As String = u.Encrypt(u.OverrideBlank(dataItem("CreditCardLogin")), True)
                Dim ccPassword As String = u.Encrypt(u.OverrideBlank(dataItem("CreditCardPassword")), True)

                With d
                    .RemoveParameters()
                    ' GLAccountKey falls back to 0 when blank, while the other item fields go
                    ' through DBValue.
                    .AddParameter("@GLAccountKey", SqlDbType.Int, 16, u.OverrideBlank(dataItem("GLAccountKey"), 0))
                    .AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                    .AddParameter("@AccountNumber", SqlDbType.VarChar, 100, u.DBValue(dataItem("AccountNumber")))
                    .AddParameter("@AccountName", SqlDbType.VarChar, 200, u.DBValue(dataItem("AccountName")))
                    .AddParameter("@ParentAccountKey", SqlDbType.Int, 16, u.DBValue(dataItem("ParentAccountKey")))
                    .AddParameter("@AccountType", SqlDbType.SmallInt, 16, u.DBValue(dataItem("AccountType")))
                    .AddParameter("@AccountTypeCash", SqlDbType.SmallInt, 16, u.DBValue(dataItem("AccountTypeCash")))
                    .AddParameter("@PayrollExpense", SqlDbType.TinyInt, 16, u.DBValue(dataItem("PayrollExpense")))
                    .AddParameter("@FacilityExpense", SqlDbType.TinyInt, 16, u.DBValue(dataItem("FacilityExpense")))
                    .AddParameter("@LaborIncome", SqlDbType.TinyInt, 16, u.DBValue(dataItem("LaborIncome")))
                    .AddParameter("@Rollup", SqlDbType.TinyInt, 16, u.DBValue(dataItem("Rollup")))
                    .AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(dataItem("Description")))
                    .AddParameter("@BankAccountNumber", SqlDbType.VarChar, 50, u.DBValue(dataItem("BankAccountNumber")))
                    .AddParameter("@NextCheckNumber", SqlDbType.BigInt, 16, u.DBValue(dataItem("NextCheckNumber")))
                    .AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(dataItem("Active")))
                    .AddParameter("@FIName", SqlDbType.VarChar, 100, u.DBValue(dataItem("FIName")))
                    .AddParameter("@FIID", SqlDbType.VarChar, 50, u.DBValue(dataItem("FIID")))
                    .AddParameter("@FIOrg", SqlDbType.VarChar, 50, u.DBValue(dataItem("FIOrg")))
                    .AddParameter("@FIUrl", SqlDbType.VarChar, 100, u.DBValue(dataItem("FIUrl")))
                    .AddParameter("@CreditCardNumber", SqlDbType.VarChar, 100, u.DBValue(ccNumber))
                    .AddParameter("@CreditCardLogin", SqlDbType.VarChar, 1000, u.DBValue(ccLogin))
                    .AddParameter("@CreditCardPassword", SqlDbType.VarChar, 1000, u.DBValue(ccPassword))
                    .AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(dataItem("VendorKey")))
                    .AddParameter("@ManualCCNumber", u.DBValue(manualCCNumber))
                    ' The manual expiry month and year fall back to 0 when blank before DBValue,
                    ' and CCDeliveryOption falls back to 0 directly.
                    .AddParameter("@ManualCCExpMonth", u.DBValue(u.OverrideBlank(dataItem("ManualCCExpMonth"), 0)))
                    .AddParameter("@ManualCCExpYear", u.DBValue(u.OverrideBlank(dataItem("ManualCCExpYear"), 0)))
                    .AddParameter("@ManualCCV", u.DBValue(manualCCV))
                    .AddParameter("@CCDeliveryOption", u.OverrideBlank(dataItem("CCDeliveryOption"), 0))
                    .ExecNonQuery("sptGLAccountUpdate")
                    ' Each code below zero selects exactly one message. -9 and codes below -14
                    ' match no case and add no message, although the negative value is still
                    ' returned and stored.
                    Dim retVal As Long = .ReturnValue

                    If retVal < 0 Then
                        Select Case .ReturnValue
                            Case -1
                                appendError("An Account with this number already exists")

                            Case -2
                                appendError("A Retained Earnings Account already exists")

                            Case -3
                                ' Codes -3 through -7 each block changing an account out of one
                                ' type family, and the message names that family.
                                appendError("You can not change an asset account to a non asset account type")

                            Case -4
                                appendError("You can not change a liability account to a non liability account type")

                            Case -5
                                appendError("You can not change an equity account to a non equity type")

                            Case -6
                                appendError("You can not change an income account to a non income type")

                            Case -7
                                appendError("You can not change an expense account to a non expense type")

                            Case -8
                                appendError("This account must be a rollup account because it has subaccounts")

                            Case -10
                                appendError("You can not change an account to or from an Accounts Receivable type")

                            Case -11
                                appendError("You can not change an account to or from an Accounts Payable type")

                            Case -12
                                appendError("A sub account must be the same type as the parent account")

                            Case -13
                                appendError("You can not change the account type on a rollup account")

                            Case -14
                                appendError("You can not change the account type on a rollup account because it is tied to existing transactions")

                        End Select

                    End If

                    ' The raw return value, negative or not, is stored under primaryKeyField
                    ' before it is returned.
                    data(primaryKeyField) = retVal
                    Return (retVal)
                End With

            Catch ex As Exception
                appendError(ex.Message)
                Return (-1)
            End Try
        End Function

        ''' <summary>
        ''' Deletes by key through sptGLAccountDelete. A negative return value records a generic
        ''' message tagged 'delete' with the key and returns False; any other value returns True.
        ''' Exceptions are not caught here.
        ''' </summary>
        Public Overrides Function deleteData(ByVal key As Long) As Boolean
            With d
                .RemoveParameters()
                .AddParameter("@GLAccountKey", key)
                .ExecNonQuery("sptGLAccountDelete")
                If .ReturnValue < 0 Then
                    appendError("This Item could not be deleted.", "delete", key)
                    Return (False)
                End If

            End With
            Return True
        End Function

        ''' <summary>
        ''' Applies a whole grid save in one pass. It creates #glaccount, #users and #glcompanies,
        ''' passes each inserted, updated and deleted item to sptGLAccountUpdateMultiple with
        ''' PerformUpdate 0 and action 1, 2 or 3, fills the two link tables, and then calls the same
        ''' procedure with PerformUpdate 1. Afterwards it writes the multi-company payment settings
        ''' and returns either a map of old to new keys or the per-row error descriptions.
        ''' </summary>
        Public Function updateDataMultiple(ByVal request As ASObject) As ASObject
            If Not (initRequest(request, True)) Then Return (response)

            Dim retVal As Integer
            Dim sqlText As String = ""
            Dim i As Long
            Dim users As System.Array = parms("users")

            'Get the Data.
            Dim insertedItems As System.Array = parms("insertedItems")
            Dim updatedItems As System.Array = parms("updatedItems")
            Dim deletedItems As System.Array = parms("deletedItems")
            ' multiCompanyPayments maps an account key to an array of per-GL-company payment rows;
            ' it is read after the batch call so that new accounts already have real keys.
            Dim multiCompanyPayments As Hashtable = parms("multiCompanyPayments")
            Dim glCompanies As System.Array = parms("glCompanies")
            Dim doSync As Boolean = False

            'Just in case, setup some default empty string arrays if not provided.
            Dim emptyStringArray() As String = {}
            ' users defaults to an empty array, so the link loop below does nothing when the
            ' client sends no user links.
            If users Is Nothing Then users = emptyStringArray

            'Create a temporary table to put the stuff into instead of munging sql strings.
            sqlText = "create table #glaccount ( "
            sqlText &= "GLAccountKey int null "
            sqlText &= ",AccountNumber varchar(100) null "
            sqlText &= ",AccountName varchar(200) null "
            sqlText &= ",Description varchar(500) null "
            sqlText &= ",Active int null "
            sqlText &= ",AccountType int null "
            sqlText &= ",AccountTypeCash int null "
            sqlText &= ",[Rollup] int null "
            sqlText &= ",ParentAccountKey int null "
            sqlText &= ",DisplayOrder int null "
            sqlText &= ",DisplayLevel int null "
            sqlText &= ",PayrollExpense int null "
            sqlText &= ",FacilityExpense int null "
            sqlText &= ",LaborIncome int null "
            sqlText &= ",NoJournalEntries tinyint null "
            sqlText &= ",BankAccountNumber varchar(50) null "
            sqlText &= ",NextCheckNumber bigint null "
            sqlText &= ",DefaultCheckFormatKey int null "
            sqlText &= ",MultiCompanyPayments tinyint null "
            sqlText &= ",CurrencyID varchar(10) null "
            sqlText &= ",RevalueCurrency tinyint null "
            sqlText &= ",VendorKey int null"
            sqlText &= ",FIName varchar(100) null "
            sqlText &= ",FIID varchar(50) null "
            sqlText &= ",FIOrg varchar(50) null "
            sqlText &= ",FIUrl varchar(100) null "
            sqlText &= ",DefaultCCGLCompanyKey int null "
            sqlText &= ",CreditCardNumber varchar(100) null "
            sqlText &= ",CreditCardLogin varchar(1000) null "
            sqlText &= ",CreditCardPassword varchar(1000) null "
            sqlText &= ",RestrictToGLCompany tinyint null "
            sqlText &= ",Action int null "
            sqlText &= ",UpdateFlag int null "
            sqlText &= ",HasTransactions int null "
            sqlText &= ",TransType varchar(1000) null "
            sqlText &= ",ErrNum int null "
            sqlText &= ",ErrDesc varchar(200) null "
            sqlText &= ",OldParentAccountKey int null "
            sqlText &= ",OldGLAccountKey int null "
            sqlText &= ",CurrentType int null "
            sqlText &= ",CurrentRollup int null "

            'ESDEV-17 added for CC a/p processing
            sqlText &= ",CCType varchar(50) null "
            sqlText &= ",CCExpMonth tinyint null "
            sqlText &= ",CCExpYear smallint null "
            ' ESDEV-196 added for ability to specify manual entry of CC info AND delivery options
            sqlText &= ",ManualCCNumber varchar(100) null"
            sqlText &= ",ManualCCExpMonth tinyint null"
            sqlText &= ",ManualCCExpYear smallint null"
            sqlText &= ",ManualCCV varchar(50) null"
            sqlText &= ",CCDeliveryOption smallint null"
            sqlText &= ",VCardUserID varchar(500) null"
            sqlText &= ",VCardPW varchar(500) null"
            sqlText &= ") "

            With d
                'Create a temporary table to work with the entries.
                .AutoCloseConnection = False
                .RemoveParameters()

                Try
                    ' A failure to create any of the three tables stops the save before any item
                    ' is sent.
                    .ExecNonQuery(CommandType.Text, sqlText, True)
                Catch ex As Exception
                    appendError("The GL accounts could not be updated, a table creation failed")
                    .AutoCloseConnection = True
                    Return (response)
                End Try

                'Create a temporary table to put the User keys into.
                sqlText = "create table #users (GLAccountKey int null, UserKey int null) "

                Try
                    .ExecNonQuery(CommandType.Text, sqlText, True)
                Catch ex As Exception
                    appendError("The GL accounts could not be updated, the table creation for the users failed.")
                    .AutoCloseConnection = True
                    Return (response)
                End Try

                'Create a temporary table to put the glcompany keys into.
                sqlText = "create table #glcompanies (GLAccountKey int null, GLCompanyKey int null) "

                Try
                    .ExecNonQuery(CommandType.Text, sqlText, True)
                Catch ex As Exception
                    appendError("The GL accounts could not be updated, the table creation for the users failed.")
                    .AutoCloseConnection = True
                    Return (response)
                End Try

                'Add the inserted items to the temp table.
                If Not (insertedItems Is Nothing) Then
                    ' Items are sent in insert, update, delete order, each with its action code. A
                    ' failing item appends an error naming its key but stops neither the loop nor
                    ' the final call.
                    For i = 0 To insertedItems.Length - 1
                        updateDataMultipleInsertTemp(1, insertedItems(i))
                    Next
                End If

                'Add the updated items to the temp table.
                If Not (updatedItems Is Nothing) Then
                    For i = 0 To updatedItems.Length - 1
                        updateDataMultipleInsertTemp(2, updatedItems(i))
                    Next
                End If

                'Add the deleted items to the temp table.
                If Not (deletedItems Is Nothing) Then
                    For i = 0 To deletedItems.Length - 1
                        updateDataMultipleInsertTemp(3, deletedItems(i))
                    Next
                End If

                ' Each user link is sent as a literal insert, and a blank key in either column
                ' becomes 0.
                For Each user As Object In users
                    sqlText = "insert #users(GLAccountKey, UserKey)"
                    sqlText = sqlText & " values(" & u.OverrideBlank(user("GLAccountKey"), 0)
                    sqlText = sqlText & ", " & u.OverrideBlank(user("UserKey"), 0)
                    sqlText = sqlText & ") "
                    .RemoveParameters()
                    .ExecNonQuery(CommandType.Text, sqlText, True)
                Next

                ' The account key of a GL company link comes from the item's EntityKey field, and
                ' a blank key becomes 0.
                For Each com As Object In glCompanies
                    sqlText = "insert #glcompanies(GLAccountKey, GLCompanyKey)"
                    sqlText = sqlText & " values(" & u.OverrideBlank(com("EntityKey"), 0)
                    sqlText = sqlText & ", " & u.OverrideBlank(com("GLCompanyKey"), 0)
                    sqlText = sqlText & ") "
                    .RemoveParameters()
                    .ExecNonQuery(CommandType.Text, sqlText, True)
                Next

                Try
                    'Run the stored procedure on the temp table.
                    .RemoveParameters()
                    .AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                    .AddParameter("@PerformUpdate", SqlDbType.Int, 16, 1)
                    ' The same procedure that received the staged rows now runs with PerformUpdate
                    ' 1. Its return value decides the response below: 1 means success and -1 means
                    ' per-row errors were left in ErrDesc.
                    .ExecNonQuery("sptGLAccountUpdateMultiple")
                    retVal = CType(.ReturnValue, Integer)
                Catch ex As Exception
                    appendError(ex.Message)
                    .AutoCloseConnection = True
                    Return (response)
                End Try

                'NOTE: Currently only new and updated accounts can be used
                'NOTE: with the multicompany multicurrency payment arrays.
                If Not (multiCompanyPayments Is Nothing) Then
                    Dim glKey As Long
                    Dim glCompanyPayments As System.Array
                    Dim n As IDictionaryEnumerator = multiCompanyPayments.GetEnumerator()
                    While (n.MoveNext())
                        glCompanyPayments = n.Value
                        If (n.Key < 0) Then
                            .RemoveParameters()
                            Dim glAccountDataRow As DataRow = .ExecuteDataRow(CommandType.Text, "select * from #glaccount where oldGLAccountKey = " & n.Key)
                            If Not (glAccountDataRow Is Nothing) Then
                                glKey = glAccountDataRow("GLAccountKey")
                            End If
                        Else
                            glKey = n.Key
                        End If

                        ' Only a resolved key above 0 gets its payment rows written, one procedure
                        ' call per GL company row.
                        If (glKey > 0) Then
                            For i = 0 To glCompanyPayments.Length - 1
                                .RemoveParameters()
                                .AddParameter("@CompanyKey", companyKey)
                                .AddParameter("@GLAccountKey", glKey)
                                .AddParameter("@NextCheckNumber", u.OverrideBlank(glCompanyPayments(i)("NextCheckNumber"), 0))
                                ' A DefaultCheckFormatKey that is blank or 0 is sent as DBNull,
                                ' and a blank NextCheckNumber is sent as 0.
                                .AddParameter("@DefaultCheckFormatKey", IIf(u.OverrideBlank(glCompanyPayments(i)("DefaultCheckFormatKey"), 0) = 0, DBNull.Value, glCompanyPayments(i)("DefaultCheckFormatKey")))
                                .AddParameter("@GLCompanyKey", u.OverrideBlank(glCompanyPayments(i)("GLCompanyKey")))
                                .ExecNonQuery(CommandType.StoredProcedure, "sptGLAccountMultiCompanyPaymentsUpdate", True)
                            Next
                        End If
                    End While
                End If

                ' A retVal of -1 returns the rows carrying ErrDesc ordered by AccountNumber; 1
                ' returns the key map for the inserted rows (Action=1) so the client can swap its
                ' temporary keys for real ones; any other value is reported as an unexpected
                ' error.
                If retVal <> -1 Then
                    If retVal = 1 Then
                        'Everything worked fine, get the key map.
                        sqlText = "select OldGLAccountKey as OldKey, GLAccountKey as NewKey from #glaccount where Action=1"
                        .RemoveParameters()
                        Dim keyMap As DataTable = .ExecuteDataTable(CommandType.Text, sqlText)
                        data.Add("keyMap", keyMap)
                    Else
                        appendError("The GL accounts could not be updated, an unexpected error occurred")
                    End If
                Else
                    'See if there are any errors.
                    sqlText = "select GLAccountKey, ErrDesc from #glaccount where ErrDesc is not null order by AccountNumber "
                    .RemoveParameters()
                    Dim errDescTable As DataTable = .ExecuteDataTable(CommandType.Text, sqlText)
                    data.Add("errorDescription", errDescTable)
                End If

                .AutoCloseConnection = True

            End With
            Return (response)
        End Function

        ''' <summary>
        ''' Sends one grid item to sptGLAccountUpdateMultiple with PerformUpdate 0 and the given
        ''' action code, applying the same card-number rules as updateData plus encryption of the
        ''' VCard fields. Returns 1 on success; on an exception it appends the message tagged with
        ''' the item's GLAccountKey and returns -1, a value updateDataMultiple ignores.
        ''' </summary>
        Private Function updateDataMultipleInsertTemp(ByVal action As Integer, ByVal dataItem As ASObject) As Long
            Try

                Dim ccNumber As String = u.OverrideBlank(dataItem("CreditCardNumber"))
                If ccNumber.Length > 0 Then
                    If ccNumber.IndexOf("*") >= 0 Then
                        ccNumber = "*"
                    Else
                        ccNumber = u.Encrypt(u.OverrideBlank(dataItem("CreditCardNumber")), True)
                    End If
                End If
                Dim manualCCNumber As String = u.OverrideBlank(dataItem("ManualCCNumber"))
                If manualCCNumber.Length > 0 Then
                    If manualCCNumber.IndexOf("*") >= 0 Then
                        manualCCNumber = "*"
                    Else
                        manualCCNumber = u.Encrypt(u.OverrideBlank(dataItem("ManualCCNumber")), True)
                    End If
                End If
                Dim manualCCV As String = u.OverrideBlank(dataItem("ManualCCV"))
                If manualCCV.Length > 0 Then
                    If manualCCV.IndexOf("*") >= 0 Then
                        manualCCV = "*"
                    Else
                        manualCCV = u.Encrypt(u.OverrideBlank(dataItem("ManualCCV")), True)
                    End If
                End If

                ' The VCard user ID and password are encrypted only when present and with no '*'
                ' check; an empty password is passed on as an empty string.
                Dim vCardUserID As String = u.OverrideBlank(dataItem("VCardUserID"))
                If vCardUserID.Length > 0 Then
                    vCardUserID = u.Encrypt(vCardUserID, True)
                End If
                Dim vCardPW As String = u.OverrideBlank(dataItem("VCardPW"))
                If vCardPW.Length > 0 Then
                    vCardPW = u.Encrypt(vCardPW, True)
                Else
                    vCardPW = ""
                End If

                Dim ccLogin As String = u.Encrypt(u.OverrideBlank(dataItem("CreditCardLogin")), True)
                Dim ccPassword As String = u.Encrypt(u.OverrideBlank(dataItem("CreditCardPassword")), True)

                With d
                    .RemoveParameters()

                    .AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                    .AddParameter("@GLAccountKey", SqlDbType.Int, 16, u.OverrideBlank(dataItem("GLAccountKey"), 0))
                    .AddParameter("@AccountNumber", SqlDbType.VarChar, 100, u.DBValue(dataItem("AccountNumber")))
                    .AddParameter("@AccountName", SqlDbType.VarChar, 200, u.DBValue(dataItem("AccountName")))
                    .AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(dataItem("Description")))
                    ' Active falls back to 1 when blank, so an item without the flag is staged as
                    ' active, while the other numeric flags fall back to 0.
                    .AddParameter("@Active", SqlDbType.Int, 16, u.OverrideBlank(dataItem("Active"), 1))
                    .AddParameter("@AccountType", SqlDbType.Int, 16, u.OverrideBlank(dataItem("AccountType"), 0))
                    .AddParameter("@AccountTypeCash", SqlDbType.Int, 16, u.DBValue(dataItem("AccountTypeCash")))
                    .AddParameter("@Rollup", SqlDbType.Int, 16, u.OverrideBlank(dataItem("Rollup"), 0))
                    .AddParameter("@ParentAccountKey", SqlDbType.Int, 16, u.DBValue(dataItem("ParentAccountKey")))
                    .AddParameter("@DisplayOrder", SqlDbType.Int, 16, u.OverrideBlank(dataItem("DisplayOrder"), 0))
                    .AddParameter("@DisplayLevel", SqlDbType.Int, 16, u.OverrideBlank(dataItem("DisplayLevel"), 0))
                    .AddParameter("@PayrollExpense", SqlDbType.Int, 16, u.OverrideBlank(dataItem("PayrollExpense"), 0))
                    .AddParameter("@FacilityExpense", SqlDbType.Int, 16, u.OverrideBlank(dataItem("FacilityExpense"), 0))
                    .AddParameter("@LaborIncome", SqlDbType.Int, 16, u.OverrideBlank(dataItem("LaborIncome"), 0))
                    .AddParameter("@NoJournalEntries", SqlDbType.Int, 16, u.OverrideBlank(dataItem("NoJournalEntries"), 0))
                    .AddParameter("@BankAccountNumber", SqlDbType.VarChar, 50, u.DBValue(dataItem("BankAccountNumber")))
                    .AddParameter("@NextCheckNumber", SqlDbType.BigInt, 16, u.DBValue(dataItem("NextCheckNumber")))
                    .AddParameter("@DefaultCheckFormatKey", SqlDbType.Int, 16, u.DBValue(dataItem("DefaultCheckFormatKey")))
                    .AddParameter("@MultiCompanyPayments", SqlDbType.Int, 16, u.OverrideBlank(dataItem("MultiCompanyPayments"), 0))
                    .AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(dataItem("CurrencyID")))
                    ' VendorKey goes through DBValue with 0 as a second argument, unlike the other
                    ' nullable keys.
                    .AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(dataItem("VendorKey"), 0))
                    .AddParameter("@FIName", SqlDbType.VarChar, 100, u.DBValue(dataItem("FIName")))
                    .AddParameter("@FIID", SqlDbType.VarChar, 50, u.DBValue(dataItem("FIID")))
                    .AddParameter("@FIOrg", SqlDbType.VarChar, 50, u.DBValue(dataItem("FIOrg")))
                    .AddParameter("@FIUrl", SqlDbType.VarChar, 100, u.DBValue(dataItem("FIUrl")))
                    .AddParameter("@DefaultCCGLCompanyKey", SqlDbType.Int, 16, u.DBValue(dataItem("DefaultCCGLCompanyKey")))
                    .AddParameter("@CreditCardNumber", SqlDbType.VarChar, 100, u.DBValue(ccNumber))
                    .AddParameter("@CreditCardLogin", SqlDbType.VarChar, 1000, u.DBValue(ccLogin))
                    .AddParameter("@CreditCardPassword", SqlDbType.VarChar, 1000, u.DBValue(ccPassword))
                    .AddParameter("@CCType", u.DBValue(u.OverrideBlank(dataItem("CCType"))))
                    ' CC expiry month and year fall back to 0 before DBValue is given 0 as its
                    ' second argument.
                    .AddParameter("@CCExpMonth", u.DBValue(u.OverrideBlank(dataItem("CCExpMonth"), 0), 0))
                    .AddParameter("@CCExpYear", u.DBValue(u.OverrideBlank(dataItem("CCExpYear"), 0), 0))
                    .AddParameter("@RestrictToGLCompany", SqlDbType.Int, 16, u.OverrideBlank(dataItem("RestrictToGLCompany"), 0))
                    .AddParameter("@Action", SqlDbType.Int, 16, action)
                    .AddParameter("@PerformUpdate", SqlDbType.Int, 16, 0)
                    .AddParameter("@ManualCCNumber", u.DBValue(manualCCNumber))
                    .AddParameter("@ManualCCExpMonth", u.DBValue(u.OverrideBlank(dataItem("ManualCCExpMonth"), 0)))
                    .AddParameter("@ManualCCExpYear", u.DBValue(u.OverrideBlank(dataItem("ManualCCExpYear"), 0)))
                    .AddParameter("@ManualCCV", u.DBValue(manualCCV))
                    .AddParameter("@CCDeliveryOption", u.OverrideBlank(dataItem("CCDeliveryOption"), 0))
                    .AddParameter("@VCardUserID", u.DBValue(vCardUserID))
                    .AddParameter("@VCardPW", u.DBValue(vCardPW))
                    .AddParameter("@RevalueCurrency", u.OverrideBlank(dataItem("RevalueCurrency"), 0))
                    .ExecNonQuery("sptGLAccountUpdateMultiple")

                    Return (1)

                End With
            Catch ex As Exception
                appendError(ex.Message, "", dataItem("GLAccountKey"))
                Return (-1)
            End Try
        End Function

        ''' <summary>
        ''' Tests an account's OFX settings by requesting today's statement: a type 10 account
        ''' requests a checking-account bank statement and a type 23 account a card statement. The
        ''' stored row is loaded when GLAccountKey is positive, and a '*' in the entry's card
        ''' number, login or password is replaced by the decrypted stored value. Missing inputs are
        ''' all reported together with 'otherErrors' set to 'ccValidation'; an exception writes the
        ''' OFX data to a file under report_files and returns its relative path as 'errorPage'.
        ''' </summary>
        Public Function testConnection(ByVal request As ASObject) As ASObject
            If Not (initRequest(request, True)) Then Return (response)
            Dim sql As String
            Dim acctRow As DataRow = Nothing
            Dim doReturn As Boolean = False
            Dim entry As ASObject = CType(parms("entry"), ASObject)
            Dim ccNumber As String = u.OverrideNull(entry("CreditCardNumber"))
            Dim ccLogin As String = u.OverrideNull(entry("CreditCardLogin"))
            Dim ccPassword As String = u.OverrideNull(entry("CreditCardPassword"))
            Dim glKey As Long = u.OverrideNull(entry("GLAccountKey"), 0)

            Dim accountNumber As String = ""
            Dim routingNumber As String = ""
            Dim accountType As Integer = 0

            Dim fiProfile As nsoftware.InEBank.Fiprofile = Nothing
            Dim bankStatement As nsoftware.InEBank.Bankstatement = Nothing
            Dim ccStatement As nsoftware.InEBank.Ccstatement = Nothing

            Try
                If (glKey > 0) Then
                    ' Account type, bank account number and routing number come only from the
                    ' stored row, never from the entry, so unsaved edits to those fields are not
                    ' tested.
                    sql = "Select * From tGLAccount (nolock) Where GLAccountKey = " & glKey & " And CompanyKey = " & companyKey
                    d.RemoveParameters()
                    acctRow = d.ExecuteDataRow(CommandType.Text, sql)

                    'The routing number is split off of the account number with a ';' delimiter.
                    Dim acctNums() As String = u.OverrideNull(acctRow("BankAccountNumber")).Split(";")
                    If acctNums.Length > 0 Then accountNumber = acctNums(0)
                    If acctNums.Length > 1 Then routingNumber = acctNums(1)

                    accountType = CType(u.OverrideNull(acctRow("AccountType"), 0), Integer)
                End If

                ' All checks run before deciding, so one call reports every missing field at once
                ' instead of only the first one.
                If Not (u.OverrideNull(entry("FIOrg")).Length > 0) Then
                    appendError("Invalid Financial Institution.")
                    doReturn = True
                End If

                ' A card number is required only for type 23, but a masked number is swapped for
                ' the stored one for any type.
                If (accountType = 23 And ccNumber.Length = 0) Then
                    appendError("Missing Credit Card Number.")
                    doReturn = True
                Else
                    If ccNumber.IndexOf("*") >= 0 Then
                        ccNumber = u.Decrypt(u.OverrideBlank(acctRow("CreditCardNumber")), True)
                    End If
                End If

                If (accountType = 10 And accountNumber.Length = 0) Then
                    appendError("Missing Bank Account #")
                    doReturn = True
                End If

                If (accountType = 10 And routingNumber.Length = 0) Then
                    appendError("Missing Routing #")
                    doReturn = True
                End If

                ' Login and password are required for every account type.
                If (ccLogin.Length = 0) Then
                    appendError("Missing Login.")
                    doReturn = True
                Else
                    If ccLogin.IndexOf("*") >= 0 Then
                        ccLogin = u.Decrypt(u.OverrideBlank(acctRow("CreditCardLogin")), True)
                    End If
                End If

                If (ccPassword.Length = 0) Then
                    appendError("Missing Password.")
                    doReturn = True
                Else
                    If ccPassword.IndexOf("*") >= 0 Then
                        ccPassword = u.Decrypt(u.OverrideBlank(acctRow("CreditCardPassword")), True)
                    End If
                End If

                ' With accountType still 0, as when no saved account was given, the checks can
                ' still pass and the call ends with 'Unsupported Account Type'.
                If doReturn = False Then
                    Select Case accountType
                        Case 10
                            bankStatement = New nsoftware.InEBank.Bankstatement
                            bankStatement.RuntimeLicense = "YOUR_INEBANK_RUNTIME_LICENSE"
                            ' The bank and card requests use the same OFX application settings and
                            ' date format, and both ask for a one-day range of today; a failing
                            ' GetStatement raises an exception that is handled below.
                            bankStatement.Config("OFXDateFormat=YYYYMMddHHmmss.xxx")
                            bankStatement.OFXAppId = "QWIN"
                            bankStatement.OFXAppVersion = "2300"
                            bankStatement.FIUrl = u.OverrideNull(entry("FIUrl"))
                            bankStatement.FIId = u.OverrideNull(entry("FIID"))
                            bankStatement.FIOrganization = u.OverrideNull(entry("FIOrg"))
                            bankStatement.BankId = routingNumber
                            bankStatement.AccountId = accountNumber
                            bankStatement.AccountType = nsoftware.InEBank.BankstatementAccountTypes.batChecking
                            bankStatement.OFXUser = ccLogin
                            bankStatement.OFXPassword = ccPassword
                            bankStatement.StartDate = CType(Date.Today, String)
                            bankStatement.EndDate = CType(Date.Today, String)
                            bankStatement.GetStatement()
                        Case 23
                            ccStatement = New nsoftware.InEBank.Ccstatement
                            ccStatement.RuntimeLicense = "YOUR_INEBANK_RUNTIME_LICENSE"
                            ccStatement.Config("OFXDateFormat=YYYYMMddHHmmss.xxx")
                            ccStatement.OFXAppId = "QWIN"
                            ccStatement.OFXAppVersion = "2300"
                            ccStatement.FIUrl = u.OverrideNull(entry("FIUrl"))
                            ccStatement.FIId = u.OverrideNull(entry("FIID"))
                            ccStatement.FIOrganization = u.OverrideNull(entry("FIOrg"))
                            ccStatement.CardNumber = ccNumber
                            ccStatement.OFXUser = ccLogin
                            ccStatement.OFXPassword = ccPassword
                            ccStatement.StartDate = CType(Date.Today, String)
                            ccStatement.EndDate = CType(Date.Today, String)
                            ccStatement.GetStatement()
                        Case Else
                            appendError("Unsupported Account Type")
                    End Select
                Else
                    ' Validation failures return without contacting the institution, and this flag
                    ' lets the client tell them apart from a failed connection.
                    response.Add("otherErrors", "ccValidation")
                End If

            Catch ex As Exception
                ' The file name comes from UniqueName given the company key. The OFX data of
                ' whichever request was made is written as .html under report_files, and an error
                ' while writing is ignored so the original exception message is still reported.
                Dim fileName As String = CType(u.UniqueName(companyKey.ToString()), String)
                Try
                    If accountType = 23 Then
                        ccStatement.WriteOFXDataFile(u.EndsWith(HttpContext.Current.Server.MapPath("report_files"), "\") & fileName & ".html")
                    End If
                    If accountType = 10 Then
                        If Not (bankStatement Is Nothing) Then
                            bankStatement.WriteOFXDataFile(u.EndsWith(HttpContext.Current.Server.MapPath("report_files"), "\") & fileName & ".html")
                        Else
                            fiProfile.WriteOFXDataFile(u.EndsWith(HttpContext.Current.Server.MapPath("report_files"), "\") & fileName & ".html")
                        End If
                    End If
                Catch e As Exception

                End Try
                ' The first error carries the exception text and the second the relative path of
                ' the written file; the path is added even if writing the file failed.
                appendError(ex.Message, "exceptionMessage")
                appendError("report_files/" & fileName & ".html", "errorPage")
            End Try

            Return (setResponse())

        End Function

    End Class
End Namespace
