' Stores and processes credit card transactions for a GL account as tCCEntry rows. getDataSet
' lists entries through sptCCEntryGetList. updateCCEntries and createVoucherFromCCEntry save
' edited rows, and the match and mark methods link entries to vouchers or flag them processed.
' Transactions enter three ways: retrieveCCStatements downloads them with the Ccstatement
' component, while ImportTransactionFile (an OFX file) and ImportTransactionFileCSV (one row per
' request) both fill a ccTrans list that CCEntryImport writes through sptCCEntryUpdate. The
' inherited companyKey is shared by every method and limits the rows they read or write, and each
' request method returns response at once when initRequest fails, otherwise ending with
' setResponse.
Imports System.Web
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports GALTEVIO.Global
Imports System.Web.UI
Imports nsoftware
Imports nsoftware.InEBank

Namespace Purchasing
''' <summary>
''' Rows of tCCEntry keyed by CCEntryKey; implementing IValidation supplies prepImport and
''' validateData, which check rows brought into this table by an import.
''' </summary>
Public Class CreditCardEntry
    Inherits GridEntryBase
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Lets a caller set the company before calling ImportTransactionFile, which takes no request
    ''' and so never runs initRequest; CCEntryImport then looks up the GL account only within this
    ''' companyKey.
    ''' </summary>
    Public WriteOnly Property ImportCompanyKey() As Long
        Set(ByVal value As Long)
            companyKey = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' updateCCEntry writes each save's result into data under primaryKeyField, so CCEntryKey
        ' is the name the client reads the saved key back from.
        tableName = "tCCEntry"
        primaryKeyField = "CCEntryKey"
    End Sub

    Public Overrides Function deleteData(key As Long) As Boolean
        Return True
    End Function

    Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As System.Data.DataTable
        Return Nothing
    End Function
    ''' <summary>
    ''' Runs sptCCEntryGetList with the criteria object from parms plus the current company and
    ''' user. The tables argument gets four names in fixed order (list, unMatched, projectSplits,
    ''' voucherSplits) to label the data set's tables, so the procedure's result sets and this list
    ''' have to change together.
    ''' </summary>
    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As System.Data.DataSet
        Dim tmpTables As New Collections.ArrayList
        Dim pmsCriteria As ASObject = parms("criteria")

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", UserKey)
        ' Each key and flag criterion goes through OverrideBlank with 0 as its fallback argument,
        ' so a filter left off the request is sent as 0.
        db.AddParameter("@GLAccountKey", OverrideBlank(pmsCriteria("GLAccountKey"), 0, ""))
        db.AddParameter("@HideClearedTransactions", OverrideBlank(pmsCriteria("HideClearedTransactions"), 0, ""))
        db.AddParameter("@HideCreditTransactions", OverrideBlank(pmsCriteria("HideCreditTransactions"), 0, ""))
        db.AddParameter("@StartDate", DBDateValue(pmsCriteria("StartDate")))
        db.AddParameter("@EndDate", DBDateValue(pmsCriteria("EndDate")))

        Dim ds As DataSet = db.ExecuteDataset("sptCCEntryGetList")

        tmpTables.Add("list")
        tmpTables.Add("unMatched")
        tmpTables.Add("projectSplits")
        tmpTables.Add("voucherSplits")
        tables = tmpTables.ToArray
        Return ds

    End Function

    ''' <summary>
    ''' Single-row save used by the base class; returns updateCCEntry's result, which is the saved
    ''' key or a negative value on failure.
    ''' </summary>
    Public Overrides Function updateData(dataItem As ASObject) As Long
        Return updateCCEntry(dataItem)
    End Function
    ''' <summary>
    ''' Saves each row in dmParm's updatedItems and then rebuilds that row's splits: all of its
    ''' tCCEntrySplit rows are deleted and re-inserted from the flat projectSplits and voucherSplits
    ''' arrays, keeping only items whose CCEntryKey equals the row's key. A row whose save returns a
    ''' negative value is skipped with its splits untouched. An exception while writing splits is
    ''' appended as a row error and the loop goes on, so earlier rows stay saved.
    ''' </summary>
    Public Function updateCCEntries(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' When dmParm is absent, the method saves nothing and goes straight to setResponse.
        Dim dmParm As ASObject = parms.Item(Me.dmParm)
        Dim projectSplits As Array = parms.Item("projectSplits")
        Dim voucherSplits As Array = parms.Item("voucherSplits")
        Dim ccEntryKey As Long
        Dim sqlStatement As String

        'loop through the updates
        If Not dmParm Is Nothing Then
            Dim updatedItems As Array = dmParm.Item("updatedItems")
            For ii As Integer = 0 To updatedItems.Length - 1
                ccEntryKey = OverrideBlank(updatedItems(ii).Item("CCEntryKey"), 0, "")
                ' ProjectCount and VoucherCount decide whether the split arrays are scanned at
                ' all; with both at 0 the entry's splits are only deleted, leaving it with none.
                Dim projectCount As Integer = OverrideBlank(updatedItems(ii).Item("ProjectCount"), 0, "")
                Dim voucherCount As Integer = OverrideBlank(updatedItems(ii).Item("VoucherCount"), 0, "")

                ' A negative result means updateCCEntry has already appended its error; Continue
                ' For leaves that row's existing splits as they were.
                If updateCCEntry(updatedItems(ii)) < 0 Then Continue For
                Try

                    '   DELETE SPLITS
                    sqlStatement = "delete tCCEntrySplit where CCEntryKey = " & ccEntryKey
                    db.RemoveParameters()
                    ' Deleting before inserting makes the two insert loops a full replacement, so
                    ' a split dropped on the client side does not survive in tCCEntrySplit.
                    db.ExecNonQuery(CommandType.Text, sqlStatement, True)

                    If projectCount > 0 Then
                        '   INSERT SPLITS
                        Dim splitItem As Object
                        Dim projectKey As Long
                        Dim CCKey As Long
                        ' projectSplits holds splits for every updated entry at once, so each row
                        ' scans the whole array and keeps only the items whose CCEntryKey matches.
                        For Each splitItem In projectSplits
                            projectKey = OverrideBlank(splitItem.Item("ProjectKey"), 0, "")
                            CCKey = OverrideBlank(splitItem.Item("CCEntryKey"), 0, "")
                            If CCKey = ccEntryKey Then
                                ' Example: for entry 15, a split with ProjectKey 7, TaskKey 0,
                                ' ExpenseAccountKey 22 and GLCompanyKey 0 builds values ( 15, 7,
                                ' null , amount, 22, null ), with the amount formatted through
                                ' OverrideBlank.
                                sqlStatement = "insert tCCEntrySplit (CCEntryKey, ProjectKey, TaskKey, Amount, ExpenseAccountKey, GLCompanyKey) "
                                sqlStatement &= " values ( " & ccEntryKey & ", " & projectKey
                                ' TaskKey, ExpenseAccountKey and GLCompanyKey are written as SQL
                                ' null unless above 0, so a 0 sent by the client is never stored
                                ' as a key.
                                If OverrideBlank(splitItem.Item("TaskKey"), 0, "") > 0 Then
                                    sqlStatement &= ", " & OverrideBlank(splitItem.Item("TaskKey"), 0, "")
                                Else
                                    sqlStatement &= ", null "
                                End If
                                sqlStatement &= ", " & OverrideBlank(splitItem.Item("Amount"), 0D, "", 2)
                                If OverrideBlank(splitItem.Item("ExpenseAccountKey"), 0, "") > 0 Then
                                    sqlStatement &= ", " & OverrideBlank(splitItem.Item("ExpenseAccountKey"), 0, "")
                                Else
                                    sqlStatement &= ", null "
                                End If
                                If OverrideBlank(splitItem.Item("GLCompanyKey"), 0, "") > 0 Then
                                    sqlStatement &= ", " & OverrideBlank(splitItem.Item("GLCompanyKey"), 0, "")
                                Else
                                    sqlStatement &= ", null "
                                End If
                                sqlStatement &= " ) "
                                db.ExecNonQuery(CommandType.Text, sqlStatement, True)
                            End If
                        Next
                    End If

                    If voucherCount > 0 Then
                        Dim voucherItem As Object
                        Dim voucherKey As Long
                        Dim CCKey As Long
                        For Each voucherItem In voucherSplits
                            voucherKey = OverrideBlank(voucherItem.Item("VoucherKey"), 0, "")
                            CCKey = OverrideBlank(voucherItem.Item("CCEntryKey"), 0, "")
                            ' Voucher splits also need a VoucherKey above 0; items without one are
                            ' skipped instead of inserted. Only CCEntryKey, VoucherKey and Amount
                            ' are stored for them.
                            If voucherKey > 0 And CCKey = ccEntryKey Then
                                sqlStatement = "insert tCCEntrySplit (CCEntryKey, VoucherKey, Amount) "
                                sqlStatement &= " values (" & ccEntryKey & ", " & voucherKey
                                sqlStatement &= ", " & OverrideBlank(voucherItem.Item("Amount"), 0D, "", 2)
                                sqlStatement &= " ) "
                                db.ExecNonQuery(CommandType.Text, sqlStatement, True)
                            End If
                        Next
                    End If

                Catch ex As Exception
                    ' Errors are tagged "row", so one response can carry errors for some entries
                    ' while the others were saved.
                    appendError(ex.Message, "row")
                End Try

            Next
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Downloads the statement for one credit card GL account of the current company and stores
    ''' each transaction through sptCCEntryUpdate. An error is appended for each blank field among
    ''' FIOrg, CreditCardNumber, CreditCardLogin and CreditCardPassword. Any of these skips the
    ''' download and adds otherErrors = ccValidation to the response. data's TranCount reports how
    ''' many transactions the statement held.
    ''' </summary>
    Public Function retrieveCCStatements(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim invValidation As Boolean = False

        Dim sSQL As String
        Dim dRow As DataRow
        Dim GLkey As Long = OverrideBlank(parms("GLAccountKey"), 0, "")
        Dim ofxStatement As New Ccstatement

        ofxStatement.RuntimeLicense = "YOUR_IPWORKS_EBANK_RUNTIME_LICENSE"

        ' fn is built before the Try so the catch block can use it both to name the saved OFX data
        ' file and to report that file's path.
        Dim fn As String = UniqueName(companyKey.ToString)

        Try

            sSQL = "  SELECT gla.* FROM tCompany c (nolock) "
            sSQL &= " INNER JOIN tGLAccount gla (nolock) on gla.CompanyKey = c.CompanyKey "
            sSQL &= " WHERE gla.GLAccountKey = " & GLkey
            sSQL &= " AND gla.CompanyKey = " & companyKey
            db.RemoveParameters()
            ' Joining tCompany and filtering on both keys means an account of another company
            ' returns no row, which ends the request with the database error below.
            dRow = db.ExecuteDataRow(CommandType.Text, sSQL)
            If dRow Is Nothing Then
                appendError("Unable to retrieve information from database.", "row")
                Return setResponse()
            Else
                If OverrideNull(dRow("FIOrg")).Length = 0 Then
                    appendError("Invalid Financial Institution.", "row")
                    invValidation = True
                End If
                If OverrideNull(dRow("CreditCardNumber")).Length = 0 Then
                    appendError("Missing the Credit Card Number.", "row")
                    invValidation = True
                End If
                If OverrideNull(dRow("CreditCardLogin")).Length = 0 Then
                    appendError("Missing the Credit Card Login.", "row")
                    invValidation = True
                End If
                If OverrideNull(dRow("CreditCardPassword")).Length = 0 Then
                    appendError("Missing the Credit Card Password.", "row")
                    invValidation = True
                End If

                ' When exactly one user is linked to the account in tGLAccountUser, that user and
                ' the user's GLCompanyKey are stamped on every downloaded transaction; with zero
                ' or several linked users both stay 0 and are passed through DBValue.
                Dim companyKeyGL As Long = 0
                Dim UserKeyGL As Long = 0

                sSQL = "SELECT glau.*, u.GLCompanyKey FROM tGLAccountUser glau (nolock) INNER JOIN tUser u (nolock) ON glau.UserKey = u.UserKey WHERE glau.GLAccountKey = " & GLkey.ToString()
                db.RemoveParameters()
                Dim users As System.Data.DataView = db.ExecuteDataView(CommandType.Text, sSQL)

                If db.Populated Then
                    If users.Count = 1 Then
                        UserKeyGL = OverrideNull(users(0)("UserKey"), 0)
                        companyKeyGL = OverrideNull(users(0)("GLCompanyKey"), 0)
                    End If
                End If

                If Not invValidation Then

                    ' The row was selected with gla.CompanyKey equal to companyKey, so for a found
                    ' row this assignment keeps the same company.
                    companyKey = OverrideNull(dRow("CompanyKey"), 0)
                    ofxStatement.Config("OFXDateFormat=YYYYMMddHHmmss.xxx")
                    ofxStatement.OFXAppId = "QWIN"
                    ofxStatement.OFXAppVersion = "2300"
                    ofxStatement.FIUrl = OverrideNull(dRow("FIUrl"))
                    ofxStatement.FIId = OverrideNull(dRow("FIID"))
                    ofxStatement.FIOrganization = OverrideNull(dRow("FIOrg"))
                    ' The stored card number, login and password are run through Decrypt before
                    ' being given to the component; the card number set here is also stored on
                    ' each row as TransactionAccountID.
                    ofxStatement.CardNumber = Decrypt(OverrideNull(dRow("CreditCardNumber")), True)
                    ofxStatement.OFXUser = Decrypt(OverrideNull(dRow("CreditCardLogin")), True)
                    ofxStatement.OFXPassword = Decrypt(OverrideNull(dRow("CreditCardPassword")), True)
                    ' Any exception from GetStatement or from the inserts that follow goes to the
                    ' outer catch, which attempts to save the OFX data as an html file for
                    ' inspection.
                    ofxStatement.GetStatement()

                    ' TranCount is set before the inserts, so it counts every downloaded
                    ' transaction, including any that sptCCEntryUpdate then declines.
                    data("TranCount") = ofxStatement.Transactions.Count

                    If Not ofxStatement.Transactions.Count = 0 Then

                        For row As Integer = 0 To ofxStatement.Transactions.Count - 1
                            db.RemoveParameters()
                            ' CCEntryKey is null, so sptCCEntryUpdate receives no existing key;
                            ' project, vendor, item, voucher, task, office, department and expense
                            ' account start null for later coding by the user.
                            db.AddParameter("@CCEntryKey", DBNull.Value)
                            db.AddParameter("@CompanyKey", companyKey)
                            db.AddParameter("@GLAccountKey", GLkey)
                            db.AddParameter("@ProjectKey", DBNull.Value)
                            db.AddParameter("@VendorKey", DBNull.Value)
                            db.AddParameter("@ItemKey", DBNull.Value)
                            db.AddParameter("@VoucherKey", DBNull.Value)
                            db.AddParameter("@TaskKey", DBNull.Value)
                            db.AddParameter("@ChargedByKey", DBValue(UserKeyGL))
                            ' Downloaded amounts are negated, so a statement amount of -25.00 is
                            ' stored as 25.00 and 40.00 as -40.00; CCEntryImport instead sets the
                            ' sign from TransactionType.
                            db.AddParameter("@Amount", ofxStatement.Transactions(row).Amount * -1)
                            db.AddParameter("@TransactionDate", ofxStatement.Transactions(row).Date)
                            db.AddParameter("@FITID", ofxStatement.Transactions(row).FITID)
                            ' OverrideBlank is given Memo as the fallback, so a transaction with a
                            ' blank payee is stored with its memo as PayeeName.
                            db.AddParameter("@PayeeName", OverrideBlank(ofxStatement.Transactions(row).PayeeName, ofxStatement.Transactions(row).Memo))
                            db.AddParameter("@Memo", ofxStatement.Transactions(row).Memo)
                            db.AddParameter("@FID", DBNull.Value)
                            db.AddParameter("@TransactionPostedDate", ofxStatement.Transactions(row).DatePosted)
                            db.AddParameter("@TransactionAccountID", ofxStatement.CardNumber)

                            db.AddParameter("@TransactionType", ofxStatement.Transactions(row).TypeDescription)
                            db.AddParameter("@OfficeKey", DBNull.Value)
                            db.AddParameter("@GLCompanyKey", DBValue(companyKeyGL))
                            db.AddParameter("@DepartmentKey", DBNull.Value)
                            db.AddParameter("@ExpenseAccountKey", DBNull.Value)
                            db.ExecNonQuery("sptCCEntryUpdate")
                            Dim retVal As Long = db.ReturnValue
                            If retVal < 0 Then
                                Select Case retVal
                                    Case -1
                                End Select
                            End If
                        Next
                    End If
                Else
                    response.Add("otherErrors", "ccValidation")
                End If
            End If
        Catch ex As Exception

            ' The inner Try keeps a failure to write the file from replacing the original error.
            ' Both the exception message and the path report_files/fn.html are returned, the path
            ' even when the write failed.
            Try
                'store the statement in the table
                ofxStatement.WriteOFXDataFile(EndsWith(HttpContext.Current.Server.MapPath("report_files"), "\") & fn & ".html")
            Catch ex2 As Exception
            End Try
            appendError(ex.Message, "exceptionMessage")
            appendError("report_files/" & fn & ".html", "errorPage")

        End Try

        Return setResponse()

    End Function
    ''' <summary>
    ''' Takes one transaction from the CreditCardTrans criteria, appends it to the ccTrans list in
    ''' parms (creating the list when absent) and passes parms to CCEntryImport with the row's
    ''' GLAccountKey. Exceptions thrown by CCEntryImport, such as an unknown GL account or a -2
    ''' result, are not caught here and leave the method.
    ''' </summary>
    Public Function ImportTransactionFileCSV(ByVal request As ASObject) As ASObject
        Dim lTmpGLAcctKey As Long = 0
        If Not initRequest(request) Then Return response
        Dim pmsCriteria As ASObject = parms("CreditCardTrans")
        If Not parms.ContainsKey("ccTrans") Then
            parms("ccTrans") = New Collections.ArrayList
        End If

        Dim lineItem As New ASObject
        Dim ccTransColl As Collections.ArrayList = parms("ccTrans")

        lineItem.Add("glAccountKey", pmsCriteria("GLAccountKey"))
        lineItem.Add("Amount", pmsCriteria("Amount"))
        lineItem.Add("TransactionDate", pmsCriteria("TransactionDate"))
        lineItem.Add("FITID", pmsCriteria("FITID"))
        lineItem.Add("PayeeName", pmsCriteria("PayeeName"))
        lineItem.Add("Memo", pmsCriteria("Memo"))
        lineItem.Add("TransactionPostedDate", pmsCriteria("TransactionPostedDate"))
        lineItem.Add("TransactionType", pmsCriteria("TransactionType"))
        ccTransColl.Add(lineItem)

        'Loads the Credit Card Entry table
        lTmpGLAcctKey = CCEntryImport(parms, pmsCriteria("GLAccountKey"))
        Return setResponse()
    End Function
    ''' <summary>
    ''' Reads an OFX file from filePath, copies every transaction into a new ccTrans list and hands
    ''' it to CCEntryImport for glAccountKey. It takes no request, so companyKey must be set
    ''' beforehand, for example through ImportCompanyKey. The key returned is the one passed in,
    ''' since CCEntryImport returns its argument unchanged.
    ''' </summary>
    Public Function ImportTransactionFile(ByVal filePath As String, ByVal glAccountKey As Long) As Long

        Dim ofxStatement As New Ccstatement
        ofxStatement.RuntimeLicense = "YOUR_IPWORKS_EBANK_RUNTIME_LICENSE"

        Dim parms As New ASObject
        If Not parms.ContainsKey("ccTrans") Then
            parms("ccTrans") = New Collections.ArrayList
        End If

        ofxStatement.ReadOFXDataFile(filePath)

        For row As Integer = 0 To ofxStatement.Transactions.Count - 1
            Dim lineItem As New ASObject
            Dim ccTransColl As Collections.ArrayList = parms("ccTrans")

            ' Amount is copied with the sign it has in the file; CCEntryImport then sets the sign
            ' from TransactionType.
            lineItem.Add("Amount", ofxStatement.Transactions(row).Amount)
            lineItem.Add("TransactionDate", ofxStatement.Transactions(row).Date)
            lineItem.Add("FITID", ofxStatement.Transactions(row).FITID)
            lineItem.Add("PayeeName", ofxStatement.Transactions(row).PayeeName)
            lineItem.Add("Memo", ofxStatement.Transactions(row).Memo)
            lineItem.Add("TransactionPostedDate", ofxStatement.Transactions(row).DatePosted)
            lineItem.Add("TransactionType", ofxStatement.Transactions(row).TypeDescription)
            ccTransColl.Add(lineItem)
        Next

        'Loads the Credit Card Entry table
        glAccountKey = CCEntryImport(parms, glAccountKey)

        Return glAccountKey

    End Function

    ''' <summary>
    ''' Writes each item of the ccTrans list in parms as a tCCEntry row for glAccountKey through
    ''' sptCCEntryUpdate. Callers must supply that ArrayList; both import methods create it before
    ''' calling. The account's CreditCardNumber, found within companyKey, is stored on every row as
    ''' TransactionAccountID, and a missing account throws before any row is written. A -2 result
    ''' throws and stops the loop with earlier rows already written, while -1 appends a duplicate
    ''' error and moves on.
    ''' </summary>
    Public Function CCEntryImport(ByVal parms As ASObject, ByVal glAccountKey As Long) As Long
        Dim pmsCriteria As ASObject
        Dim dRow As DataRow
        Dim lineItems As Array = Nothing
        Dim sSQL As String = String.Empty
        Dim tempCCNumber As String = String.Empty
        Dim numAmount As Decimal = 0

        If parms.ContainsKey("ccTrans") Then
            Dim lineItemColl As Collections.ArrayList = parms("ccTrans")
            If Not IsNothing(lineItemColl) Then
                lineItems = lineItemColl.ToArray
            End If
        End If

        'Get the credit card number from the glAccountKey

        sSQL = "  SELECT TOP 1 gla.CreditCardNumber "
        ' The card number is used exactly as stored here, without the Decrypt call that
        ' retrieveCCStatements applies.
        sSQL &= " From tGLAccount gla (nolock) WHERE gla.GLAccountKey = '" & glAccountKey & "' AND gla.CompanyKey = " & companyKey
        db.RemoveParameters()
        dRow = db.ExecuteDataRow(CommandType.Text, sSQL)
        If Not dRow Is Nothing Then
            tempCCNumber = OverrideNull(dRow("CreditCardNumber"))
        Else
            Throw New ApplicationException("Unable to find the Credit Card for the selected GLAccount '" & glAccountKey & "'")
        End If

        For X As Long = 0 To lineItems.Length - 1
            'Retrieve the specific line item based on the index above
            pmsCriteria = lineItems(X)

            ' The sign follows TransactionType, whatever sign the source used: Debit and FI Fee
            ' are stored positive, and Credit and Payment negative. For example, a -18.20 Debit
            ' becomes 18.20 and a 50 Payment becomes -50; any other type keeps its sign as given.
            numAmount = pmsCriteria("Amount")
            Select Case pmsCriteria("TransactionType")
                Case "Debit"
                    numAmount = Math.Abs(numAmount)
                Case "FI Fee"
                    numAmount = Math.Abs(numAmount)
                Case "Credit"
                    numAmount = Math.Abs(numAmount) * -1
                Case "Payment"
                    numAmount = Math.Abs(numAmount) * -1
            End Select

            db.RemoveParameters()
            db.AddParameter("@CCEntryKey", DBNull.Value)
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@GLAccountKey", glAccountKey)
            db.AddParameter("@ProjectKey", DBNull.Value)
            db.AddParameter("@VendorKey", DBNull.Value)
            db.AddParameter("@ItemKey", DBNull.Value)
            db.AddParameter("@VoucherKey", DBNull.Value)
            db.AddParameter("@TaskKey", DBNull.Value)
            ' Unlike retrieveCCStatements, imported rows carry no ChargedByKey or GLCompanyKey;
            ' both stay null.
            db.AddParameter("@ChargedByKey", DBNull.Value)
            db.AddParameter("@Amount", numAmount)
            db.AddParameter("@TransactionDate", pmsCriteria("TransactionDate"))
            db.AddParameter("@FITID", pmsCriteria("FITID"))
            db.AddParameter("@PayeeName", pmsCriteria("PayeeName"))
            db.AddParameter("@Memo", OverrideBlank(pmsCriteria("Memo")))
            db.AddParameter("@FID", DBNull.Value)
            db.AddParameter("@TransactionPostedDate", pmsCriteria("TransactionPostedDate"))
            db.AddParameter("@TransactionAccountID", tempCCNumber)

            db.AddParameter("@TransactionType", pmsCriteria("TransactionType"))
            db.AddParameter("@OfficeKey", DBNull.Value)
            db.AddParameter("@GLCompanyKey", DBNull.Value)
            db.AddParameter("@DepartmentKey", DBNull.Value)
            db.AddParameter("@ExpenseAccountKey", DBNull.Value)


            db.ExecNonQuery("sptCCEntryUpdate")
            Dim retVal As Long = db.ReturnValue
            If retVal < 0 Then
                Select Case retVal
                    Case -2
                        Throw New ApplicationException("In order to properly map transactions in the OFX file, each credit card in Evrebex must have Credit Card number set up on the GL Account under Download Options")
                    Case -1  'CC Transaction already imported
                        appendError("Transaction has already been downloaded.", "row")
                        Continue For
                End Select
            End If
        Next
        Return glAccountKey
    End Function

    ''' <summary>
    ''' Links one credit card entry to one voucher through sptCCEntryUpdateMatch. Keys missing from
    ''' the request are sent as 0. Returns -1 and -2 become entry or voucher errors, and other
    ''' negative values add no message.
    ''' </summary>
    Public Function matchEntryToVoucher(ByVal request As ASObject) As ASObject
        ' Validate the request, if we have a session, get parameters
        If Not initRequest(request) Then Return response

        ' Get the credit card Entry key and Voucher key. Validate these keys and display proper error message.

        ' Get the credit card entry key from the request parameters
        Dim ccEntryKey As Long = OverrideBlank(parms("CCEntryKey"), 0, "")

        ' Get the voucher key from the request parameters
        Dim voucherKey As Long = OverrideBlank(parms("VoucherKey"), 0, "")

        Try

            'Fill statement parameters, executing the stored procedure
            db.RemoveParameters()
            db.AddParameter("@CCEntryKey", ccEntryKey)
            db.AddParameter("@VoucherKey", voucherKey)
            db.ExecNonQuery("sptCCEntryUpdateMatch")
            Dim retVal As Long = db.ReturnValue
            If retVal < 0 Then
                Select Case retVal
                    Case -1 'Invalid Credit Card entry
                        appendError("Invalid Credit Card entry.", "row")
                    Case -2 'Invalid Voucher
                        appendError("Invalid Voucher.", "row")
                End Select
            End If
        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        Return setResponse()

    End Function
    ''' <summary>
    ''' Runs sptCCEntryMarkAsProcessed once per item in CCEntryKeys, tagging each error with that
    ''' entry's key so it can be tied to its row. The -1 and -2 results do not stop the loop, but an
    ''' exception does, leaving earlier items processed and later ones untouched.
    ''' </summary>
    Public Function markAsProcessed(ByVal request As ASObject) As ASObject
        ' Validate the request, if we have a session, get parameters
        If Not initRequest(request) Then Return response

        ' Get the credit card Entry keys
        Dim ccEntryKeys As Array = parms("CCEntryKeys")
        Dim ccEntry As ASObject
        Try
            For Each ccEntry In ccEntryKeys
                db.RemoveParameters()
                db.AddParameter("@CCEntryKey", ccEntry("CCEntryKey"))
                db.ExecNonQuery("sptCCEntryMarkAsProcessed")
                Dim retVal As Long = db.ReturnValue
                If retVal < 0 Then
                    Select Case retVal
                        Case -1 'Invalid Credit Card entry
                            appendError("Invalid Credit Card entry.", "CCEntryKey", ccEntry("CCEntryKey"))
                        Case -2 'Transaction has already been processed.
                            appendError("Trasnaction has already been processed.", "CCEntryKey", ccEntry("CCEntryKey"))
                    End Select
                End If
            Next
        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        Return setResponse()

    End Function
    ''' <summary>
    ''' Sets CCEntryKey to 0 on each listed voucher of the current company whose CCEntryKey is still
    ''' null, which removes it from the unmatched list. It then reloads that list (credit card
    ''' vouchers with a null CCEntryKey) and returns it as the unMatched table.
    ''' </summary>
    Public Function markUnmatchedAsProcessed(ByVal request As ASObject) As ASObject
        ' Validate the request, if we have a session, get parameters
        If Not initRequest(request) Then Return response

        ' Get the voucher keys
        Dim voucherKeys As Array = parms("VoucherKeys")
        Dim voucher As ASObject
        ' Despite its name, this variable holds the SQL text for both statements, not an entry
        ' key.
        Dim ccEntryKey As String = ""

        For Each voucher In voucherKeys
            ' Only keys above 0 are updated; CLng makes the value a whole number before it is
            ' placed in the statement.
            If voucher("VoucherKey") > 0 Then
                ' The CCEntryKey IS NULL condition leaves vouchers already matched to an entry as
                ' they are, and the CompanyKey parameter limits the update to the current company.
                ccEntryKey = "UPDATE tVoucher SET CCEntryKey = 0 WHERE VoucherKey = " & CLng(voucher("VoucherKey")) & " AND CCEntryKey IS NULL AND CompanyKey = @CompanyKey"
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.ExecNonQuery(CommandType.Text, ccEntryKey, True)
            End If
        Next

        ccEntryKey = "SELECT v.*, p.ProjectNumber, p.ProjectName, p.ProjectNumber + ' - ' + p.ProjectName AS ProjectFullName, c.VendorID + ' - ' + c.CompanyName AS VendorFullName "
        ccEntryKey &= ",case "
        ' When the voucher's BoughtFromKey finds no company, the left join gives a null CompanyKey
        ' and the free-text BoughtFrom is shown; otherwise the vendor's ID and name are shown.
        ccEntryKey &= " when isnull(c2.CompanyKey, 0) = 0 then v.BoughtFrom"
        ccEntryKey &= " else c2.VendorID + ' - ' + c2.CompanyName"
        ccEntryKey &= " end as RealVendorFullName"
        ccEntryKey &= " FROM tVoucher v (nolock) "
        ccEntryKey &= " LEFT OUTER JOIN tProject p (nolock) on v.ProjectKey = p.ProjectKey "
        ccEntryKey &= " LEFT OUTER JOIN tCompany c (nolock) on v.VendorKey = c.CompanyKey "
        ccEntryKey &= " LEFT OUTER JOIN tCompany c2 (nolock) on v.BoughtFromKey = c2.CompanyKey "
        ccEntryKey &= " WHERE v.CCEntryKey IS NULL "

        ccEntryKey &= " AND v.CompanyKey =" & companyKey
        ccEntryKey &= " AND ISNULL(v.CreditCard, 0) = 1 "

        db.RemoveParameters()
        ' The table name is the same unMatched that getDataSet gives its second table.
        addTable(db.ExecuteDataTable(CommandType.Text, ccEntryKey), "unMatched")

        Return setResponse()
    End Function
    ''' <summary>
    ''' Saves the edited item with updateCCEntry. Only when that returns a key above 0 does it
    ''' convert the entry into a voucher with sptVoucherConvertFromCCEntry, using the item's
    ''' PostingDate and the current user. Each known negative return maps to a message keyed by
    ''' CCEntryKey, and a non-negative return is added as the new identity.
    ''' </summary>
    Public Function createVoucherFromCCEntry(ByVal request As ASObject) As ASObject
        ' Validate the request, if we have a session, get parameters
        If Not initRequest(request) Then Return response

        ' Get the credit card Entry key
        Dim ccEntry As ASObject = parms("item")

        Try
            'update the credit card entry
            If updateCCEntry(ccEntry) > 0 Then
                'fill statement parameters
                db.RemoveParameters()
                db.AddParameter("@CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                db.AddParameter("@PostingDate", DBValue(ccEntry.Item("PostingDate")))
                db.AddParameter("@CreatedByKey", userKey)
                db.ExecNonQuery("sptVoucherConvertFromCCEntry")
                Dim retVal As Long = db.ReturnValue
                If retVal < 0 Then
                    Select Case retVal
                        Case -1  'No Budget Task
                            appendError("No Budget Task.", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                        Case -1002  'Project Status does not allow expenses
                            appendError("The Project Status on the selected project does not allow Expenses to be added", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                        Case -2    'Invalid Credit Card
                            appendError("Invalid Credit Card.", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                        Case -3    'Unable to find Credit Card entry
                            appendError("Unable to find Credit Card entry.", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                        Case -4    'Credit Card charge already exists for that entry
                            appendError("Credit Card charge already exists for that entry.", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                        Case -5    'You can not specify tax when paying a vendor invoice
                            appendError("You can not specify tax when paying a vendor invoice", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                        Case -6    'You can not specify a project when paying a vendor invoice
                            appendError("You can not specify a project when paying a vendor invoice", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                        Case -7    'The amount on the credit card transaction does not match the open amount on the vendor invoice
                            appendError("The amount on the credit card transaction does not match the open amount on the vendor invoice", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                        Case -8    'credit card transaction and the project have different GL companies
                            appendError("The credit card transaction and the project have different GL companies", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                        Case -9    'credit card transaction and the vendor invoice have different GL companies
                            appendError("The credit card transaction and the vendor invoice have different GL companies", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                        Case -10    'credit card transaction and the office have different GL companies
                            appendError("The credit card transaction and the office have different GL companies", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                        Case -11    'amount on the credit card transaction and the splits is not the same
                            appendError("The amount on the credit card transaction and the splits is not the same", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                        Case -1001    'invoice number already exists for this vendor
                            appendError("This invoice number already exists for this vendor", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                        Case -2000
                            appendError("Something went wrong with the Voucher Detail", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                        Case -2002
                            appendError("A Project on a detail line does not allow expenses", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                        Case -2003
                            appendError("Detail line can not be added to a posted voucher", "CCEntryKey", OverrideBlank(ccEntry.Item("CCEntryKey"), 0, ""))
                    End Select
                Else
                    addIdentity(db.ReturnValue)
                End If
            End If
        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        Return setResponse()
    End Function

    ' Private Methods
    Private Function updateCCEntry(ByVal dataItem As ASObject) As Long
        ' Sends every editable field of dataItem to sptCCEntryUpdate, with key fields given a 0
        ' fallback and then wrapped in DBValue, and amounts given a decimal fallback. The
        ' procedure's return value is both stored in data and returned, so callers treat a
        ' positive value as the saved key. An exception appends its message and returns -1, the
        ' same value a -1 procedure result produces.
        Try
            db.RemoveParameters()
            db.AddParameter("@CCEntryKey", OverrideBlank(dataItem("CCEntryKey"), 0, ""))
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@GLAccountKey", DBValue(OverrideBlank(dataItem("GLAccountKey"), 0, "")))
            db.AddParameter("@ProjectKey", DBValue(OverrideBlank(dataItem("ProjectKey"), 0, "")))
            db.AddParameter("@VendorKey", DBValue(OverrideBlank(dataItem("VendorKey"), 0, "")))
            db.AddParameter("@ItemKey", DBValue(OverrideBlank(dataItem("ItemKey"), 0, "")))
            db.AddParameter("@ChargedByKey", DBValue(OverrideBlank(dataItem("ChargedByKey"), 0, "")))
            db.AddParameter("@VoucherKey", DBValue(OverrideBlank(dataItem("VoucherKey"), 0, "")))
            db.AddParameter("@TaskKey", DBValue(OverrideBlank(dataItem("TaskKey"), 0, "")))
            db.AddParameter("@Amount", OverrideBlank(dataItem("Amount"), 0D, "", 2))
            db.AddParameter("@TransactionDate", dataItem("TransactionDate"))
            db.AddParameter("@FITID", dataItem("FITID"))
            db.AddParameter("@PayeeName", OverrideBlank(dataItem("PayeeName")))
            db.AddParameter("@Memo", OverrideBlank(dataItem("Memo")))
            db.AddParameter("@FID", DBNull.Value)
            db.AddParameter("@TransactionPostedDate", dataItem("TransactionPostedDate"))
            db.AddParameter("@TransactionAccountID", dataItem("TransactionAccountID"))

            db.AddParameter("@TransactionType", dataItem("TransactionType"))
            db.AddParameter("@OfficeKey", DBValue(OverrideBlank(dataItem("OfficeKey"), 0, "")))
            db.AddParameter("@GLCompanyKey", DBValue(OverrideBlank(dataItem("GLCompanyKey"), 0, "")))
            db.AddParameter("@DepartmentKey", DBValue(OverrideBlank(dataItem("DepartmentKey"), 0, "")))
            db.AddParameter("@ExpenseAccountKey", DBValue(OverrideBlank(dataItem("ExpenseAccountKey"), 0, "")))
            db.AddParameter("@Overhead", OverrideBlank(dataItem("Overhead"), 0, ""))
            db.AddParameter("@ClassKey", DBValue(OverrideBlank(dataItem("ClassKey"), 0, "")))
            db.AddParameter("@SalesTaxKey", DBValue(OverrideBlank(dataItem("SalesTaxKey"), 0, "")))
            db.AddParameter("@SalesTax2Key", DBValue(OverrideBlank(dataItem("SalesTax2Key"), 0, "")))
            db.AddParameter("@SalesTaxAmount", OverrideBlank(dataItem("SalesTaxAmount"), 0D, "", 2))
            db.AddParameter("@SalesTax2Amount", OverrideBlank(dataItem("SalesTax2Amount"), 0D, "", 2))
            ' These flags are saved on the entry itself; updateCCEntries writes the split rows
            ' separately after this save succeeds.
            db.AddParameter("@SplitProjects", OverrideBlank(dataItem("SplitProjects"), 0, ""))
            db.AddParameter("@SplitVouchers", OverrideBlank(dataItem("SplitVouchers"), 0, ""))
            db.AddParameter("@Billable", OverrideBlank(dataItem("Billable"), 0, ""))
            db.AddParameter("@Receipt", OverrideBlank(dataItem("Receipt"), 0, ""))

            db.ExecNonQuery("sptCCEntryUpdate")
            Dim retVal As Long = db.ReturnValue
            If retVal < 0 Then
                Select Case retVal
                    Case -1
                        appendError("Something went wrong with the update", "row")

                End Select
            End If
            ' data is written even for a negative result, so after a failed save CCEntryKey in the
            ' response holds that negative code.
            data(primaryKeyField) = retVal
            Return retVal
        Catch ex As Exception
            appendError(ex.Message, "row")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Normalises and checks one import row. It resolves GLAccountKey to a credit card GL account
    ''' of the row's company, checks lengths, the amount and the dates, maps TransactionType through
    ''' validCCTransType, and enforces that FITID is unique per GL account. A row without
    ''' TransactionPostedDate gets the current date, formatted with the culture of the session
    ''' loaded for UserKey. Returns True only when the row has no errors.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.prepImport

        Dim validate As New GALTEVIO.Framework.Functions
        Dim session As New GALTEVIO.Framework.DBSession
        Dim tCCTran As String
        Dim tGLKey As Long

        session.Load("user", UserKey)

        With validation
            tGLKey = validate.ValidGLAccount(.companyKey, .getFieldValue("GLAccountKey"), GALTEVIO.Framework.GLAccountType.CreditCard, False)
            .setEntityKey("GLAccountKey", tGLKey)
            .validLength("FITID", 100)
            .validNumber("Amount")
            .validLength("PayeeName", 100)
            .validLength("TransactionType", 50)
            .validLength("Memo", 2000)
            .validDate("TransactionDate")
            If Not .columnExists("TransactionPostedDate") Then
                .setFieldValue("TransactionPostedDate", ToSystemDate(getSQLDate(Now(), False), "", session.Culture))
            Else
                .validDate("TransactionPostedDate")
            End If

            ' An empty result from validCCTransType is reported as a row error; otherwise the
            ' returned value replaces the raw TransactionType.
            tCCTran = validate.validCCTransType(.getFieldValue("TransactionType"))
            If tCCTran = "" Then
                .addRowError("The value '" & .getFieldValue("TransactionType") & "' in field " & .getFriendlyFieldName("TransactionType") & " must either be Debit, Credit, Payment or FI Fee.")
            Else
                .setFieldValue("TransactionType", tCCTran)
            End If

            ' A row with no FITID field gets a new GUID, so it cannot match an existing entry; a
            ' present FITID is looked up in tCCEntry for the same GL account.
            If .row("FITID") Is Nothing Then
                .setFieldValue("FITID", System.Guid.NewGuid().ToString())
            Else
                If .required("FITID") Then
                    db.RemoveParameters()
                    dt = db.ExecuteDataTable(CommandType.Text, "SELECT CCVoucherKey, CCEntryKey FROM tCCEntry (nolock) WHERE GLAccountKey = " & tGLKey.ToString & " AND FITID = " & SQLValueSafe(.getFieldValue("FITID"), True))
                    If db.Populated Then
                        ' An existing entry whose CCVoucherKey is below 0 is deleted so the new
                        ' row replaces it, but only if this row has no errors so far. If that
                        ' entry's CCVoucherKey is 0 or more, or the row already has errors, a
                        ' duplicate FITID error is added instead.
                        If CLng(dt.Rows(0)("CCVoucherKey")) < 0 And Not .rowErrorsExist Then
                            'Defaulting the CC Entry Keys and CCVoucherKeys to -1 or 0 so Vouchers or CCEntry due to errors can be removed and not re-imported.  
                            'In case the previous import is scrapped for a new one.
                            'Make sure the CCVoucherKey has not been overwritten with a positive number and is still the default value of less than 0
                            db.RemoveParameters()
                            db.ExecNonQuery(CommandType.Text, "DELETE tCCEntry WHERE CCEntryKey = " & dt.Rows(0)("CCEntryKey"), True)
                        Else
                            .addRowError("An entry with this FITID already exists. FITID (bank transaction ID) must be unique.")
                        End If
                    End If
                End If
            End If

        End With

        Return Not validation.rowErrorsExist
    End Function

    ''' <summary>
    ''' Requires the six fields every imported entry needs; TransactionPostedDate is filled on any
    ''' row prepImport handled, because prepImport defaults it when absent.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.validateData
        With validation
            .required("GLAccountKey")
            .required("Amount")
            .required("PayeeName")
            .required("TransactionType")
            .required("TransactionDate")
            .required("TransactionPostedDate")
        End With

        Return Not validation.rowErrorsExist
    End Function
End Class
End Namespace
