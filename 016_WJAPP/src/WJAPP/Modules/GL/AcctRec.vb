' Serves the client's account reconciliation screens: listing, loading, saving, finalizing,
' reopening and deleting reconciliations, and importing bank statement files to compare with
' ledger activity. Most public methods follow the same path: initRequest, a right or record access
' check, stored procedure calls through the shared d parameter list, then setResponse with results
' placed in data or added as named tables. Ledger increases and decreases come from list
' procedures, and decreases can have ACH payments folded into one row per batch.
' updateAcctRecDetail later expands such a row back into its individual payments through its
' Reference and getACHTransactions. Bank imports parse OFX, CSV or fixed-width files using the
' column layout in FIData, store that layout on the GL account as a pipe-delimited string, and
' split the lines into bank increase and decrease tables.
Imports GALTEVIO.Framework
Imports MELVOTRO
Imports MELVOTRO.Files
Imports MELVOTRO.Notifications
Imports MELVOTRO.Vendors
Imports System.IO
Imports System.IO.Compression
Imports nsoftware.InEBank
Imports nsoftware.IPWorksSSL

Namespace WJAPP.Modules.GL
    ''' <summary>
    ''' Relies on members inherited from RemoteObjectHandler: parms carries request input, data and
    ''' addTable carry output, and d runs the database calls. Each query starts with
    ''' RemoveParameters so parameters from an earlier call on d are not sent again.
    ''' </summary>
    Public Class AcctRec
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        ''' <summary>
        ''' Returns every reconciliation visible to the current company and user as the "list"
        ''' table, plus setup lookups on the first load.
        ''' </summary>
        Public Function loadList(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            If Not hasRight("gl_accountrecs", True) Then Return setResponseAccessDenied()

            ' Setup lookups and the UseGLCompany and RequireGLCompany preferences are packaged
            ' only when loaded("loaded") is false, so later refreshes send just the list.
            If Not loaded("loaded") Then
                'Define fields for lists to be sent to client
                Dim LookupFields As String = "acctRecList_GLAcctKey,acctRecList_GLAcctName,acctRecList_GLAcctID,acctRecList_GLCompanyKey,acctRecList_GLCompanyName"

                'Get other data (Setup)
                packageSetup(data, LookupFields, "gl_accountrecs", "UseGLCompany,RequireGLCompany", "", "")

            End If

            'Get List
            d.RemoveParameters(False)
            ' The list procedure is filtered by both company and user.
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            dt = d.ExecuteDataTable("sptGLAccountRecGetList")
            addTable(dt, "list", "")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Loads one reconciliation for editing: the header row as "acctRec", the ledger balance at
        ''' its end date, and the increase and decrease tables. It also writes an app history entry.
        ''' </summary>
        Public Function loadEdit(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            ' A blank or missing key becomes 0 before the access check.
            Dim GLAccountRecKey As Long = u.OverrideBlank(parms("GLAccountRecKey"), 0, "")
            If Not checkAccess("tGLAccountRec", GLAccountRecKey, "gl_accountrecs", True, False, False, "") Then Return setResponseAccessDenied() 'check access and lock record

            If Not loaded("loaded") Then
                'Define the fields for lookups and child lists
                Dim LookupFields As String = ""
                Dim ChildFields As String = "gl_accountrecs,adminUserSettings"
                Dim SetupFields As String = "UseGLCompany,RequireGLCompany"
                Dim PrimaryKey As String = "acctRec"

                ' PrimaryKey "acctRec" names the data entry that the header row is stored under
                ' below.
                packageSetup(data, LookupFields, ChildFields, SetupFields, PrimaryKey, "")
                WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
            End If
            d.RemoveParameters(False)
            d.AddParameter("@GLAccountRecKey", GLAccountRecKey, 0, 0)
            ' The row read here supplies the balance inputs and the history description further
            ' down.
            Dim PrimaryRow As datarow = d.executeDataRow("sptGLAccountRecGet")
            data.Add("acctRec", u.getASObjectFromDataRow(PrimaryRow, False))
            webdavutils.initwebdav(companyKey, userKey, data, 0)

            ' Blank fields fall back before the balance query: account type 0, end date today, GL
            ' company -1 and account key 0. The balance is the TrialBalance value from
            ' getLedgerBalance.
            data.Add("ledgerBalance", getLedgerBalance(u.OverrideBlank(PrimaryRow("AccountType"), 0, ""), u.OverrideBlank(PrimaryRow("EndDate"), Today, ""), u.OverrideBlank(PrimaryRow("GLCompanyKey"), -1, ""), u.OverrideBlank(PrimaryRow("GLAccountKey"), 0, "")))
            ' Uses the same two lists as getAcctRecDetails, so both screens show identical rows.
            ' Decreases may already be consolidated into ACH batch rows.
            addTable(getIncreases(GLAccountRecKey, 0), "increases", "")
            addTable(getDecreases(GLAccountRecKey, 0), "decreases", "")

            ' The history text has the form "AccountNumber-AccountName: EndDate", with the date
            ' converted by u.ToLocalDate.
            f.logAppHistory(companyKey, userKey, "Account Reconciliation", "gl.acctRec.edit", GLAccountRecKey, u.OverrideBlank(PrimaryRow("AccountNumber")) & "-" & u.OverrideBlank(PrimaryRow("AccountName")) & ": " & u.ToLocalDate(u.OverrideBlank(PrimaryRow("EndDate")), -1), "", "i-accounting", False, "")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Prepares a new reconciliation. It needs only the gl_accountrecs right, because there is
        ''' no record to check yet, and returns account information for the account chosen on the
        ''' client.
        ''' </summary>
        Public Function loadAdd(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            If Not hasRight("gl_accountrecs", True) Then Return setResponseAccessDenied() 'check access

            If Not loaded("loaded") Then
                'Define the fields for lookups and child lists
                Dim LookupFields As String = ""
                Dim ChildFields As String = "gl_accountrecs"
                Dim SetupFields As String = "UseGLCompany,RequireGLCompany"
                Dim PrimaryKey As String = ""

                packageSetup(data, LookupFields, ChildFields, SetupFields, PrimaryKey, "")
            End If

            'Org parent record from parms and add it to the data package
            Dim PrimaryParms As com.TheSilentGroup.Fluorine.ASObject = parms("acctRec")
            ' No start date is passed, so getAcctInfo leaves @StartDate off and the procedure's
            ' own handling applies. A blank GL company becomes 0 here and may be replaced by -1
            ' inside getAcctInfo.
            Dim AcctInfo As DataRow = getAcctInfo(PrimaryParms("GLAccountKey"), Nothing, u.OverrideBlank(PrimaryParms("GLCompanyKey"), 0, ""))

            data.Add("acctInfo", u.getASObjectFromDataRow(AcctInfo, False))


            Return setResponse()
        End Function

        ''' <summary>
        ''' Reads reconciliation info for one GL account. StartDate is optional and is sent only
        ''' when given.
        ''' </summary>
        Private Function getAcctInfo(GLAccountKey As Long, Optional StartDate As Object = Nothing, Optional GLCompanyKey As Long = 0) As DataRow
            ' When the UseGLCompany preference is not 1, any GL company passed in is replaced with
            ' -1. For example, a caller passing 7 with the preference off still queries with -1.
            If u.OverrideBlank(Permissions.Pref("UseGLCompany"), 0, "") <> 1 Then
                GLCompanyKey = -1
            End If


            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@GLAccountKey", GLAccountKey, 0, 0)

            ' Leaving the parameter out, rather than sending a null, lets the stored procedure use
            ' its own default for @StartDate.
            If StartDate IsNot Nothing Then
                d.AddParameter("@StartDate", StartDate, 0, 0)
            End If

            d.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)


            Return d.ExecuteDataRow("sptGLAccountGetRecInfo")
        End Function

        ''' <summary>
        ''' Refreshes only the increase and decrease tables for a reconciliation, without reloading
        ''' the header or setup.
        ''' </summary>
        Public Function getAcctRecDetails(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim GLAccountRecKey As Long = u.OverrideBlank(parms("GLAccountRecKey"), 0, "")
            If Not checkAccess("tGLAccountRec", GLAccountRecKey, "gl_accountrecs", True, False, False, "") Then Return setResponseAccessDenied() 'check access and lock record

            addTable(getIncreases(GLAccountRecKey, 0), "increases", "")
            addTable(getDecreases(GLAccountRecKey, 0), "decreases", "")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the individual payments behind one consolidated ACH row. The client sends the
        ''' cash account and the reference shown on that row, such as "ACH-12".
        ''' </summary>
        Public Function getACHPaymentDetails(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim GLAccountRecKey As Long = u.OverrideBlank(parms("GLAccountRecKey"), 0, "")
            If Not checkAccess("tGLAccountRec", GLAccountRecKey, "gl_accountrecs", True, False, False, "") Then Return setResponseAccessDenied() 'check access and lock record

            ' CashAccountKey and CheckNumberPart are read straight from parms, with no blank
            ' handling before they reach the typed parameters.
            Dim ACHDetails As DataTable = getACHTransactions(parms("CashAccountKey"), parms("CheckNumberPart"))
            addTable(ACHDetails, "achDetails", "")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Looks up payments by cash account and check-number text. The same lookup is used when
        ''' saving cleared ACH batches, so a batch here matches the one that gets saved.
        ''' </summary>
        Private Function getACHTransactions(cashAccountKey As Long, checkNumberPart As String) As DataTable

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@CashAccountKey", cashAccountKey, 0, 0)
            d.AddParameter("@CheckNumberPart", checkNumberPart, 0, 0)
            Return d.ExecuteDataTable("sptPaymentGetByCheckNumber")

        End Function

        ''' <summary>
        ''' Lists ledger increases for a reconciliation. Both Show flags are always 1 here, so
        ''' uncleared items are requested both for completed reconciliations and for report use.
        ''' </summary>
        Private Function getIncreases(GLAccountRecKey As Long, Optional GLAccountKey As Long = 0) As DataTable

            ' The increase list gets a long command timeout of 1200.
            d.CommandTimeOut = 1200
            d.RemoveParameters(False)
            d.AddParameter("@GLAccountRecKey", GLAccountRecKey, 0, 0)
            d.AddParameter("@GLAccountKey", GLAccountKey, 0, 0)
            d.AddParameter("@ShowUnclearedOnCompleted", 1, 0, 0)
            d.AddParameter("@ShowUnclearedForReport", 1, 0, 0)

            Return d.ExecuteDataTable("sptGLAccountRecIncreaseList")

        End Function

        ''' <summary>
        ''' Lists ledger decreases with zero amounts removed. When the reconciliation has
        ''' AchAsSingleRow set, ACH rows of the same batch are merged into one row.
        ''' </summary>
        Private Function getDecreases(GLAccountRecKey As Long, Optional GLAccountKey As Long = 0) As DataTable

            'Get consolidate ACH-Transaction-Key value from acctrec table 
            d.RemoveParameters(False)
            d.AddParameter("@GLAccountRecKey", GLAccountRecKey, 0, 0)
            ' The header is read first only to get the AchAsSingleRow flag. A blank flag counts as
            ' False.
            Dim acctRec As DataRow = d.ExecuteDataRow("sptGLAccountRecGet")
            Dim isAchAsSingleRow As Boolean = u.OverrideBlank(acctRec("AchAsSingleRow"), False, "")

            'Get result set same as before. 
            d.RemoveParameters(False)
            d.AddParameter("@GLAccountRecKey", GLAccountRecKey, 0, 0)
            d.AddParameter("@GLAccountKey", GLAccountKey, 0, 0)
            d.AddParameter("@ShowUnclearedOnCompleted", 1, 0, 0)
            d.AddParameter("@ShowUnclearedForReport", 1, 0, 0)
            Dim dt As DataTable = d.ExecuteDataTable("sptGLAccountRecDecreaseList")

            Dim dv As DataView

            ' The RowFilter and ToTable produce a new table without zero-amount rows. For example,
            ' rows of 0, 12.50 and -3 keep only 12.50 and -3.
            dv = dt.DefaultView
            dv.RowFilter = "Amount <> 0"
            dt = dv.ToTable()

            ' Without consolidation, the filtered table is returned as it is.
            If Not isAchAsSingleRow Then
                Return dt
            End If

            'Consolidate ACH Transactions with same ACH-Transaction-Key value. 
            Dim results As DataTable = dt.Clone
            Dim firstRowInBatch As DataRow
            ' Sorting by Reference puts rows of the same ACH batch next to each other, so a batch
            ' can be closed as soon as a different reference appears.
            dt.DefaultView.Sort = "Reference"
            For Each drv As DataRowView In dt.DefaultView
                Dim dr As DataRow = drv.Row
                Dim reference As String = dr("Reference").ToString
                ' Only references longer than 3 characters that split on "-" into exactly 3 parts
                ' starting with "ACH" are batch candidates. For example, "ACH-12-1" splits into
                ' ACH, 12 and 1, while "CHK-100" has 2 parts and is imported as it is.
                If reference.Length > 3 Then
                    Dim object1 = reference.Split(New Char() {"-"c})
                    If object1.Length = 3 Then
                        If object1(0) = "ACH" Then
                            ' The first ACH row of a batch becomes the pending row, and its
                            ' Reference is shortened to the batch form, such as "ACH-12".
                            If IsNothing(firstRowInBatch) Then
                                firstRowInBatch = dr
                                firstRowInBatch("Reference") = object1(0) & "-" & object1(1)
                            Else
                                ' The pending row's Reference has already been shortened, so its
                                ' first two parts are compared with this row's ACH and batch
                                ' parts.
                                Dim object2() = firstRowInBatch("Reference").ToString.Split(New Char() {"-"c})
                                If object1(0) = object2(0) And object1(1) = object2(1) Then
                                    firstRowInBatch("Reference") = object1(0) & "-" & object1(1)
                                    ' A matching row adds its amount to the pending row, and the
                                    ' merged row is labelled "Multiple" and "ACHPayment". For
                                    ' example, ACH-12-1 at 10 and ACH-12-2 at 5 become one ACH-12
                                    ' row of 15. A batch with only one row keeps its own payee and
                                    ' entity.
                                    firstRowInBatch("Amount") = u.OverrideBlank(firstRowInBatch("Amount"), 0, "", 2) + u.OverrideBlank(dr("Amount"), 0, "", 2)
                                    firstRowInBatch("PayToName") = "Multiple"
                                    firstRowInBatch("Entity") = "ACHPayment"
                                Else
                                    ' A different batch closes the pending row into results, and
                                    ' this row starts the next batch.
                                    If Not IsNothing(firstRowInBatch) Then
                                        results.ImportRow(firstRowInBatch)
                                    End If
                                    firstRowInBatch = dr
                                    firstRowInBatch("Reference") = object1(0) & "-" & object1(1)
                                End If
                            End If
                        Else
                            ' A reference that is not an ACH batch flushes any pending batch
                            ' first, then this row is imported. addRows returns Nothing, which
                            ' clears the pending row.
                            firstRowInBatch = addRows(results, firstRowInBatch, dr)
                        End If
                    Else
                        firstRowInBatch = addRows(results, firstRowInBatch, dr)
                    End If
                Else
                    firstRowInBatch = addRows(results, firstRowInBatch, dr)
                End If

            Next

            ' The last batch is still pending when the loop ends, so it is imported here.
            If Not IsNothing(firstRowInBatch) Then
                results.ImportRow(firstRowInBatch)
            End If

            Return results

        End Function

        ''' <summary>
        ''' Imports the pending batch row, if there is one, and then the given row. It always
        ''' returns Nothing so that callers reset their pending batch.
        ''' </summary>
        Private Shared Function addRows(results As DataTable, firstRowInBatch As DataRow, dr As DataRow) As DataRow

            If Not IsNothing(firstRowInBatch) Then
                results.ImportRow(firstRowInBatch)
            End If

            results.ImportRow(dr)

            Return Nothing


        End Function

        ''' <summary>
        ''' Gets the account's balance as of EndDate for the given account type and GL company. A
        ''' blank TrialBalance gives 0.
        ''' </summary>
        Private Function getLedgerBalance(AcctType As Long, EndDate As Date, GLCompanyKey As Long, GLAccountKey As Long) As Double

            d.removeParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@AcctType", AcctType, 0, 0)
            d.AddParameter("@GLAccountKey", GLAccountKey, 0, 0)
            d.AddParameter("@EndDate", EndDate, 0, 0)
            d.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)

            Dim dt As DataRow = d.ExecuteDataRow("sptGLAccountGetBalanceData")

            Return u.OverrideBlank(dt("TrialBalance"), 0, "", 2)

        End Function

        ''' <summary>
        ''' Creates or updates a reconciliation header from parms("acctRec") and returns the saved
        ''' key in data as GLAccountRecKey. A key of 0 or less means a new record.
        ''' </summary>
        Public Function updateAcctRec(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim GLAccountRecKey As Long = u.OverrideBlank(parms("GLAccountRecKey"), 0, "")
            If Not checkAccess("tGLAccountRec", GLAccountRecKey, "gl_accountrecs", True, False, False, "") Then Return setResponseAccessDenied() 'check access and lock record

            Dim PrimaryParms As com.TheSilentGroup.Fluorine.ASObject = parms("acctRec")

            ' IsNew is taken before the save, because GLAccountRecKey is overwritten with the
            ' procedure's return value below.
            Dim IsNew As Boolean = IIf(GLAccountRecKey > 0, False, True)

            d.RemoveParameters(False)
            d.AddParameter("@GLAccountRecKey", GLAccountRecKey, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)

            d.AddParameter("@GLAccountKey", u.DBValue(PrimaryParms("GLAccountKey")), 0, 0)
            d.AddParameter("@StartDate", u.DBValue(PrimaryParms("StartDate")), 0, 0)
            d.AddParameter("@EndDate", u.DBValue(PrimaryParms("EndDate")), 0, 0)
            ' Blank start and end balances are sent as 0. The other fields go through u.DBValue.
            d.AddParameter("@StartBalance", u.OverrideBlank(PrimaryParms("StartBalance"), 0, "", 2), 0, 0)
            d.AddParameter("@EndBalance", u.OverrideBlank(PrimaryParms("EndBalance"), 0, "", 2), 0, 0)
            d.AddParameter("@OtherIncrease", u.DBValue(PrimaryParms("OtherIncrease")), 0, 0)
            d.AddParameter("@OtherDecrease", u.DBValue(PrimaryParms("OtherDecrease")), 0, 0)
            d.AddParameter("@Comments", u.DBValue(PrimaryParms("Comments")), 0, 0)
            d.AddParameter("@FilterStart", u.DBValue(PrimaryParms("FilterStart")), 0, 0)
            d.AddParameter("@FilterEnd", u.DBValue(PrimaryParms("FilterEnd")), 0, 0)
            d.AddParameter("@GLCompanyKey", u.DBValue(PrimaryParms("GLCompanyKey")), 0, 0)
            d.AddParameter("@OpeningRec", u.DBValue(PrimaryParms("OpeningRec")), 0, 0)
            d.AddParameter("@OpeningUncleared", u.DBValue(PrimaryParms("OpeningUncleared")), 0, 0)
            d.AddParameter("@OpeningCleared", u.DBValue(PrimaryParms("OpeningCleared")), 0, 0)
            d.AddParameter("@AchAsSingleRow", u.DBValue(PrimaryParms("AchAsSingleRow")), 0, 0)
            d.ExecNonQuery("sptGLAccountRecUpdate")

            ' The return value is the saved key when it is 0 or more. A negative value is an error
            ' code and is passed to appendError.
            GLAccountRecKey = d.ReturnValue

            If GLAccountRecKey < 0 Then
                appendError(GLAccountRecKey, "row", "", "")
            Else
                ' The event text has the form "AccountNumber-AccountName: StartDate was created"
                ' or "... was updated", built from the client's values rather than from a reread
                ' row.
                Dim RecentLookupResult As String = u.OverrideBlank(PrimaryParms("AccountNumber")) & "-" & u.OverrideBlank(PrimaryParms("AccountName")) & ": " & u.ToLocalDate(u.OverrideBlank(PrimaryParms("StartDate")), -1)
                Dim [Event] As String = IIf(IsNew, "Created", "Updated")
                'Create Event
                f.LogEvent(companyKey, userKey, "Account Reconciliation", GLAccountRecKey, [Event], 0, RecentLookupResult & " was " & [Event].ToLower, RecentLookupResult, "", 0)
            End If

            data.Add("GLAccountRecKey", GLAccountRecKey)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Saves which ledger transactions are cleared on a reconciliation, inside one database
        ''' transaction. It returns a keyMap with an entry for each item processed.
        ''' </summary>
        Public Function updateAcctRecDetail(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim GLAccountRecKey As Long = u.OverrideBlank(parms("GLAccountRecKey"), 0, "")
            If Not checkAccess("tGLAccountRec", GLAccountRecKey, "gl_accountrecs", True, False, False, "") Then Return setResponseAccessDenied() 'check access and lock record

            ' Each item carries TransactionKey, Type, SaveCleared, tagged, Entity and Reference.
            ' Items with a negative key also carry EntityKey and LedgerDirection.
            Dim Items As Array = parms("Items")
            Dim ProcessAll As Boolean = u.OverrideBlank(parms("ProcessAll"), False, "")
            Dim TransactionKey As Long
            Dim Type As String
            Dim SaveCleared As Byte
            Dim AllItems As Byte
            Dim KeyMap As New ArrayList
            Dim keyRow As com.TheSilentGroup.Fluorine.ASObject
            Dim IsACHPayment As Boolean
            Dim CashAccountKey As Long = u.OverrideBlank(parms("CashAccountKey"), 0, "")
            Dim ErrorOccured As Boolean

            ' The connection is kept open so that every call below runs in the same transaction.
            ' Each exit path must close it and set AutoCloseConnection back to True.
            d.AutoCloseConnection = False
            d.BeginTransaction()

            ' ProcessAll first removes every detail row of the reconciliation and then rebuilds
            ' from the items. Items are de-duplicated by TransactionKey, and the first occurrence
            ' wins.
            If ProcessAll Then
                Try
                    d.RemoveParameters(False)
                    d.AddParameter("@GLAccountRecKey", GLAccountRecKey, 0, 0)
                    d.ExecNonQuery("sptGLAccountRecDeleteDetail")

                    Dim newItemsList As New ArrayList
                    Dim distinctTransaction As New Hashtable
                    For Each Item As com.TheSilentGroup.Fluorine.ASObject In Items
                        If (Not distinctTransaction.ContainsKey(Item("TransactionKey"))) Then
                            newItemsList.Add(Item)
                            distinctTransaction.Add(Item("TransactionKey"), Nothing)
                        End If
                    Next

                    Items = newItemsList.ToArray

                Catch ex As Exception
                    appendError("There was a problem saving", "row", "", "")
                    d.RollbackTransaction()
                    d.CloseConnection()
                    d.AutoCloseConnection = True
                    Return setResponse()
                End Try
            End If

            For Each Item As com.TheSilentGroup.Fluorine.ASObject In Items
                Try
                    TransactionKey = Item("TransactionKey")
                    Type = Item("Type")
                    SaveCleared = Item("SaveCleared")
                    AllItems = u.OverrideBlank(Item("tagged"), 0, "")
                    ' ACH rows are the consolidated rows from getDecreases, with Entity set to
                    ' "ACHPayment".
                    IsACHPayment = If(Item("Entity") = "ACHPayment", True, False)

                    ' A negative key stands for a row with no transaction key yet. The key is
                    ' found in tTransaction by Entity and EntityKey, taking the credit side for
                    ' increases and the debit side otherwise. When no row is found, the negative
                    ' key is kept.
                    If TransactionKey < 0 Then
                        Dim FindTransactionKeySQL = "SELECT TransactionKey FROM tTransaction (nolock) WHERE " &
                                            "Entity = @Entity AND EntityKey = @EntityKey AND CompanyKey = " & companyKey

                        If ProcessAll And (Item("LedgerDirection") = "inc") Or (u.OverrideBlank(parms("LedgerDirection")) = "inc") Then ' or added on increases side
                            FindTransactionKeySQL = FindTransactionKeySQL & " AND Credit = 0"
                        Else
                            FindTransactionKeySQL = FindTransactionKeySQL & " AND Debit = 0"
                        End If

                        d.removeParameters(False)
                        d.addParameter("@Entity", u.OverrideBlank(Item("Entity")), 0, 0)
                        d.addParameter("@EntityKey", CLng(Item("EntityKey")), 0, 0)

                        Dim NewTransaction As DataRow = d.executeDataRow(System.Data.CommandType.Text, FindTransactionKeySQL)
                        If d.Populated Then
                            TransactionKey = NewTransaction("TransactionKey")
                        End If
                    End If

                    ' tagged=1 adds detail when the item was not already saved as cleared, or on
                    ' every tagged item under ProcessAll, because all details were removed above.
                    If (AllItems = 1) And (SaveCleared = 0 Or ProcessAll) Then

                        ' An ACH batch row is expanded: each payment found for its reference gets
                        ' its own detail row, keyed by that payment's TransactionKey.
                        If IsACHPayment Then

                            Dim checknumber As String = Item("Reference")
                            Dim achDetails As DataTable = getACHTransactions(CashAccountKey, checknumber)
                            For Each ACHDetail As DataRow In achDetails.Rows
                                d.RemoveParameters(False)
                                d.AddParameter("@GLAccountRecKey", GLAccountRecKey, 0, 0)
                                d.AddParameter("@Type", Type, 0, 0)
                                d.AddParameter("@Key", ACHDetail("TransactionKey"), 0, 0)
                                d.ExecNonQuery("sptGLAccountRecAddDetail")

                                ' A -1 return is reported against the item but neither rolls back
                                ' nor stops the loop. Only an exception does that.
                                If d.ReturnValue < 0 Then
                                    Select Case d.ReturnValue
                                        Case -1
                                            appendError("-1", "row", TransactionKey, "acctRec")
                                        Case Else
                                    End Select
                                End If
                            Next
                        Else

                            d.RemoveParameters(False)
                            d.AddParameter("@GLAccountRecKey", GLAccountRecKey, 0, 0)
                            d.AddParameter("@Type", Type, 0, 0)
                            d.AddParameter("@Key", TransactionKey, 0, 0)
                            d.ExecNonQuery("sptGLAccountRecAddDetail")

                            If d.ReturnValue < 0 Then
                                Select Case d.ReturnValue
                                    Case -1
                                        appendError("-1", "row", TransactionKey, "acctRec")
                                    Case Else
                                End Select
                            End If

                        End If

                    End If

                    ' Untagged items remove detail only when SaveCleared is 1. Under ProcessAll an
                    ' untagged item that was not saved needs nothing, since all its details are
                    ' already gone.
                    If (AllItems = 0) And ((SaveCleared = 1) Or ProcessAll) Then
                        If SaveCleared = 1 Then

                            ' Untagging an ACH batch row deletes the detail for every payment in
                            ' the batch.
                            If IsACHPayment Then

                                Dim checknumber As String = Item("Reference")
                                Dim achDetails As DataTable = getACHTransactions(CashAccountKey, checknumber)
                                For Each ACHDetail As DataRow In achDetails.Rows
                                    d.RemoveParameters(False)
                                    d.AddParameter("@GLAccountRecKey", GLAccountRecKey, 0, 0)
                                    d.AddParameter("@Type", Type, 0, 0)
                                    d.AddParameter("@TransactionKey", ACHDetail("TransactionKey"), 0, 0)
                                    d.ExecNonQuery("sptGLAccountRecDeleteDetail")
                                    If d.ReturnValue < 0 Then
                                        Select Case d.ReturnValue
                                            Case -1
                                                appendError("-1", "row", TransactionKey, "acctRec")
                                            Case Else
                                        End Select
                                    End If
                                Next
                            Else
                                d.RemoveParameters(False)
                                d.AddParameter("@GLAccountRecKey", GLAccountRecKey, 0, 0)
                                d.AddParameter("@Type", Type, 0, 0)
                                d.AddParameter("@TransactionKey", TransactionKey, 0, 0)
                                d.ExecNonQuery("sptGLAccountRecDeleteDetail")
                            End If

                        End If

                    End If

                    ' Both keys hold the transaction key this item used, after any lookup above.
                    keyRow = New com.TheSilentGroup.Fluorine.ASObject
                    keyRow("OldKey") = TransactionKey
                    keyRow("NewKey") = TransactionKey

                    KeyMap.Add(keyRow)

                Catch ex As Exception
                    ' An exception rolls back the whole save and stops the loop. ErrorOccured then
                    ' skips the commit, although keyMap still holds the items processed before the
                    ' failure.
                    appendError("There was a problem saving", "row", "", "")
                    ErrorOccured = True
                    d.RollbackTransaction()
                    Exit For
                End Try
            Next

            If Not ErrorOccured Then
                d.CommitTransaction()
            End If

            ' keyMap is written to response directly rather than to data.
            response("keyMap") = KeyMap.ToArray

            ' The connection was kept open for the transaction, so it is closed here and
            ' auto-close is turned back on.
            d.CloseConnection()
            d.AutoCloseConnection = True
            Return setResponse()
        End Function

        ''' <summary>
        ''' Finalizes a reconciliation and logs a "Finalized" event. Any exception, including one
        ''' from the event lookup, becomes an appendError message instead of failing the call.
        ''' </summary>
        Public Function finalizeRec(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim GLAccountRecKey As Long = u.OverrideBlank(parms("GLAccountRecKey"), 0, "")
            If Not checkAccess("tGLAccountRec", GLAccountRecKey, "gl_accountrecs", True, False, False, "") Then Return setResponseAccessDenied() 'check access and lock record

            Try
                d.removeParameters(False)
                d.addParameter("@GLAccountRecKey", GLAccountRecKey, 0, 0)
                d.execNonQuery("sptGLAccountRecFinalize")

                ' The header is reread after finalizing to build the "AccountNumber-AccountName:
                ' StartDate" event text.
                Dim GLAccountRecRow As DataRow = f.GetGLAccountRec(GLAccountRecKey)
                Dim RecentLookupResult As String = u.OverrideBlank(GLAccountRecRow("AccountNumber")) & "-" & u.OverrideBlank(GLAccountRecRow("AccountName")) & ": " & u.ToLocalDate(u.OverrideBlank(GLAccountRecRow("StartDate")), -1)
                'Create Event
                f.LogEvent(companyKey, userKey, "Account Reconciliation", GLAccountRecKey, "Finalized", 0, RecentLookupResult & " was finalized", RecentLookupResult, "", 0)

            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
            End Try

            Return setResponse()

        End Function

        ''' <summary>
        ''' Reopens a finalized reconciliation unless the procedure refuses because of the GL close
        ''' date, which it returns in an output parameter.
        ''' </summary>
        Public Function openRec(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim GLAccountRecKey As Long = u.OverrideBlank(parms("GLAccountRecKey"), 0, "")
            If Not checkAccess("tGLAccountRec", GLAccountRecKey, "gl_accountrecs", True, False, False, "") Then Return setResponseAccessDenied() 'check access and lock record

            Try
                d.removeParameters(False)
                d.addParameter("@GLAccountRecKey", GLAccountRecKey, 0, 0)
                ' @GLClosedDate is declared as an output parameter so the close date can be shown
                ' in the error message.
                d.addParameter("@GLClosedDate", SqlDbType.Date, ParameterDirection.Output)
                d.execNonQuery("sptGLAccountRecReOpen")

                ' A blank output value falls back to today's date.
                Dim GLClosedDate As Date = u.OverrideBlank(d.getParameterValue("@GLClosedDate"), Today, "")


                ' A negative return means the reconciliation lies before the GL close date. No
                ' event is logged in that case.
                If d.ReturnValue < 0 Then
                    appendError("You can not reopen a reconciliation prior to the GL Close Date " & u.ToLocalDate(GLClosedDate, -1), "row", "", "")
                Else
                    Dim GLAccountRecRow As DataRow = f.GetGLAccountRec(GLAccountRecKey)
                    Dim RecentLookupResult As String = u.OverrideBlank(GLAccountRecRow("AccountNumber")) & "-" & u.OverrideBlank(GLAccountRecRow("AccountName")) & ": " & u.ToLocalDate(u.OverrideBlank(GLAccountRecRow("StartDate")), -1)
                    'Create Event
                    f.LogEvent(companyKey, userKey, "Account Reconciliation", GLAccountRecKey, "Reopened", 0, RecentLookupResult & " was reopened", RecentLookupResult, "", 0)
                End If

            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
            End Try

            Return setResponse()

        End Function

        ''' <summary>
        ''' Saves a bank file layout on a GL account without importing a file, after the same
        ''' reconciliation access check as the other calls.
        ''' </summary>
        Public Function updateFIData(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response
            Dim GLAccountRecKey As Long = u.OverrideBlank(parms("GLAccountRecKey"), 0, "")
            If Not checkAccess("tGLAccountRec", GLAccountRecKey, "gl_accountrecs", True, False, False, "") Then Return setResponseAccessDenied() 'check access and lock record 
            Dim GLAccountKey As Long = u.OverrideBlank(parms("GLAccountKey"), 0, "")
            Dim FIData As com.TheSilentGroup.Fluorine.ASObject = parms("FIData")

            updateFIData(FIData, GLAccountKey)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Stores the import layout on tGLAccount.FIData as one pipe-delimited string of 17 values
        ''' in a fixed order: format, amount column, length and decimal flag, then column and length
        ''' pairs for date, transaction ID, check number, payee and memo, then header count, trailer
        ''' count and the file-contents setting.
        ''' </summary>
        Private Sub updateFIData(FIData As com.TheSilentGroup.Fluorine.ASObject, GLAccountKey As Long)
            Dim FITxt As String = ""

            FITxt = "" & FIData("FileFormat") & "|" & FIData("AmountCol") & "|" & FIData("AmountLen") & "|" _
                    & FIData("AmountHasDecimal") & "|" & FIData("DatePostedCol") & "|" _
                    & FIData("DatePostedLen") & "|" & FIData("TransactionIDCol") & "|" _
                    & FIData("TransactionIDLen") & "|" & FIData("CheckNumberCol") & "|" _
                    & FIData("CheckNumberLen") & "|" & FIData("PayeeInfoCol") & "|" _
                    & FIData("PayeeInfoLen") & "|" & FIData("MemoCol") & "|" _
                    & FIData("MemoLen") & "|" & FIData("HeaderCount") & "|" & FIData("TrailerCount") & "|" & FIData("FileContents")

            d.removeParameters(False)
            d.AddParameter("@FIData", FITxt, 0, 0)
            d.AddParameter("@GLAccountKey", GLAccountKey, 0, 0)
            ' A plain text UPDATE is used here. Only the FIData value and the account key are
            ' passed as parameters.
            d.execNonQuery(CommandType.Text, "UPDATE tGLAccount SET FIData = @FIData WHERE GLAccountKey = @GLAccountKey", True)

        End Sub

        ''' <summary>
        ''' Imports a bank statement file already stored under report_files and returns its lines as
        ''' "bankIncreases" and "bankDecreases" tables. OFX imports also return the statement
        ''' balances.
        ''' </summary>
        Public Function uploadFile(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim GLAccountRecKey As Long = u.OverrideBlank(parms("GLAccountRecKey"), 0, "")
            If Not checkAccess("tGLAccountRec", GLAccountRecKey, "gl_accountrecs", True, False, False, "") Then Return setResponseAccessDenied() 'check access and lock record

            Dim GLAccountKey As Long = u.OverrideBlank(parms("GLAccountKey"), 0, "")
            Dim FIData As com.TheSilentGroup.Fluorine.ASObject = parms("FIData")

            Dim root As String = System.Web.HttpContext.Current.Server.MapPath("~/report_files")
            ' The file path is built from the client's Path and FileName under the report_files
            ' folder.
            Dim importedTransactions As String = u.EndsWith(root, "\") & u.OverrideBlank(parms("Path")) & "\" & u.OverrideBlank(parms("FileName"))
            Dim rootFolder As String = System.IO.Path.GetFullPath(root).TrimEnd("\"c) & "\"

            Try
                ' GetFullPath resolves "..", so the StartsWith check below compares the real
                ' location with the root. A path that cannot be resolved becomes "" and fails that
                ' check.
                importedTransactions = System.IO.Path.GetFullPath(importedTransactions)
            Catch ex As Exception
                importedTransactions = ""
            End Try

            ' A file outside the root folder and a missing file both give the same "File Not
            ' Found" error.
            If Not importedTransactions.StartsWith(rootFolder, StringComparison.OrdinalIgnoreCase) OrElse Not File.Exists(importedTransactions) Then
                appendError("File Not Found", "row", "", "")
                Return setResponse()
            End If

            Try
                Dim increaseTransactionTable As DataTable = createTransactionTable()
                Dim decreaseTransactionTable As DataTable = createTransactionTable()

                Dim lines As New ArrayList

                ' Each format turns the file into a list of hashtables with the same seven keys.
                ' An unlisted format leaves the list empty, and then both result tables come back
                ' empty.
                Select Case FIData("FileFormat")
                    Case "OFX"

                        ' The OFX file is read by the nsoftware bank statement component. Its
                        ' balances go into data as they are, and each transaction becomes one
                        ' hashtable.
                        Dim bankStatement As New Bankstatement()
                        bankStatement.RuntimeLicense = "YOUR_RUNTIME_LICENSE"
                        bankStatement.ReadOFXDataFile(importedTransactions)

                        data("LedgerBalance") = bankStatement.LedgerBalance
                        data("LedgerBalanceDate") = bankStatement.LedgerBalanceDate
                        data("AvailableBalance") = bankStatement.AvailableBalance
                        data("AvailableBalanceDate") = bankStatement.AvailableBalanceDate
                        Dim hash As Hashtable

                        For Each transaction As TransactionDetail In bankStatement.Transactions

                            hash = New Hashtable
                            hash.Add("FITID", transaction.FITID)
                            hash.Add("DatePosted", transaction.DatePosted)
                            hash.Add("TypeDescription", transaction.TypeDescription)
                            hash.Add("CheckNumber", transaction.CheckNumber)
                            hash.Add("Amount", transaction.Amount)
                            hash.Add("PayeeName", transaction.PayeeName)
                            hash.Add("Memo", transaction.Memo)
                            lines.Add(hash)

                        Next

                    ' CSV and fixed-width files are read one line at a time. Empty lines are
                    ' skipped before parsing, so header and trailer counts refer to non-empty
                    ' lines only.
                    Case "CSV", "FW"
                        Dim sr As StreamReader
                        Dim lineString As String
                        sr = New StreamReader(importedTransactions)
                        Try
                            Do While Not sr.EndOfStream
                                lineString = sr.ReadLine
                                If lineString.Length > 0 Then
                                    lines.Add(parseLine(FIData, lineString))
                                End If
                            Loop
                        Finally
                            sr.Close()
                        End Try

                End Select

                ' The layout is saved on the account before any line is classified, so the
                ' settings are kept even if a line fails later.
                updateFIData(FIData, GLAccountKey)

                ' Header and trailer counts apply to OFX transactions as well as text lines. For
                ' example, with 10 lines, HeaderCount 1 and TrailerCount 2, only indexes 1 to 7
                ' are used.
                For index As Integer = 0 To lines.Count - 1
                    If index < u.OverrideBlank(FIData("HeaderCount"), 0, "") Then 'ignore header lines
                        Continue For
                    End If
                    If u.OverrideBlank(FIData("TrailerCount"), 0, "") > 0 Then
                        If index >= u.OverrideBlank(lines.Count - FIData("TrailerCount")) Then Exit For
                    End If
                    Dim parsedline As Hashtable = lines(index)
                    Dim transactionType As String
                    ' A positive amount is an increase, unless FileContents is
                    ' "withdrawls_positive", in which case it is a withdrawal and is negated.
                    If u.OverrideBlank(parsedline("Amount"), 0, "", 2) > 0 Then
                        If FIData("FileContents") = "withdrawls_positive" Then
                            transactionType = "Decrease"
                            parsedline("Amount") *= -1
                        Else
                            transactionType = "Increase"
                        End If
                    ElseIf FIData("FileContents") = "withdrawls_positive" AndAlso u.OverrideBlank(parsedline("Amount"), 0, "", 2) < 0 Then
                        transactionType = "Increase"
                        parsedline("Amount") *= -1
                    Else
                        transactionType = "Decrease"
                    End If

                    Dim dr As DataRow
                    If transactionType = "Increase" Then
                        dr = increaseTransactionTable.NewRow
                    Else
                        dr = decreaseTransactionTable.NewRow
                    End If

                    ' A blank FITID becomes "0" and a blank date becomes 1/1/1900.
                    dr("FITID") = u.OverrideBlank(parsedline("FITID"), "0")
                    dr("DatePosted") = u.OverrideBlank(parsedline("DatePosted"), #1/1/1900#, "")
                    dr("TypeDescription") = parsedline("TypeDescription")
                    dr("CheckNumber") = parsedline("CheckNumber")
                    dr("Amount") = u.OverrideBlank(parsedline("Amount"), 0.0, "", 2)
                    dr("PayeeName") = parsedline("PayeeName")
                    dr("Memo") = parsedline("Memo")
                    dr("UnmatchedType") = transactionType
                    ' Decrease amounts are negated once more, so both tables hold positive
                    ' amounts. For example, -25 in the default mode is stored as 25, and 40 under
                    ' "withdrawls_positive" becomes -40 and then 40.
                    If transactionType = "Decrease" Then
                        dr("Amount") *= -1
                        decreaseTransactionTable.Rows.Add(dr)
                    Else
                        increaseTransactionTable.Rows.Add(dr)
                    End If
                Next

                addTable(increaseTransactionTable, "bankIncreases", "")
                addTable(decreaseTransactionTable, "bankDecreases", "")

            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
            End Try

            Return setResponse()

        End Function

        ''' <summary>
        ''' Parses one text line into the seven fields uploadFile expects, using either fixed-width
        ''' positions or CSV columns from BankData.
        ''' </summary>
        Private Function parseLine(BankData As com.TheSilentGroup.Fluorine.ASObject, Line As String) As Hashtable
            Dim result As New Hashtable
            ' The static counter keeps increasing across calls on the same object and is never
            ' reset. Its value is the fallback FITID for lines without a transaction ID.
            Static RecordLineCount As Long = 0
            RecordLineCount += 1

            Select Case BankData("FileFormat")
                Case "FW"

                    ' Fixed-width fields get typed defaults: a 1/1/1900 date, 0.0 for the amount
                    ' and "" for the text fields.
                    result.Add("FITID", getFWLineData(BankData, Line, "FITID", RecordLineCount))
                    result.Add("DatePosted", getFWLineData(BankData, Line, "DatePosted", #1/1/1900#))
                    result.Add("TypeDescription", getFWLineData(BankData, Line, "TypeDescription", ""))
                    result.Add("CheckNumber", getFWLineData(BankData, Line, "CheckNumber", ""))
                    result.Add("Amount", getFWLineData(BankData, Line, "Amount", 0.0))
                    result.Add("PayeeName", getFWLineData(BankData, Line, "PayeeName", ""))
                    result.Add("Memo", getFWLineData(BankData, Line, "Memo", ""))

                Case "CSV"
                    ' The line is cleaned in place first, so quoted commas no longer split fields
                    ' and surrounding quotes are gone.
                    cleanCSVLine(Line)

                    ' Only FITID has a fallback here. The other CSV fields are returned as found,
                    ' or as "" when their column is missing.
                    result.Add("FITID", getCSVLineData(BankData, Line, "FITID", RecordLineCount))
                    result.Add("DatePosted", getCSVLineData(BankData, Line, "DatePosted"))
                    result.Add("TypeDescription", getCSVLineData(BankData, Line, "TypeDescription"))
                    result.Add("CheckNumber", getCSVLineData(BankData, Line, "CheckNumber"))
                    result.Add("Amount", getCSVLineData(BankData, Line, "Amount"))
                    result.Add("PayeeName", getCSVLineData(BankData, Line, "PayeeName"))
                    result.Add("Memo", getCSVLineData(BankData, Line, "Memo"))

            End Select

            Return result

        End Function

        ''' <summary>
        ''' Cuts one field out of a fixed-width line using its 1-based column and length from
        ''' BankData. It converts amounts to Double and dates to Date, and uses OverrideData when
        ''' the field is blank.
        ''' </summary>
        Private Function getFWLineData(BankData As com.TheSilentGroup.Fluorine.ASObject, Line As String, Field As String, Optional OverrideData As Object = Nothing) As Object
            Dim results As Object = ""
            Dim Pos As Integer
            Dim Length As Integer
            Dim IsDate As Boolean = False
            Dim IsNumeric As Boolean = False
            Dim HasNoDecimal As Boolean = False

            Select Case Field
                Case "Amount"
                    Pos = BankData("AmountCol")
                    Length = BankData("AmountLen")
                    IsNumeric = True
                    HasNoDecimal = Not BankData("AmountHasDecimal")
                Case "DatePosted"
                    Pos = BankData("DatePostedCol")
                    Length = BankData("DatePostedLen")
                    IsDate = True
                Case "CheckNumber"
                    Pos = BankData("CheckNumberCol")
                    Length = BankData("CheckNumberLen")
                Case "FITID"
                    Pos = BankData("TransactionIDCol")
                    Length = BankData("TransactionIDLen")
                Case "PayeeName"
                    Pos = BankData("PayeeInfoCol")
                    Length = BankData("PayeeInfoLen")
                Case "Memo"
                    Pos = BankData("MemoCol")
                    Length = BankData("MemoLen")
                Case Else
                    Pos = 1
                    Length = 0
            End Select

            ' Columns are 1-based, and 0 or less is treated as 1. For example, AmountCol 10 with
            ' AmountLen 8 reads Substring(9, 8).
            If Pos < 1 Then Pos = 1
            Pos -= 1
            ' A field that would run past the end of the line becomes an empty read, so the
            ' OverrideData default is used instead.
            If (Pos + Length) > Line.Length Then
                Pos = 0
                Length = 0
            End If

            results = u.OverrideBlank(Line.Substring(Pos, Length).Trim, OverrideData)

            ' With AmountHasDecimal false, the last two digits are treated as cents. For example,
            ' "12345" becomes "123.45" and "5" is padded to "05" and becomes ".05".
            If HasNoDecimal And Not results.ToString.Contains(".") Then
                Do While results.ToString.Length < 2
                    results = "0" & results
                Loop
                results = results.ToString.Insert(results.ToString.Length - 2, ".")
            End If

            ' A non-numeric amount becomes 0.0 rather than causing an error.
            If IsNumeric Then
                If Microsoft.VisualBasic.IsNumeric(results) Then
                    results = CDbl(results)
                Else
                    results = 0.0
                End If
            End If
            ' Dates the VB runtime can parse are used as they are. Otherwise only the digits are
            ' kept and read as MMDDYY.
            If IsDate Then
                If Microsoft.VisualBasic.IsDate(results) Then
                    results = CDate(results)
                Else
                    Dim cleanDate As String = ""
                    For Each chr As Char In results.ToString.ToCharArray
                        If Microsoft.VisualBasic.IsNumeric(chr) Then
                            cleanDate &= chr
                        End If
                    Next
                    results = cleanDate
                    ' For example, "03/15/24x" that fails IsDate gives the digits "031524", which
                    ' is read as month 03, day 15 and year 24.
                    Dim month As Object = results.ToString.Substring(0, 2)
                    Dim day As Object = results.ToString.Substring(2, 2)
                    Dim year As Object = results.ToString.Substring(4, 2)

                    If Not Microsoft.VisualBasic.IsNumeric(month) Then month = 1
                    If Not Microsoft.VisualBasic.IsNumeric(day) Then day = 1
                    ' Two-digit years are expanded with the current culture's calendar window, and
                    ' a non-numeric year becomes 1900.
                    If Not Microsoft.VisualBasic.IsNumeric(year) Then year = 1900 Else year = System.Globalization.CultureInfo.CurrentCulture.Calendar.ToFourDigitYear(CInt(year))
                    Try
                        ' A day past the month's end is clamped to its last day. For example,
                        ' 023124 becomes February 29 in 2024. Any other invalid date becomes
                        ' 1/1/1900.
                        If DateTime.DaysInMonth(year, month) < day Then
                            day = DateTime.DaysInMonth(year, month)
                        End If
                        results = New Date(year, month, day)
                    Catch ex As Exception
                        results = New Date(1900, 1, 1)

                    End Try
                End If
            End If

            Return results
        End Function

        ''' <summary>
        ''' Picks one field from a cleaned CSV line by its 1-based column and puts back the commas
        ''' that cleanCSVLine masked. Values stay as text, with the implied decimal point added to
        ''' amounts when needed.
        ''' </summary>
        Private Function getCSVLineData(BankData As com.TheSilentGroup.Fluorine.ASObject, Line As String, Field As String, Optional OverrideData As Object = Nothing) As Object
            Dim results As Object = Nothing
            ' The split is safe for quoted commas only because cleanCSVLine has already replaced
            ' them with the \*\ marker.
            Dim LineArray As String() = Line.Split(New Char() {","c})
            Dim Pos As Integer
            Dim IsDate As Boolean = False
            Dim IsNumeric As Boolean = False
            Dim HasNoDecimal As Boolean = False
            Dim AutoIndexLine As Boolean = False

            Select Case Field
                Case "Amount"
                    Pos = BankData("AmountCol")
                    IsNumeric = True
                    HasNoDecimal = Not BankData("AmountHasDecimal")
                Case "DatePosted"
                    Pos = BankData("DatePostedCol")
                    IsDate = True
                Case "CheckNumber"
                    Pos = BankData("CheckNumberCol")
                Case "FITID"
                    Pos = BankData("TransactionIDCol")
                    AutoIndexLine = True
                Case "PayeeName"
                    Pos = BankData("PayeeInfoCol")
                Case "Memo"
                    Pos = BankData("MemoCol")
                Case Else
                    Pos = 0
            End Select

            ' A column of 0 or beyond the last field leaves the result empty. For example, MemoCol
            ' 6 on a five-field line gives "".
            If Pos > 0 Then
                If Not LineArray.Length < Pos Then
                    results = LineArray(Pos - 1)
                End If
            End If

            If results Is Nothing Then results = ""
            ' The implied decimal point is added only to a non-empty amount, so a missing amount
            ' stays blank.
            If HasNoDecimal AndAlso results.ToString.Length > 0 AndAlso Not results.ToString.Contains(".") Then
                Do While results.ToString.Length < 2
                    results = "0" & results
                Loop
                results = results.ToString.Insert(results.ToString.Length - 2, ".")
            End If
            ' Without an explicit default, the value is its own fallback, so OverrideBlank changes
            ' only fields that supplied one, such as FITID.
            If OverrideData Is Nothing Then OverrideData = results

            ' The \*\ marker is turned back into the comma that appeared inside quotes.
            results = u.OverrideBlank(results.Replace("\*\", ","), OverrideData)

            Return results
        End Function

        ''' <summary>
        ''' Rewrites a CSV line so that a plain split on commas gives the right fields. Commas
        ''' inside quotes become \*\ and quotes around a whole field are removed.
        ''' </summary>
        Private Sub cleanCSVLine(ByRef Line As String)
            Dim passedCharacters As Char() = Line.ToCharArray
            Dim newString As String = ""
            Dim WithinQuotes As Boolean

            For Each chr As Char In passedCharacters
                ' Each quote character toggles the quoted state, so a doubled "" inside a field
                ' toggles twice and leaves the state unchanged.
                If chr = ControlChars.Quote Then
                    WithinQuotes = Not WithinQuotes
                End If
                ' For example, 1/2/2024,"Smith, J",-5.00 becomes 1/2/2024,"Smith\*\ J",-5.00,
                ' which splits into three fields.
                If WithinQuotes And chr = "," Then
                    newString &= "\*\"
                Else
                    newString &= chr
                End If
            Next

            ' An odd number of quotes means a quoted field runs past the end of this line. Lines
            ' are read one at a time, so that is reported as a line break inside a field and the
            ' import stops.
            If WithinQuotes Then
                Throw New Exception("This file contains line breaks within data fields. This is not supported. Please edit the file and try again.")
            End If

            Line = newString
            newString = ""

            For Each element As String In Line.Split(New Char() {","c})
                If element.Length > 0 Then
                    ' Only a field that both starts and ends with a quote loses them. In the
                    ' example above, "Smith\*\ J" becomes Smith\*\ J.
                    If element.Substring(0, 1) = ControlChars.Quote And element.Substring(element.Length - 1) = ControlChars.Quote Then
                        element = element.Substring(1, element.Length - 2)
                    End If
                End If
                If newString.Length > 0 Then
                    newString &= ","
                End If
                newString &= element
            Next

            Line = newString

        End Sub

        ''' <summary>
        ''' Builds the schema shared by the bank increase and decrease tables. Entity and EntityKey
        ''' are part of the schema but are not filled in by uploadFile.
        ''' </summary>
        Private Function createTransactionTable() As DataTable
            Dim results As New DataTable()
            results.Columns.Add("Entity", System.Type.GetType("System.String"))
            results.Columns.Add("EntityKey", System.Type.GetType("System.Int32"))
            results.Columns.Add("FITID", System.Type.GetType("System.String"))
            results.Columns.Add("DatePosted", System.Type.GetType("System.DateTime"))
            results.Columns.Add("TypeDescription", System.Type.GetType("System.String"))
            results.Columns.Add("CheckNumber", System.Type.GetType("System.String"))
            results.Columns.Add("Amount", System.Type.GetType("System.Double"))
            results.Columns.Add("PayeeName", System.Type.GetType("System.String"))
            results.Columns.Add("Memo", System.Type.GetType("System.String"))
            results.Columns.Add("UnmatchedType", System.Type.GetType("System.String"))
            Return results
        End Function


        ''' <summary>
        ''' Deletes a reconciliation, turning the delete procedure's negative return codes into
        ''' messages. It logs a "Deleted" event only on success.
        ''' </summary>
        Public Function deleteAcctRec(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim GLAccountRecKey As Long = u.OverrideBlank(parms("GLAccountRecKey"), 0, "")
            If Not checkAccess("tGLAccountRec", GLAccountRecKey, "gl_accountrecs", True, False, False, "") Then Return setResponseAccessDenied() 'check access and lock record

            Try
                ' The header is read before the delete so the event text can still be built after
                ' the row is gone.
                Dim GLAccountRecRow As DataRow = f.GetGLAccountRec(GLAccountRecKey)
                Dim RecentLookupResult As String = u.OverrideBlank(GLAccountRecRow("AccountNumber")) & "-" & u.OverrideBlank(GLAccountRecRow("AccountName")) & ": " & u.ToLocalDate(u.OverrideBlank(GLAccountRecRow("StartDate")), -1)

                d.removeParameters(False)
                d.addParameter("@GLAccountRecKey", GLAccountRecKey, 0, 0)
                d.execNonQuery("sptGLAccountRecDelete")
                ' The codes mean: -102 is linked to a reversed journal entry, -101 to a posted
                ' one, -2 is finalized, and -1 still has cleared transactions. Any other negative
                ' code gives a generic message.
                If d.returnValue < 0 Then
                    Select Case d.returnValue
                        Case -102
                            appendError("This Account Reconciliation can not be deleted because it is associated with a Journal Entry that has been reversed", "row", "", "")
                        Case -101
                            appendError("This Account Reconciliation can not be deleted because it is associated with a Journal Entry that has been posted", "row", "", "")
                        Case -2
                            appendError("You may not delete a finalized Account Reconciliation", "row", "", "")
                        Case -1
                            appendError("You must unclear the transactions before deleting the Account Reconciliation", "row", "", "")
                        Case Else
                            appendError("An unknown error occurred when attempting to delete this Account Reconciliation", "row", "", "")
                    End Select

                Else
                    'Create Event
                    f.LogEvent(companyKey, userKey, "Account Reconciliation", GLAccountRecKey, "Deleted", 0, RecentLookupResult & " was deleted", RecentLookupResult, "", 0)
                End If

            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
            End Try

            Return setResponse()

        End Function

    End Class

End Namespace
