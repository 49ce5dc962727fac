' Saves general-ledger account setup sent as remoting requests, and both public functions first
' require the adminsetup_GLSettings right. updateDataMultiple creates SQL Server temp tables on a
' connection it keeps open, fills them with the posted account, user, GL company and multi-company
' payment rows, and runs sptGLAccountUpdateMultiplePlat. It then reads #glaccount again on that
' same connection, either to return a map from old to new account keys and write audit events, or
' to report each failing row. Because # tables exist only for their session, the create, fill,
' procedure and read steps must all share one connection and run in that order. updateGLAccount
' instead passes the posted lines to updateDM, which calls back into the per-line update and
' delete handlers.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports System.Data.SqlClient

Namespace WJAPP.Modules.Admin
Partial Public Class GL
    Inherits RemoteObjectHandler
    Implements IValidation

    Public Function updateDataMultiple(ByVal request As ASObject) As ASObject
        ' When InitRequest fails, the response it has already prepared goes back unchanged and no
        ' database work is done.
        If Not InitRequest(request, True, False) Then Return response

        If Not hasRight("adminsetup_GLSettings", True) Then
            Return setResponseAccessDenied()
        End If

        ' Holds the procedure's return value, which picks the outcome below: 1 means success, -1
        ' means row errors recorded in #glaccount, and any other value gives the generic error
        ' code.
        Dim ret As Integer
        Dim createTableSQL As String = ""
        Dim sql As String = ""
        Dim i As Long
        ' Each collection comes straight from the request parameters and is Nothing when the
        ' client did not send it.
        Dim users As Array = parms("users")
        Dim insertedItems As Array = parms("insertedItems")
        Dim updatedItems As Array = parms("updatedItems")
        Dim deletedItems As Array = parms("deletedItems")
        Dim multiCompanyPayments As Array = parms("multiCompanyPayments")
        Dim glCompanies As Array = parms("glCompanies")
        Dim errString As String = ""
        Dim updatedAccounts As Array = parms("updatedAccounts")
        Dim originalList As Object = parms("originalList")
        Dim changedGLAccountAccrual As Boolean = False
        Dim changedGLAccountCash As Boolean = False
        Dim changedGLAccount As Boolean = False
        Dim c As String() = {}

        ' A missing users list becomes an empty array so the For Each further down runs zero times
        ' instead of failing on Nothing.
        If users Is Nothing Then users = c

        ' Besides the account fields, #glaccount has working columns (Action, UpdateFlag,
        ' HasTransactions, ErrNum, ErrDesc, OldGLAccountKey and others) that the rest of this
        ' method reads back after the procedure runs.
        createTableSQL = "create table #glaccount ( "
        createTableSQL &= "GLAccountKey int null "
        createTableSQL &= ",AccountNumber varchar(100) null "
        createTableSQL &= ",AccountName nvarchar(200) null "
        createTableSQL &= ",Description nvarchar(500) null "
        createTableSQL &= ",Active int null "
        createTableSQL &= ",AccountType int null "
        createTableSQL &= ",AccountTypeCash int null "
        createTableSQL &= ",EBITDAAccount int null "
        createTableSQL &= ",[Rollup] int null "
        createTableSQL &= ",ParentAccountKey int null "
        createTableSQL &= ",DisplayOrder int null "
        createTableSQL &= ",DisplayLevel int null "
        createTableSQL &= ",PayrollExpense int null "
        createTableSQL &= ",FacilityExpense int null "
        createTableSQL &= ",LaborIncome int null "
        createTableSQL &= ",NoJournalEntries tinyint null "
        createTableSQL &= ",BankAccountNumber varchar(50) null "
        createTableSQL &= ",NextCheckNumber bigint null "
        createTableSQL &= ",DefaultCheckFormatKey int null "
        createTableSQL &= ",MultiCompanyPayments tinyint null "
        createTableSQL &= ",CurrencyID varchar(10) null "
        createTableSQL &= ",RevalueCurrency tinyint null "
        createTableSQL &= ",ACHEnabled tinyint null "
        createTableSQL &= ",ACHID varchar(10) null "
        createTableSQL &= ",BankRoutingNumber varchar(9) null "
        createTableSQL &= ",ACHAllCaps tinyint null "
        createTableSQL &= ",ACHUnbalanced tinyint null "
        createTableSQL &= ",ACHStandardFileName tinyint null "
        createTableSQL &= ",ACHUseCompanyIDAsOrigin tinyint NULL "
        createTableSQL &= ",ACHLeftAlignIDNumbers tinyint NULL "
        createTableSQL &= ",ACHDoNotUseFileReference tinyint NULL "
        createTableSQL &= ",ACHAlternateFileOriginID varchar(10) NULL "
        createTableSQL &= ",ACHSaturdayBusiness tinyint NULL "
        createTableSQL &= ",ACHCompanyDiscretionaryData varchar(20) NULL "
        createTableSQL &= ",ACHExtendedOptions varchar(max) NULL "
        createTableSQL &= ",AlternatePayerName varchar(200) NULL "
        createTableSQL &= ",VendorKey int null"
        createTableSQL &= ",FIName varchar(100) null "
        createTableSQL &= ",FIID varchar(50) null "
        createTableSQL &= ",FIOrg varchar(50) null "
        createTableSQL &= ",FIUrl varchar(100) null "
        createTableSQL &= ",DefaultCCGLCompanyKey int null "
        createTableSQL &= ",CreditCardNumber varchar(100) null "
        createTableSQL &= ",CreditCardLogin varchar(1000) null "
        createTableSQL &= ",CreditCardPassword varchar(1000) null "
        createTableSQL &= ",RestrictToGLCompany tinyint null "
        createTableSQL &= ",Action int null "
        createTableSQL &= ",UpdateFlag int null "
        createTableSQL &= ",HasTransactions int null "
        createTableSQL &= ",TransType varchar(1000) null "
        createTableSQL &= ",ErrNum int null "
        createTableSQL &= ",ErrDesc varchar(200) null "
        createTableSQL &= ",OldParentAccountKey int null "
        createTableSQL &= ",OldGLAccountKey int null "
        createTableSQL &= ",CurrentType int null "
        createTableSQL &= ",CurrentRollup int null "
        createTableSQL &= ",CCType varchar(50) null "
        createTableSQL &= ",CCExpMonth tinyint null "
        createTableSQL &= ",CCExpYear smallint null "
        createTableSQL &= ",ManualCCNumber varchar(100) null"
        createTableSQL &= ",ManualCCExpMonth tinyint null"
        createTableSQL &= ",ManualCCExpYear smallint null"
        createTableSQL &= ",ManualCCV varchar(50) null"
        createTableSQL &= ",CCDeliveryOption smallint null"
        createTableSQL &= ",VCardUserID varchar(500) null"
        createTableSQL &= ",VCardPW varchar(500) null"
        createTableSQL &= ",ExcludeOnTodayAccounting tinyint null"
        createTableSQL &= ") "

        sql &= createTableSQL

        ' Turning auto-close off keeps one connection open, so the temp tables created here are
        ' still visible to the inserts, the stored procedure and the final selects.
        db.AutoCloseConnection = False
        db.RemoveParameters(False)
        Try
            ' Each failed table creation adds an error, switches auto-close back on and returns
            ' early, so no later step runs against a partial set of tables.
            db.ExecNonQuery(CommandType.Text, createTableSQL, True)
        Catch ex As Exception
            appendError("The GL accounts could not be updated, a table creation failed", "row", "", "")
            db.AutoCloseConnection = True
            Return response
        End Try

        createTableSQL = "create table #users (GLAccountKey int null, UserKey int null) "
        sql &= createTableSQL
        Try
            db.ExecNonQuery(CommandType.Text, createTableSQL, True)
        Catch ex As Exception
            appendError("The GL accounts could not be updated, the table creation for the users failed.", "row", "", "")
            db.AutoCloseConnection = True
            Return response
        End Try

        createTableSQL = "create table #glcompanies (GLAccountKey int null, GLCompanyKey int null) "
        sql &= createTableSQL
        Try
            db.ExecNonQuery(CommandType.Text, createTableSQL, True)
        Catch ex As Exception
            appendError("The GL accounts could not be updated, the table creation for the users failed.", "row", "", "")
            db.AutoCloseConnection = True
            Return response
        End Try

        createTableSQL = "create table #multicompanypayments (CompanyKey int null, GLAccountKey int null, NextCheckNumber BIGINT null, DefaultCheckFormatKey int null, GLCompanyKey int null) "
        sql &= createTableSQL
        Try
            db.ExecNonQuery(CommandType.Text, createTableSQL, True)
        Catch ex As Exception
            appendError("The GL accounts could not be updated, the table creation for the multi company payments failed.", "row", "", "")
            db.AutoCloseConnection = True
            Return response
        End Try

        If insertedItems IsNot Nothing Then
            For i = 0 To insertedItems.Length - 1
                ' The first argument is an action code: 1 for inserted items, 2 for updated items
                ' and 3 for deleted items. Later, Action=1 in #glaccount is what marks a row as
                ' newly inserted.
                updateDataMultipleInsertTemp(1, insertedItems(i))
            Next
        End If

        If updatedItems IsNot Nothing Then
            For i = 0 To updatedItems.Length - 1
                updateDataMultipleInsertTemp(2, updatedItems(i))
            Next
        End If

        If deletedItems IsNot Nothing Then
            For i = 0 To deletedItems.Length - 1
                updateDataMultipleInsertTemp(3, deletedItems(i))
            Next
        End If

        ' Each user link becomes one parameterised insert into #users. RemoveParameters runs
        ' before every row so no parameters are left over from the previous row.
        For Each user As Object In users
            createTableSQL = "insert #users(GLAccountKey, UserKey)"
            createTableSQL &= " values(@GLAccountKey"
            createTableSQL &= ", @UserKey"
            createTableSQL &= ") "
            db.RemoveParameters(False)
            db.AddParameter("@GLAccountKey", SqlDbType.Int, 16, util.OverrideBlank(user("GLAccountKey"), 0, ""), 0, 0)
            db.AddParameter("@UserKey", SqlDbType.Int, 16, util.OverrideBlank(user("UserKey"), 0, ""), 0, 0)
            db.ExecNonQuery(CommandType.Text, createTableSQL, True)
        Next

        ' Each pair of GL account and GL company keys becomes one row in #glcompanies.
        For Each glCompany In glCompanies
            createTableSQL = "insert #glcompanies(GLAccountKey, GLCompanyKey)"
            createTableSQL &= " values(@GLAccountKey"
            createTableSQL &= ", @GLCompanyKey"
            createTableSQL &= ") "
            db.RemoveParameters(False)
            db.AddParameter("@GLAccountKey", SqlDbType.Int, 16, util.OverrideBlank(glCompany("GLAccountKey"), 0, ""), 0, 0)
            db.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, util.OverrideBlank(glCompany("GLCompanyKey"), 0, ""), 0, 0)
            db.ExecNonQuery(CommandType.Text, createTableSQL, True)
        Next

        For Each multiCompanyPayment In multiCompanyPayments
            createTableSQL = "insert #multicompanypayments(CompanyKey, GLAccountKey, NextCheckNumber, DefaultCheckFormatKey, GLCompanyKey)"
            createTableSQL &= " values(@CompanyKey"
            createTableSQL &= ", @GLAccountKey"
            createTableSQL &= ", @NextCheckNumber"
            createTableSQL &= ", @DefaultCheckFormatKey"
            createTableSQL &= ", @GLCompanyKey"
            createTableSQL &= ") "
            db.RemoveParameters(False)
            ' CompanyKey is the request's current company for every row, not a value taken from
            ' the posted item.
            db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
            db.AddParameter("@GLAccountKey", SqlDbType.Int, 16, util.OverrideBlank(multiCompanyPayment("GLAccountKey"), 0, ""), 0, 0)
            db.AddParameter("@NextCheckNumber", SqlDbType.BigInt, 16, util.OverrideBlank(multiCompanyPayment("NextCheckNumber"), 0, ""), 0, 0)
            ' A zero or blank default check format is stored as NULL rather than 0. For example,
            ' an item with DefaultCheckFormatKey 0 inserts DBNull, while 7 inserts 7.
            If util.OverrideBlank(multiCompanyPayment("DefaultCheckFormatKey"), 0, "") = 0 Then
                db.AddParameter("@DefaultCheckFormatKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
            Else
                db.AddParameter("@DefaultCheckFormatKey", SqlDbType.Int, 16, util.OverrideBlank(multiCompanyPayment("DefaultCheckFormatKey"), 0, ""), 0, 0)
            End If
            db.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, util.OverrideBlank(multiCompanyPayment("GLCompanyKey"), 0, ""), 0, 0)
            db.ExecNonQuery(CommandType.Text, createTableSQL, True)
        Next

        'execute the save process
        Try
            db.RemoveParameters(False)
            ' PerformUpdate is passed as 1. Apart from CompanyKey, every input the procedure gets
            ' comes from the temp tables filled above.
            db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
            db.AddParameter("@PerformUpdate", SqlDbType.Int, 16, 1, 0, 0)
            db.ExecNonQuery("sptGLAccountUpdateMultiplePlat")
            ' The stored procedure's return value, taken from db.ReturnValue, decides which branch
            ' handles the response below.
            ret = db.ReturnValue
        Catch ex As Exception
            ' The exception text goes back to the caller as the error, and the connection is
            ' released by restoring auto-close.
            appendError(ex.Message, "row", "", "")
            db.AutoCloseConnection = True
            Return response
        End Try

        If ret = 1 Then
            'success

            'set the new GLAccountKeys
            sql = "select OldGLAccountKey as OldKey, GLAccountKey as NewKey from #glaccount where Action=1"
            db.RemoveParameters(False)
            ' Rows with Action=1 are the inserts. Pairing OldGLAccountKey with GLAccountKey lets
            ' the client replace the keys it sent with the keys the database assigned, and the
            ' table is returned as keyMap.
            Dim dt As DataTable = db.ExecuteDataTable(CommandType.Text, sql)
            data.Add("keyMap", dt)

            ' Audit logging: each updated account is compared with every entry of originalList by
            ' GLAccountKey, so the work grows with the product of the two list sizes, and an
            ' account with no original match is not logged.
            If updatedAccounts IsNot Nothing Then
                For i = 0 To updatedAccounts.Length - 1
                    For j As Object = 0 To originalList.Length - 1
                        If updatedAccounts(i)("GLAccountKey") = originalList(j)("GLAccountKey") Then
                            'this one needs to be updated
                            changedGLAccountAccrual = False
                            changedGLAccountCash = False
                            ' For example, if AccountType goes from 1 to 2 and AccountTypeCash is
                            ' unchanged, exactly one accrual-type event is logged and the generic
                            ' event is skipped. If both types change, two events are logged.
                            If updatedAccounts(i)("AccountType") <> originalList(j)("AccountType") Then
                                changedGLAccountAccrual = True
                                errString = "GL Account Type (Accrual)  Changed for Account Number: " & originalList(j)("AccountNumber").ToString & " from " & originalList(j)("AccountTypeDesc") & " to " & updatedAccounts(i)("AccountTypeDesc")
                                contextsec.LogEvent(companyKey, userKey, "GL Account Setup", 0, "Account Updated", 0, errString, originalList(j)("AccountNumber").ToString, "", 0)
                            End If
                            If updatedAccounts(i)("AccountTypeCash") <> originalList(j)("AccountTypeCash") Then
                                changedGLAccountCash = True
                                errString = "GL Account Type (Cash) Changed for Account Number: " & originalList(j)("AccountNumber").ToString & " from " & originalList(j)("AccountTypeCashDesc") & " to " & updatedAccounts(i)("AccountTypeCashDesc")
                                contextsec.LogEvent(companyKey, userKey, "GL Account Setup", 0, "Account Updated", 0, errString, originalList(j)("AccountNumber").ToString, "", 0)
                            End If

                            ' The generic "was updated" event is logged only when neither type
                            ' changed, so every matched account gets at least one audit entry.
                            If Not changedGLAccountAccrual And Not changedGLAccountCash Then
                                errString = "GL Account: " & originalList(j)("AccountNumber") & " was updated."
                                contextsec.LogEvent(companyKey, userKey, "GL Account Setup", 0, "Account Updated", 0, errString, originalList(j)("AccountNumber").ToString, "", 0)
                            End If
                        End If
                    Next
                Next
            End If

        ElseIf ret = -1 Then
            'get the error data
            sql = "Select GLAccountKey, ErrDesc, ErrNum from #glaccount where ErrDesc Is Not null order by AccountNumber "
            db.RemoveParameters(False)
            ' Error rows are the ones where ErrDesc is not null, read in AccountNumber order so
            ' the errors come out in the same order as the accounts.
            Dim dt As DataTable = db.ExecuteDataTable(CommandType.Text, sql)
            For Each dr As DataRow In dt.Rows
                ' ErrNum is passed as the message and GLAccountKey as the row key, which lets the
                ' client mark each failing account separately.
                appendError(dr("ErrNum").ToString, "row", dr("GLAccountKey"), "glAccountUpdateMulti")
            Next
        Else
            ' Any return value other than 1 or -1 is reported as the single generic error code
            ' "-100".
            appendError("-100", "row", "", "")
        End If

        ' Every path that reaches the end restores auto-close, so the held connection is released
        ' along with the temp tables of its session.
        db.AutoCloseConnection = True
        Return response
    End Function

    ''' <summary>
    ''' Saves accounts one line at a time: updateDM is given the lines keyed on GLAccountKey,
    ''' updateGLAccountLine for both inserts and updates, and deleteGLAccountLine for deletes, and
    ''' its result is returned as keyMap.
    ''' </summary>
    Public Function updateGLAccount(ByVal request As ASObject) As ASObject
        If Not InitRequest(request, True, False) Then Return response

        If Not hasRight("adminsetup_GLSettings", True) Then
            Return setResponseAccessDenied()
        End If

        response("keyMap") = updateDM(parms("lines"), "lines", "GLAccountKey", New DataManager.UpdateMethodCall(AddressOf updateGLAccountLine), New DataManager.UpdateMethodCall(AddressOf updateGLAccountLine), New DataManager.DeleteMethodCall(AddressOf deleteGLAccountLine))

        ' setResponse builds the reply from the response object, which already holds keyMap and
        ' any errors that updateDM added.
        Return setResponse()
    End Function

End Class
End Namespace
