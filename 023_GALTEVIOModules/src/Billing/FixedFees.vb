' Serves fixed-fee billing requests passed in as ASObject values. Two read methods return a
' campaign's or project's details, estimates, lines and existing invoices, and two create methods
' build a client invoice. Each public method first runs initRequest and returns its early response
' when that fails, then fills data or response and ends with setResponse. The create methods stage
' the chosen lines in a #line temporary table with one text INSERT per line, then call a stored
' procedure that reads #line and returns either a positive invoice key or a negative code that is
' turned into an error message. When the invoice is created it is read back and an 'Invoice
' Created' event is logged.
Imports GALTEVIO.Framework
Imports System.Data.SqlClient

Imports GALTEVIO.Shared.Macros

Imports al = GALTEVIO.Framework.Library
Imports ct = GALTEVIO.Framework.Time
Imports u = GALTEVIO.Framework.Utilities
Imports f = GALTEVIO.Modules.Billing.FunctionsBilling

Imports com.TheSilentGroup.Fluorine


Namespace Billing

    ''' <summary>
    ''' parms, data, response, d, userKey and the error helpers are not declared in this class;
    ''' every method uses them as the state of the current request.
    ''' </summary>
    Public Class FixedFees
        Inherits RemoteObjectHandler

        ''' <summary>
        ''' Holds the 'parameters' object of the current create request, read by key (InvoiceBy,
        ''' CampaignKey, ProjectKey, TotalToBill and others), and is replaced by every create call.
        ''' </summary>
        Private parameters As Object
        ''' <summary>
        ''' Row arrays from the request: lines feeds both create methods, lines2 is read only by the
        ''' project Item/Service mode for items, and tasks only by the project Task mode.
        ''' </summary>
        Private lines, lines2, tasks As Array
        ''' <summary>
        ''' Loaded with the current user only when there are invoice rows to format, so s.Culture is
        ''' read only after that load.
        ''' </summary>
        Private s As New DBSession

        ''' <summary>
        ''' Returns a campaign's data for the fixed-fee screen: spFixedFeesGetCampaignDetails
        ''' returns result sets in a fixed order (campaign, estimates, lines, invoices), and each
        ''' one is added to data under its own key, with the invoices gaining a display column
        ''' first.
        ''' </summary>
        Public Function getCampaignData(ByVal request As ASObject) As ASObject

            ' When initRequest fails the call ends with the response it prepared and nothing is
            ' queried.
            If initRequest(request, True) = False Then
                Return response
            End If

            d.RemoveParameters(False)
            d.AddParameter("@CampaignKey", u.OverrideBlank(parms("CampaignKey"), 0, ""), 0, 0)
            d.AddParameter("@EstimateKey", u.OverrideBlank(parms("EstimateKey"), 0, ""), 0, 0)
            d.AddParameter("@InvoiceBy", u.OverrideBlank(parms("InvoiceBy"), "OneLine"), 0, 0)
            ' The table indexes 0 to 3 below depend on the procedure's result-set order; adding or
            ' reordering a result set there shifts every index.
            Dim dst As DataSet = d.ExecuteDataset("spFixedFeesGetCampaignDetails")
            data.Add("campaign", dst.Tables(0))
            data.Add("estimates", dst.Tables(1))
            data.Add("lines", dst.Tables(2))

            Dim invoiceNumberDate As String = ""
            Dim dtInvoices As DataTable = dst.Tables(3)
            ' The display column is built here rather than in SQL because the date is formatted
            ' with the user's culture.
            dtInvoices.Columns.Add("InvoiceNumberDate", GetType(String))
            ' The user session is loaded only if there is at least one invoice row; with no rows
            ' the loop body never runs and s.Culture is never read.
            If dtInvoices.Rows.Count > 0 Then s.Load("user", userKey)
            ' Writing through each DataRowView updates the rows of dtInvoices itself. For invoice
            ' 1045 with AdvanceBill 1 the text becomes 'Invoice: 1045    Date: ' plus the
            ' formatted date plus '  (Advance Bill)'.
            For Each dv As DataRowView In dtInvoices.DefaultView
                invoiceNumberDate = "Invoice: "
                invoiceNumberDate &= u.OverrideNull(dv("InvoiceNumber"), "")
                invoiceNumberDate &= "    Date: "
                invoiceNumberDate &= u.FormatDate(u.OverrideNull(dv("InvoiceDate"), ""), s.Culture, al.enumDateFormatting.DSPMskDate)
                ' Only an AdvanceBill value of 1 adds the suffix.
                If u.OverrideNull(dv("AdvanceBill"), 0) = 1 Then
                    invoiceNumberDate &= "  (Advance Bill)"
                End If
                dv("InvoiceNumberDate") = invoiceNumberDate
            Next

            data.Add("invoices", dtInvoices)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Creates one client invoice for a campaign. The steps must run in this order: create
        ''' #line, stage lines according to InvoiceBy, call spFixedFeesCreateInvoice, which reads
        ''' #line, then log the event. The response carries InvoiceKey, which stays 0 when any error
        ''' was appended.
        ''' </summary>
        Public Function createCampaignInvoice(ByVal request As ASObject) As ASObject

            If initRequest(request, True) = False Then
                Return response
            End If

            ' Stays 0 unless the stored procedure returns a positive key, so the client receives 0
            ' on every failure.
            Dim invoiceKey As Long = 0
            Dim selected As Integer

            parameters = parms("parameters")
            lines = parms("lines")

            Dim invoiceBy As String = u.OverrideBlank(parameters("InvoiceBy"), "OneLine")

            ' #line is a SQL Server local temporary table, which exists only for the session that
            ' created it, so CREATE TABLE, the INSERTs and the stored procedure must run on one
            ' connection; auto-close is switched back on only after the procedure has run.
            d.AutoCloseConnection = False

            ' Its columns must match what spFixedFeesCreateInvoice reads from #line; this method
            ' fills only Entity, EntityKey, BillAmt, LineOrder, LineKey, ParentLineKey, Selected
            ' and LineType and leaves the rest NULL.
            Dim stmt As String = "CREATE TABLE #line ( "
            stmt &= "" & vbTab & "Entity" & vbTab & vbTab & vbTab & "    VARCHAR(50) NULL, " & vbCrLf & _
                    "" & vbTab & "EntityKey" & vbTab & vbTab & vbTab & "INT NULL, " & vbCrLf & _
                    "" & vbTab & "EntityName" & vbTab & vbTab & vbTab & "VARCHAR(250) NULL, " & vbCrLf & _
                    "" & vbTab & "EntityDescription" & vbTab & "TEXT NULL, " & vbCrLf & _
                    "" & vbTab & "BillAmt             MONEY NULL, " & vbCrLf & _
                    "" & vbTab & "LineOrder           INT NULL, " & vbCrLf & _
                    "" & vbTab & "EntityAccountKey" & vbTab & "INT NULL, " & vbCrLf & _
                    "" & vbTab & "EntityDepartmentKey" & vbTab & "INT NULL, " & vbCrLf & _
                    "" & vbTab & "EntityClassKey" & vbTab & "    INT NULL, " & vbCrLf & _
                    "" & vbTab & "Taxable             INT NULL, " & vbCrLf & _
                    "" & vbTab & "Taxable2            INT NULL, " & vbCrLf & _
                    " InvoiceLineKey      INT NULL, " & vbCrLf & _
                    " Selected            INT NULL, " & vbCrLf & _
                    " LineKey             INT NULL, " & vbCrLf & _
                    " ParentLineKey" & vbTab & vbTab & "INT NULL, " & vbCrLf & _
                    " ProjectKey   " & vbTab & vbTab & "INT NULL, " & vbCrLf & _
                    " LineType   " & vbTab & "        INT NULL, " & vbCrLf & _
                    "" & vbTab & "GPFlag              INT NULL " & vbCrLf & _
                    " ) "

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, stmt, True)


            ' In Segment and Item/Service modes only rows with Selected equal to 1 are staged, and
            ' LineOrder numbers the staged rows from 1 without gaps: selecting rows 1, 3 and 4 of
            ' four gives LineOrder 1, 2 and 3. Selected and LineType are not stored in these
            ' modes.
            If invoiceBy = "Segment" Or invoiceBy = "Item/Service" Then

                Dim lineOrder As Integer = 1

                For Each line In lines

                    selected = u.OverrideBlank(line("Selected"), 0, "")

                    If selected = 1 Then

                        ' Parameters are rebuilt for each row because each INSERT runs as its own
                        ' command; only the values change between rows.
                        d.RemoveParameters(False)
                        d.AddParameter("@Entity", SqlDbType.VarChar, 50, u.OverrideBlank(line("Entity"), ""))
                        d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.OverrideBlank(line("EntityKey"), 0, ""))
                        d.AddParameterDec("@BillAmt", u.OverrideBlank(line("BillAmt"), 0.0, "", 2))
                        d.AddParameter("@LineOrder", SqlDbType.Int, 16, lineOrder)
                        d.AddParameter("@LineKey", SqlDbType.Int, 16, u.OverrideBlank(line("LineKey"), 0, ""))
                        d.AddParameter("@ParentLineKey", SqlDbType.Int, 16, u.OverrideBlank(line("ParentLineKey"), 0, ""))

                        stmt = "INSERT #line ( Entity, EntityKey, BillAmt, LineOrder, LineKey, ParentLineKey ) "
                        stmt &= "Values ( @Entity, @EntityKey, @BillAmt, @LineOrder, @LineKey, @ParentLineKey ) "

                        ' Incremented before the INSERT runs, so a failed insert still uses up its
                        ' number: if row 2 fails, the stored rows carry 1 and 3.
                        lineOrder += 1

                        ' A failed INSERT records an error and the loop goes on; that error later
                        ' keeps the stored procedure from running, so no invoice is built from a
                        ' partial #line.
                        Try
                            d.ExecNonQuery(CommandType.Text, stmt, True)
                        Catch ex2 As Exception
                            Me.appendError("An error occurred while saving lines before creating the invoice.")
                        End Try

                    End If

                Next

            End If

            ' Project mode stages every row, selected or not, and stores Selected and LineType in
            ' #line instead of filtering here. Any InvoiceBy value not handled above, such as
            ' OneLine, stages nothing and leaves #line empty.
            If invoiceBy = "Project" Then

                Dim lineOrder As Integer = 1

                For Each line In lines

                    d.RemoveParameters(False)
                    d.AddParameter("@Entity", SqlDbType.VarChar, 50, u.OverrideBlank(line("Entity"), ""))
                    d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.OverrideBlank(line("EntityKey"), 0, ""))
                    d.AddParameterDec("@BillAmt", u.OverrideBlank(line("BillAmt"), 0.0, "", 2))
                    d.AddParameter("@LineOrder", SqlDbType.Int, 16, lineOrder)
                    d.AddParameter("@LineKey", SqlDbType.Int, 16, u.OverrideBlank(line("LineKey"), 0, ""))
                    d.AddParameter("@ParentLineKey", SqlDbType.Int, 16, u.OverrideBlank(line("ParentLineKey"), 0, ""))
                    d.AddParameter("@Selected", SqlDbType.Int, 16, u.OverrideBlank(line("Selected"), 0, ""))
                    d.AddParameter("@LineType", SqlDbType.Int, 16, u.OverrideBlank(line("LineType"), 0, ""))

                    stmt = "INSERT #line ( Entity, EntityKey, BillAmt, LineOrder, LineKey, ParentLineKey, Selected, LineType ) "
                    stmt &= "Values ( @Entity, @EntityKey, @BillAmt, @LineOrder, @LineKey, @ParentLineKey, @Selected, @LineType ) "

                    lineOrder += 1

                    Try
                        d.ExecNonQuery(CommandType.Text, stmt, True)
                    Catch ex2 As Exception
                        Me.appendError("An error occurred while saving lines before creating the invoice.")
                    End Try

                Next

            End If

            ' The procedure-level values come from parameters, not from lines; Entity is always
            ' tCampaign and EntityKey the campaign key.
            d.RemoveParameters(False)

            d.AddParameter("@Entity", SqlDbType.VarChar, 50, "tCampaign")
            d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.OverrideBlank(parameters("CampaignKey"), 0, ""))
            d.AddParameter("@InvoiceBy", SqlDbType.VarChar, 20, invoiceBy)
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            ' InvoiceAmount is the client's TotalToBill passed as a decimal, separate from the
            ' per-line BillAmt values already in #line.
            d.AddParameterDec("@InvoiceAmount", u.OverrideBlank(parameters("TotalToBill"), 0.0, "", 2))
            ' AdvanceBilling is given 1 as its default argument, while the other flags here are
            ' given 0.
            d.AddParameter("@AdvanceBilling", SqlDbType.Int, 16, u.OverrideBlank(parameters("AdvanceBill"), 1, ""))
            d.AddParameter("@DefaultClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(parameters("ClassKey"), 0, "")))
            d.AddParameter("@EstimateKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(parameters("EstimateKey"), 0, "")))

            d.AddParameter("@DefaultDepartmentKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(parameters("DepartmentKey"), 0, "")))

            d.AddParameter("@AddProjectDescription", SqlDbType.Int, 16, u.OverrideBlank(parameters("AddProjectDescription"), 0, ""))

            ' The procedure runs only if no earlier step appended an error, such as a failed line
            ' INSERT.
            If Not errorsExist Then
            Try

                d.ExecNonQuery("spFixedFeesCreateInvoice")

                If d.ErrorCount = 0 Then
                    ' A positive return is the new invoice key; zero or a negative value is an
                    ' error code grouped by range.
                    If d.ReturnValue <= 0 Then
                        ' sp returns the invoice key if ok.
                        Select Case d.ReturnValue
                            Case -2
                                Me.appendError("Some projects have different GL companies, one invoice per GL company must be created")
                            Case -1
                                Me.appendError("A class is missing")
                            Case Is > -1000, Is <= -3000
                                Me.appendError("The invoice could not be created, an unexpected error " & d.ReturnValue & " occurred.")
                        End Select

                        If d.ReturnValue > -2000 And d.ReturnValue <= -1000 Then
                            Me.appendError("The invoice could not be created, an error " & d.ReturnValue & " occurred.")
                        End If

                        If d.ReturnValue > -3000 And d.ReturnValue <= -2000 Then
                            Me.appendError("An invoice line could not be created, an error " & d.ReturnValue & " occurred.")
                        End If

                    Else
                        invoiceKey = d.ReturnValue
                    End If
                Else
                    ' Reached when the call reported errors without throwing; the return value is
                    ' not looked at then.
                    Me.appendError("An unexpected error occurred while creating the invoice")
                End If

            Catch ex As Exception
                Me.appendError("An unexpected error occurred while creating the invoice." & vbCrLf & ex.Message)
            End Try
            End If


            ' Auto-close is restored once #line is no longer needed.
            d.AutoCloseConnection = True

            ' Every return of zero or below appends an error, so reaching this block means a
            ' positive invoiceKey; with any error nothing is logged.
            If errorsExist = False Then
                ' The created invoice row supplies the number for the event text and the
                ' ProjectKey for the log entry; an empty InvoiceNumber gives the shorter 'Invoice
                ' was created'.
                Dim dr As DataRow = f.GetInvoiceRow(invoiceKey)
                Dim description As String = ""

                If u.OverrideNull(dr("InvoiceNumber")).Length > 0 Then
                    description = "Invoice " & dr("InvoiceNumber") & " was created"
                Else
                    description = "Invoice was created"
                End If

                f.LogEvent(userKey, "Client Invoice", invoiceKey, "Invoice Created",
                           u.OverrideNull(dr("ProjectKey"), 0), description, "", "", 0)

            End If

            ' InvoiceKey is set on every path past initRequest and is 0 when creation failed.
            response("InvoiceKey") = invoiceKey
            Return setResponse()

        End Function

        ''' <summary>
        ''' Creates a client invoice for a project. It follows the same order as the campaign
        ''' method, with a different #line layout and the InvoiceBy modes BillingItem, Item/Service
        ''' and Task. Rows in the first two modes are kept only when filterProjectItems finds a
        ''' non-zero figure, while every Task row is staged. spFixedFeesCreateProjectInvoice returns
        ''' the key or an error code grouped by range.
        ''' </summary>
        Public Function createProjectInvoice(ByVal request As ASObject) As ASObject

            If initRequest(request, True) = False Then
                Return response
            End If

            Dim invoiceKey As Long = 0

            parameters = parms("parameters")
            lines = parms("lines")
            lines2 = parms("lines2")
            tasks = parms("tasks")

            Dim invoiceBy As String = u.OverrideBlank(parameters("InvoiceBy"), "OneLine")

            d.AutoCloseConnection = False

            ' This #line has work-type and task columns instead of the campaign version's account,
            ' department, class and line-key columns; its shape must match what
            ' spFixedFeesCreateProjectInvoice reads.
            Dim stmt As String = "CREATE TABLE #line ("
            stmt &= " Entity" & vbTab & vbTab & vbTab & "    VARCHAR(50) NULL,"

            stmt &= "" & vbTab & "EntityKey" & vbTab & vbTab & vbTab & "INT NULL, " & vbCrLf & _
                    "" & vbTab & "EntityName" & vbTab & vbTab & vbTab & "VARCHAR(500) NULL, " & vbCrLf & _
                    "" & vbTab & "BillAmt             MONEY NULL, " & vbCrLf & _
                    "" & vbTab & "LineOrder           INT NULL, " & vbCrLf & _
                    "" & vbTab & "Taxable             INT NULL, " & vbCrLf & _
                    "" & vbTab & "Taxable2            INT NULL, " & vbCrLf & _
                    " WorkTypeKey         INT NULL, " & vbCrLf & _
                    " TaskKey             INT NULL, " & vbCrLf & _
                    " SummaryTaskKey      INT NULL, " & vbCrLf & _
                    " InvoiceLineKey      INT NULL, " & vbCrLf & _
                    " BudgetTaskType      INT NULL, " & vbCrLf & _
                    " Selected            INT NULL, " & vbCrLf & _
                    "" & vbTab & "GPFlag              INT NULL " & vbCrLf & _
                    ")"

            d.RemoveParameters(False)
            ' A CREATE TABLE failure is recorded as an error, which skips every INSERT loop and
            ' the stored procedure below.
            Try
                d.ExecNonQuery(CommandType.Text, stmt, True)
            Catch ex As Exception
                Me.appendError(ex.Message)
            End Try


            ' BillingItem stages each kept line as a tWorkType entity keyed by WorkTypeKey;
            ' Selected is stored rather than used as a filter, so unselected rows that have
            ' figures still reach #line.
            If invoiceBy = "BillingItem" And errorsExist = False Then

                Dim lineOrder As Integer = 1

                For Each line In lines

                    ' Rows with all five figures at zero are skipped and take no LineOrder, so the
                    ' kept rows are numbered without gaps.
                    If filterProjectItems(line) Then

                        d.RemoveParameters(False)
                        d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.OverrideBlank(line("WorkTypeKey"), 0, ""))
                        d.AddParameterDec("@BillAmt", u.OverrideBlank(line("BillAmt"), 0.0, "", 2))
                        d.AddParameter("@LineOrder", SqlDbType.Int, 16, lineOrder)
                        d.AddParameter("@Selected", SqlDbType.Int, 16, u.OverrideBlank(line("Selected"), 0, ""))

                        stmt = "INSERT #line ( Entity, EntityKey, BillAmt, LineOrder, Selected) "
                        stmt &= "Values ( 'tWorkType', @EntityKey, @BillAmt, @LineOrder, @Selected ) "

                        lineOrder += 1

                        Try
                            d.ExecNonQuery(CommandType.Text, stmt, True)
                        Catch ex2 As Exception
                            Me.appendError("An error occurred while saving billing items before creating the invoice.")
                        End Try

                    End If

                Next

            End If

            ' Item/Service stages services from lines first, then items from lines2, with one
            ' LineOrder counter across both lists: two kept services and one kept item get 1, 2
            ' and 3, with the item last.
            If invoiceBy = "Item/Service" And errorsExist = False Then

                Dim lineOrder As Integer = 1

                For Each line In lines
                    If filterProjectItems(line) Then
                        stmt = "INSERT #line ( Entity, EntityKey, BillAmt, LineOrder, Selected) "
                        stmt &= "Values ( 'tService', @EntityKey, @BillAmt, @LineOrder, @Selected ) "

                        d.RemoveParameters(False)
                        d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.OverrideBlank(line("ServiceKey"), 0, ""))
                        d.AddParameterDec("@BillAmt", u.OverrideBlank(line("BillAmt"), 0.0, "", 2))
                        d.AddParameter("@LineOrder", SqlDbType.Int, 16, lineOrder)
                        d.AddParameter("@Selected", SqlDbType.Int, 16, u.OverrideBlank(line("Selected"), 0, ""))

                        lineOrder += 1

                        Try
                            d.ExecNonQuery(CommandType.Text, stmt, True)
                        Catch ex2 As Exception
                            Me.appendError("An error occurred while saving services before creating the invoice.")
                        End Try
                    End If

                Next

                ' Item rows come from lines2 and are keyed by ItemKey; this is the only place
                ' lines2 is read.
                For Each line In lines2
                    If filterProjectItems(line) Then
                        stmt = "INSERT #line ( Entity, EntityKey, BillAmt, LineOrder, Selected) "
                        stmt &= "Values ( 'tItem', @EntityKey, @BillAmt, @LineOrder, @Selected ) "

                        d.RemoveParameters(False)
                        d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.OverrideBlank(line("ItemKey"), 0, ""))
                        d.AddParameterDec("@BillAmt", u.OverrideBlank(line("BillAmt"), 0.0, "", 2))
                        d.AddParameter("@LineOrder", SqlDbType.Int, 16, lineOrder)
                        d.AddParameter("@Selected", SqlDbType.Int, 16, u.OverrideBlank(line("Selected"), 0, ""))

                        lineOrder += 1

                        Try
                            d.ExecNonQuery(CommandType.Text, stmt, True)
                        Catch ex2 As Exception
                            Me.appendError("An error occurred while saving items before creating the invoice.")
                        End Try
                    End If

                Next

            End If

            ' Task mode stages every task row without filtering. It leaves Entity and EntityKey
            ' NULL and identifies the row by TaskKey, SummaryTaskKey and BudgetTaskType instead,
            ' with BudgetTaskType given 1 as its default argument.
            If invoiceBy = "Task" And errorsExist = False Then

                Dim lineOrder As Integer = 1

                For Each line In tasks

                    d.RemoveParameters(False)
                    d.AddParameterDec("@BillAmt", u.OverrideBlank(line("BillAmt"), 0.0, "", 2))
                    d.AddParameter("@LineOrder", SqlDbType.Int, 16, lineOrder)
                    d.AddParameter("@Selected", SqlDbType.Int, 16, u.OverrideBlank(line("Selected"), 0, ""))
                    d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.OverrideBlank(line("TaskKey"), 0, ""))
                    d.AddParameter("@SummaryTaskKey", SqlDbType.Int, 16, u.OverrideBlank(line("SummaryTaskKey"), 0, ""))
                    d.AddParameter("@BudgetTaskType", SqlDbType.Int, 16, u.OverrideBlank(line("BudgetTaskType"), 1, ""))

                    stmt = "INSERT #line ( Entity, EntityKey, BillAmt, LineOrder, Selected, TaskKey, SummaryTaskKey, BudgetTaskType) "
                    stmt &= "Values ( null, null, @BillAmt, @LineOrder, @Selected, @TaskKey, @SummaryTaskKey, @BudgetTaskType ) "

                    lineOrder += 1

                    Try
                        d.ExecNonQuery(CommandType.Text, stmt, True)
                    Catch ex2 As Exception
                        Me.appendError("An error occurred while saving tasks before creating the invoice.")
                    End Try

                Next

            End If



            ' Runs only when #line was created and every staged INSERT succeeded; for any other
            ' InvoiceBy value, such as OneLine, #line is still empty when the procedure runs.
            If Not errorsExist Then

                d.RemoveParameters(False)
                d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.OverrideBlank(parameters("ProjectKey"), 0, ""))
                d.AddParameter("@InvoiceBy", SqlDbType.VarChar, 20, invoiceBy)
                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                d.AddParameterDec("@InvoiceAmount", u.OverrideBlank(parameters("TotalToBill"), 0.0, "", 2))
                d.AddParameter("@AdvanceBilling", SqlDbType.Int, 16, u.OverrideBlank(parameters("AdvanceBill"), 1, ""))
                d.AddParameter("@DefaultClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(parameters("ClassKey"), 0, ""), 0))

                d.AddParameter("@EstimateKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(parameters("EstimateKey"), 0, ""), 0))
                d.AddParameter("@DefaultDepartmentKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(parameters("DepartmentKey"), 0, ""), 0))

                d.AddParameter("@AddProjectLine", SqlDbType.Int, 16, u.OverrideBlank(parameters("AddProjectLine"), 0, ""))

                d.AddParameter("@AllowZeroLines", SqlDbType.Int, 16, u.OverrideBlank(parameters("AllowZeroLines"), 0, ""))

                d.AddParameter("@GroupByBillingItem", SqlDbType.Int, 16, u.OverrideBlank(parameters("GroupByBillingItem"), 0, ""))
                d.AddParameter("@AddTaskDetails", SqlDbType.Int, 16, u.OverrideBlank(parameters("AddTaskDetails"), 0, ""))

                ' UpdateSchedule is always passed as 1 from this method.
                d.AddParameter("@UpdateSchedule", 1)

                Try

                    d.ExecNonQuery("spFixedFeesCreateProjectInvoice")

                    If d.ErrorCount = 0 Then
                        If d.ReturnValue <= 0 Then
                            ' sp returns the invoice key if ok.

                            Select Case d.ReturnValue
                                Case -1
                                    Me.appendError("An error occurred while grouping items and services by billing item")
                                Case -2
                                    Me.appendError("An error occurred while adding items and services to tasks")
                                Case -3
                                    Me.appendError("An error occurred while adding items and services on tasks")
                                Case Is > -1000
                                    Me.appendError("The invoice could not be created, an unexpected error " & d.ReturnValue & " occurred.")
                            End Select

                            ' Codes -1000 to -1999 are offset by 1000 to get a sub-code: -1001
                            ' gives sub-code -1, 'the project has no client', and -1004 reports
                            ' 'an error -4 occurred'.
                            If d.ReturnValue > -2000 And d.ReturnValue <= -1000 Then
                                Select Case d.ReturnValue + 1000
                                    Case -1
                                        Me.appendError("The invoice could not be created, the project has no client")
                                    Case Else
                                        Me.appendError("The invoice could not be created, an error " & d.ReturnValue + 1000 & " occurred.")
                                End Select
                            End If

                            ' Codes -2000 to -2999 concern invoice lines; adding 2000 gives
                            ' sub-codes -1 to -3 with their own messages, so -2003 reports the
                            ' missing Advance Bill account.
                            If d.ReturnValue > -3000 And d.ReturnValue <= -2000 Then
                                Select Case d.ReturnValue + 2000
                                    Case -1
                                        Me.appendError("An invoice line could not be created, the project has no client")
                                    Case -2
                                        Me.appendError("An invoice line could not be created, a class is missing")
                                    Case -3
                                        Me.appendError("An invoice line could not be created, the Advance Bill account is missing")
                                    Case Else
                                        Me.appendError("The invoice line could not be created, an error " & d.ReturnValue + 2000 & " occurred.")
                                End Select
                            End If

                            ' Every code of -3000 or lower lands here, with -3001, -3005 and -3006
                            ' named; -3010 reports 'an error -10 occurred'.
                            If d.ReturnValue <= -3000 Then
                                Select Case d.ReturnValue + 3000
                                    Case -6
                                        Me.appendError("An invoice line could not be created, an unexpected error occurred")
                                    Case -5
                                        Me.appendError("An invoice could not be created, an unexpected error occurred")
                                    Case -1
                                        Me.appendError("The one line invoice could not be created, the project has no client")
                                    Case Else
                                        Me.appendError("The one line invoice could not be created, an error " & d.ReturnValue + 3000 & " occurred.")
                                End Select
                            End If
                        Else
                            invoiceKey = d.ReturnValue
                        End If
                    Else
                        Me.appendError("An unexpected error occurred while creating the invoice")
                    End If
                Catch ex As Exception
                    Me.appendError("An unexpected error occurred while creating the invoice." & vbCrLf & ex.Message)
                End Try

            End If

            d.AutoCloseConnection = True

            ' Same logging step as for campaigns; the event is recorded against the ProjectKey
            ' read back from the invoice row.
            If errorsExist = False Then
                Dim dr As DataRow = f.GetInvoiceRow(invoiceKey)
                Dim description As String = ""

                If u.OverrideNull(dr("InvoiceNumber")).Length > 0 Then
                    description = "Invoice " & dr("InvoiceNumber") & " was created"
                Else
                    description = "Invoice was created"
                End If

                f.LogEvent(userKey, "Client Invoice", invoiceKey, "Invoice Created",
                           u.OverrideNull(dr("ProjectKey"), 0), description, "", "", 0)

            End If

            response("InvoiceKey") = invoiceKey
            Return setResponse()

        End Function

        ''' <summary>
        ''' Keeps a project line when any of EstHours, EstTotal, ActTotal, Billed or
        ''' AllEstimatesAmountBilled is non-zero. Each check only ever sets the flag to True, so the
        ''' order of checks does not change the result. If reading a field throws, the error is
        ''' appended and the flag as set so far is returned, and that appended error then keeps the
        ''' invoice from being created.
        ''' </summary>
        Private Function filterProjectItems(ByVal item As Object) As Boolean

            Dim select_line = False

            Try

                If u.OverrideBlank(item("EstHours"), 0, "") <> 0 Then
                    select_line = True
                End If

                If u.OverrideBlank(item("EstTotal"), 0.0, "", 2) <> 0.0 Then
                    select_line = True
                End If

                If u.OverrideBlank(item("ActTotal"), 0.0, "", 2) <> 0.0 Then
                    select_line = True
                End If

                If u.OverrideBlank(item("Billed"), 0.0, "", 2) <> 0.0 Then
                    select_line = True
                End If

                If u.OverrideBlank(item("AllEstimatesAmountBilled"), 0.0, "", 2) <> 0.0 Then
                    select_line = True
                End If

            Catch ex As Exception
                Me.appendError(ex.Message)
            End Try

            Return select_line
        End Function

        ''' <summary>
        ''' Returns a project's data after checking access to it. spFixedFeesGetProjectDetails
        ''' returns an extra items table in Item/Service mode, so the invoices table is at index 4
        ''' there and at index 3 otherwise; the InvoiceBy sent to the procedure is the same value
        ''' used to pick the index.
        ''' </summary>
        Public Function getProjectData(ByVal request As ASObject) As ASObject

            If initRequest(request, True) = False Then
                Return response
            End If

            ' Access to the tProject record is checked before any data is read; a denied user gets
            ' the access-denied response.
            If Not checkAccess("tProject", u.OverrideBlank(parms("ProjectKey"), 0, "")) Then Return setResponseAccessDenied()

            Dim invoiceBy = u.OverrideBlank(parms("InvoiceBy"), "OneLine")
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0, ""))
            d.AddParameter("@EstimateKey", u.OverrideBlank(parms("EstimateKey"), 0, ""))
            d.AddParameter("@InvoiceBy", invoiceBy)
            Dim dst As DataSet = d.ExecuteDataset("spFixedFeesGetProjectDetails")
            data.Add("project", dst.Tables(0))
            data.Add("estimates", dst.Tables(1))
            data.Add("lines", dst.Tables(2))

            ' lines2 is added only in Item/Service mode, the same mode in which
            ' createProjectInvoice reads items from lines2.
            If invoiceBy = "Item/Service" Then
                data.Add("lines2", dst.Tables(3))
            End If

            Dim invoiceNumberDate As String = ""
            Dim dtInvoices As DataTable
            If invoiceBy = "Item/Service" Then
                dtInvoices = dst.Tables(4)
            Else
                dtInvoices = dst.Tables(3)
            End If
            ' The same display text as in getCampaignData, built with the user's culture, which is
            ' loaded only when invoice rows exist.
            dtInvoices.Columns.Add("InvoiceNumberDate", GetType(String))
            If dtInvoices.Rows.Count > 0 Then s.Load("user", userKey)
            For Each dv As DataRowView In dtInvoices.DefaultView
                invoiceNumberDate = "Invoice: "
                invoiceNumberDate &= u.OverrideNull(dv("InvoiceNumber"), "")
                invoiceNumberDate &= "    Date: "
                invoiceNumberDate &= u.FormatDate(u.OverrideNull(dv("InvoiceDate"), ""), s.Culture, al.enumDateFormatting.DSPMskDate)
                If u.OverrideNull(dv("AdvanceBill"), 0) = 1 Then
                    invoiceNumberDate &= "  (Advance Bill)"
                End If
                dv("InvoiceNumberDate") = invoiceNumberDate
            Next

            data.Add("invoices", dtInvoices)


            Return setResponse()

        End Function

    End Class

End Namespace
