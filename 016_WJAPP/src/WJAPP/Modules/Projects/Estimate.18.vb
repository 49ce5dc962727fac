' Copies the estimate's in-memory row collections into temporary tables, choosing which
' collections to write from the value of estType. Each row becomes either a literal INSERT text
' statement or a parameterized call to sptEstimateTaskInsertTemp, sptEstimateTaskLaborInsertTemp
' or sptEstimateTaskExpenseInsertTemp, all sent through the shared db object. Each
' stored-procedure call starts with db.RemoveParameters(False) before adding its own parameters,
' so values from one row are not left in place for the next. The first statement that throws
' records a message through appendError and makes the method return False at once; rows already
' inserted by earlier statements stay where they are. Nothing here creates the # tables, so they
' must exist before this runs.
Namespace WJAPP.Modules.Projects
Partial Public Class Estimate
    Inherits GALTEVIO.Framework.TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

#Region "Methods"

#Region "Utilities"
    ''' <summary>
    ''' Works through the sections in a fixed order: notification rows, entity rows, labor level and
    ''' labor title rows, service and title entities, estimate tasks, then the labor, project,
    ''' expense and task rows. Returns True only when every attempted statement ran without an
    ''' exception. Example with estType = 2: it writes estimateNotify, estimateTaskLaborLevel,
    ''' estimateTaskLaborTitle, estimateService, estimateTitle, the filtered taskService labor rows,
    ''' estimateTaskExpense and tasks, and skips the user, project, segment and single-type
    ''' branches.
    ''' </summary>
    Private Function updateDataFillTables() As Boolean

        ' Success is assigned only at the very end; every failure path leaves the function through
        ' its own Return False, so this variable never carries a False value out.
        Dim Success As Boolean
        ' Reused for each literal INSERT; every section starts its statement with "=" rather than
        ' "+=", so no text is left over from the previous row.
        Dim strSQL As String

        ' Runs for every estType, so notification rows are written whatever kind of estimate this
        ' is. Each row is stored as entity 'tUserNotify' with Rate and UpdateFlag fixed at 0, and
        ' the column list has no Cost.
        For Each estNotify In estimateNotify
            strSQL = "INSERT #tEstimateEntity ( Entity, EntityKey, Rate, UpdateFlag ) "
            strSQL += "Values ('tUserNotify' "
            ' The value returned by u.OverrideBlank is concatenated straight into the statement,
            ' so it has to render as a numeric literal for the INSERT to parse.
            strSQL += " , " & u.OverrideBlank(estNotify("UserKey"), 0, "")
            strSQL += " ,0 "
            strSQL += " ,0 ) "

            ' Each row has its own Try, so a failure stops the loop at that row. The message is
            ' the same for every row, so it does not identify which one failed.
            Try
                db.ExecNonQuery(CommandType.Text, strSQL, True)

            Catch ex As Exception
                Me.appendError("The estimate could not be updated, error inserting into #tEstimateEntity", "row", "", "")
                Return False
            End Try
        Next

        ' User entity rows are written only when estType is 3; unlike the notification rows, these
        ' fill the Cost column as well.
        If estType = 3 Then
            For Each estU In estimateUser
                strSQL = "INSERT #tEstimateEntity ( Entity, EntityKey, Rate, Cost, UpdateFlag ) "
                strSQL += "Values ('tUser' "
                strSQL += " , " & u.OverrideBlank(estU("UserKey"), 0, "")
                ' Across the method, Rate and Cost values pass 5 as the final argument to
                ' u.OverrideBlank, Hours passes 4, and Gross and the totals pass 2; new columns
                ' should follow the same pattern as their neighbours.
                strSQL += " , " & u.OverrideBlank(estU("Rate"), 0.0, "", 5)
                strSQL += " , " & u.OverrideBlank(estU("Cost"), 0.0, "", 5)
                strSQL += " ,0 ) "

                Try
                    db.ExecNonQuery(CommandType.Text, strSQL, True)

                Catch ex As Exception
                    Me.appendError("The estimate could not be updated, error inserting into #tEstimateEntity", "row", "", "")
                    Return False
                End Try
            Next
        End If

        ' Labor level rows are written for estType 2 and 4 only.
        If estType = 2 Or estType = 4 Then
            For Each TaskLaborLevel In estimateTaskLaborLevel
                strSQL = "INSERT #tEstimateTaskLaborLevel (TaskKey, ServiceKey, RateLevel, Hours, Rate, UpdateFlag ) "
                strSQL += "Values ("
                ' A TaskKey greater than zero is written as a literal, and anything else as the
                ' keyword NULL, so a zero key is never stored as 0. Example: TaskKey 0 gives
                ' "Values (NULL , ...", TaskKey 17 gives "Values (17 , ...".
                If u.OverrideBlank(TaskLaborLevel("TaskKey"), 0, "") > 0 Then
                    ' The &= here and the += on the other branches both append text, because the
                    ' operands are strings.
                    strSQL &= u.OverrideBlank(TaskLaborLevel("TaskKey"), 0, "")
                Else
                    strSQL += "NULL"
                End If

                strSQL += " , " & u.OverrideBlank(TaskLaborLevel("ServiceKey"), 0, "")
                strSQL += " , " & u.OverrideBlank(TaskLaborLevel("RateLevel"), 0, "")
                strSQL += " , " & u.OverrideBlank(TaskLaborLevel("Hours"), 0.0, "", 4)
                strSQL += " , " & u.OverrideBlank(TaskLaborLevel("Rate"), 0.0, "", 5)
                strSQL += " ,0 ) "

                Try
                    db.ExecNonQuery(CommandType.Text, strSQL, True)

                Catch ex As Exception
                    Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskLaborLevel", "row", "", "")
                    Return False

                End Try
            Next
        End If


        ' Labor title rows are written only when estType is 2; both TaskKey and CampaignSegmentKey
        ' are written as NULL when they are not positive.
        If estType = 2 Then
            For Each TaskLaborTitle In estimateTaskLaborTitle
                strSQL = "INSERT #tEstimateTaskLaborTitle (TaskKey, ServiceKey, CampaignSegmentKey, TitleKey, Hours, Rate, Gross, Cost, UpdateFlag ) "
                strSQL += "Values ("
                If u.OverrideBlank(TaskLaborTitle("TaskKey"), 0, "") > 0 Then
                    strSQL &= u.OverrideBlank(TaskLaborTitle("TaskKey"), 0, "")
                Else
                    strSQL += "NULL"
                End If

                strSQL += " , " & u.OverrideBlank(TaskLaborTitle("ServiceKey"), 0, "")

                If u.OverrideBlank(TaskLaborTitle("CampaignSegmentKey"), 0, "") > 0 Then
                    strSQL += " , " & u.OverrideBlank(TaskLaborTitle("CampaignSegmentKey"), 0, "")
                Else
                    ' ", NULL" carries its own leading comma to match the " , " & value of the
                    ' other branch, keeping the value list at nine entries to match the nine
                    ' columns named.
                    strSQL += ", NULL"
                End If

                strSQL += " , " & u.OverrideBlank(TaskLaborTitle("TitleKey"), 0, "")
                strSQL += " , " & u.OverrideBlank(TaskLaborTitle("Hours"), 0.0, "", 4)
                strSQL += " , " & u.OverrideBlank(TaskLaborTitle("Rate"), 0.0, "", 5)
                ' Gross is the only column in this section that passes 2 as the final argument;
                ' Rate and Cost pass 5.
                strSQL += " , " & u.OverrideBlank(TaskLaborTitle("Gross"), 0.0, "", 2)
                strSQL += " , " & u.OverrideBlank(TaskLaborTitle("Cost"), 0.0, "", 5)
                strSQL += " ,0 ) "

                Try
                    db.ExecNonQuery(CommandType.Text, strSQL, True)

                Catch ex As Exception
                    Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskLaborTitle", "row", "", "")
                    Return False
                End Try
            Next
        End If

        ' Service entity rows are written for estType 2, 4 and 5.
        If estType = 2 Or estType = 5 Or estType = 4 Then
            For Each EstService In estimateService
                strSQL = "INSERT #tEstimateEntity ( Entity, EntityKey, Rate, Cost, UpdateFlag ) "
                strSQL += "Values ('tService' "
                strSQL += " , " & u.OverrideBlank(EstService("ServiceKey"), 0, "")
                strSQL += " , " & u.OverrideBlank(EstService("Rate"), 0.0, "", 5)
                strSQL += " , " & u.OverrideBlank(EstService("Cost"), 0.0, "", 5)
                strSQL += " ,0) "

                Try
                    db.ExecNonQuery(CommandType.Text, strSQL, True)

                Catch ex As Exception
                    Me.appendError("The estimate could not be updated, error inserting into #tEstimateEntity", "row", "", "")
                    Return False
                End Try
            Next
        End If

        ' Title entity rows are written for estType 2, 7 and 8. The error text differs from the
        ' other entity sections ("inserting titles"), which is the only way the message tells them
        ' apart.
        If estType = 8 Or estType = 7 Or estType = 2 Then
            For Each EstTitle In estimateTitle
                strSQL = "INSERT #tEstimateEntity ( Entity, EntityKey, Rate, Cost, UpdateFlag ) "
                strSQL += "Values ('tTitle' "
                strSQL += " , " & u.OverrideBlank(EstTitle("TitleKey"), 0, "")
                strSQL += " , " & u.OverrideBlank(EstTitle("Rate"), 0.0, "", 5)
                strSQL += " , " & u.OverrideBlank(EstTitle("Cost"), 0.0, "", 5)
                strSQL += " ,0) "

                Try
                    db.ExecNonQuery(CommandType.Text, strSQL, True)

                Catch ex As Exception
                    Me.appendError("The estimate could not be updated, error inserting titles into #tEstimateEntity", "row", "", "")
                    Return False
                End Try
            Next
        End If

        ' With estType 1, only tasks whose TrackBudget evaluates to 1 are sent. Every other task
        ' is skipped silently, without any error.
        If estType = 1 Then
            For Each t In estimateTask
                If u.OverrideBlank(t("TrackBudget"), 0, "") = 1 Then
                    ' Clears the parameters left by the previous row or section before this row's
                    ' parameters are added.
                    db.RemoveParameters(False)
                    db.AddParameter("@EstimateKey", SqlDbType.Int, estimateKey)
                    ' TaskKey is passed exactly as read from the row, without u.OverrideBlank,
                    ' unlike every other field in this call.
                    db.AddParameter("@TaskKey", SqlDbType.Int, t("TaskKey"))
                    db.AddParameterDec("@Hours", u.OverrideBlank(t("Hours"), 0.0, "", 4))
                    db.AddParameter("@Cost", SqlDbType.Money, u.OverrideBlank(t("Cost"), 0.0, "", 5))
                    db.AddParameter("@Rate", SqlDbType.Money, u.OverrideBlank(t("Rate"), 0.0, "", 5))
                    db.AddParameter("@EstLabor", SqlDbType.Money, u.OverrideBlank(t("EstLabor"), 0.0, "", 2))
                    db.AddParameter("@BudgetExpenses", SqlDbType.Money, u.OverrideBlank(t("BudgetExpenses"), 0.0, "", 2))
                    db.AddParameterDec("@Markup", u.OverrideBlank(t("EstMarkup"), 0.0, "", 5))
                    ' This is the one parameter in the call added without an explicit SqlDbType,
                    ' through the overload that takes a name, a value and two trailing numbers.
                    db.AddParameter("@EstExpenses", u.OverrideBlank(t("EstExpenses"), 0.0, "", 2), 0, 0)
                    ' The size argument is the Len of the same comment value, so an empty comment
                    ' gives a size of 0.
                    db.AddParameter("@Comments", SqlDbType.Text, Len(u.OverrideBlank(t("Comments"), "")), u.DBValue(u.OverrideBlank(t("Comments"), "")), 0, 0)

                    Try
                        ' Called with only the procedure name, unlike the CommandType.Text calls
                        ' used for the literal INSERTs.
                        db.ExecNonQuery("sptEstimateTaskInsertTemp")

                    Catch ex As Exception
                        Me.appendError("The estimate could not be updated, error inserting into #tEstimateTask", "row", "", "")
                        Return False
                    End Try
                End If

            Next
        End If

        ' With estType 4, each service row goes to the labor temp table only if its hours are
        ' non-zero or it has a comment. Example: hours 0 with an empty comment is skipped; hours 0
        ' with comment "x", or hours 2.5 with no comment, is sent.
        If estType = 4 Then
            For Each t In service

                ' Hours, rate and cost are read once into locals because they are used both in the
                ' filter below and as parameter values.
                Dim hoursA As Double = u.OverrideBlank(t("Hours"), 0.0, "", 4)
                Dim rate As Double = u.OverrideBlank(t("Rate"), 0.0, "", 5)
                Dim cost As Double = u.OverrideBlank(t("Cost"), 0.0, "", 5)

                If (hoursA <> 0) Or (Len(u.OverrideBlank(t("Comments"), "")) > 0) Then
                    db.RemoveParameters(False)
                    db.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey, 0, 0)
                    db.AddParameter("@EstType", SqlDbType.Int, 16, estType, 0, 0)
                    ' TaskKey, UserKey and CampaignSegmentKey are sent as DBNull.Value, so the row
                    ' carries only the service key as its identifying key.
                    db.AddParameter("@TaskKey", SqlDbType.Int, DBNull.Value)
                    db.AddParameter("@ServiceKey", SqlDbType.Int, t("ServiceKey"))
                    db.AddParameter("@UserKey", SqlDbType.Int, DBNull.Value)
                    db.AddParameter("@CampaignSegmentKey", SqlDbType.Int, DBNull.Value)
                    db.AddParameterDec("@Hours", hoursA)
                    db.AddParameter("@Rate", SqlDbType.Money, rate)
                    db.AddParameter("@Cost", SqlDbType.Money, cost)
                    db.AddParameter("@Comments", SqlDbType.Text, Len(u.OverrideBlank(t("Comments"), "")), u.DBValue(u.OverrideBlank(t("Comments"), "")), 0, 0)

                    Try
                        db.ExecNonQuery("sptEstimateTaskLaborInsertTemp")

                    Catch ex As Exception
                        Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskLabor", "row", "", "")
                        Return False
                    End Try

                End If
            Next
        End If

        ' With estType 7, title rows use the same hours-or-comment filter as the service branch.
        ' This branch also adds @TitleKey, which the service branch does not send.
        If estType = 7 Then
            For Each t In titles

                Dim hoursA As Double = u.OverrideBlank(t("Hours"), 0.0, "", 4)
                Dim rate As Double = u.OverrideBlank(t("Rate"), 0.0, "", 5)
                Dim cost As Double = u.OverrideBlank(t("Cost"), 0.0, "", 5)

                If (hoursA <> 0) Or (Len(u.OverrideBlank(t("Comments"), "")) > 0) Then
                    db.RemoveParameters(False)
                    db.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey, 0, 0)
                    db.AddParameter("@EstType", SqlDbType.Int, 16, estType, 0, 0)
                    db.AddParameter("@TaskKey", SqlDbType.Int, DBNull.Value)
                    db.AddParameter("@ServiceKey", SqlDbType.Int, DBNull.Value)
                    db.AddParameter("@TitleKey", SqlDbType.Int, t("TitleKey"))
                    db.AddParameter("@UserKey", SqlDbType.Int, DBNull.Value)
                    db.AddParameter("@CampaignSegmentKey", SqlDbType.Int, DBNull.Value)
                    db.AddParameterDec("@Hours", hoursA)
                    db.AddParameter("@Rate", SqlDbType.Money, rate)
                    db.AddParameter("@Cost", SqlDbType.Money, cost)
                    db.AddParameter("@Comments", SqlDbType.Text, Len(u.OverrideBlank(t("Comments"), "")), u.DBValue(u.OverrideBlank(t("Comments"), "")), 0, 0)

                    Try
                        db.ExecNonQuery("sptEstimateTaskLaborInsertTemp")

                    Catch ex As Exception
                        Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskLabor", "row", "", "")
                        Return False
                    End Try

                End If
            Next
        End If

        ' With estType 2, each task and service pair goes to the labor temp table using the same
        ' hours-or-comment filter as the other labor branches.
        If estType = 2 Then
            For Each t In taskService

                Dim hoursA As Double = u.OverrideBlank(t("Hours"), 0.0, "", 4)
                Dim rate As Double

                ' When useTitle is 1, the rate passes 10 as the final argument instead of 4. This
                ' is the only labor branch where that argument depends on a flag.
                If useTitle = 1 Then
                    rate = u.OverrideBlank(t("Rate"), 0.0, "", 10)
                Else
                    rate = u.OverrideBlank(t("Rate"), 0.0, "", 4)
                End If
                Dim cost As Double = u.OverrideBlank(t("Cost"), 0.0, "", 5)

                If (hoursA <> 0) Or (Len(u.OverrideBlank(t("Comments"), "")) > 0) Then
                    db.RemoveParameters(False)
                    db.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey, 0, 0)
                    db.AddParameter("@EstType", SqlDbType.Int, 16, estType, 0, 0)
                    db.AddParameter("@TaskKey", SqlDbType.Int, t("TaskKey"))
                    db.AddParameter("@ServiceKey", SqlDbType.Int, t("ServiceKey"))
                    db.AddParameter("@UserKey", SqlDbType.Int, DBNull.Value)
                    db.AddParameter("@CampaignSegmentKey", SqlDbType.Int, DBNull.Value)
                    db.AddParameterDec("@Hours", hoursA)
                    ' This is the only @Rate sent as Decimal, with 24 and 10 trailing, where every
                    ' other labor branch sends Money. In SQL Server, money keeps four decimal
                    ' places, while decimal(24,10) keeps ten.
                    db.AddParameter("@Rate", SqlDbType.Decimal, 16, rate, 24, 10)
                    db.AddParameter("@Cost", SqlDbType.Money, cost)
                    db.AddParameter("@Comments", SqlDbType.Text, Len(u.OverrideBlank(t("Comments"), "")), u.DBValue(u.OverrideBlank(t("Comments"), "")), 0, 0)

                    Try
                        db.ExecNonQuery("sptEstimateTaskLaborInsertTemp")

                    Catch ex As Exception
                        Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskLabor", "row", "", "")
                        Return False
                    End Try

                End If
            Next
        End If

        ' With estType 3, each task and user pair is sent with both TaskKey and UserKey filled and
        ' ServiceKey set to null, using the same hours-or-comment filter.
        If estType = 3 Then
            For Each t In taskUser

                Dim hoursA As Double = u.OverrideBlank(t("Hours"), 0.0, "", 4)
                Dim rate As Double = u.OverrideBlank(t("Rate"), 0.0, "", 5)
                Dim cost As Double = u.OverrideBlank(t("Cost"), 0.0, "", 5)

                If (hoursA <> 0) Or (Len(u.OverrideBlank(t("Comments"), "")) > 0) Then
                    db.RemoveParameters(False)
                    db.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey, 0, 0)
                    db.AddParameter("@EstType", SqlDbType.Int, 16, estType, 0, 0)
                    db.AddParameter("@TaskKey", SqlDbType.Int, t("TaskKey"))
                    db.AddParameter("@ServiceKey", SqlDbType.Int, DBNull.Value)
                    db.AddParameter("@UserKey", SqlDbType.Int, t("UserKey"))
                    db.AddParameter("@CampaignSegmentKey", SqlDbType.Int, DBNull.Value)
                    db.AddParameterDec("@Hours", hoursA)
                    db.AddParameter("@Rate", SqlDbType.Money, rate)
                    db.AddParameter("@Cost", SqlDbType.Money, cost)
                    db.AddParameter("@Comments", SqlDbType.Text, Len(u.OverrideBlank(t("Comments"), "")), u.DBValue(u.OverrideBlank(t("Comments"), "")), 0, 0)

                    Try
                        db.ExecNonQuery("sptEstimateTaskLaborInsertTemp")

                    Catch ex As Exception
                        Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskLabor", "row", "", "")
                        Return False
                    End Try

                End If
            Next
        End If

        ' With estType 5, there is no hours-or-comment filter, so every segmentService row is
        ' sent, including ones with zero hours and no comment.
        If estType = 5 Then
            For Each t In segmentService

                Dim hoursA As Double = u.OverrideBlank(t("Hours"), 0.0, "", 4)
                Dim rate As Double = u.OverrideBlank(t("Rate"), 0.0, "", 5)
                Dim cost As Double = u.OverrideBlank(t("Cost"), 0.0, "", 5)

                ' Parameters are still cleared per row, because this loop sends every row and each
                ' call needs its own parameter set.
                db.RemoveParameters(False)
                db.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey, 0, 0)
                db.AddParameter("@EstType", SqlDbType.Int, 16, estType, 0, 0)
                db.AddParameter("@TaskKey", SqlDbType.Int, DBNull.Value)
                db.AddParameter("@ServiceKey", SqlDbType.Int, t("ServiceKey"))
                db.AddParameter("@UserKey", SqlDbType.Int, DBNull.Value)
                ' CampaignSegmentKey is taken straight from the row here, where the non-segment
                ' branches send DBNull.Value.
                db.AddParameter("@CampaignSegmentKey", SqlDbType.Int, t("CampaignSegmentKey"))
                db.AddParameterDec("@Hours", hoursA)
                db.AddParameter("@Rate", SqlDbType.Money, rate)
                db.AddParameter("@Cost", SqlDbType.Money, cost)
                db.AddParameter("@Comments", SqlDbType.Text, Len(u.OverrideBlank(t("Comments"), "")), u.DBValue(u.OverrideBlank(t("Comments"), "")), 0, 0)

                Try
                    db.ExecNonQuery("sptEstimateTaskLaborInsertTemp")

                Catch ex As Exception
                    Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskLabor", "row", "", "")
                    Return False
                End Try

            Next
        End If

        ' With estType 8, every segmentTitle row is sent without a filter. Each row carries both
        ' TitleKey and CampaignSegmentKey, and TaskKey, ServiceKey and UserKey are set to null.
        If estType = 8 Then
            For Each t In segmentTitle

                Dim hoursA As Double = u.OverrideBlank(t("Hours"), 0.0, "", 4)
                Dim rate As Double = u.OverrideBlank(t("Rate"), 0.0, "", 5)
                Dim cost As Double = u.OverrideBlank(t("Cost"), 0.0, "", 5)

                db.RemoveParameters(False)
                db.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey, 0, 0)
                db.AddParameter("@EstType", SqlDbType.Int, 16, estType, 0, 0)
                db.AddParameter("@TaskKey", SqlDbType.Int, DBNull.Value)
                db.AddParameter("@ServiceKey", SqlDbType.Int, DBNull.Value)
                db.AddParameter("@TitleKey", SqlDbType.Int, t("TitleKey"))
                db.AddParameter("@UserKey", SqlDbType.Int, DBNull.Value)
                db.AddParameter("@CampaignSegmentKey", SqlDbType.Int, t("CampaignSegmentKey"))
                db.AddParameterDec("@Hours", hoursA)
                db.AddParameter("@Rate", SqlDbType.Money, rate)
                db.AddParameter("@Cost", SqlDbType.Money, cost)
                db.AddParameter("@Comments", SqlDbType.Text, Len(u.OverrideBlank(t("Comments"), "")), u.DBValue(u.OverrideBlank(t("Comments"), "")), 0, 0)

                Try
                    db.ExecNonQuery("sptEstimateTaskLaborInsertTemp")

                Catch ex As Exception
                    Me.appendError("The estimate could not be updated, error inserting segments and titles into #tEstimateTaskLabor", "row", "", "")
                    Return False
                End Try

            Next
        End If

        ' With estType 6, only project rows whose ProjectEstimateKey is greater than zero are
        ' inserted; rows with a zero or blank key are skipped without error.
        If estType = 6 Then
            For Each projectEst In estimateProject
                If u.OverrideBlank(projectEst("ProjectEstimateKey"), 0L, "") > 0 Then

                    strSQL = "INSERT #tEstimateProject ( ProjectKey, ProjectEstimateKey, UpdateFlag ) "
                    strSQL += "Values ( "
                    ' ProjectKey is written without the positivity check applied to
                    ' ProjectEstimateKey, so a row with ProjectKey 0 but a valid estimate key is
                    ' still inserted with 0.
                    strSQL &= u.OverrideBlank(projectEst("ProjectKey"), 0L, "")
                    strSQL += " , " & u.OverrideBlank(projectEst("ProjectEstimateKey"), 0L, "")
                    strSQL += " ,0 ) "

                    Try
                        db.ExecNonQuery(CommandType.Text, strSQL, True)

                    Catch ex As Exception
                        Me.appendError("The estimate could not be updated, error inserting into #tEstimateProject", "row", "", "")
                        Return False
                    End Try
                End If
            Next

        End If

        ' Expense rows are written for every estType except 6, including values that none of the
        ' sections above handle.
        If Not (estType = 6) Then
            For Each estTaskExpense In estimateTaskExpense
                db.RemoveParameters(False)
                db.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey, 0, 0)
                ' Key fields are wrapped in u.DBValue with 0L as the second argument; Taxable,
                ' Taxable2, DisplayOrder and Billable are not wrapped.
                db.AddParameter("@EstimateTaskExpenseKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(estTaskExpense("EstimateTaskExpenseKey"), 0L, ""), 0L), 0, 0)
                db.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(estTaskExpense("TaskKey"), 0L, ""), 0L), 0, 0)
                db.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(estTaskExpense("ItemKey"), 0L, ""), 0L), 0, 0)
                db.AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(estTaskExpense("VendorKey"), 0L, ""), 0L), 0, 0)
                db.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(estTaskExpense("ClassKey"), 0L, ""), 0L), 0, 0)
                ' ShortDescription is declared as VarChar of 200, and each UnitDescription as
                ' VarChar of 30.
                db.AddParameter("@ShortDescription", SqlDbType.VarChar, 200, u.DBValue(u.OverrideBlank(estTaskExpense("ShortDescription"))), 0, 0)
                ' LongDescription is the only text parameter here added without an explicit type
                ' or size.
                db.AddParameter("@LongDescription", u.DBValue(u.OverrideBlank(estTaskExpense("LongDescription"), "")), 0, 0)
                db.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.OverrideBlank(estTaskExpense("Taxable"), 0L, ""), 0, 0)
                db.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.OverrideBlank(estTaskExpense("Taxable2"), 0L, ""), 0, 0)
                db.AddParameter("@CampaignSegmentKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(estTaskExpense("CampaignSegmentKey"), 0L, ""), 0L), 0, 0)
                db.AddParameter("@DisplayOrder", SqlDbType.Int, 16, u.OverrideBlank(estTaskExpense("DisplayOrder"), 0L, ""), 0, 0)
                ' The expense carries six repeating groups of quantity, unit cost, unit
                ' description, total cost, unit rate, markup, billable cost, height, width and
                ' conversion multiplier, named without a suffix and then with 2 to 6. Any new
                ' field has to be added to all six groups, and the stored procedure must accept
                ' it.
                db.AddParameterDec("@Quantity", u.OverrideBlank(estTaskExpense("Quantity"), 0.0, "", 5))
                db.AddParameter("@UnitCost", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("UnitCost"), 0.0, "", 5), 0, 0)
                db.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(estTaskExpense("UnitDescription"))), 0, 0)
                ' Totals, billable costs, heights, widths and conversion multipliers pass 2 as the
                ' final argument. Quantities, unit costs, unit rates and markups pass 5.
                db.AddParameter("@TotalCost", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("TotalCost"), 0.0, "", 2), 0, 0)
                db.AddParameter("@UnitRate", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("UnitRate"), 0.0, "", 5), 0, 0)
                db.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.OverrideBlank(estTaskExpense("Billable"), 0L, ""), 0, 0)
                db.AddParameterDec("@Markup", u.OverrideBlank(estTaskExpense("Markup"), 0.0, "", 5))
                db.AddParameter("@BillableCost", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("BillableCost"), 0.0, "", 2), 0, 0)
                db.AddParameterDec("@Height", u.OverrideBlank(estTaskExpense("Height"), 0.0, "", 2))
                db.AddParameterDec("@Width", u.OverrideBlank(estTaskExpense("Width"), 0.0, "", 2))
                db.AddParameterDec("@ConversionMultiplier", u.OverrideBlank(estTaskExpense("ConversionMultiplier"), 0.0, "", 2))
                db.AddParameterDec("@Quantity2", u.OverrideBlank(estTaskExpense("Quantity2"), 0.0, "", 5))
                db.AddParameter("@UnitCost2", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("UnitCost2"), 0.0, "", 5), 0, 0)
                db.AddParameter("@UnitDescription2", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(estTaskExpense("UnitDescription2"))), 0, 0)
                db.AddParameter("@TotalCost2", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("TotalCost2"), 0.0, "", 2), 0, 0)
                db.AddParameter("@UnitRate2", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("UnitRate2"), 0.0, "", 5), 0, 0)
                db.AddParameterDec("@Markup2", u.OverrideBlank(estTaskExpense("Markup2"), 0.0, "", 5))
                db.AddParameter("@BillableCost2", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("BillableCost2"), 0.0, "", 2), 0, 0)
                db.AddParameterDec("@Height2", u.OverrideBlank(estTaskExpense("Height2"), 0.0, "", 2))
                db.AddParameterDec("@Width2", u.OverrideBlank(estTaskExpense("Width2"), 0.0, "", 2))
                db.AddParameterDec("@ConversionMultiplier2", u.OverrideBlank(estTaskExpense("ConversionMultiplier2"), 0.0, "", 2))
                db.AddParameterDec("@Quantity3", u.OverrideBlank(estTaskExpense("Quantity3"), 0.0, "", 5))
                db.AddParameter("@UnitCost3", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("UnitCost3"), 0.0, "", 5), 0, 0)
                db.AddParameter("@UnitDescription3", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(estTaskExpense("UnitDescription3"))), 0, 0)
                db.AddParameter("@TotalCost3", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("TotalCost3"), 0.0, "", 2), 0, 0)
                db.AddParameter("@UnitRate3", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("UnitRate3"), 0.0, "", 5), 0, 0)
                db.AddParameterDec("@Markup3", u.OverrideBlank(estTaskExpense("Markup3"), 0.0, "", 5))
                db.AddParameter("@BillableCost3", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("BillableCost3"), 0.0, "", 2), 0, 0)
                db.AddParameterDec("@Height3", u.OverrideBlank(estTaskExpense("Height3"), 0.0, "", 2))
                db.AddParameterDec("@Width3", u.OverrideBlank(estTaskExpense("Width3"), 0.0, "", 2))
                db.AddParameterDec("@ConversionMultiplier3", u.OverrideBlank(estTaskExpense("ConversionMultiplier3"), 0.0, "", 2))
                db.AddParameterDec("@Quantity4", u.OverrideBlank(estTaskExpense("Quantity4"), 0.0, "", 5))
                db.AddParameter("@UnitCost4", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("UnitCost4"), 0.0, "", 5), 0, 0)
                db.AddParameter("@UnitDescription4", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(estTaskExpense("UnitDescription4"))), 0, 0)
                db.AddParameter("@TotalCost4", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("TotalCost4"), 0.0, "", 2), 0, 0)
                db.AddParameter("@UnitRate4", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("UnitRate4"), 0.0, "", 5), 0, 0)
                db.AddParameterDec("@Markup4", u.OverrideBlank(estTaskExpense("Markup4"), 0.0, "", 5))
                db.AddParameter("@BillableCost4", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("BillableCost4"), 0.0, "", 2), 0, 0)
                db.AddParameterDec("@Height4", u.OverrideBlank(estTaskExpense("Height4"), 0.0, "", 2))
                db.AddParameterDec("@Width4", u.OverrideBlank(estTaskExpense("Width4"), 0.0, "", 2))
                db.AddParameterDec("@ConversionMultiplier4", u.OverrideBlank(estTaskExpense("ConversionMultiplier4"), 0.0, "", 2))
                db.AddParameterDec("@Quantity5", u.OverrideBlank(estTaskExpense("Quantity5"), 0.0, "", 5))
                db.AddParameter("@UnitCost5", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("UnitCost5"), 0.0, "", 5), 0, 0)
                db.AddParameter("@UnitDescription5", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(estTaskExpense("UnitDescription5"))), 0, 0)
                db.AddParameter("@TotalCost5", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("TotalCost5"), 0.0, "", 2), 0, 0)
                db.AddParameter("@UnitRate5", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("UnitRate5"), 0.0, "", 5), 0, 0)
                db.AddParameterDec("@Markup5", u.OverrideBlank(estTaskExpense("Markup5"), 0.0, "", 5))
                db.AddParameter("@BillableCost5", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("BillableCost5"), 0.0, "", 2), 0, 0)
                db.AddParameterDec("@Height5", u.OverrideBlank(estTaskExpense("Height5"), 0.0, "", 2))
                db.AddParameterDec("@Width5", u.OverrideBlank(estTaskExpense("Width5"), 0.0, "", 2))
                db.AddParameterDec("@ConversionMultiplier5", u.OverrideBlank(estTaskExpense("ConversionMultiplier5"), 0.0, "", 2))
                db.AddParameterDec("@Quantity6", u.OverrideBlank(estTaskExpense("Quantity6"), 0.0, "", 5))
                db.AddParameter("@UnitCost6", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("UnitCost6"), 0.0, "", 5), 0, 0)
                db.AddParameter("@UnitDescription6", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(estTaskExpense("UnitDescription6"))), 0, 0)
                db.AddParameter("@TotalCost6", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("TotalCost6"), 0.0, "", 2), 0, 0)
                db.AddParameter("@UnitRate6", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("UnitRate6"), 0.0, "", 5), 0, 0)
                db.AddParameterDec("@Markup6", u.OverrideBlank(estTaskExpense("Markup6"), 0.0, "", 5))
                db.AddParameter("@BillableCost6", SqlDbType.Money, 16, u.OverrideBlank(estTaskExpense("BillableCost6"), 0.0, "", 2), 0, 0)
                db.AddParameterDec("@Height6", u.OverrideBlank(estTaskExpense("Height6"), 0.0, "", 2))
                db.AddParameterDec("@Width6", u.OverrideBlank(estTaskExpense("Width6"), 0.0, "", 2))
                db.AddParameterDec("@ConversionMultiplier6", u.OverrideBlank(estTaskExpense("ConversionMultiplier6"), 0.0, "", 2))

                Try
                    ' Each expense row is a separate call, so a failure partway through leaves the
                    ' earlier expense rows already inserted.
                    db.ExecNonQuery("sptEstimateTaskExpenseInsertTemp")

                Catch ex As Exception
                    Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskExpense", "row", "", "")
                    Return False

                End Try
            Next
        End If 'Not projectEstimate

        ' Task rows are written for every estType, after all other sections. They use the same
        ' sptEstimateTaskInsertTemp as the estType 1 branch, but with a different parameter set
        ' that includes @EstimateTaskTable set to 0.
        For Each t In tasks
            db.RemoveParameters(False)
            db.AddParameter("@EstimateKey", SqlDbType.Int, estimateKey)
            ' As in the estType 1 branch, TaskKey is passed straight from the row without
            ' u.OverrideBlank.
            db.AddParameter("@TaskKey", SqlDbType.Int, t("TaskKey"))
            db.AddParameter("@EstimateTaskTable", SqlDbType.Int, 0)
            db.AddParameter("@TaskName", u.OverrideBlank(t("TaskName"), ""), 0, 0)
            db.AddParameter("@Description", u.OverrideBlank(t("Description"), ""), 0, 0)

            Try
                db.ExecNonQuery("sptEstimateTaskInsertTemp")

            Catch ex As Exception
                Me.appendError("The estimate could not be updated, error inserting into #tTask", "row", "", "")
                Return False
            End Try
        Next

        ' Reached only when no statement in any active section threw an exception; sections
        ' skipped because of estType do not affect this result.
        Success = True

        Return Success

    End Function

#End Region

#End Region


End Class
End Namespace
