' Serves a project's work-in-progress billing worksheet: reading tab contents and defaults, then
' running batch actions (bill, mark as billed, hold, write off, transfer, change transfer date,
' close orders) and undoing some of them. Each public entry point returns response unchanged when
' initRequest fails; otherwise it reads parms, runs stored procedures or SQL, adds results to data
' and returns setResponse(). Batch actions share one sequence. They turn off AutoCloseConnection,
' call getKeys to build session temporary tables from the selected rows, read #tProcWIPKeys, act
' on each key row, then turn auto-close back on and usually roll up project totals. The
' transactionCount field carries getKeys' selection count into each batch reply.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace Billing
    ''' <summary>
    ''' Every public Function that takes an ASObject is a remote entry point. getKeys and the
    ''' private helpers read parms directly, so they rely on a successful initRequest earlier in the
    ''' same call.
    ''' </summary>
    Public Class Transactions
        Inherits RemoteObjectHandler

        ''' <summary>
        ''' Tab indexes 0 to 7 follow the order of the first eight result sets that getTabs reads
        ''' from spProcessWIPWorksheetGetTabs: unbilled, unapproved, billed, marked as billed,
        ''' write-off, on hold, transferred and adjusted.
        ''' </summary>
        Private Const kTabUnbilled As Integer = 0
        Private Const kTabUnapproved As Integer = 1
        Private Const kTabBilled As Integer = 2
        Private Const kTabMarkedAsBilled As Integer = 3
        Private Const kTabWriteOff As Integer = 4
        Private Const kTabOnHold As Integer = 5
        Private Const kTabTransferred As Integer = 6
        Private Const kTabTransferredAdj As Integer = 7

        ''' <summary>
        ''' Billing status labels. Their spelling and casing (UnBilled, Writeoff) do not match the
        ''' lowercase action names that convertAction accepts, so the two sets are not
        ''' interchangeable.
        ''' </summary>
        Private Const kBillingStatusUnapproved As String = "Unapproved"
        Private Const kBillingStatusBilled As String = "Billed"
        Private Const kBillingStatusUnbilled As String = "UnBilled"
        Private Const kBillingStatusWriteOff As String = "Writeoff"

        ''' <summary>
        ''' Set by getKeys to the number of entries in the request's Selected array and reported as
        ''' TransactionTotal. It holds a value only after getKeys has run, and each getKeys call
        ''' resets it to zero before counting.
        ''' </summary>
        Private transactionCount As Long

        ''' <summary>
        ''' Returns the worksheet's tab tables in one round trip. The procedure is filtered by
        ''' project, grouping and date range taken from the top level of parms, unlike getKeys,
        ''' which reads grouping and dates from Options.
        ''' </summary>
        Public Function getTabs(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            d.RemoveParameters()
            d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0))
            d.AddParameter("@GroupBy", u.OverrideBlank(parms("GroupBy"), 0))
            d.AddParameter("@StartDate", u.DBValue(u.OverrideBlank(parms("StartDate"), "")))
            d.AddParameter("@EndDate", u.DBValue(u.OverrideBlank(parms("EndDate"), "")))
            ' The procedure must return at least ten result sets. If it returns fewer, reading a
            ' missing Tables index raises an exception before any data is added.
            Dim ds As DataSet = d.ExecuteDataset("spProcessWIPWorksheetGetTabs")

            ' The keys added here line up one to one with the kTab constants: "unbilled" is table
            ' 0 and "adjusted" is table 7.
            data.Add("unbilled", ds.Tables(0))
            data.Add("unapproved", ds.Tables(1))
            data.Add("billed", ds.Tables(2))
            data.Add("markedasbilled", ds.Tables(3))
            data.Add("writeoff", ds.Tables(4))
            data.Add("onhold", ds.Tables(5))
            data.Add("transferred", ds.Tables(6))
            data.Add("adjusted", ds.Tables(7))
            ' Tables 8 and 9 are not tabs. They carry every unbilled transaction and the project's
            ' open billing worksheets, for use alongside the tab lists.
            data.Add("AllUnbilledTransactions", ds.Tables(8))
            data.Add("OpenBillingWorksheets", ds.Tables(9))

            Return setResponse()

        End Function

        ''' <summary>
        ''' Returns one tab's detail rows. It uses the same filters as getTabs plus the tab index,
        ''' an optional task and entity filter, and a ShowAll flag.
        ''' </summary>
        Public Function getTabDetails(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            d.RemoveParameters()
            d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0))
            d.AddParameter("@GroupBy", u.OverrideBlank(parms("GroupBy"), 0))
            d.AddParameter("@StartDate", u.DBValue(u.OverrideBlank(parms("StartDate"), "")))
            d.AddParameter("@EndDate", u.DBValue(u.OverrideBlank(parms("EndDate"), "")))
            d.AddParameter("@TabIndex", u.OverrideBlank(parms("TabIndex"), 0))
            d.AddParameter("@TaskKey", u.OverrideBlank(parms("TaskKey"), 0))
            d.AddParameter("@Entity", u.OverrideBlank(parms("Entity"), ""))
            d.AddParameter("@EntityKey", u.OverrideBlank(parms("EntityKey"), 0))
            ' ShowAll passes through BoolToDB before it becomes a parameter, so the procedure
            ' receives its database form rather than the raw client value.
            d.AddParameter("@ShowAll", u.BoolToDB(u.OverrideBlank(parms("ShowAll"), False, "")))
            ' dt is not declared in this method, so the result lands in a member shared with the
            ' base class before addTable hands it to the response.
            dt = d.ExecuteDataTable("spProcessWIPWorksheetGetTabDetails")


            addTable(dt)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Fetches a single labor entry by TimeKey. Time keys travel as strings here, which matches
        ''' the varchar EntityKey column that getKeys uses and the UIDEntityKey path that
        ''' changeTransferDate uses for tTime.
        ''' </summary>
        Public Function getLaborTransaction(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then

                Return response
            End If

            Dim strTimeKey As String = u.OverrideBlank(parms("TimeKey"))

            d.RemoveParameters()
            ' A missing TimeKey is sent as an empty string rather than a number. The procedure
            ' then decides what an empty key returns.
            d.AddParameter("@TimeKey", u.OverrideBlank(parms("TimeKey"), ""))
            dt = d.ExecuteDataTable("sptTimeGet")

            addTable(dt)

            Return setResponse()

        End Function
        ''' <summary>
        ''' Recomputes the billing rate and the line total for one time entry. The lookup uses the
        ''' user, project, task, service and rate level from the nested "time" object; the amount is
        ''' then worked out here from the returned hourly rate.
        ''' </summary>
        Public Function getNewRate(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            Dim t As Object = parms("time")
            Dim hTotal As Double = u.OverrideBlank(t("ActualHours"), 0.0, "", 2)

            d.RemoveParameters()
            d.AddParameter("@UserKey", t("UserKey"))
            d.AddParameter("@ProjectKey", t("ProjectKey"))
            ' Task and service keys pass through DBValue with 0 as the second argument, so an
            ' unset task or service reaches the procedure in its database form rather than as a
            ' raw client value.
            d.AddParameter("@TaskKey", u.DBValue(u.OverrideBlank(t("TaskKey"), 0), 0))
            d.AddParameter("@ServiceKey", u.DBValue(u.OverrideBlank(t("ServiceKey"), 0), 0))
            d.AddParameter("@RateLevel", t("RateLevel"))
            ' The rate comes back only through this Money output parameter. ExecNonQuery returns
            ' no rows, and GetParameterValue reads the result afterwards.
            d.AddParameter("@oHourlyRate", SqlDbType.Money, ParameterDirection.Output)
            d.ExecNonQuery("sptTimeGetRate")

            Dim sRate As Double = u.OverrideNull(d.GetParameterValue("@oHourlyRate"), 0.0, 3)
            ' Math.Round uses banker's rounding by default. For example, 7.5 hours at 120.000
            ' gives 900.00, and 2.5 hours at 10.005 gives 25.0125, which becomes 25.01.
            Dim total As Double = Math.Round(hTotal * sRate, 2)


            data.Add("Rate", sRate)
            data.Add("Total", total)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Chooses the default invoice line format. It tries the project's client company first and
        ''' falls back to the company-wide preference.
        ''' </summary>
        Public Function getDefaultARLineFormat(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            Dim DefaultARLineFormat As Integer

            ' When ProjectKey is 0 or blank, the whole project branch is skipped and
            ' DefaultARLineFormat keeps its initial value of 0. The preference lookup below runs
            ' only on -1, so it is skipped too and the reply is 0.
            If u.OverrideBlank(parms("ProjectKey"), 0) > 0 Then
                Dim sql As String

                sql = "SELECT c.DefaultARLineFormat FROM tProject p (NOLOCK) "
                sql = sql & "  INNER JOIN tCompany c (NOLOCK) ON p.ClientKey = c.CompanyKey "
                sql = sql & " WHERE p.ProjectKey = " & u.OverrideBlank(parms("ProjectKey"), 0)

                d.RemoveParameters()
                ' -1 is the fallback for a null scalar. It means "the client gave no format" and
                ' sends control to the preference lookup.
                DefaultARLineFormat = CInt(u.OverrideNull(d.ExecScalar(CommandType.Text, sql), -1))
            End If

            If DefaultARLineFormat = -1 Then

                Dim sql As String

                ' companyKey comes from the session state set up for the request, not from the
                ' client's parms.
                sql = "SELECT DefaultARLineFormat FROM tPreference (NOLOCK) WHERE CompanyKey = " & companyKey

                d.RemoveParameters()
                ' If the preference row or value is missing, the result becomes 0 rather than -1,
                ' so the reply always holds a number.
                DefaultARLineFormat = CInt(u.OverrideNull(d.ExecScalar(CommandType.Text, sql), 0))
            End If

            data.Add("DefaultARLineFormat", DefaultARLineFormat)

            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns the GL class to default onto a new invoice. It prefers the project's class and
        ''' otherwise uses the company preference's default class, with the class name looked up
        ''' separately.
        ''' </summary>
        Public Function getDefaultClass(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            Dim sClassID As String = ""
            Dim sClassName As String = ""

            Dim lClassKey As Long
            Dim lProjectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0)

            ' sptProjectGetBasic supplies key, ID and name together. When the project has a class,
            ' no further query is needed.
            If lProjectKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@ProjectKey", lProjectKey)
                Dim dr As DataRow = d.ExecuteDataRow("sptProjectGetBasic")
                If d.Populated Then
                    lClassKey = u.OverrideNull(dr("ClassKey"), 0)
                    sClassID = u.OverrideNull(dr("ClassID"), "")
                    sClassName = u.OverrideNull(dr("ClassName"), "")
                End If
            End If

            ' The test is on ClassID, not ClassKey. A project row with a class key but a blank ID
            ' still falls through, and its key is then replaced by the preference's default key.
            If Len(sClassID) = 0 Then
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                Dim dr As DataRow = d.ExecuteDataRow("sptPreferenceGet")

                If d.Populated Then
                    ' The preference row holds only the default class key and ID, so the name
                    ' needs the extra sptClassGet call below.
                    lClassKey = u.OverrideNull(dr("DefaultClassKey"), 0)
                    sClassID = u.OverrideNull(dr("DefaultClassID"), "")

                    d.RemoveParameters()
                    d.AddParameter("@ClassKey", lClassKey)
                    dr = d.ExecuteDataRow("sptClassGet")

                    ' If the class row is missing, ClassName stays empty while ClassKey and
                    ' ClassID still carry the preference values.
                    If d.Populated Then
                        sClassName = u.OverrideNull(dr("ClassName"), "")
                    End If
                End If
            End If

            data.Add("ClassKey", lClassKey)
            data.Add("ClassID", sClassID)
            data.Add("ClassName", sClassName)

            Return setResponse()

        End Function


        ''' <summary>
        ''' Runs the chosen worksheet action (bill, write off, mark as billed, hold and so on) on
        ''' the selected rows in one stored procedure call. It then reports the invoice created, if
        ''' any, plus processed counts.
        ''' </summary>
        Public Function processWorkSheet(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            Dim vmObject As Object
            Dim selectedEntities As System.Array
            vmObject = parms("Project")
            selectedEntities = parms("Selected")

            Dim Summary As Boolean = u.OverrideBlank(parms("Summary"), False)
            Dim sAction As String = u.OverrideBlank(parms("Action"), "")
            Dim iTabIndex As Integer = u.OverrideBlank(parms("TabIndex"), 0)
            Dim options As Object = parms("Options")
            Dim Entity As String = ""
            Dim iAction As Integer = convertAction(sAction)
            Dim lstrEntity As String = ""
            Dim lstrEntityKey As String = ""

            Dim lInvoiceKey As Long
            Dim iOpenOrder As Integer

            ' Action options come from the nested Options object and project context from the
            ' nested Project object. A missing Options or Project object makes the indexer calls
            ' fail before the Try block.
            Dim lRollup As Integer = u.OverrideBlank(options("Rollup"), 0)

            Dim lWriteOffReason As Long = u.OverrideBlank(options("WriteOffReasonKey"), 0)
            Dim dblBillPercent As Double = u.OverrideBlank(options("BillPercent"), 0.0, "", 2)
            ' With no posting date given, the current server time is used.
            Dim datPostingDate As Date = u.OverrideBlank(options("PostingDate"), Now)
            Dim lInvClassKey As Long = u.OverrideBlank(options("ClassKey"), 0)
            Dim lProjectKey As Long = u.OverrideBlank(vmObject("ProjectKey"), 0)
            Dim lBillingProjectClassKey As Long = u.OverrideBlank(vmObject("ClassKey"), 0)
            Dim lProjectGLCompanyKey As Long = u.OverrideBlank(vmObject("GLCompanyKey"), 0)
            Dim lProjectOfficeKey As Long = u.OverrideBlank(vmObject("OfficeKey"), 0)


            ' The # temporary tables that getKeys creates exist only in the SQL Server session
            ' that made them. The connection must therefore stay open from getKeys until
            ' spProcessWIPWorksheet has read them.
            d.AutoCloseConnection = False
            Try
                ' getKeys returns the key procedure's return value, which is passed back to the
                ' client as OpenOrder.
                iOpenOrder = getKeys()
                d.RemoveParameters()
                Entity = "select * from #tProcWIPKeys "
                Dim dv As DataView = d.ExecuteDataView(CommandType.Text, Entity)
                ' intCount counts rows in #tProcWIPKeys, which the key procedure fills. It can
                ' differ from transactionCount, which counts the selected entries the client sent.
                Dim intCount As Long = 0
                If d.Populated Then

                    For Each dr In dv
                        intCount = intCount + 1
                    Next

                End If

                d.RemoveParameters()
                ' The project key is sent under the name @ProcessKey. The procedure works from the
                ' key table already built, not from the Selected array.
                d.AddParameter("@ProcessKey", lProjectKey)
                d.AddParameter("@InvoiceBy", 0) 'not needed
                d.AddParameter("@Rollup", lRollup)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@WriteOffReasonKey", lWriteOffReason)
                ' The client sends a whole percentage, and it is converted to a fraction with 15
                ' digits of precision and 8 of scale. For example, BillPercent 85 is sent as 0.85,
                ' and 12.5 is sent as 0.125.
                d.AddParameter("@PercentOfActual", SqlDbType.Decimal, ParameterDirection.Input, 16, dblBillPercent / 100, 15, 8)
                d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, u.DBValue(datPostingDate))
                d.AddParameter("@DefaultUIClassKey", u.DBValue(lInvClassKey, 0))
                d.AddParameter("@InvoiceByClassKey", u.DBValue(lBillingProjectClassKey, 0))
                d.AddParameter("@GLCompanyKey", u.DBValue(lProjectGLCompanyKey, 0))
                d.AddParameter("@OfficeKey", u.DBValue(lProjectOfficeKey, 0))
                d.ExecNonQuery("spProcessWIPWorksheet")
                ' Negative return values are refusal codes, and each one becomes a row-level
                ' message. Any code not listed falls to the generic message with the number
                ' appended.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -100 'transaction is already billed
                            appendError("One or more transactions have already been billed", "row")
                        Case -101 'some transactions already on Billing Worksheet
                            appendError("One or more transactions are already on a billing worksheet which is not invoiced. Check billing worksheets for that project.", "row")
                        Case -102 'One or more writeoffs
                            appendError("One or more transactions are written Off.", "row")
                        Case -25
                            ' The user session is loaded only to word the message with the
                            ' company's own term for "Client".
                            Dim s As New DBSession
                            s.Load("user", userKey)
                            appendError("You must specify a " & s.LangS("Client") & " for this project to create an invoice", "row")
                        Case -30
                            appendError("You can not bill by service if there are labor transactions with no services on them", "row")
                        Case Else
                            appendError("An invoice could not be created " & d.ReturnValue, "row")

                    End Select
                Else
                    ' Only return values above 1 are treated as an invoice key. A result of 0 or 1
                    ' leaves InvoiceKey at 0, so the client sees no invoice.
                    If d.ReturnValue > 1 Then
                        lInvoiceKey = d.ReturnValue
                    End If
                End If

                ' Auto-close is switched back on before the rollup because the temporary tables
                ' are no longer needed.
                d.AutoCloseConnection = True
                ' This comparison is case-sensitive, while convertAction lowercases its input. For
                ' example, an Action of "Hold" still maps to action 3 but does not skip the
                ' rollup.
                If sAction <> "hold" Then
                    ProjectRollup(lProjectKey)
                End If
                data.Add("TotalProcessed", intCount)
                data.Add("TransactionTotal", Me.transactionCount)

            Catch ex As Exception
                ' Auto-close is restored here as well, so a failure partway through does not leave
                ' later calls on a connection that never closes.
                appendError(ex.Message)
                d.AutoCloseConnection = True
            End Try

            ' These three values are added on both the success and the error path. A failed run
            ' therefore replies with InvoiceKey 0.
            data.Add("InvoiceKey", lInvoiceKey)
            data.Add("OpenOrder", iOpenOrder)
            data.Add("Summary", Summary)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Removes the on-hold mark from each key row, one procedure call per row. Unlike the other
        ''' undo actions, it triggers no project rollup.
        ''' </summary>
        Public Function undoMarkOnHold(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            Dim vmObject As Object
            Dim selectedEntities As System.Array
            vmObject = parms("Project")
            selectedEntities = parms("Selected")

            Dim sAction As String = u.OverrideBlank(parms("Action"), "")
            Dim Summary As Boolean = u.OverrideBlank(parms("Summary"), False)
            Dim iTabIndex As Integer = u.OverrideBlank(parms("TabIndex"), 0)
            Dim options As Object = parms("Options")

            Dim lProjectKey As Long = u.OverrideBlank(vmObject("ProjectKey"), 0)

            Dim Entity As String = ""
            Dim lstrEntity As String = ""
            Dim lstrEntityKey As String = ""
            Dim iAction As Integer = convertAction(sAction)
            ' The connection is kept open so that the #tProcWIPKeys query below runs in the
            ' session where getKeys created the table.
            d.AutoCloseConnection = False
            Try
                getKeys()
                d.RemoveParameters()
                Entity = "select * from #tProcWIPKeys "
                Dim dv As DataView = d.ExecuteDataView(CommandType.Text, Entity)
                Dim intCount As Long = 0
                If d.Populated Then
                    For Each dr In dv
                        intCount = intCount + 1
                        lstrEntity = u.OverrideBlank(dr("EntityType"), "")
                        lstrEntityKey = u.OverrideBlank(dr("EntityKey"), "")
                        ' The key table holds type names such as Time or Voucher. They are mapped
                        ' to the LABOR, EXPRPT, MISCCOST, VOUCHER and ORDER codes the procedure
                        ' expects; an unknown type becomes an empty string.
                        lstrEntity = convertWIPType(lstrEntity)
                        d.RemoveParameters()
                        d.AddParameter("@EntityKey", lstrEntityKey)
                        d.AddParameter("@WOType", lstrEntity)
                        d.ExecNonQuery("spProcessWIPUndoMarkOnHold")
                    Next
                End If
                ' This runs only when the loop finishes. After an exception the reply has no
                ' counts, only the error.
                data.Add("TotalProcessed", intCount)
                data.Add("TransactionTotal", Me.transactionCount)
            Catch ex As Exception
                appendError(ex.Message)
            End Try

            ' Auto-close is reset after the Try block, on both the success and the error path.
            d.AutoCloseConnection = True
            Return setResponse()

        End Function

        ''' <summary>
        ''' Reopens transactions that were marked as billed, one procedure call per key row, and
        ''' then rolls up the project.
        ''' </summary>
        Public Function undoMarkBilled(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            Dim vmObject As Object
            Dim selectedEntities As System.Array
            vmObject = parms("Project")
            selectedEntities = parms("Selected")

            Dim sAction As String = u.OverrideBlank(parms("Action"), "")
            Dim Summary As Boolean = u.OverrideBlank(parms("Summary"), False)
            Dim iTabIndex As Integer = u.OverrideBlank(parms("TabIndex"), 0)
            Dim options As Object = parms("Options")

            Dim lProjectKey As Long = u.OverrideBlank(vmObject("ProjectKey"), 0)

            Dim Entity As String = ""
            Dim lstrEntity As String = ""
            Dim lstrEntityKey As String = ""
            Dim iAction As Integer = convertAction(sAction)
            d.AutoCloseConnection = False
            Try
                getKeys()
                d.RemoveParameters()
                Entity = "select * from #tProcWIPKeys "
                Dim dv As DataView = d.ExecuteDataView(CommandType.Text, Entity)
                Dim intCount As Long = 0
                If d.Populated Then
                    For Each dr In dv
                        intCount = intCount + 1
                        lstrEntity = u.OverrideBlank(dr("EntityType"), "")
                        lstrEntityKey = u.OverrideBlank(dr("EntityKey"), "")
                        lstrEntity = convertWIPType(lstrEntity)
                        ' Order rows are skipped but still counted in TotalProcessed, so the total
                        ' can exceed the number of rows actually reopened.
                        If lstrEntity <> "ORDER" Then
                            d.RemoveParameters()
                            d.AddParameter("@EntityKey", lstrEntityKey)
                            d.AddParameter("@WOType", lstrEntity)
                            d.ExecNonQuery("spProcessWIPUndoMarkBilled")

                            ' -2 means the project is closed. The message is raised only when
                            ' exactly one entity was selected; with a larger selection, rows
                            ' refused for this reason are passed over without a message. And
                            ' evaluates both sides, so Selected must not be Nothing here.
                            If d.ReturnValue = -2 And selectedEntities.Length = 1 Then
                                appendError("The transaction can not be reopened because the project is closed", "row")
                            End If

                        End If
                    Next
                End If
                data.Add("TotalProcessed", intCount)
                data.Add("TransactionTotal", Me.transactionCount)
            Catch ex As Exception
                appendError(ex.Message)
            End Try

            ' The rollup runs even after an exception, with auto-close already back on.
            d.AutoCloseConnection = True
            ProjectRollup(lProjectKey)
            Return setResponse()

        End Function

        ''' <summary>
        ''' Reverses write-offs or transfers on each non-order key row, passing the company and an
        ''' optional transfer date, and then rolls up the project.
        ''' </summary>
        Public Function undoWriteOff(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            Dim vmObject As Object
            Dim selectedEntities As System.Array
            vmObject = parms("Project")
            selectedEntities = parms("Selected")

            Dim sAction As String = u.OverrideBlank(parms("Action"), "")
            Dim Summary As Boolean = u.OverrideBlank(parms("Summary"), False)
            Dim iTabIndex As Integer = u.OverrideBlank(parms("TabIndex"), 0)
            Dim options As Object = parms("Options")

            Dim lProjectKey As Long = u.OverrideBlank(vmObject("ProjectKey"), 0)

            Dim Entity As String = ""
            Dim lstrEntity As String = ""
            Dim lstrEntityKey As String = ""
            Dim iAction As Integer = convertAction(sAction)
            d.AutoCloseConnection = False
            Try
                getKeys()
                d.RemoveParameters()
                Entity = "select * from #tProcWIPKeys "
                Dim dv As DataView = d.ExecuteDataView(CommandType.Text, Entity)
                Dim intCount As Long = 0
                If d.Populated Then
                    For Each dr In dv
                        intCount = intCount + 1
                        lstrEntity = u.OverrideBlank(dr("EntityType"), "")
                        lstrEntityKey = u.OverrideBlank(dr("EntityKey"), "")
                        lstrEntity = convertWIPType(lstrEntity)
                        If lstrEntity <> "ORDER" Then
                            d.RemoveParameters()
                            d.AddParameter("@EntityKey", lstrEntityKey)
                            d.AddParameter("@WOType", lstrEntity)
                            d.AddParameter("@CompanyKey", companyKey)
                            ' TransferDate is read from the top level of parms, not from Options
                            ' as in the transfer methods. When it is absent, the procedure
                            ' receives SQL NULL.
                            If Not parms("TransferDate") Is Nothing Then
                                d.AddParameter("@TransferDate", parms("TransferDate"))
                            Else
                                d.AddParameter("@TransferDate", System.DBNull.Value)
                            End If
                            d.ExecNonQuery("spProcessWIPUndoWriteOffTransfer")

                            ' The same single-selection rule as undoMarkBilled applies: the
                            ' closed-project message appears only when one entity was selected.
                            If d.ReturnValue = -2 And selectedEntities.Length = 1 Then
                                appendError("The transaction can not be reopened because the project is closed", "row")
                            End If

                        End If
                    Next
                End If
                data.Add("TotalProcessed", intCount)
                data.Add("TransactionTotal", Me.transactionCount)
            Catch ex As Exception
                appendError(ex.Message)
            End Try

            d.AutoCloseConnection = True
            ProjectRollup(lProjectKey)
            Return setResponse()

        End Function

        ''' <summary>
        ''' Moves the selected costs to another project and task. It checks the destination first,
        ''' then calls spProcessTranTransfers once per key row, and finally refreshes rollups and
        ''' transfer totals on both projects.
        ''' </summary>
        Public Function processWorkSheetTransfer(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            Dim vmObject As Object
            Dim selectedEntities As System.Array
            vmObject = parms("Project")
            selectedEntities = parms("Selected")

            Dim Summary As Boolean = u.OverrideBlank(parms("Summary"), False)
            Dim sAction As String = u.OverrideBlank(parms("Action"), "")
            Dim iTabIndex As Integer = u.OverrideBlank(parms("TabIndex"), 0)
            Dim options As Object = parms("Options")
            Dim Entity As String = ""
            Dim iAction As Integer = convertAction(sAction)
            Dim lstrEntity As String = ""
            Dim lstrEntityKey As String = ""


            'options
            Dim dtTransferDate As Date = u.OverrideBlank(options("TransferDate"), Now)

            'project
            Dim lProjectKey As Long = u.OverrideBlank(vmObject("ProjectKey"), 0)
            Dim lClassKey As Long = u.OverrideBlank(vmObject("ClassKey"), 0)
            Dim lGLCompanyKey As Long = u.OverrideBlank(vmObject("GLCompanyKey"), 0)
            Dim lOfficeKey As Long = u.OverrideBlank(vmObject("OfficeKey"), 0)

            'transfer to
            Dim msToProjectNumber As String = u.OverrideBlank(options("ToProjectNumber"), "")
            Dim msToTaskID As String = u.OverrideBlank(options("ToTaskID"), "")

            'transfer to
            Dim mlToProjectKey As Long = u.OverrideBlank(options("ToProjectKey"), 0)
            Dim mlToTaskKey As Long = u.OverrideBlank(options("ToTaskKey"), 0)

            Dim oFunc As New Functions

            'Validate the new project

            If msToProjectNumber.Length = 0 Then
                appendError("You must select a project to transfer the costs to", "row", "")
            Else
                ' ValidProject returns 0 for an unknown or disallowed project and -1 for a project
                ' whose GL company does not fit. Either value is turned into an error message, and
                ' any other value is used as the destination key.
                mlToProjectKey = oFunc.ValidProject(companyKey, msToProjectNumber, userKey, ProjectActiveStatus.kOpen, -1, 1, mlToProjectKey)
                If mlToProjectKey = 0 Then
                    appendError("The project you selected to transfer costs to is not valid", "row", "")
                End If
                If mlToProjectKey = -1 Then
                    appendError("The GL company on the project to transfer costs to is not valid", "row", "")
                End If
            End If

            ' Returning here happens before getKeys, so no temporary tables are created and no
            ' connection is held open.
            If errorsExist Then
                Return setResponse()
            End If

            d.AutoCloseConnection = False
            Try
                getKeys()
                d.RemoveParameters()
                Entity = "select * from #tProcWIPKeys "
                Dim dv As DataView = d.ExecuteDataView(CommandType.Text, Entity)

                Dim intCount As Long = 0
                If d.Populated Then

                    'Validate the new task id before processing
                    If validateTasksForTransfer(dv, mlToProjectKey, msToTaskID) Then

                        Dim s As New DBSession
                        ' The session is loaded once outside the loop. Its UserKey is sent as an
                        ' Int on every transfer call.
                        s.Load("user", userKey)


                        For Each dr As Object In dv
                            intCount = intCount + 1
                            lstrEntity = u.OverrideBlank(dr("EntityType"), "")
                            lstrEntityKey = u.OverrideBlank(dr("EntityKey"), "")
                            lstrEntity = convertWIPType(lstrEntity)

                            d.RemoveParameters()

                            d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
                            d.AddParameter("@ToProjectKey", mlToProjectKey)
                            d.AddParameter("@ToTaskKey", u.DBValue(mlToTaskKey, 0))
                            d.AddParameter("@TranType", lstrEntity) 'just pass the project costs type
                            d.AddParameter("@TranKey", lstrEntityKey)
                            d.AddParameter("@TransferDate", SqlDbType.SmallDateTime, 16, u.DBValue(dtTransferDate))

                            ' Each row is transferred on its own, so an error on one row does not
                            ' stop the rest. One message is added per refused row.
                            d.ExecNonQuery("spProcessTranTransfers")
                            If d.ReturnValue < 0 Then
                                Select Case d.ReturnValue
                                    Case -100
                                        appendError("A transaction could not be transferred because the new project does not accept time entries", "row", "")
                                    Case -101
                                        appendError("A transaction could not be transferred because the new project does not accept expenses", "row", "")
                                    Case -7
                                        appendError("A transaction could not be transferred because it has been written off", "row", "")
                                    Case -8
                                        appendError("A transaction could not be transferred because it has been billed", "row", "")
                                    Case -90
                                        appendError("A voucher could not be transferred because the projects have different companies", "row", "")
                                    Case -9
                                        appendError("A voucher line could not be transferred because it is linked to a prebilled PO", "row", "")
                                    Case -13
                                        appendError("A transaction could not be transferred because it has been marked as billed", "row", "")
                                    Case -999
                                        appendError("A transaction could not be transferred because it is on a billing worksheet", "row", "")
                                    Case -1300
                                        appendError("A transaction could not be transferred because a WIP adjustment could not be performed", "row", "")
                                    Case -200
                                        ' -200 is the only code reported without the "row"
                                        ' argument.
                                        appendError("The project selected for the transfers has a different currency than the current project")
                                    Case -1000
                                        appendError("A transaction could not be transferred because an unexpected error occurred", "row", "")
                                    Case Else
                                        appendError("A transaction could not be transferred because an unexpected error occurred", "row", "")
                                End Select
                            End If
                        Next
                    End If
                End If


                data.Add("TotalProcessed", intCount)
                data.Add("TransactionTotal", Me.transactionCount)
                ' Auto-close is turned back on before the rollups. The temporary tables are not
                ' needed after the loop.
                d.AutoCloseConnection = True
                ' Both the source and the destination project are rolled up, because the transfer
                ' changes totals on each of them.
                ProjectRollup(lProjectKey)
                ProjectRollup(mlToProjectKey)


                ' sptProjectRollupUpdateTransferInfo is run for the destination and then the
                ' source. The trailing True argument matches the one getKeys uses for its text
                ' commands.
                d.RemoveParameters()
                d.AddParameter("@ProjectKey", mlToProjectKey)
                d.ExecNonQuery(CommandType.StoredProcedure, "sptProjectRollupUpdateTransferInfo", True)
                d.RemoveParameters()
                d.AddParameter("@ProjectKey", lProjectKey)
                d.ExecNonQuery(CommandType.StoredProcedure, "sptProjectRollupUpdateTransferInfo", True)

            Catch ex As Exception
                appendError(ex.Message)
                d.AutoCloseConnection = True
            End Try

            Return setResponse()

        End Function


        ''' <summary>
        ''' Moves the transfer date of each selected transaction to a new date, one procedure call
        ''' per key row, without a project rollup.
        ''' </summary>
        Public Function changeTransferDate(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            Dim vmObject As Object
            Dim selectedEntities As System.Array
            vmObject = parms("Project")
            selectedEntities = parms("Selected")

            Dim sAction As String = u.OverrideBlank(parms("Action"), "")
            Dim Summary As Boolean = u.OverrideBlank(parms("Summary"), False)
            Dim iTabIndex As Integer = u.OverrideBlank(parms("TabIndex"), 0)
            Dim options As Object = parms("Options")

            Dim lProjectKey As Long = u.OverrideBlank(vmObject("ProjectKey"), 0)

            Dim Entity As String = ""
            Dim lstrEntity As String = ""
            Dim lstrEntityKey As String = ""
            Dim iAction As Integer = convertAction(sAction)

            Dim dtTransferDate As Date = u.OverrideBlank(options("TransferDate"), Now)

            d.AutoCloseConnection = False
            Try
                getKeys()
                d.RemoveParameters()
                Entity = "select * from #tProcWIPKeys "
                Dim dv As DataView = d.ExecuteDataView(CommandType.Text, Entity)
                Dim intCount As Long = 0
                If d.Populated Then
                    For Each dr In dv
                        intCount = intCount + 1
                        lstrEntity = u.OverrideBlank(dr("EntityType"), "")
                        lstrEntityKey = u.OverrideBlank(dr("EntityKey"), "")
                        ' This uses the table name, not the WIP code. For example, "Voucher"
                        ' becomes "tVoucherDetail".
                        lstrEntity = convertTypeToTableName(lstrEntity)
                        d.RemoveParameters()

                        d.AddParameter("@Entity", lstrEntity)
                        ' Time keys are strings and go to @UIDEntityKey; every other table has a
                        ' numeric key sent as @EntityKey. Exactly one of the two is non-null on
                        ' each call.
                        If lstrEntity = "tTime" Then
                            d.AddParameter("@EntityKey", System.DBNull.Value)
                            d.AddParameter("@UIDEntityKey", lstrEntityKey)
                        Else
                            ' A non-numeric key for a non-time row makes CLng throw. The catch
                            ' below then stops the loop, and later rows are not processed.
                            d.AddParameter("@EntityKey", CLng(lstrEntityKey))
                            d.AddParameter("@UIDEntityKey", System.DBNull.Value)
                        End If
                        d.AddParameter("@NewDate", SqlDbType.SmallDateTime, 16, u.DBValue(dtTransferDate))

                        d.ExecNonQuery("spProcessTranTransferChangeDate")


                    Next
                End If
                data.Add("TotalProcessed", intCount)
                data.Add("TransactionTotal", Me.transactionCount)
            Catch ex As Exception
                appendError(ex.Message)
            End Try

            d.AutoCloseConnection = True
            Return setResponse()

        End Function

        ''' <summary>
        ''' Closes the purchase order lines behind the selected order rows. It builds the key table
        ''' in orders-only mode and then closes each line through closeOrder.
        ''' </summary>
        Public Function closeOrders(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            Dim vmObject As Object
            Dim selectedEntities As System.Array
            vmObject = parms("Project")
            selectedEntities = parms("Selected")

            Dim Summary As Boolean = u.OverrideBlank(parms("Summary"), False)
            Dim sAction As String = u.OverrideBlank(parms("Action"), "")
            Dim iTabIndex As Integer = u.OverrideBlank(parms("TabIndex"), 0)
            Dim options As Object = parms("Options")
            Dim Entity As String = ""
            Dim iAction As Integer = convertAction(sAction)
            Dim lstrEntity As String = ""
            Dim lstrEntityKey As String = ""

            d.AutoCloseConnection = False

            Try
                ' OrdersOnly:=1 is passed to spProcessWIPWorksheetGetTabKeys so that the key table
                ' is built in orders-only mode.
                getKeys(OrdersOnly:=1)
                Entity = "select * from #tProcWIPKeys"
                d.RemoveParameters()
                Dim dv As DataView = d.ExecuteDataView(CommandType.Text, Entity)
                ' The DataView is already loaded in memory, so auto-close can be re-enabled before
                ' the loop. The temporary tables are not read again.
                d.AutoCloseConnection = True


                ' One Functions instance and one loaded user session are shared by every
                ' closeOrder call, rather than being built per line.
                Dim f As New Functions
                Dim s As New DBSession
                s.Load("user", userKey)
                Dim dr As DataRowView
                For Each dr In dv
                    ' A null key becomes 0. closeOrder's lookup then finds no open line and exits
                    ' without changing anything.
                    Dim pod_purchaseOrderDetailKey As Long = u.OverrideNull(dr("EntityKey"), 0)

                    closeOrder(f, s, pod_purchaseOrderDetailKey)


                Next


            Catch ex As Exception


                appendError(ex.Message)
                d.AutoCloseConnection = True

            End Try

            Return setResponse()
        End Function


        ''' <summary>
        ''' Closes one purchase order line if it is still open and writes an event to the purchase
        ''' order's log. Lines that are missing or already closed are left untouched.
        ''' </summary>
        Private Sub closeOrder(ByRef f As Functions, ByRef s As DBSession, ByVal purchaseOrderDetailKey As Long)

            Dim lPOKey As Long
            Dim lLineNumber As Integer
            Dim sPONumber As String = ""

            Dim Sql As String = ""

            Sql = "select po.PurchaseOrderKey, po.PurchaseOrderNumber, pod.LineNumber from tPurchaseOrder po (nolock) "
            Sql = Sql & "inner join tPurchaseOrderDetail pod (nolock) on po.PurchaseOrderKey = pod.PurchaseOrderKey "
            ' The filter on Closed = 0 lets an already-closed line fall into the Exit Sub branch.
            ' Repeated calls on the same line therefore change nothing.
            Sql = Sql & " where pod.Closed = 0 and pod.PurchaseOrderDetailKey = " & purchaseOrderDetailKey
            d.RemoveParameters()
            Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, Sql)
            If d.Populated Then
                lPOKey = u.OverrideNull(dr("PurchaseOrderKey"), 0)
                lLineNumber = u.OverrideNull(dr("LineNumber"), 0)
                sPONumber = u.OverrideNull(dr("PurchaseOrderNumber"), "")
            Else
                Exit Sub
            End If


            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, purchaseOrderDetailKey)
            d.AddParameter("@Closed", 1)
            d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
            ' The procedure also declares a VoucherKey output parameter, so it must be added here
            ' even though no value is read back.
            d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptPurchaseOrderDetailChangeClose")

            ' The log entry uses the PO number and line number captured before closing. It is
            ' written only when the lookup found a purchase order key.
            If lPOKey > 0 Then
                f.LogEvent(s, "Purchase Order", lPOKey, "Line Closed", 0, "Purchase Order " & sPONumber & " line " & lLineNumber & " was closed on the project screen.", sPONumber, "")
            End If

        End Sub

        ''' <summary>
        ''' Builds the key set that every batch action works on. It creates three session temporary
        ''' tables, copies the client's selection into either the detail table or the summary table,
        ''' and calls spProcessWIPWorksheetGetTabKeys to fill #tProcWIPKeys. Callers must keep the
        ''' connection open until they have read #tProcWIPKeys. A second call on the same open
        ''' session would fail, because the create statements find the tables already there.
        ''' </summary>
        Public Function getKeys(Optional ByVal OrdersOnly As Integer = 0) As Integer

            Dim project As Object

            Dim vmObject As Object
            Dim selectedEntities As System.Array
            project = parms("Project")
            selectedEntities = parms("Selected")

            Dim sAction As String = u.OverrideBlank(parms("Action"), "")
            Dim Summary As Boolean = u.OverrideBlank(parms("Summary"), False)
            Dim iTabIndex As Integer = u.OverrideBlank(parms("TabIndex"), 0)
            Dim options As Object = parms("Options")
            Dim lProjectKey As Long = u.OverrideBlank(project("ProjectKey"), 0)
            Dim Entity As String = ""
            Dim dr As DataRow
            Dim lstrEntity As String = ""
            Dim lstrEntityKey As String = ""
            Dim lstrTaskKey As Long
            Dim iAction As Integer = convertAction(sAction)

            ' #tProcWIPKeys is the result table that callers read. Each row's EntityType and
            ' EntityKey drive the per-row action, and the remaining columns are left for the
            ' procedure to fill.
            Entity = "create table #tProcWIPKeys ( "
            Entity = Entity & "ProjectKey int null "
            Entity = Entity & ",EntityType varchar(20) null "
            Entity = Entity & ",EntityKey varchar(50) null "
            Entity = Entity & ",Action int null "
            Entity = Entity & ",InvoiceLineKey  int null"
            Entity = Entity & ",BillingID int null"
            Entity = Entity & ",WIPPostingInKey int null"
            Entity = Entity & ",WIPPostingOutKey int null"
            Entity = Entity & ")"
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, Entity, True)

            Entity = "create table #tProcWIPSummary ( "
            Entity = Entity & " TaskKey int null "
            Entity = Entity & ",Entity varchar(20) null "
            Entity = Entity & ",EntityKey varchar(50) null "
            Entity = Entity & ")"
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, Entity, True)

            Entity = "create table #tProcWIPTransaction ( "
            Entity = Entity & "Entity varchar(20) null "
            Entity = Entity & ",EntityKey varchar(50) null "
            Entity = Entity & ")"
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, Entity, True)

            ' Summary decides which table receives the selection. A detail selection goes to
            ' #tProcWIPTransaction with entity and key only; a summary selection goes to
            ' #tProcWIPSummary with its TaskKey as well.
            If Summary = False Then
                transactionCount = 0

                For Each vmObject In selectedEntities

                    lstrEntity = u.OverrideBlank(vmObject("Entity"), "")
                    lstrEntityKey = u.OverrideBlank(vmObject("EntityKey"), "")
                    ' The count is the number of selected entries the client sent, not the number
                    ' of key rows. For example, three selected rows give TransactionTotal 3
                    ' however many rows the procedure puts into #tProcWIPKeys.
                    transactionCount = transactionCount + 1

                    d.RemoveParameters()
                    d.AddParameter("@Entity", lstrEntity)
                    d.AddParameter("@EntityKey", lstrEntityKey)
                    ' Entity and key go in as parameters. The table name is fixed.
                    Entity = "insert #tProcWIPTransaction (Entity, EntityKey) values ("
                    Entity = Entity & "@Entity, @EntityKey)"
                    d.ExecNonQuery(CommandType.Text, Entity, True)
                Next
            End If

            If Summary = True Then
                transactionCount = 0

                For Each vmObject In selectedEntities

                    lstrEntity = u.OverrideBlank(vmObject("Entity"), "")
                    lstrEntityKey = u.OverrideBlank(vmObject("EntityKey"), "")

                    lstrTaskKey = u.OverrideBlank(vmObject("TaskKey"), 0)
                    transactionCount = transactionCount + 1

                    d.RemoveParameters()
                    d.AddParameter("@Entity", lstrEntity)
                    d.AddParameter("@EntityKey", lstrEntityKey)
                    Entity = "insert #tProcWIPSummary (TaskKey, Entity, EntityKey) values ("
                    ' TaskKey is a Long and is written into the statement as a number. A missing
                    ' TaskKey is inserted as 0.
                    Entity = Entity & lstrTaskKey & ", @Entity, @EntityKey)"
                    d.ExecNonQuery(CommandType.Text, Entity, True)
                Next
            End If

            d.RemoveParameters()
            d.AddParameter("@ProjectKey", lProjectKey)
            ' Grouping and date range come from Options here, while getTabs and getTabDetails read
            ' them from the top level of parms.
            d.AddParameter("@GroupBy", u.OverrideBlank(options("GroupBy"), 0))
            d.AddParameter("@StartDate", u.DBValue(u.OverrideBlank(options("StartDate"), "")))
            d.AddParameter("@EndDate", u.DBValue(u.OverrideBlank(options("EndDate"), "")))
            d.AddParameter("@TabIndex", iTabIndex)
            d.AddParameter("@Action", iAction)
            d.AddParameter("@OrdersOnly", OrdersOnly)
            d.ExecNonQuery("spProcessWIPWorksheetGetTabKeys")

            ' The key procedure's return value is handed back. processWorkSheet reports it as
            ' OpenOrder.
            Return d.ReturnValue
        End Function


        ''' <summary>
        ''' Checks a transfer's destination before anything is moved. It requires a task when time
        ''' is involved or tasks are mandatory, validates the task ID against the kinds of cost
        ''' selected, and applies completed-task rights row by row. On the first error it adds a
        ''' message and returns False.
        ''' </summary>
        Private Function validateTasksForTransfer(ByRef dvKeys As DataView, ByVal mlToProjectKey As Long, ByVal msToTaskID As String) As Boolean

            Dim VoucherTimeLine As Boolean
            Dim VoucherExpenseLine As Boolean

            Dim lstrEntity As String
            Dim lstrEntityKey As String
            Dim lstrCheckEntity As String
            Dim lTransferCode As Long
            Dim TimeCompletedTaskRight As Boolean
            Dim ExpenseCompletedTaskRight As Boolean

            Dim oFunc As New Functions
            Dim s As New DBSession

            ' An empty key set passes straight through, and the caller's loop then has nothing to
            ' transfer.
            If dvKeys.Count = 0 Then
                Return True 'moving on.
            End If

            s.Load("user", userKey)

            ' Any type other than "Time" counts as an expense line. Vouchers, expense reports,
            ' miscellaneous costs and orders all set VoucherExpenseLine.
            For Each dr As Object In dvKeys
                lstrEntity = u.OverrideNull(dr("EntityType"), "")
                lstrEntityKey = u.OverrideNull(dr("EntityKey"), "")
                If lstrEntity = "Time" Then
                    VoucherTimeLine = True
                Else
                    VoucherExpenseLine = True
                End If
            Next

            'validate that the user selects a task if the task is required for the new project.
            If VoucherTimeLine Or s.RequireTasks Then
                If Len(msToTaskID) = 0 Then
                    appendError("You must select a task to transfer the costs to", "row", "")
                End If
            End If

            If CLng(errorsExist) > 0 Then
                Return False
            End If

            'if a task Id has been entered, then verify that the task is valid for time, expense or both.
            If Len(msToTaskID) > 0 Then
                ' The check entity follows the mix of rows: both kinds give "All", expense only
                ' gives "tMiscCost", and time only gives "tTime".
                If VoucherExpenseLine And VoucherTimeLine Then
                    lstrCheckEntity = "All"
                ElseIf VoucherExpenseLine Then
                    lstrCheckEntity = "tMiscCost"
                ElseIf VoucherTimeLine Then
                    lstrCheckEntity = "tTime"
                End If
                ' Codes: -1 means an invalid ID, -2 means the task is complete and the user may
                ' not charge it, and -3 means the prior task is complete and the user may not
                ' modify it. Values above 0 pass, and 0 or anything else below 0 is reported as
                ' invalid.
                lTransferCode = oFunc.ValidTaskIDPercentComplete(lstrCheckEntity, 0, "", mlToProjectKey, msToTaskID, userKey)
                If lTransferCode <= 0 Then
                    Select Case lTransferCode
                        Case -1
                            appendError("The Task ID is invalid", "row", "")
                        Case -2
                            appendError("The task is 100% complete and you do not have the right to charge labor or expense to completed tasks.", "row", "")
                        Case -3
                            appendError("The previous task is 100% complete and you do not have the right to modify labor or expense on completed tasks.", "row", "")
                        Case Else
                            appendError("The Task ID is invalid", "row", "")
                    End Select
                    lTransferCode = 0
                End If
            End If


            If errorsExist Then
                Return False
            End If

            ' The per-row checks below run only for a kind of cost whose completed-task right the
            ' user lacks.
            TimeCompletedTaskRight = s.Right("prjTimeCompletedTask")
            ExpenseCompletedTaskRight = s.Right("prjExpenseCompletedTask")

            If Not TimeCompletedTaskRight And VoucherTimeLine Then
                For Each dr As Object In dvKeys
                    lstrEntity = u.OverrideNull(dr("EntityType"), "")
                    lstrEntityKey = u.OverrideNull(dr("EntityKey"), "")
                    If lstrEntity = "Time" Then
                        ' Time keys are strings, so they go in the third argument with 0 as the
                        ' numeric key. Only -3, a completed previous task, is treated as an error
                        ' here.
                        lTransferCode = oFunc.ValidTaskIDPercentComplete("tTime", 0, lstrEntityKey, mlToProjectKey, msToTaskID, userKey)
                        If lTransferCode = -3 Then
                            appendError("A task is 100% complete and you do not have the right to modify labor on completed tasks.", "row", "")
                        End If
                        If errorsExist Then
                            Return False
                        End If
                    End If
                Next
            End If

            If errorsExist Then
                Return False
            End If

            If Not ExpenseCompletedTaskRight And VoucherExpenseLine Then
                For Each dr As Object In dvKeys
                    lstrEntity = u.OverrideNull(dr("EntityType"), "")
                    lstrEntityKey = u.OverrideNull(dr("EntityKey"), "")
                    ' Each expense row is checked against its own table, for example
                    ' tVoucherDetail for a voucher. Its key is passed as a number, which requires
                    ' a numeric key.
                    lstrCheckEntity = convertTypeToTableName(lstrEntity)
                    If lstrCheckEntity <> "tTime" Then
                        lTransferCode = oFunc.ValidTaskIDPercentComplete(lstrCheckEntity, CLng(lstrEntityKey), "", mlToProjectKey, msToTaskID, userKey)
                        If lTransferCode = -3 Then
                            appendError("A task is 100% complete and you do not have the right to modify expense on completed tasks.", "row", "")
                        End If
                        If errorsExist Then
                            Return False
                        End If
                    End If
                Next
            End If

            If errorsExist Then
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Maps WIP cost codes such as LABOR or VOUCHER back to display type names, ignoring case.
        ''' For example, "labor" becomes "Time", and an unknown code returns an empty string.
        ''' </summary>
        Public Function convertProjectCostsType(ByVal type As String) As String

            Dim cost As String = ""

            Select Case UCase(type)
                Case "LABOR"
                    cost = "Time"
                Case "EXPRPT"
                    cost = "Expense"
                Case "MISCCOST"
                    cost = "MiscExpense"
                Case "VOUCHER"
                    cost = "Voucher"
                Case "ORDER"
                    cost = "Order"
            End Select

            Return cost

        End Function

        ''' <summary>
        ''' Inverse of convertProjectCostsType, but the match is case-sensitive. "Time" becomes
        ''' "LABOR", while "time" or any unlisted value returns an empty string.
        ''' </summary>
        Public Function convertWIPType(ByVal type As String) As String

            Dim cost As String = ""

            Select Case type
                Case "Time"
                    cost = "LABOR"
                Case "Expense"
                    cost = "EXPRPT"
                Case "MiscExpense"
                    cost = "MISCCOST"
                Case "Voucher"
                    cost = "VOUCHER"
                Case "Order"
                    cost = "ORDER"
            End Select

            Return cost

        End Function

        ''' <summary>
        ''' Maps either naming family, display names or WIP codes, to the table holding that kind of
        ''' transaction, ignoring case. Both "Time" and "LABOR" give "tTime", and unknown input
        ''' gives an empty string.
        ''' </summary>
        Public Function convertTypeToTableName(ByVal type As String) As String

            Dim table As String = ""

            Select Case UCase(type)
                Case "TIME"
                    table = "tTime"
                Case "EXPENSE"
                    table = "tExpenseReceipt"
                Case "MISCEXPENSE"
                    table = "tMiscCost"
                Case "VOUCHER"
                    table = "tVoucherDetail"
                Case "ORDER"
                    table = "tPurchaseOrderDetail"
                Case "LABOR"
                    table = "tTime"
                Case "EXPRPT"
                    table = "tExpenseReceipt"
                Case "MISCCOST"
                    table = "tMiscCost"
            End Select

            Return table

        End Function

        ''' <summary>
        ''' Turns the client's action name into the numeric action that getKeys sends to the key
        ''' procedure, ignoring case. For example, "MarkAsBilled" gives 2 and "TransferDate" gives
        ''' 8.
        ''' </summary>
        Public Function convertAction(ByVal action As String) As Integer

            ' The result is built as a string and converted by CInt at the end. An action not in
            ' the list leaves it empty, and CInt of an empty string raises an
            ' InvalidCastException.
            Dim act As String = ""

            Select Case LCase(action)
                Case "writeoff"
                    act = 0
                Case "bill"
                    act = 1
                Case "markasbilled"
                    act = 2
                Case "hold"
                    act = 3
                Case "undoonhold"
                    act = 4
                Case "transfer"
                    act = 5
                Case "undomarkedasbilled"
                    act = 6
                Case "undowriteoff"
                    act = 7
                Case "transferdate"
                    act = 8
            End Select

            Return CInt(act)

        End Function

        ''' <summary>
        ''' Remote entry point that refreshes one project's rolled-up totals.
        ''' </summary>
        Public Function ProjectRollup(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            ' CLng is applied directly, so a missing or non-numeric ProjectKey raises an exception
            ' instead of falling back to 0.
            Dim lProjectKey As Long = CLng(parms("ProjectKey"))

            ' The argument is a Long, so this resolves to the private Sub overload below rather
            ' than calling this function again.
            ProjectRollup(lProjectKey)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Shared by the batch actions after they change transactions. It always requests the
        ''' all-accrual-transactions rollup type for the given project.
        ''' </summary>
        Private Sub ProjectRollup(ByVal projectKey As Long)

            Dim oFunctions As New Functions

            oFunctions.ProjectRollup(0, projectKey, ProjectRollupTranType.kAllAccrualTransactions, 1, 1, 1, 1, 1)

        End Sub

    End Class
End Namespace
