' Copies an estimate's in-memory detail rows into session temporary tables (the # prefix in
' T-SQL), so those tables must already exist on the connection the inserts run on. The single
' method, updateDataFillTables, walks a fixed sequence of row collections and uses estType to
' choose which are copied. Some tables are filled with inline INSERT text built through sqlNumber,
' and others through stored procedures fed with parameters. Every block shares estimateKey,
' estType and the parameter list rebuilt for each row. The first failed insert records a message
' through appendError and ends the method with False.
Imports System.Globalization
Imports GALTEVIO.Framework
Namespace Project

  Partial Public Class Estimate
    Inherits TransactionEntryBase
    Implements IValidation

#Region "Properties"


#Region "Save/Delete Methods"


    ''' <summary>
    ''' Converts a value to Decimal and formats it with the invariant culture, so the decimal
    ''' separator written into the SQL text is always a period whatever the thread culture is. For
    ''' example, 12.5 becomes "12.5" and not "12,5", which a comma culture would produce and which
    ''' would split into two values in the VALUES list. A value that cannot be converted throws
    ''' here. Callers build their SQL outside their Try blocks, so that exception leaves
    ''' updateDataFillTables rather than being reported through appendError.
    ''' </summary>
    Private Shared Function sqlNumber(ByVal value As Object) As String
      Return Convert.ToDecimal(value, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns True only when every insert for the current estType has run without an exception.
    ''' Blocks run in a fixed order, and a failure returns at once. Rows already inserted by earlier
    ''' blocks or earlier iterations stay in the temporary tables, because nothing here removes
    ''' them. Each Catch drops the exception and passes appendError a fixed message, so the details
    ''' of the database error are not reported.
    ''' </summary>
    Private Function updateDataFillTables() As Boolean
      Dim sql As String
      Dim row As Object
      Dim row1 As Object
      Dim rowLabor As Object
      Dim row2 As Object
      Dim empRow As Object
      Dim incomeRow As Object
      Dim taskRow As Object
      ' hours, rate and cost are shared by the labor blocks further down and are assigned afresh
      ' from each row before that row uses them.
      Dim hours As Double
      Dim rate As Double
      Dim cost As Double

      ' Notify rows are inserted whatever the estType. Only Entity, EntityKey, Rate and UpdateFlag
      ' are listed, and Rate and UpdateFlag are always the literal 0, so Cost is left to the
      ' table's own default.
      For Each empRow In estimateNotify
        sql = "INSERT #tEstimateEntity ( Entity, EntityKey, Rate, UpdateFlag ) "
        sql &= "Values ('tUserNotify' "
        sql &= " , " & sqlNumber(u.OverrideBlank(empRow("UserKey"), 0, ""))
        sql &= " ,0 "
        sql &= " ,0 ) "
        Try
          d.ExecNonQuery(CommandType.Text, sql, True)
        Catch ex As Exception
          Me.appendError("The estimate could not be updated, error inserting into #tEstimateEntity", "row", "", "")
          Return False
        End Try
      Next

      ' estType 3 only. Each user row carries its own Rate and Cost into the entity table under
      ' the 'tUser' entity name.
      If Me.estType = 3 Then 'user
        For Each empRow In estimateUser
          sql = "INSERT #tEstimateEntity ( Entity, EntityKey, Rate, Cost, UpdateFlag ) "
          sql &= "Values ('tUser' "
          sql &= " , " & sqlNumber(u.OverrideBlank(empRow("UserKey"), 0, ""))
          ' The final argument to OverrideBlank is 5 for rates and costs, 4 for hours and 2 for
          ' totals, and the same pattern is used in every block below.
          sql &= " , " & sqlNumber(u.OverrideBlank(empRow("Rate"), 0, "", 5))
          sql &= " , " & sqlNumber(u.OverrideBlank(empRow("Cost"), 0, "", 5))
          sql &= " ,0 ) "
          Try
            d.ExecNonQuery(CommandType.Text, sql, True)
          Catch ex As Exception
            Me.appendError("The estimate could not be updated, error inserting into #tEstimateEntity", "row", "", "")
            Return False
          End Try
        Next
      End If

      ' Labor-level rows are copied for estType 2 and 4 only.
      If Me.estType = 2 Or Me.estType = 4 Then
        For Each rowLabor In estimateTaskLaborLevel
          sql = "INSERT #tEstimateTaskLaborLevel (TaskKey, ServiceKey, RateLevel, Hours, Rate, UpdateFlag ) "
          sql &= "Values ("
          ' A TaskKey that is not positive is written as SQL NULL rather than as a number. For
          ' example, TaskKey 0 or a blank TaskKey gives "Values (NULL , ...", while 12 gives
          ' "Values (12 , ...".
          If u.OverrideBlank(rowLabor("TaskKey"), 0, "") > 0 Then
            sql &= sqlNumber(u.OverrideBlank(rowLabor("TaskKey"), 0, ""))
          Else
            sql &= "NULL"
          End If
          ' ServiceKey and RateLevel are written as numbers even when they are 0, so only TaskKey
          ' can be NULL in this table.
          sql &= " , " & sqlNumber(u.OverrideBlank(rowLabor("ServiceKey"), 0, ""))
          sql &= " , " & sqlNumber(u.OverrideBlank(rowLabor("RateLevel"), 0, ""))
          sql &= " , " & sqlNumber(u.OverrideBlank(rowLabor("Hours"), 0, "", 4))
          sql &= " , " & sqlNumber(u.OverrideBlank(rowLabor("Rate"), 0, "", 5))
          sql &= " ,0 ) "
          Try
            d.ExecNonQuery(CommandType.Text, sql, True)
          Catch ex As Exception
            Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskLaborLevel", "row", "", "")
            Return False
          End Try
        Next
      End If

      ' Labor-title rows are copied for estType 2 only. TaskKey and CampaignSegmentKey can each
      ' become NULL, while ServiceKey and TitleKey always stay numeric.
      If Me.estType = 2 Then
        For Each incomeRow In estimateTaskLaborTitle
          sql = "INSERT #tEstimateTaskLaborTitle (TaskKey, ServiceKey, CampaignSegmentKey, TitleKey, Hours, Rate, Gross, Cost, UpdateFlag ) "
          sql &= "Values ("
          If u.OverrideBlank(incomeRow("TaskKey"), 0, "") > 0 Then
            sql &= sqlNumber(u.OverrideBlank(incomeRow("TaskKey"), 0, ""))
          Else
            sql &= "NULL"
          End If
          sql &= " , " & sqlNumber(u.OverrideBlank(incomeRow("ServiceKey"), 0, ""))
          If u.OverrideBlank(incomeRow("CampaignSegmentKey"), 0, "") > 0 Then
            sql &= " , " & sqlNumber(u.OverrideBlank(incomeRow("CampaignSegmentKey"), 0, ""))
          Else
            ' The NULL branch adds its own leading comma, matching the " , " of the numeric
            ' branch. Either way the VALUES list keeps nine entries for the nine listed columns.
            sql &= ", NULL"
          End If
          sql &= " , " & sqlNumber(u.OverrideBlank(incomeRow("TitleKey"), 0, ""))
          sql &= " , " & sqlNumber(u.OverrideBlank(incomeRow("Hours"), 0, "", 4))
          sql &= " , " & sqlNumber(u.OverrideBlank(incomeRow("Rate"), 0, "", 5))
          sql &= " , " & sqlNumber(u.OverrideBlank(incomeRow("Gross"), 0, "", 2))
          sql &= " , " & sqlNumber(u.OverrideBlank(incomeRow("Cost"), 0, "", 5))
          sql &= " ,0 ) "
          Try
            d.ExecNonQuery(CommandType.Text, sql, True)
          Catch ex As Exception
            Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskLaborTitle", "row", "", "")
            Return False
          End Try
        Next
      End If

      ' Service rates and costs go to the shared entity table for estType 2, 4 and 5, tagged
      ' 'tService' so they can be told apart from user and title rows in the same table.
      If Me.estType = 2 Or Me.estType = 5 Or Me.estType = 4 Then
        For Each row1 In estimateService
          sql = "INSERT #tEstimateEntity ( Entity, EntityKey, Rate, Cost, UpdateFlag ) "
          sql &= "Values ('tService' "
          sql &= " , " & sqlNumber(u.OverrideBlank(row1("ServiceKey"), 0, ""))
          sql &= " , " & sqlNumber(u.OverrideBlank(row1("Rate"), 0, "", 5))
          sql &= " , " & sqlNumber(u.OverrideBlank(row1("Cost"), 0, "", 5))
          sql &= " ,0) "
          Try
            d.ExecNonQuery(CommandType.Text, sql, True)
          Catch ex As Exception
            Me.appendError("The estimate could not be updated, error inserting into #tEstimateEntity", "row", "", "")
            Return False
          End Try
        Next
      End If


      ' Title rates and costs go to the same entity table under 'tTitle' for estType 2, 7 and 8.
      ' estType 2 therefore fills the entity table with notify, service and title rows together.
      If Me.estType = 8 Or Me.estType = 7 Or Me.estType = 2 Then
        For Each row2 In estimateTitle
          sql = "INSERT #tEstimateEntity ( Entity, EntityKey, Rate, Cost, UpdateFlag ) "
          sql &= "Values ('tTitle' "
          sql &= " , " & sqlNumber(u.OverrideBlank(row2("TitleKey"), 0, ""))
          sql &= " , " & sqlNumber(u.OverrideBlank(row2("Rate"), 0, "", 5))
          sql &= " , " & sqlNumber(u.OverrideBlank(row2("Cost"), 0, "", 5))
          sql &= " ,0) "
          Try
            d.ExecNonQuery(CommandType.Text, sql, True)
          Catch ex As Exception
            Me.appendError("The estimate could not be updated, error inserting titles into #tEstimateEntity", "row", "", "")
            Return False
          End Try
        Next
      End If

      ' estType 1 only. Task rows go through the sptEstimateTaskInsertTemp procedure instead of
      ' inline SQL, and only rows whose TrackBudget equals 1 are sent. Rows with any other value,
      ' including blank, are skipped without error.
      If Me.estType = 1 Then
        For Each row In estimateTask
          If u.OverrideBlank(row("TrackBudget"), 0, "") = 1 Then
            ' Each row rebuilds its parameter set starting with RemoveParameters, so values added
            ' for the previous row are not sent with this one.
            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", SqlDbType.Int, Me.estimateKey)
            d.AddParameter("@TaskKey", SqlDbType.Int, row("TaskKey"))
            d.AddParameterDec("@Hours", u.OverrideBlank(row("Hours"), 0, "", 4))
            d.AddParameter("@Cost", SqlDbType.Money, u.OverrideBlank(row("Cost"), 0, "", 5))
            d.AddParameter("@Rate", SqlDbType.Money, u.OverrideBlank(row("Rate"), 0, "", 5))
            d.AddParameter("@EstLabor", SqlDbType.Money, u.OverrideBlank(row("EstLabor"), 0, "", 2))
            d.AddParameter("@BudgetExpenses", SqlDbType.Money, u.OverrideBlank(row("BudgetExpenses"), 0, "", 2))
            d.AddParameterDec("@Markup", u.OverrideBlank(row("EstMarkup"), 0, "", 5))
            d.AddParameter("@EstExpenses", u.OverrideBlank(row("EstExpenses"), 0, "", 2), 0, 0)
            ' The declared length of the Comments parameter is the length of the text itself, so
            ' an empty comment is sent with length 0.
            d.AddParameter("@Comments", SqlDbType.Text, Len(u.OverrideBlank(row("Comments"), "")), u.DBValue(u.OverrideBlank(row("Comments"), "")), 0, 0)

            Try
              d.ExecNonQuery("sptEstimateTaskInsertTemp")
            Catch ex As Exception
              Me.appendError("The estimate could not be updated, error inserting into #tEstimateTask", "row", "", "")
              Return False
            End Try
          End If
        Next
      End If

      ' estType 4 only. A service row is sent only when it has nonzero hours or a non-empty
      ' comment. For example, hours 0 with no comment is skipped, hours 0 with a comment is sent,
      ' and hours -2 is sent because only zero is filtered.
      If Me.estType = 4 Then
        For Each row In service
          hours = u.OverrideBlank(row("Hours"), 0, "", 4)
          rate = u.OverrideBlank(row("Rate"), 0, "", 5)
          cost = u.OverrideBlank(row("Cost"), 0, "", 5)
          If (hours <> 0) Or (Len(u.OverrideBlank(row("Comments"), "")) > 0) Then
            d.RemoveParameters(False)
            ' TaskKey, UserKey and CampaignSegmentKey are passed as DBNull here, because these
            ' rows are identified by ServiceKey alone.
            d.AddParameter("@EstimateKey", SqlDbType.Int, 16, Me.estimateKey, 0, 0)
            d.AddParameter("@EstType", SqlDbType.Int, 16, Me.estType, 0, 0)
            d.AddParameter("@TaskKey", SqlDbType.Int, DBNull.Value)
            d.AddParameter("@ServiceKey", SqlDbType.Int, row("ServiceKey"))
            d.AddParameter("@UserKey", SqlDbType.Int, DBNull.Value)
            d.AddParameter("@CampaignSegmentKey", SqlDbType.Int, DBNull.Value)
            d.AddParameterDec("@Hours", hours)
            d.AddParameter("@Rate", SqlDbType.Money, rate)
            d.AddParameter("@Cost", SqlDbType.Money, cost)
            d.AddParameter("@Comments", SqlDbType.Text, Len(u.OverrideBlank(row("Comments"), "")), u.DBValue(u.OverrideBlank(row("Comments"), "")), 0, 0)

            Try
              d.ExecNonQuery("sptEstimateTaskLaborInsertTemp")
            Catch ex As Exception
              Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskLabor", "row", "", "")
              Return False
            End Try
          End If
        Next
      End If


      ' estType 7 only. This uses the same filter as the service block, but adds a @TitleKey
      ' parameter and sets ServiceKey to DBNull, so the labor procedure receives one more
      ' parameter than in the service, user and task-service calls.
      If Me.estType = 7 Then
        For Each row In titles
          hours = u.OverrideBlank(row("Hours"), 0, "", 4)
          rate = u.OverrideBlank(row("Rate"), 0, "", 5)
          cost = u.OverrideBlank(row("Cost"), 0, "", 5)
          If (hours <> 0) Or (Len(u.OverrideBlank(row("Comments"), "")) > 0) Then
            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", SqlDbType.Int, 16, Me.estimateKey, 0, 0)
            d.AddParameter("@EstType", SqlDbType.Int, 16, Me.estType, 0, 0)
            d.AddParameter("@TaskKey", SqlDbType.Int, DBNull.Value)
            d.AddParameter("@ServiceKey", SqlDbType.Int, DBNull.Value)
            d.AddParameter("@TitleKey", SqlDbType.Int, row("TitleKey"))
            d.AddParameter("@UserKey", SqlDbType.Int, DBNull.Value)
            d.AddParameter("@CampaignSegmentKey", SqlDbType.Int, DBNull.Value)
            d.AddParameterDec("@Hours", hours)
            d.AddParameter("@Rate", SqlDbType.Money, rate)
            d.AddParameter("@Cost", SqlDbType.Money, cost)
            d.AddParameter("@Comments", SqlDbType.Text, Len(u.OverrideBlank(row("Comments"), "")), u.DBValue(u.OverrideBlank(row("Comments"), "")), 0, 0)

            Try
              d.ExecNonQuery("sptEstimateTaskLaborInsertTemp")
            Catch ex As Exception
              Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskLabor", "row", "", "")
              Return False
            End Try
          End If
        Next
      End If

      ' estType 2 only. These rows are keyed by both TaskKey and ServiceKey, and the same
      ' hours-or-comment filter decides which are sent.
      If Me.estType = 2 Then
        For Each row In taskService
          hours = u.OverrideBlank(row("Hours"), 0, "", 4)
          ' When useTitle is 1, the rate is read with 10 as the final OverrideBlank argument
          ' instead of 4.
          If Me.useTitle = 1 Then
            rate = u.OverrideBlank(row("Rate"), 0, "", 10)
          Else
            rate = u.OverrideBlank(row("Rate"), 0, "", 4)
          End If
          cost = u.OverrideBlank(row("Cost"), 0, "", 5)
          If (hours <> 0) Or (Len(u.OverrideBlank(row("Comments"), "")) > 0) Then
            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", SqlDbType.Int, 16, Me.estimateKey, 0, 0)
            d.AddParameter("@EstType", SqlDbType.Int, 16, Me.estType, 0, 0)
            d.AddParameter("@TaskKey", SqlDbType.Int, row("TaskKey"))
            d.AddParameter("@ServiceKey", SqlDbType.Int, row("ServiceKey"))
            d.AddParameter("@UserKey", SqlDbType.Int, DBNull.Value)
            d.AddParameter("@CampaignSegmentKey", SqlDbType.Int, DBNull.Value)
            d.AddParameterDec("@Hours", hours)
            ' The rate is sent as Decimal with precision 24 and scale 10, not as Money, which
            ' holds only four decimal places in SQL Server. A ten-place rate such as 95.1234567891
            ' therefore reaches the procedure without being cut to 95.1235.
            d.AddParameter("@Rate", SqlDbType.Decimal, 16, rate, 24, 10)
            d.AddParameter("@Cost", SqlDbType.Money, cost)
            d.AddParameter("@Comments", SqlDbType.Text, Len(u.OverrideBlank(row("Comments"), "")), u.DBValue(u.OverrideBlank(row("Comments"), "")), 0, 0)

            Try
              d.ExecNonQuery("sptEstimateTaskLaborInsertTemp")
            Catch ex As Exception
              Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskLabor", "row", "", "")
              Return False
            End Try
          End If
        Next
      End If

      ' estType 3 only. Task and user pairs use the same hours-or-comment filter, with UserKey
      ' filled and ServiceKey left as DBNull.
      If Me.estType = 3 Then
        For Each row In taskUser
          hours = u.OverrideBlank(row("Hours"), 0, "", 4)
          rate = u.OverrideBlank(row("Rate"), 0, "", 5)
          cost = u.OverrideBlank(row("Cost"), 0, "", 5)

          If (hours <> 0) Or (Len(u.OverrideBlank(row("Comments"), "")) > 0) Then
            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", SqlDbType.Int, 16, Me.estimateKey, 0, 0)
            d.AddParameter("@EstType", SqlDbType.Int, 16, Me.estType, 0, 0)
            d.AddParameter("@TaskKey", SqlDbType.Int, row("TaskKey"))
            d.AddParameter("@ServiceKey", SqlDbType.Int, DBNull.Value)
            d.AddParameter("@UserKey", SqlDbType.Int, row("UserKey"))
            d.AddParameter("@CampaignSegmentKey", SqlDbType.Int, DBNull.Value)
            d.AddParameterDec("@Hours", hours)
            d.AddParameter("@Rate", SqlDbType.Money, rate)
            d.AddParameter("@Cost", SqlDbType.Money, cost)
            d.AddParameter("@Comments", SqlDbType.Text, Len(u.OverrideBlank(row("Comments"), "")), u.DBValue(u.OverrideBlank(row("Comments"), "")), 0, 0)

            Try
              d.ExecNonQuery("sptEstimateTaskLaborInsertTemp")
            Catch ex As Exception
              Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskLabor", "row", "", "")
              Return False
            End Try
          End If
        Next
      End If

      ' estType 5 only. There is no hours-or-comment test here, so every segment and service row
      ' is sent, even one with zero hours and no comment.
      If Me.estType = 5 Then
        For Each row In segmentService
          hours = u.OverrideBlank(row("Hours"), 0, "", 4)
          rate = u.OverrideBlank(row("Rate"), 0, "", 5)
          cost = u.OverrideBlank(row("Cost"), 0, "", 5)

          d.RemoveParameters(False)
          d.AddParameter("@EstimateKey", SqlDbType.Int, 16, Me.estimateKey, 0, 0)
          d.AddParameter("@EstType", SqlDbType.Int, 16, Me.estType, 0, 0)
          d.AddParameter("@TaskKey", SqlDbType.Int, DBNull.Value)
          d.AddParameter("@ServiceKey", SqlDbType.Int, row("ServiceKey"))
          d.AddParameter("@UserKey", SqlDbType.Int, DBNull.Value)
          d.AddParameter("@CampaignSegmentKey", SqlDbType.Int, row("CampaignSegmentKey"))
          d.AddParameterDec("@Hours", hours)
          d.AddParameter("@Rate", SqlDbType.Money, rate)
          d.AddParameter("@Cost", SqlDbType.Money, cost)
          d.AddParameter("@Comments", SqlDbType.Text, Len(u.OverrideBlank(row("Comments"), "")), u.DBValue(u.OverrideBlank(row("Comments"), "")), 0, 0)

          Try
            d.ExecNonQuery("sptEstimateTaskLaborInsertTemp")
          Catch ex As Exception
            Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskLabor", "row", "", "")
            Return False
          End Try
        Next
      End If

      ' estType 8 only. Like the segment-service block, every row is sent without a filter, keyed
      ' by TitleKey and CampaignSegmentKey.
      If Me.estType = 8 Then
        For Each row In segmentTitle
          hours = u.OverrideBlank(row("Hours"), 0, "", 4)
          rate = u.OverrideBlank(row("Rate"), 0, "", 5)
          cost = u.OverrideBlank(row("Cost"), 0, "", 5)

          d.RemoveParameters(False)
          d.AddParameter("@EstimateKey", SqlDbType.Int, 16, Me.estimateKey, 0, 0)
          d.AddParameter("@EstType", SqlDbType.Int, 16, Me.estType, 0, 0)
          d.AddParameter("@TaskKey", SqlDbType.Int, DBNull.Value)
          d.AddParameter("@ServiceKey", SqlDbType.Int, DBNull.Value)
          d.AddParameter("@TitleKey", SqlDbType.Int, row("TitleKey"))
          d.AddParameter("@UserKey", SqlDbType.Int, DBNull.Value)
          d.AddParameter("@CampaignSegmentKey", SqlDbType.Int, row("CampaignSegmentKey"))
          d.AddParameterDec("@Hours", hours)
          d.AddParameter("@Rate", SqlDbType.Money, rate)
          d.AddParameter("@Cost", SqlDbType.Money, cost)
          d.AddParameter("@Comments", SqlDbType.Text, Len(u.OverrideBlank(row("Comments"), "")), u.DBValue(u.OverrideBlank(row("Comments"), "")), 0, 0)

          Try
            d.ExecNonQuery("sptEstimateTaskLaborInsertTemp")
          Catch ex As Exception
            ' This block's message mentions segments and titles, so a failure here can be told
            ' apart from the other labor inserts that share sptEstimateTaskLaborInsertTemp.
            Me.appendError("The estimate could not be updated, error inserting segments and titles into #tEstimateTaskLabor", "row", "", "")
            Return False
          End Try
        Next
      End If

      ' estType 6 only. Linked project rows are inserted through inline SQL, and the labor and
      ' expense procedures are not used for this type.
      If Me.estType = 6 Then
        For Each row3 As Object In estimateProject
          ' The plain And evaluates both sides. A row is inserted only when ProjectKey is positive
          ' and ProjectEstimateKey is not zero. For example, (5, 0) is skipped and (0, 7) is
          ' skipped, while (5, -1) is inserted because only zero is rejected for the second key.
          If u.OverrideBlank(row3("ProjectKey"), 0, "") > 0 And u.OverrideBlank(row3("ProjectEstimateKey"), 0, "") <> 0 Then
            sql = "INSERT #tEstimateProject ( ProjectKey, ProjectEstimateKey, UpdateFlag ) "
            sql &= "Values ( "
            sql &= sqlNumber(u.OverrideBlank(row3("ProjectKey"), 0, ""))
            sql &= " , " & sqlNumber(u.OverrideBlank(row3("ProjectEstimateKey"), 0, ""))
            sql &= " ,0 ) "
            Try
              d.ExecNonQuery(CommandType.Text, sql, True)
            Catch ex As Exception
              Me.appendError("The estimate could not be updated, error inserting into #tEstimateProject", "row", "", "")
              Return False
            End Try
          End If
        Next
      End If

      ' Every estType except 6 copies its expense rows, so types 1 to 5, 7 and 8 all reach this
      ' loop.
      If Me.estType <> 6 Then
        For Each row5 As Object In estimateTaskExpense
          d.RemoveParameters(False)
          d.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey, 0, 0)
          ' Key columns go through DBValue with a second argument of 0, while Taxable, Taxable2,
          ' DisplayOrder and Billable pass the OverrideBlank result directly.
          d.AddParameter("@EstimateTaskExpenseKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(row5("EstimateTaskExpenseKey"), 0, ""), 0), 0, 0)
          d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(row5("TaskKey"), 0, ""), 0), 0, 0)
          d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(row5("ItemKey"), 0, ""), 0), 0, 0)
          d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(row5("VendorKey"), 0, ""), 0), 0, 0)
          d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(row5("ClassKey"), 0, ""), 0), 0, 0)
          d.AddParameter("@ShortDescription", SqlDbType.VarChar, 200, u.DBValue(u.OverrideBlank(row5("ShortDescription"))), 0, 0)
          d.AddParameter("@LongDescription", u.DBValue(u.OverrideBlank(row5("LongDescription"), "")), 0, 0)
          d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.OverrideBlank(row5("Taxable"), 0, ""), 0, 0)
          d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.OverrideBlank(row5("Taxable2"), 0, ""), 0, 0)
          d.AddParameter("@CampaignSegmentKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(row5("CampaignSegmentKey"), 0, ""), 0), 0, 0)
          d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, u.OverrideBlank(row5("DisplayOrder"), 0, ""), 0, 0)
          ' A row carries six numbered sets of quantity, unit cost, unit description, total cost,
          ' unit rate, markup, billable cost, height, width and conversion multiplier. The first
          ' set has no suffix and the others end in 2 to 6. All six are sent on every call,
          ' whether or not the row uses them.
          d.AddParameterDec("@Quantity", u.OverrideBlank(row5("Quantity"), 0, "", 5))
          d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.OverrideBlank(row5("UnitCost"), 0, "", 5), 0, 0)
          ' Each unit description is declared as VarChar 30, and the short description above as
          ' VarChar 200.
          d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(row5("UnitDescription"))), 0, 0)
          d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.OverrideBlank(row5("TotalCost"), 0, "", 2), 0, 0)
          d.AddParameter("@UnitRate", SqlDbType.Money, 16, u.OverrideBlank(row5("UnitRate"), 0, "", 5), 0, 0)
          d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.OverrideBlank(row5("Billable"), 0, ""), 0, 0)
          d.AddParameterDec("@Markup", u.OverrideBlank(row5("Markup"), 0, "", 5))
          d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.OverrideBlank(row5("BillableCost"), 0, "", 2), 0, 0)
          d.AddParameterDec("@Height", u.OverrideBlank(row5("Height"), 0, "", 2))
          d.AddParameterDec("@Width", u.OverrideBlank(row5("Width"), 0, "", 2))
          d.AddParameterDec("@ConversionMultiplier", u.OverrideBlank(row5("ConversionMultiplier"), 0, "", 2))

          d.AddParameterDec("@Quantity2", u.OverrideBlank(row5("Quantity2"), 0, "", 5))
          d.AddParameter("@UnitCost2", SqlDbType.Money, 16, u.OverrideBlank(row5("UnitCost2"), 0, "", 5), 0, 0)
          d.AddParameter("@UnitDescription2", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(row5("UnitDescription2"))), 0, 0)
          d.AddParameter("@TotalCost2", SqlDbType.Money, 16, u.OverrideBlank(row5("TotalCost2"), 0, "", 2), 0, 0)
          d.AddParameter("@UnitRate2", SqlDbType.Money, 16, u.OverrideBlank(row5("UnitRate2"), 0, "", 5), 0, 0)
          d.AddParameterDec("@Markup2", u.OverrideBlank(row5("Markup2"), 0, "", 5))
          d.AddParameter("@BillableCost2", SqlDbType.Money, 16, u.OverrideBlank(row5("BillableCost2"), 0, "", 2), 0, 0)
          d.AddParameterDec("@Height2", u.OverrideBlank(row5("Height2"), 0, "", 2))
          d.AddParameterDec("@Width2", u.OverrideBlank(row5("Width2"), 0, "", 2))
          d.AddParameterDec("@ConversionMultiplier2", u.OverrideBlank(row5("ConversionMultiplier2"), 0, "", 2))

          d.AddParameterDec("@Quantity3", u.OverrideBlank(row5("Quantity3"), 0, "", 5))
          d.AddParameter("@UnitCost3", SqlDbType.Money, 16, u.OverrideBlank(row5("UnitCost3"), 0, "", 5), 0, 0)
          d.AddParameter("@UnitDescription3", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(row5("UnitDescription3"))), 0, 0)
          d.AddParameter("@TotalCost3", SqlDbType.Money, 16, u.OverrideBlank(row5("TotalCost3"), 0, "", 2), 0, 0)
          d.AddParameter("@UnitRate3", SqlDbType.Money, 16, u.OverrideBlank(row5("UnitRate3"), 0, "", 5), 0, 0)
          d.AddParameterDec("@Markup3", u.OverrideBlank(row5("Markup3"), 0, "", 5))
          d.AddParameter("@BillableCost3", SqlDbType.Money, 16, u.OverrideBlank(row5("BillableCost3"), 0, "", 2), 0, 0)
          d.AddParameterDec("@Height3", u.OverrideBlank(row5("Height3"), 0, "", 2))
          d.AddParameterDec("@Width3", u.OverrideBlank(row5("Width3"), 0, "", 2))
          d.AddParameterDec("@ConversionMultiplier3", u.OverrideBlank(row5("ConversionMultiplier3"), 0, "", 2))

          d.AddParameterDec("@Quantity4", u.OverrideBlank(row5("Quantity4"), 0, "", 5))
          d.AddParameter("@UnitCost4", SqlDbType.Money, 16, u.OverrideBlank(row5("UnitCost4"), 0, "", 5), 0, 0)
          d.AddParameter("@UnitDescription4", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(row5("UnitDescription4"))), 0, 0)
          d.AddParameter("@TotalCost4", SqlDbType.Money, 16, u.OverrideBlank(row5("TotalCost4"), 0, "", 2), 0, 0)
          d.AddParameter("@UnitRate4", SqlDbType.Money, 16, u.OverrideBlank(row5("UnitRate4"), 0, "", 5), 0, 0)
          d.AddParameterDec("@Markup4", u.OverrideBlank(row5("Markup4"), 0, "", 5))
          d.AddParameter("@BillableCost4", SqlDbType.Money, 16, u.OverrideBlank(row5("BillableCost4"), 0, "", 2), 0, 0)
          d.AddParameterDec("@Height4", u.OverrideBlank(row5("Height4"), 0, "", 2))
          d.AddParameterDec("@Width4", u.OverrideBlank(row5("Width4"), 0, "", 2))
          d.AddParameterDec("@ConversionMultiplier4", u.OverrideBlank(row5("ConversionMultiplier4"), 0, "", 2))

          d.AddParameterDec("@Quantity5", u.OverrideBlank(row5("Quantity5"), 0, "", 5))
          d.AddParameter("@UnitCost5", SqlDbType.Money, 16, u.OverrideBlank(row5("UnitCost5"), 0, "", 5), 0, 0)
          d.AddParameter("@UnitDescription5", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(row5("UnitDescription5"))), 0, 0)
          d.AddParameter("@TotalCost5", SqlDbType.Money, 16, u.OverrideBlank(row5("TotalCost5"), 0, "", 2), 0, 0)
          d.AddParameter("@UnitRate5", SqlDbType.Money, 16, u.OverrideBlank(row5("UnitRate5"), 0, "", 5), 0, 0)
          d.AddParameterDec("@Markup5", u.OverrideBlank(row5("Markup5"), 0, "", 5))
          d.AddParameter("@BillableCost5", SqlDbType.Money, 16, u.OverrideBlank(row5("BillableCost5"), 0, "", 2), 0, 0)
          d.AddParameterDec("@Height5", u.OverrideBlank(row5("Height5"), 0, "", 2))
          d.AddParameterDec("@Width5", u.OverrideBlank(row5("Width5"), 0, "", 2))
          d.AddParameterDec("@ConversionMultiplier5", u.OverrideBlank(row5("ConversionMultiplier5"), 0, "", 2))

          d.AddParameterDec("@Quantity6", u.OverrideBlank(row5("Quantity6"), 0, "", 5))
          d.AddParameter("@UnitCost6", SqlDbType.Money, 16, u.OverrideBlank(row5("UnitCost6"), 0, "", 5), 0, 0)
          d.AddParameter("@UnitDescription6", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(row5("UnitDescription6"))), 0, 0)
          d.AddParameter("@TotalCost6", SqlDbType.Money, 16, u.OverrideBlank(row5("TotalCost6"), 0, "", 2), 0, 0)
          d.AddParameter("@UnitRate6", SqlDbType.Money, 16, u.OverrideBlank(row5("UnitRate6"), 0, "", 5), 0, 0)
          d.AddParameterDec("@Markup6", u.OverrideBlank(row5("Markup6"), 0, "", 5))
          d.AddParameter("@BillableCost6", SqlDbType.Money, 16, u.OverrideBlank(row5("BillableCost6"), 0, "", 2), 0, 0)
          d.AddParameterDec("@Height6", u.OverrideBlank(row5("Height6"), 0, "", 2))
          d.AddParameterDec("@Width6", u.OverrideBlank(row5("Width6"), 0, "", 2))
          d.AddParameterDec("@ConversionMultiplier6", u.OverrideBlank(row5("ConversionMultiplier6"), 0, "", 2))
          Try
            d.ExecNonQuery("sptEstimateTaskExpenseInsertTemp")
          Catch ex As Exception
            Me.appendError("The estimate could not be updated, error inserting into #tEstimateTaskExpense", "row", "", "")
            Return False
          End Try

        Next
      End If

      ' Task name and description rows are sent for every estType, including 6. This is the same
      ' procedure the estType 1 block calls, but here it gets @EstimateTaskTable set to 0 and the
      ' name and description instead of the budget figures.
      For Each taskRow In tasks
        d.RemoveParameters(False)
        d.AddParameter("@EstimateKey", SqlDbType.Int, estimateKey)
        d.AddParameter("@TaskKey", SqlDbType.Int, taskRow("TaskKey"))
        d.AddParameter("@EstimateTaskTable", SqlDbType.Int, 0)

        d.AddParameter("@TaskName", SqlDbType.VarChar, 500, u.OverrideBlank(taskRow("TaskName"), ""), 0, 0)
        ' The description parameter is declared as VarChar 6000 and the task name as VarChar 500.
        d.AddParameter("@Description", SqlDbType.VarChar, 6000, u.OverrideBlank(taskRow("Description"), ""), 0, 0)
        Try
          d.ExecNonQuery("sptEstimateTaskInsertTemp")
        Catch ex As Exception
          Me.appendError("The estimate could not be updated, error inserting into #tTask", "row", "", "")
          Return False
        End Try
      Next

      ' Reaching this line means no insert threw an exception in any block that ran for this
      ' estType.
      Return True

    End Function
#End Region

#End Region

  End Class
End Namespace
