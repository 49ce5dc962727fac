' Applies a template estimate to an estimate, and builds the session-scoped work tables used when
' an estimate is updated. applyTemplate reads its keys from the request parameters that
' initRequest prepares, binds them on the shared data object d, and hands the work to the stored
' procedure sptEstimateApplyTemplate. updateDataCreateTables creates nine temporary tables one
' after another and reports success as a Boolean. Tables whose names start with # exist only for
' the database session that created them, so any code that fills or reads them has to run on that
' same session after this method returns True. The estimate key is kept on the instance, while the
' other keys are used once and dropped.
Imports GALTEVIO.Framework

Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Utils

Namespace Project
    Partial Public Class Estimate
        Inherits TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

#Region "Private Class Member Variables"
#End Region

        ''' <summary>
        ''' Takes EstimateKey, TemplateEstimateKey, CampaignSegmentKey and an optional TaskKey from
        ''' the request and runs sptEstimateApplyTemplate with them. If initRequest returns False,
        ''' the response goes back at once and the database is never touched.
        ''' </summary>
        Public Function applyTemplate(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' Each key goes through u.OverrideBlank with 0L as the fallback, so a key missing from
            ' the request is read as 0 rather than breaking the Long conversion. EstimateKey is
            ' stored in the instance field so that other methods of this class see the same value,
            ' while the other three stay local.
            Me.estimateKey = u.OverrideBlank(parms("EstimateKey"), 0L, "")
            Dim templateEstimateKey As Long = u.OverrideBlank(parms("TemplateEstimateKey"), 0L, "")
            Dim campaignSegmentKey As Long = u.OverrideBlank(parms("CampaignSegmentKey"), 0L, "")
            Dim taskKey As Long = u.OverrideBlank(parms("TaskKey"), 0L, "")

            ' d is shared across calls, so parameters left from an earlier command are cleared
            ' first; otherwise they would be sent along with this procedure call.
            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", estimateKey, 0, 0)
            d.AddParameter("@TemplateEstimateKey", templateEstimateKey, 0, 0)
            d.AddParameter("@CampaignSegmentKey", campaignSegmentKey, 0, 0)
            ' Unlike the other three keys, which are always passed even when 0, TaskKey is added
            ' only when it is positive. A TaskKey of 0 therefore means the procedure receives no
            ' @TaskKey argument at all.
            If taskKey > 0 Then d.AddParameter("@TaskKey", taskKey, 0, 0)
            d.ExecNonQuery("sptEstimateApplyTemplate")

            ' setEndTime is reached only after the procedure has run; the early return after a
            ' failed initRequest skips it.
            setEndTime()
            Return response
        End Function

        '*********************************************************************
        '   Purpose:	Create the temporary tables used to update the estimate
        '*********************************************************************
        Private Function updateDataCreateTables() As Boolean

            ' The DDL below is sent as plain text with no parameters, so any parameters still held
            ' by d are cleared first to keep them from going along with the create statements.
            d.RemoveParameters(False)

            '*********************************************************************
            '	Create a table to hold the rows taking items out of the tree into
            '		account
            Dim strSQL As String = "create table #tEstimateEntity ( "
            ' Every column in these tables is declared null, so rows can be inserted with only
            ' some columns filled. Most tables carry an UpdateFlag column to mark rows during
            ' processing.
            strSQL = strSQL & " Entity varchar(50) null "
            strSQL = strSQL & ",EntityKey int null "
            strSQL = strSQL & ",Rate money null"
            strSQL = strSQL & ",Cost money null"
            strSQL = strSQL & ",UpdateFlag int null"
            strSQL = strSQL & ")"

            ' Each create is wrapped separately so that the error message names the table that
            ' failed. On failure the method returns False at once. Tables created before the
            ' failure are not dropped here and stay in the session. If this method is called twice
            ' in the same session before the tables are dropped, this first create fails because
            ' #tEstimateEntity already exists.
            Try
                d.ExecNonQuery(CommandType.Text, strSQL, True)
            Catch ex As Exception
                appendError("The estimate could not be updated, #tEstimateEntity creation failed", "row", "", "")
                Return False
            End Try

            '*********************************************************************
            '	Create a table to hold the Task table before processing
            strSQL = "create table #tEstimateTask ( "
            ' Holds task-level figures: hours, rate, estimated labor, budget expenses with markup,
            ' estimated expenses, cost and free-text comments.
            strSQL = strSQL & " TaskKey int null "
            strSQL = strSQL & ",Hours decimal(24,4) null"
            strSQL = strSQL & ",Rate money null"
            strSQL = strSQL & ",EstLabor money null"
            strSQL = strSQL & ",BudgetExpenses money null"
            strSQL = strSQL & ",Markup decimal(24,4) null"
            strSQL = strSQL & ",EstExpenses money null"
            strSQL = strSQL & ",Cost money null"
            strSQL = strSQL & ",UpdateFlag int null"
            strSQL = strSQL & ",Comments text null "
            strSQL = strSQL & ")"

            Try
                d.ExecNonQuery(CommandType.Text, strSQL, True)
            Catch ex As Exception
                appendError("The estimate could not be updated, #tEstimateTask creation failed", "row", "", "")
                Return False
            End Try

            '*********************************************************************
            '	Create a table to hold the labor rows taking items out of the tree into
            '		account
            strSQL = "create table #tEstimateTaskLabor ( "
            ' Labor rows are keyed by task, service, user, campaign segment and title.
            strSQL = strSQL & " TaskKey int null "
            strSQL = strSQL & ",ServiceKey int null "
            strSQL = strSQL & ",UserKey int null "
            strSQL = strSQL & ",Hours decimal(24,4) null"
            ' This Rate is decimal(24,10), while the rate columns in the other tables are money,
            ' which keeps four decimal places. For example, a rate of 100/3 is stored here as
            ' 33.3333333333, but as 33.3333 in a money column.
            strSQL = strSQL & ",Rate decimal(24,10) null"
            strSQL = strSQL & ",Cost money null"
            strSQL = strSQL & ",CampaignSegmentKey int null "
            strSQL = strSQL & ",UpdateFlag int null "
            strSQL = strSQL & ",Comments text null "
            strSQL = strSQL & ",TitleKey int null "
            strSQL = strSQL & ")"

            Try
                d.ExecNonQuery(CommandType.Text, strSQL, True)
            Catch ex As Exception
                appendError("The estimate could not be updated, #tEstimateTaskLabor creation failed", "row", "", "")
                Return False
            End Try

            '*********************************************************************
            '	Create a table to hold the labor level rows taking items out of the tree into
            '		account
            strSQL = "create table #tEstimateTaskLaborLevel ( "
            ' Labor is split by RateLevel within each task and service; smallint allows values up
            ' to 32767.
            strSQL = strSQL & " TaskKey int null "
            strSQL = strSQL & ",ServiceKey int null "
            strSQL = strSQL & ",RateLevel smallint null "
            strSQL = strSQL & ",Hours decimal(24,4) null "
            strSQL = strSQL & ",Rate money null "
            strSQL = strSQL & ",UpdateFlag int null "
            strSQL = strSQL & ")"

            Try
                d.ExecNonQuery(CommandType.Text, strSQL, True)
            Catch ex As Exception
                appendError("The estimate could not be updated, #tEstimateTaskLaborLevel creation failed", "row", "", "")
                Return False
            End Try

            '*********************************************************************
            '	Create a table to hold the title rows taking items out of the tree into
            '		account
            strSQL = "create table #tEstimateTaskLaborTitle ( "
            ' Title rows hold both Gross and Cost amounts per task, service, campaign segment and
            ' title.
            strSQL = strSQL & " TaskKey int null "
            strSQL = strSQL & ",ServiceKey int null "
            strSQL = strSQL & ",CampaignSegmentKey int null "
            strSQL = strSQL & ",TitleKey int null "
            strSQL = strSQL & ",Hours decimal(24,4) null "
            strSQL = strSQL & ",Rate money null "
            strSQL = strSQL & ",Gross money null "
            strSQL = strSQL & ",Cost money null"
            strSQL = strSQL & ",UpdateFlag int null "
            strSQL = strSQL & ")"

            Try
                d.ExecNonQuery(CommandType.Text, strSQL, True)
            Catch ex As Exception
                appendError("The estimate could not be updated, #tEstimateTaskLaborTitle creation failed", "row", "", "")
                Return False
            End Try

            '*********************************************************************
            '	Create a table to hold the Expense entries
            strSQL = "create table #tEstimateTaskExpense ( "
            ' The expense table repeats its pricing columns as six numbered sets: the unsuffixed
            ' columns are set one, and sets two to six use the suffixes 2 to 6. The repeated
            ' columns cover Quantity, UnitCost, UnitDescription, TotalCost, Markup, BillableCost,
            ' UnitRate, Height, Width and ConversionMultiplier. Adding or removing a set means
            ' changing every one of these groups together. Taxable has only two columns.
            strSQL = strSQL & "EstimateTaskExpenseKey int NULL "
            strSQL = strSQL & ",TaskKey int NULL "
            strSQL = strSQL & ",ItemKey int NULL "
            strSQL = strSQL & ",VendorKey int NULL "
            strSQL = strSQL & ",ClassKey int NULL "
            strSQL = strSQL & ",ShortDescription varchar(200) NULL "
            ' LongDescription is varchar(max), whereas the Comments columns above use the older
            ' text type.
            strSQL = strSQL & ",LongDescription varchar(max) NULL "
            strSQL = strSQL & ",Quantity decimal(24, 4) NULL "
            strSQL = strSQL & ",UnitCost money NULL "
            strSQL = strSQL & ",UnitDescription varchar(30) NULL "
            strSQL = strSQL & ",TotalCost money NULL "
            ' Billable and the Taxable columns are tinyint flags.
            strSQL = strSQL & ",Billable tinyint NULL "
            strSQL = strSQL & ",Markup decimal(24, 4) NULL "
            strSQL = strSQL & ",BillableCost money NULL "
            strSQL = strSQL & ",Taxable tinyint NULL "
            strSQL = strSQL & ",Taxable2 tinyint NULL "
            strSQL = strSQL & ",Quantity2 decimal(24, 4) NULL "
            strSQL = strSQL & ",UnitCost2 money NULL "
            strSQL = strSQL & ",UnitDescription2 varchar(30) NULL "
            strSQL = strSQL & ",TotalCost2 money NULL "
            strSQL = strSQL & ",Markup2 decimal(24, 4) NULL "
            strSQL = strSQL & ",BillableCost2 money NULL "
            strSQL = strSQL & ",Quantity3 decimal(24, 4) NULL "
            strSQL = strSQL & ",UnitCost3 money NULL "
            strSQL = strSQL & ",UnitDescription3 varchar(30) NULL "
            strSQL = strSQL & ",TotalCost3 money NULL "
            strSQL = strSQL & ",Markup3 decimal(24, 4) NULL "
            strSQL = strSQL & ",BillableCost3 money NULL "
            strSQL = strSQL & ",Quantity4 decimal(24, 4) NULL "
            strSQL = strSQL & ",UnitCost4 money NULL "
            strSQL = strSQL & ",UnitDescription4 varchar(30) NULL "
            strSQL = strSQL & ",TotalCost4 money NULL "
            strSQL = strSQL & ",Markup4 decimal(24, 4) NULL "
            strSQL = strSQL & ",BillableCost4 money NULL "
            strSQL = strSQL & ",Quantity5 decimal(24, 4) NULL "
            strSQL = strSQL & ",UnitCost5 money NULL "
            strSQL = strSQL & ",UnitDescription5 varchar(30) NULL "
            strSQL = strSQL & ",TotalCost5 money NULL "
            strSQL = strSQL & ",Markup5 decimal(24, 4) NULL "
            strSQL = strSQL & ",BillableCost5 money NULL "
            strSQL = strSQL & ",Quantity6 decimal(24, 4) NULL "
            strSQL = strSQL & ",UnitCost6 money NULL "
            strSQL = strSQL & ",UnitDescription6 varchar(30) NULL "
            strSQL = strSQL & ",TotalCost6 money NULL "
            strSQL = strSQL & ",Markup6 decimal(24, 4) NULL "
            strSQL = strSQL & ",BillableCost6 money NULL "
            ' Links to purchase order and quote detail rows are kept alongside the pricing data.
            strSQL = strSQL & ",PurchaseOrderDetailKey int NULL "
            strSQL = strSQL & ",QuoteDetailKey int NULL "
            strSQL = strSQL & ",UnitRate money NULL "
            strSQL = strSQL & ",UnitRate2 money NULL "
            strSQL = strSQL & ",UnitRate3 money NULL "
            strSQL = strSQL & ",UnitRate4 money NULL "
            strSQL = strSQL & ",UnitRate5 money NULL "
            strSQL = strSQL & ",UnitRate6 money NULL "
            strSQL = strSQL & ",Height decimal(24, 4) NULL "
            strSQL = strSQL & ",Height2 decimal(24, 4) NULL "
            strSQL = strSQL & ",Height3 decimal(24, 4) NULL "
            strSQL = strSQL & ",Height4 decimal(24, 4) NULL "
            strSQL = strSQL & ",Height5 decimal(24, 4) NULL "
            strSQL = strSQL & ",Height6 decimal(24, 4) NULL "
            strSQL = strSQL & ",Width decimal(24, 4) NULL "
            strSQL = strSQL & ",Width2 decimal(24, 4) NULL "
            strSQL = strSQL & ",Width3 decimal(24, 4) NULL "
            strSQL = strSQL & ",Width4 decimal(24, 4) NULL "
            strSQL = strSQL & ",Width5 decimal(24, 4) NULL "
            strSQL = strSQL & ",Width6 decimal(24, 4) NULL "
            strSQL = strSQL & ",ConversionMultiplier decimal(24, 4) NULL "
            strSQL = strSQL & ",ConversionMultiplier2 decimal(24, 4) NULL "
            strSQL = strSQL & ",ConversionMultiplier3 decimal(24, 4) NULL "
            strSQL = strSQL & ",ConversionMultiplier4 decimal(24, 4) NULL "
            strSQL = strSQL & ",ConversionMultiplier5 decimal(24, 4) NULL "
            strSQL = strSQL & ",ConversionMultiplier6 decimal(24, 4) NULL "
            strSQL = strSQL & ",CampaignSegmentKey int NULL "
            ' DisplayOrder keeps the order in which expense rows are shown.
            strSQL = strSQL & ",DisplayOrder int NULL "
            strSQL = strSQL & ",UpdateFlag int null"
            strSQL = strSQL & ")"

            Try
                d.ExecNonQuery(CommandType.Text, strSQL, True)
            Catch ex As Exception
                appendError("The estimate could not be updated, #tEstimateTaskExpense creation failed", "row", "", "")
                Return False
            End Try

            '*********************************************************************
            '	Create a Tasks table to maintain a list of Tasks within this estimate.
            strSQL = "create table #tTask ( "
            ' Lists the tasks within the estimate, with a name of up to 500 characters and a
            ' description of up to 6000.
            strSQL = strSQL & " TaskKey int null "
            strSQL = strSQL & ",TaskName varchar(500) null"
            strSQL = strSQL & ",Description varchar(6000) null"
            strSQL = strSQL & ",UpdateFlag int null"
            strSQL = strSQL & ")"

            Try
                d.ExecNonQuery(CommandType.Text, strSQL, True)
            Catch ex As Exception
                appendError("The estimate could not be updated, #tTask creation failed", "row", "", "")
                Return False
            End Try

            '*********************************************************************
            '	Create a table to maintain the project associations
            strSQL = "create table #tEstimateProject ( "
            ' Each row pairs a project with a project estimate key; UpdateFlag marks the rows to
            ' change.
            strSQL = strSQL & "ProjectKey int null "
            strSQL = strSQL & ",ProjectEstimateKey int null "
            strSQL = strSQL & ",UpdateFlag int null"
            strSQL = strSQL & ")"

            Try
                d.ExecNonQuery(CommandType.Text, strSQL, True)
            Catch ex As Exception
                appendError("The estimate could not be updated, #tEstimateProject creation failed", "row", "", "")
                Return False
            End Try

            '*********************************************************************
            '	Create a keymap table to maintain a map between old key and new key
            strSQL = "create table #KeyMap ( "
            ' Maps an OldKey to a NewKey for each Entity name, so rows that receive new keys can
            ' be matched back to the rows they came from. Unlike the other tables, it has no
            ' UpdateFlag.
            strSQL = strSQL & "Entity VARCHAR(50) null"
            strSQL = strSQL & ", OldKey int null"
            strSQL = strSQL & ", NewKey int null)"

            Try
                d.ExecNonQuery(CommandType.Text, strSQL, True)
            Catch ex As Exception
                appendError("The schedule could not be updated, a table creation failed", "row", "", "")
                Return False
            End Try

            ' True is returned only after all nine creates have succeeded. Callers should check
            ' this result before they rely on any of the tables.
            Return True

        End Function


    End Class

End Namespace
