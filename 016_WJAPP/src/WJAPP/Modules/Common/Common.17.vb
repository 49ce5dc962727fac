' Server-side request handlers that each start with initRequest, read inputs from parms, call
' stored procedures through the shared db object and return the tables they add to the response.
' The two GL transaction handlers first create session temp tables (#revaluerate, #ClassKeys,
' #GLCompanyKeys, #OfficeKeys, #DepartmentKeys) and fill them from comma lists. They then run the
' transaction procedures on the same connection. AutoCloseConnection is switched off for that
' sequence because SQL Server drops # temp tables when the session that created them ends. The
' other handlers run single maintenance or settings procedures, and private helpers fill the
' revalue rate table and send approval emails.
#Region "Imports"
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports System.Web
Imports WJAPI.Payments
Imports WJAPP.Modules.Common
Imports com.TheSilentGroup.Fluorine
#End Region
Namespace WJAPP.Modules.Common
    Partial Public Class Common
        Inherits RemoteObjectHandler

#Region "Global Declarations"
#Region " Global Parameters "
#End Region

#Region " Private Functions & Subs "
#End Region
#End Region

        ''' <summary>
        ''' Returns the transaction detail for one GL account or for all of them, together with an
        ''' optional beginning balance and an optional set of earlier transactions. Each result is
        ''' added as a named table to the response.
        ''' </summary>
        Public Function getGLTransactionsVat(ByVal request As ASObject) As ASObject

            Dim GLAccountKey As Long
            Dim StartDate As String
            Dim EndDate As String
            Dim GLCompanyKeys As String
            Dim ClassKeys As String
            Dim DepartmentKeys As String
            Dim OfficeKeys As String
            Dim CashBasis As Integer
            Dim CashBasisLegacy As Integer
            Dim IncludeUnPosting As Boolean
            Dim RevalueRates As Array
            Dim sSQL As String

            ' When initRequest fails, the response it prepared is returned unchanged, and no temp
            ' tables or queries are run.
            If Not initRequest(request) Then Return response

            ' Both a blank key and a key of 0 end up as -1, so later checks only need to test for
            ' a positive value to know whether a single account was requested.
            GLAccountKey = OverrideBlank(parms("GLAccountKey"), -1L, "")
            If GLAccountKey = 0 Then GLAccountKey = -1
            StartDate = OverrideBlank(parms("StartDate"), "")
            EndDate = OverrideBlank(parms("EndDate"), "")
            GLCompanyKeys = OverrideBlank(parms("GLCompanyKeys"), "")
            ClassKeys = OverrideBlank(parms("ClassKeys"), "")
            DepartmentKeys = OverrideBlank(parms("DepartmentKeys"), "")
            OfficeKeys = OverrideBlank(parms("OfficeKeys"), "")
            CashBasis = OverrideBlank(parms("CashBasis"), 0L, "")
            CashBasisLegacy = OverrideBlank(parms("CashBasisLegacy"), 0L, "")
            ' Any non-zero value turns the unposting-history flag on, not just 1.
            IncludeUnPosting = OverrideBlank(parms("IncludeUnpostingHistory"), 0L, "") <> 0
            RevalueRates = parms("RevalueRates")
            ' Keeps the connection open across the following calls so that each temp table created
            ' below still exists when the procedures run. The Finally block turns auto-close back
            ' on.
            db.AutoCloseConnection = False
            Try

            ' The table is always created, even with no rates supplied. In that case it stays
            ' empty.
            sSQL = "create table #revaluerate (CurrencyID2 varchar(30) null, PreviousRate decimal(24,7) null, CurrentRate decimal(24,7) null) "

            db.RemoveParameters()
            db.ExecNonQuery(CommandType.Text, sSQL)
            ' Only filled when the caller sent a RevalueRates array. A missing key gives Nothing
            ' and skips the fill.
            If RevalueRates IsNot Nothing Then
                GenerateRevalueRates(RevalueRates)
            End If
            db.RemoveParameters()

            ' Created before the list is checked, so the table exists but is empty when ClassKeys
            ' is blank.
            db.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)")

            ' Splits the comma list and inserts each value that is not negative. For "4,-1,7", the
            ' rows 4 and 7 are inserted. An entry that OverrideBlank turns into 0 is still
            ' inserted, because only negatives are skipped.
            If ClassKeys <> "" Then
                Dim lsa As String()
                Dim lspk As Long
                lsa = ClassKeys.Split(New Char() {","c})
                For Each s As String In lsa
                    lspk = OverrideBlank(s, 0L, "")
                    If Not lspk < 0 Then
                        ' Clears parameters left over from earlier calls before each plain-text
                        ' insert.
                        db.RemoveParameters()
                        db.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & lspk.ToString & ")")
                    End If
                Next
            End If

            db.RemoveParameters()

            ' Same create-then-fill pattern as the class keys, using the company key list.
            db.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)")

            If GLCompanyKeys <> "" Then
                Dim lsa As String()
                Dim lspk As Long
                lsa = GLCompanyKeys.Split(New Char() {","c})
                For Each s As String In lsa
                    lspk = OverrideBlank(s, 0L, "")
                    If Not lspk < 0 Then
                        db.RemoveParameters()
                        db.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & lspk.ToString & ")")
                    End If
                Next
            End If

            db.RemoveParameters()

            ' Same pattern for office keys.
            db.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)")

            If OfficeKeys <> "" Then
                Dim lsa As String()
                Dim lspk As Long
                lsa = OfficeKeys.Split(New Char() {","c})
                For Each s As String In lsa
                    lspk = OverrideBlank(s, 0L, "")
                    If Not lspk < 0 Then
                        db.RemoveParameters()
                        db.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" & lspk.ToString & ")")
                    End If
                Next
            End If
            db.RemoveParameters()

            ' Same pattern for department keys.
            db.ExecNonQuery(CommandType.Text, "CREATE TABLE #DepartmentKeys (DepartmentKey int NULL)")

            If DepartmentKeys <> "" Then
                Dim lsa As String()
                Dim lspk As Long
                lsa = DepartmentKeys.Split(New Char() {","c})
                For Each s As String In lsa
                    lspk = OverrideBlank(s, 0L, "")
                    If Not lspk < 0 Then
                        db.RemoveParameters()
                        db.ExecNonQuery(CommandType.Text, "INSERT #DepartmentKeys (DepartmentKey) VALUES (" & lspk.ToString & ")")
                    End If
                Next
            End If

            ' A beginning balance only makes sense for one real account, so it is skipped when
            ' GLAccountKey is -1. The BeginningBalance table is then absent from the response.
            If GLAccountKey > 0 Then
                db.RemoveParameters()
                db.AddParameter("@GLAccountKey", GLAccountKey)
                db.AddParameter("@StartDate", StartDate)
                db.AddParameter("@CashBasis", CashBasis)
                db.AddParameter("@CashBasisLegacy", CashBasisLegacy)
                db.AddParameter("@UserKey", userKey)
                dt = db.ExecuteDataTable("sptTransactionCorpPLDrillDownBeginBalance")
                addTable(dt, "BeginningBalance")
            End If

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            ' Passed through DBValue with -1 as the second argument, which is the same value used
            ' above to mean "no single account".
            db.AddParameter("@GLAccountKey", DBValue(GLAccountKey, -1L))
            db.AddParameter("@StartDate", StartDate)
            db.AddParameter("@EndDate", EndDate)
            db.AddParameter("@CashBasis", CashBasis)
            db.AddParameter("@CashBasisLegacy", CashBasisLegacy)
            db.AddParameter("@Entity", OverrideBlank(parms("Entity"), ""))
            db.AddParameter("@Reference", OverrideBlank(parms("Reference")))
            db.AddParameter("@IncludeUnpostingHistory", IncludeUnPosting)
            db.AddParameter("@UserKey", userKey)
            dt = db.ExecuteDataTable("sptTransactionDetailList")
            ' The table is only added when the procedure returned rows, so callers must allow
            ' GLTransactions to be missing.
            If db.Populated Then addTable(dt, "GLTransactions")

            ' The earlier-transactions query runs only when GetPreviousTransactions is positive.
            ' It covers everything from the fixed early date up to the day before StartDate.
            If OverrideBlank(parms("GetPreviousTransactions"), 0L, "") > 0 Then
                ' An empty StartDate becomes Date.MinValue. A non-empty value must parse under the
                ' invariant culture, otherwise Date.Parse throws and the Finally block still
                ' restores auto-close.
                Dim dtStartDate As Date = If(StartDate = "", Date.MinValue, Date.Parse(StartDate, System.Globalization.CultureInfo.InvariantCulture))
                Dim lastDay As String
                ' Start dates before the year 2000, including the MinValue case, make the end date
                ' equal to the fixed start date. The query then covers just that single day.
                If dtStartDate.Year < 2000 Then
                    lastDay = "01/01/1950"
                Else
                    ' Steps back one day so that this range ends just before the main range
                    ' begins. For example, a start on the 1st of March gives the last day of
                    ' February, written in MM/dd/yyyy form.
                    dtStartDate = dtStartDate.AddDays(-1)
                    lastDay = dtStartDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                End If
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@GLAccountKey", DBValue(GLAccountKey, -1L))
                db.AddParameter("@StartDate", "01/01/1950")
                db.AddParameter("@EndDate", lastDay)
                db.AddParameter("@CashBasis", CashBasis)
                db.AddParameter("@CashBasisLegacy", CashBasisLegacy)
                db.AddParameter("@Entity", OverrideBlank(parms("Entity")))
                db.AddParameter("@Reference", OverrideBlank(parms("Reference")))
                db.AddParameter("@IncludeUnpostingHistory", IncludeUnPosting)
                db.AddParameter("@UserKey", userKey)
                dt = db.ExecuteDataTable("sptTransactionDetailList")
                If db.Populated Then addTable(dt, "PreviousGLTransactions")
            End If
            Finally
                db.AutoCloseConnection = True
            End Try
            ' setResponse builds the final response from the tables added above.
            Return setResponse()

        End Function

        ''' <summary>
        ''' Same flow as getGLTransactionsVat, but it uses sptTransactionDetailListPL and has no
        ''' beginning balance step, so only GLTransactions and PreviousGLTransactions can appear.
        ''' </summary>
        Public Function getGLTransactionsPL(ByVal request As ASObject) As ASObject

            Dim GLAccountKey As Long
            Dim StartDate As String
            Dim EndDate As String
            Dim GLCompanyKeys As String
            Dim ClassKeys As String
            Dim DepartmentKeys As String
            Dim OfficeKeys As String
            Dim CashBasis As Integer
            Dim CashBasisLegacy As Integer
            Dim IncludeUnPosting As Boolean
            Dim RevalueRates As Array
            Dim sSql As String

            If Not initRequest(request) Then Return response

            GLAccountKey = OverrideBlank(parms("GLAccountKey"), -1L, "")
            ' A key of 0 is treated like a blank key, giving -1, which means "all accounts".
            If GLAccountKey = 0 Then GLAccountKey = -1
            StartDate = OverrideBlank(parms("StartDate"), "")
            EndDate = OverrideBlank(parms("EndDate"), "")
            GLCompanyKeys = OverrideBlank(parms("GLCompanyKeys"), "")
            ClassKeys = OverrideBlank(parms("ClassKeys"), "")
            DepartmentKeys = OverrideBlank(parms("DepartmentKeys"), "")
            OfficeKeys = OverrideBlank(parms("OfficeKeys"), "")
            CashBasis = OverrideBlank(parms("CashBasis"), 0L, "")
            CashBasisLegacy = OverrideBlank(parms("CashBasisLegacy"), 0L, "")
            IncludeUnPosting = OverrideBlank(parms("IncludeUnpostingHistory"), 0L, "") <> 0
            RevalueRates = parms("RevalueRates")
            ' The connection must stay open so the temp tables created next survive until the PL
            ' procedure runs.
            db.AutoCloseConnection = False
            Try

            sSql = "create table #revaluerate (CurrencyID2 varchar(30) null, PreviousRate decimal(24,7) null, CurrentRate decimal(24,7) null) "

            db.RemoveParameters()
            db.ExecNonQuery(CommandType.Text, sSql)
            ' Rates are only inserted when supplied. Otherwise #revaluerate exists but is empty.
            If RevalueRates IsNot Nothing Then
                GenerateRevalueRates(RevalueRates)
            End If
            db.RemoveParameters()

            db.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)")

            ' Class keys are split on commas and every non-negative value is inserted, including
            ' any entry that becomes 0.
            If ClassKeys <> "" Then
                Dim lsa As String()
                Dim lspk As Long
                lsa = ClassKeys.Split(New Char() {","c})
                For Each s As String In lsa
                    lspk = OverrideBlank(s, 0L, "")
                    If Not lspk < 0 Then
                        db.RemoveParameters()
                        db.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & lspk.ToString & ")")
                    End If
                Next
            End If

            db.RemoveParameters()

            db.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)")

            ' Company keys follow the same split-and-insert rule as the class keys.
            If GLCompanyKeys <> "" Then
                Dim lsa As String()
                Dim lspk As Long
                lsa = GLCompanyKeys.Split(New Char() {","c})
                For Each s As String In lsa
                    lspk = OverrideBlank(s, 0L, "")
                    If Not lspk < 0 Then
                        db.RemoveParameters()
                        db.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & lspk.ToString & ")")
                    End If
                Next
            End If

            db.RemoveParameters()

            db.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)")

            ' Office keys follow the same rule.
            If OfficeKeys <> "" Then
                Dim lsa As String()
                Dim lspk As Long
                lsa = OfficeKeys.Split(New Char() {","c})
                For Each s As String In lsa
                    lspk = OverrideBlank(s, 0L, "")
                    If Not lspk < 0 Then
                        db.RemoveParameters()
                        db.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" & lspk.ToString & ")")
                    End If
                Next
            End If
            db.RemoveParameters()

            db.ExecNonQuery(CommandType.Text, "CREATE TABLE #DepartmentKeys (DepartmentKey int NULL)")

            ' Department keys follow the same rule.
            If DepartmentKeys <> "" Then
                Dim lsa As String()
                Dim lspk As Long
                lsa = DepartmentKeys.Split(New Char() {","c})
                For Each s As String In lsa
                    lspk = OverrideBlank(s, 0L, "")
                    If Not lspk < 0 Then
                        db.RemoveParameters()
                        db.ExecNonQuery(CommandType.Text, "INSERT #DepartmentKeys (DepartmentKey) VALUES (" & lspk.ToString & ")")
                    End If
                Next
            End If

            ' Main query over StartDate to EndDate. Its result is added only when db reports rows.
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@GLAccountKey", DBValue(GLAccountKey, -1L))
            db.AddParameter("@StartDate", StartDate)
            db.AddParameter("@EndDate", EndDate)
            db.AddParameter("@CashBasis", CashBasis)
            db.AddParameter("@CashBasisLegacy", CashBasisLegacy)
            db.AddParameter("@Entity", OverrideBlank(parms("Entity"), ""))
            db.AddParameter("@Reference", OverrideBlank(parms("Reference")))
            db.AddParameter("@IncludeUnpostingHistory", IncludeUnPosting)
            db.AddParameter("@UserKey", userKey)
            dt = db.ExecuteDataTable("sptTransactionDetailListPL")
            If db.Populated Then addTable(dt, "GLTransactions")

            ' The optional earlier range runs from the fixed early date to the day before
            ' StartDate, or collapses to the early date alone when StartDate is empty or before
            ' 2000.
            If OverrideBlank(parms("GetPreviousTransactions"), 0L, "") > 0 Then
                Dim dtStartDate As Date = If(StartDate = "", Date.MinValue, Date.Parse(StartDate, System.Globalization.CultureInfo.InvariantCulture))
                Dim lastDay As String
                If dtStartDate.Year < 2000 Then
                    lastDay = "01/01/1950"
                Else
                    dtStartDate = dtStartDate.AddDays(-1)
                    lastDay = dtStartDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                End If
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@GLAccountKey", DBValue(GLAccountKey, -1L))
                db.AddParameter("@StartDate", "01/01/1950")
                db.AddParameter("@EndDate", lastDay)
                db.AddParameter("@CashBasis", CashBasis)
                db.AddParameter("@CashBasisLegacy", CashBasisLegacy)
                db.AddParameter("@Entity", OverrideBlank(parms("Entity")))
                db.AddParameter("@Reference", OverrideBlank(parms("Reference")))
                db.AddParameter("@IncludeUnpostingHistory", IncludeUnPosting)
                db.AddParameter("@UserKey", userKey)
                dt = db.ExecuteDataTable("sptTransactionDetailListPL")
                If db.Populated Then addTable(dt, "PreviousGLTransactions")
            End If

            Finally
                ' Restored whether or not any step threw.
                db.AutoCloseConnection = True
            End Try
            Return setResponse()

        End Function

        ''' <summary>
        ''' Returns the user list of one security group and the group record itself as two tables.
        ''' The response is returned directly after setEndTime instead of going through setResponse.
        ''' </summary>
        Public Function getSecurityGroupUsers(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            db.RemoveParameters()
            db.AddParameter("@SecurityGroupKey", parms("securityGroupKey"))
            db.AddParameter("@CompanyKey", companyKey)
            addTable(db.ExecuteDataTable("sptSecurityGroupGetUserList"), "Users")

            db.RemoveParameters()
            db.AddParameter("@SecurityGroupKey", parms("securityGroupKey"))
            ' Asks sptSecurityGroupGet with Active set to 1.
            db.AddParameter("@Active", 1L)
            addTable(db.ExecuteDataTable("sptSecurityGroupGet"), "SecurityGroup")

            setEndTime()
            Return response
        End Function

        ''' <summary>
        ''' Refills #revaluerate from the client's rate objects. The table must already exist on the
        ''' open connection, which both GL handlers ensure before calling this.
        ''' </summary>
        Private Sub GenerateRevalueRates(ByVal revalueRates As Array)

            Dim sSql As String

            ' Truncating first means a repeated call replaces the rates instead of adding to them.
            sSql = "truncate table #revaluerate"
            db.RemoveParameters()
            db.ExecNonQuery(CommandType.Text, sSql)

            For Each rate As Object In revalueRates
                ' A missing or blank rate defaults to 1.0. The 7 passed here lines up with the
                ' seven-decimal scale of the rate columns.
                Dim previousRate As Double = OverrideBlank(rate("PreviousRate"), 1.0, "", 7)
                Dim currentRate As Double = OverrideBlank(rate("CurrentRate"), 1.0, "", 7)
                Dim currencyID As String = OverrideBlank(rate("CurrencyID"), "")

                sSql = "insert #revaluerate (CurrencyID2 , PreviousRate, CurrentRate) values ( "
                sSql &= "@CurrencyID"
                ' The rates are written into the SQL text with the invariant culture so the
                ' decimal separator is always a dot. A comma separator would split one value into
                ' two in the VALUES list.
                sSql &= ", " & previousRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
                sSql &= ", " & currentRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
                sSql &= ")"
                db.RemoveParameters()
                ' Only the currency ID goes in as a parameter. It is reset for each row because
                ' RemoveParameters clears the previous one.
                db.AddParameter("@CurrencyID", currencyID)
                db.ExecNonQuery(CommandType.Text, sSql)
            Next

        End Sub

        ''' <summary>
        ''' Builds one EmailV2 for the current company and user and adds the sender as recipient
        ''' only when the address validates. It sends mail only for the entities "tChange" and
        ''' "ProjectRequest"; any other entity value sends nothing.
        ''' </summary>
        Private Sub NotifySender(ByVal subject As String, ByVal senderEmail As String, ByVal entityKey As Long, ByVal entity As String, ByVal action As Integer, ByVal approvalStepKey As Long, ByVal changeRequestSubject As String)
            Dim email As EmailV2
            Dim e As EmailV2 = New EmailV2(companyKey, userKey)
            If ValidateEMail(OverrideNull(senderEmail)) Then
                e.addTo(OverrideNull(senderEmail))
            End If

            ' For a change entity, the action, approval step and change subject are passed as
            ' extra page data for the approval-pending email page.
            If entity = "tChange" Then
                Dim p As New ASObject
                p("action") = action
                p("approvalStepKey") = approvalStepKey
                p("changeRequestSubject") = changeRequestSubject
                ' Mail is sent only when processEmailPage returns a positive value. The subject is
                ' set just before sending.
                If e.processEmailPage(EmailV2.EmailType.ApprovalPending, entityKey, Nothing, False, p) > 0 Then
                    email = e
                    email.subject = subject
                    email.sendMail()
                End If
            End If

            ' For a project request, the action goes in one object and a second object carries the
            ' company key with zeroed user, message and action.
            If entity = "ProjectRequest" Then
                Dim p = New ASObject
                p("action") = action
                Dim pp As New ASObject
                pp("CompanyKey") = companyKey
                pp("UserKey") = 0
                pp("message") = ""
                pp("action") = 0
                If e.processEmailPage(EmailV2.EmailType.ResourceRequest, entityKey, p, False, pp) > 0 Then
                    email = e
                    email.subject = subject
                    email.sendMail()
                End If
            End If
            e = Nothing
        End Sub

        ''' <summary>
        ''' Removes every queued cross-project predecessor entry for the caller's company.
        ''' </summary>
        Public Function clearCrossProdQueue(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim xpp = New CrossProjectPreds
            xpp.removeAllForCompany(companyKey)
            Return setResponse()
        End Function

        ''' <summary>
        ''' Sends a "test" real-time notification and then stores a test API notification, both
        ''' addressed to the calling user.
        ''' </summary>
        Public Function RTNTest(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim p = New ASObject
            ' mySettings defaults to False when missing or blank and is passed along inside the
            ' notification payload.
            p("mySettings") = OverrideBlank(parms("mySettings"), False, "")
            realTimeNotification(companyKey, userKey, "test", p)

            apiNotificationTest(companyKey, userKey)

            Return setResponse()
        End Function

        ' Stores a "test" API notification for the user (the API shows it as "Test Notification"), through
        ' the procedure Utilities.publishAPINotificationEvent stores notifications with; a test has no entity.
        Private Sub apiNotificationTest(ByVal companyKey As Long, ByVal userKey As Long)
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@UserKey", userKey, 0, 0)
            ' The same user key is sent as both the recipient and the logged-in user, so the test
            ' notifies the caller about their own action.
            db.AddParameter("@LoggedUserKey", userKey, 0, 0)
            db.AddParameter("@NotificationType", "test", 0, 0)
            db.AddParameter("@NotificationTypeNumber", 0, 0, 0)
            db.AddParameter("@EntityKey", 0, 0, 0)
            db.ExecNonQuery("sptAPINotificationUpdate")
        End Sub

        ''' <summary>
        ''' Deletes the blockout cache rows for the caller's company through sptBlockoutCacheDelete.
        ''' </summary>
        Public Function clearBlockout(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.ExecNonQuery("sptBlockoutCacheDelete")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Calls sptUserClearAllPW for the company. It is restricted to admins.
        ''' </summary>
        Public Function clearAllPW(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' The permission check happens before any database call, so non-admins get an
            ' access-denied response and nothing is changed.
            If Not permissions.Admin Then
                Return setResponseAccessDenied()
            End If

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.ExecNonQuery("sptUserClearAllPW")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Stores the client's customizations for the company. DBValue converts the raw parameter
        ''' before it is passed on.
        ''' </summary>
        Public Function saveCustomizations(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@Customizations", DBValue(parms("Customizations")))
            db.ExecNonQuery("sptPreferenceUpdateCustomizations")

            setEndTime()

            ' Returns the response prepared by initRequest after stamping the end time, without
            ' calling setResponse.
            Return response

        End Function

        ''' <summary>
        ''' Saves the Google calendar and email OAuth client values for the company. All four are
        ''' read from the nested oAuth object in the request.
        ''' </summary>
        Public Function updateGoogleOAuth(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@GoogleCalendarOAuthClientID", DBValue(parms("oAuth")("GoogleCalendarOAuthClientID")))
            db.AddParameter("@GoogleCalendarOAuthClientSecret", DBValue(parms("oAuth")("GoogleCalendarOAuthClientSecret")))
            db.AddParameter("@GoogleEmailOAuthClientID", DBValue(parms("oAuth")("GoogleEmailOAuthClientID")))
            db.AddParameter("@GoogleEmailOAuthClientSecret", DBValue(parms("oAuth")("GoogleEmailOAuthClientSecret")))
            db.ExecNonQuery("sptPreferenceUpdateGoogleOAuth")

            ' Returns the response prepared by initRequest, with no setResponse or setEndTime
            ' call.
            Return response
        End Function

        ''' <summary>
        ''' Returns the company's schedule process log as the scheduleLog table.
        ''' </summary>
        Public Function scheduleProcessLog(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            ' The StartTime column is converted to the calling user's local time before the table
            ' is added.
            addTable(TableToLocalTime(db.ExecuteDataTable("sptScheduleProcessLogGet"), "StartTime", 0L, userKey, Nothing), "scheduleLog")

            Return response

        End Function

    End Class
End Namespace
