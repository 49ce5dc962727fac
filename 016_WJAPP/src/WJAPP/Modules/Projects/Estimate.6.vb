' Turns selected expense lines of an estimate into quotes, and holds helpers that insert or delete
' single expense lines through stored procedures. createQuoteMultiple first checks the request and
' access. It then fills a session temp table with the chosen expense keys and runs one procedure
' for the whole estimate. Finally it reads back the rows that received a quote detail, logging
' each new quote and collecting its reply list. The connection is kept open from temp table
' creation to its drop, because a local temp table exists only for the session that made it.
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Namespace WJAPP.Modules.Projects
Partial Public Class Estimate
    Inherits GALTEVIO.Framework.TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

    Private Function insertExpenseLine(ByVal item As ASObject) As Long
        d.RemoveParameters(False)
        ' estimateKey is the class field, not a value from item, so it must already hold the
        ' target estimate, and every line inserted in one request goes to that same estimate.
        d.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey, 0, 0)
        ' Key fields are wrapped in DBValue with 0L as its second argument, while the flags,
        ' amounts and measurements below are passed straight from OverrideBlank.
        d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item.Item("TaskKey"), 0L, ""), 0L), 0, 0)
        d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item.Item("ItemKey"), 0L, ""), 0L), 0, 0)
        d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item.Item("VendorKey"), 0L, ""), 0L), 0, 0)
        d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item.Item("ClassKey"), 0L, ""), 0L), 0, 0)
        d.AddParameter("@ShortDescription", SqlDbType.VarChar, 200, u.DBValue(u.OverrideBlank(item.Item("ShortDescription"))), 0, 0)
        d.AddParameter("@LongDescription", u.DBValue(u.OverrideBlank(item.Item("LongDescription"))), 0, 0)
        d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.OverrideBlank(item.Item("Taxable"), 0L, ""), 0, 0)
        d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.OverrideBlank(item.Item("Taxable2"), 0L, ""), 0, 0)
        d.AddParameter("@CampaignSegmentKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item.Item("CampaignSegmentKey"), 0L, ""), 0L), 0, 0)
        d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, u.OverrideBlank(item.Item("DisplayOrder"), 0L, ""), 0, 0)
        ' Quantity, unit cost, unit rate and markup fields pass 5 as the last OverrideBlank
        ' argument, while totals, billable costs and dimensions pass 2; the same split repeats in
        ' every numbered group.
        d.AddParameterDec("@Quantity", u.OverrideBlank(item.Item("Quantity"), 0.0, "", 5))
        d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.OverrideBlank(item.Item("UnitCost"), 0.0, "", 5), 0, 0)
        d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item.Item("UnitDescription"))), 0, 0)
        d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.OverrideBlank(item.Item("TotalCost"), 0.0, "", 2), 0, 0)
        d.AddParameter("@UnitRate", SqlDbType.Money, 16, u.OverrideBlank(item.Item("UnitRate"), 0.0, "", 5), 0, 0)
        d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.OverrideBlank(item.Item("Billable"), 0L, ""), 0, 0)
        d.AddParameterDec("@Markup", u.OverrideBlank(item.Item("Markup"), 0.0, "", 5))
        d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.OverrideBlank(item.Item("BillableCost"), 0.0, "", 2), 0, 0)
        d.AddParameterDec("@Height", u.OverrideBlank(item.Item("Height"), 0.0, "", 2))
        d.AddParameterDec("@Width", u.OverrideBlank(item.Item("Width"), 0.0, "", 2))
        d.AddParameterDec("@ConversionMultiplier", u.OverrideBlank(item.Item("ConversionMultiplier"), 0.0, "", 2))
        d.AddParameterDec("@Quantity2", u.OverrideBlank(item.Item("Quantity2"), 0.0, "", 5))
        d.AddParameter("@UnitCost2", SqlDbType.Money, 16, u.OverrideBlank(item.Item("UnitCost2"), 0.0, "", 5), 0, 0)
        d.AddParameter("@UnitDescription2", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item.Item("UnitDescription2"))), 0, 0)
        d.AddParameter("@TotalCost2", SqlDbType.Money, 16, u.OverrideBlank(item.Item("TotalCost2"), 0.0, "", 2), 0, 0)
        d.AddParameter("@UnitRate2", SqlDbType.Money, 16, u.OverrideBlank(item.Item("UnitRate2"), 0.0, "", 5), 0, 0)
        d.AddParameterDec("@Markup2", u.OverrideBlank(item.Item("Markup2"), 0.0, "", 5))
        d.AddParameter("@BillableCost2", SqlDbType.Money, 16, u.OverrideBlank(item.Item("BillableCost2"), 0.0, "", 2), 0, 0)
        d.AddParameterDec("@Height2", u.OverrideBlank(item.Item("Height2"), 0.0, "", 2))
        d.AddParameterDec("@Width2", u.OverrideBlank(item.Item("Width2"), 0.0, "", 2))
        d.AddParameterDec("@ConversionMultiplier2", u.OverrideBlank(item.Item("ConversionMultiplier2"), 0.0, "", 2))
        d.AddParameterDec("@Quantity3", u.OverrideBlank(item.Item("Quantity3"), 0.0, "", 5))
        d.AddParameter("@UnitCost3", SqlDbType.Money, 16, u.OverrideBlank(item.Item("UnitCost3"), 0.0, "", 5), 0, 0)
        d.AddParameter("@UnitDescription3", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item.Item("UnitDescription3"))), 0, 0)
        d.AddParameter("@TotalCost3", SqlDbType.Money, 16, u.OverrideBlank(item.Item("TotalCost3"), 0.0, "", 2), 0, 0)
        d.AddParameter("@UnitRate3", SqlDbType.Money, 16, u.OverrideBlank(item.Item("UnitRate3"), 0.0, "", 5), 0, 0)
        d.AddParameterDec("@Markup3", u.OverrideBlank(item.Item("Markup3"), 0.0, "", 5))
        d.AddParameter("@BillableCost3", SqlDbType.Money, 16, u.OverrideBlank(item.Item("BillableCost3"), 0.0, "", 2), 0, 0)
        d.AddParameterDec("@Height3", u.OverrideBlank(item.Item("Height3"), 0.0, "", 2))
        d.AddParameterDec("@Width3", u.OverrideBlank(item.Item("Width3"), 0.0, "", 2))
        d.AddParameterDec("@ConversionMultiplier3", u.OverrideBlank(item.Item("ConversionMultiplier3"), 0.0, "", 2))
        d.AddParameterDec("@Quantity4", u.OverrideBlank(item.Item("Quantity4"), 0.0, "", 5))
        d.AddParameter("@UnitCost4", SqlDbType.Money, 16, u.OverrideBlank(item.Item("UnitCost4"), 0.0, "", 5), 0, 0)
        d.AddParameter("@UnitDescription4", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item.Item("UnitDescription4"))), 0, 0)
        d.AddParameter("@TotalCost4", SqlDbType.Money, 16, u.OverrideBlank(item.Item("TotalCost4"), 0.0, "", 2), 0, 0)
        d.AddParameter("@UnitRate4", SqlDbType.Money, 16, u.OverrideBlank(item.Item("UnitRate4"), 0.0, "", 5), 0, 0)
        d.AddParameterDec("@Markup4", u.OverrideBlank(item.Item("Markup4"), 0.0, "", 5))
        d.AddParameter("@BillableCost4", SqlDbType.Money, 16, u.OverrideBlank(item.Item("BillableCost4"), 0.0, "", 2), 0, 0)
        d.AddParameterDec("@Height4", u.OverrideBlank(item.Item("Height4"), 0.0, "", 2))
        d.AddParameterDec("@Width4", u.OverrideBlank(item.Item("Width4"), 0.0, "", 2))
        d.AddParameterDec("@ConversionMultiplier4", u.OverrideBlank(item.Item("ConversionMultiplier4"), 0.0, "", 2))
        d.AddParameterDec("@Quantity5", u.OverrideBlank(item.Item("Quantity5"), 0.0, "", 5))
        d.AddParameter("@UnitCost5", SqlDbType.Money, 16, u.OverrideBlank(item.Item("UnitCost5"), 0.0, "", 5), 0, 0)
        d.AddParameter("@UnitDescription5", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item.Item("UnitDescription5"))), 0, 0)
        d.AddParameter("@TotalCost5", SqlDbType.Money, 16, u.OverrideBlank(item.Item("TotalCost5"), 0.0, "", 2), 0, 0)
        d.AddParameter("@UnitRate5", SqlDbType.Money, 16, u.OverrideBlank(item.Item("UnitRate5"), 0.0, "", 5), 0, 0)
        d.AddParameterDec("@Markup5", u.OverrideBlank(item.Item("Markup5"), 0.0, "", 5))
        d.AddParameter("@BillableCost5", SqlDbType.Money, 16, u.OverrideBlank(item.Item("BillableCost5"), 0.0, "", 2), 0, 0)
        d.AddParameterDec("@Height5", u.OverrideBlank(item.Item("Height5"), 0.0, "", 2))
        d.AddParameterDec("@Width5", u.OverrideBlank(item.Item("Width5"), 0.0, "", 2))
        d.AddParameterDec("@ConversionMultiplier5", u.OverrideBlank(item.Item("ConversionMultiplier5"), 0.0, "", 2))
        d.AddParameterDec("@Quantity6", u.OverrideBlank(item.Item("Quantity6"), 0.0, "", 5))
        d.AddParameter("@UnitCost6", SqlDbType.Money, 16, u.OverrideBlank(item.Item("UnitCost6"), 0.0, "", 5), 0, 0)
        d.AddParameter("@UnitDescription6", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item.Item("UnitDescription6"))), 0, 0)
        d.AddParameter("@TotalCost6", SqlDbType.Money, 16, u.OverrideBlank(item.Item("TotalCost6"), 0.0, "", 2), 0, 0)
        d.AddParameter("@UnitRate6", SqlDbType.Money, 16, u.OverrideBlank(item.Item("UnitRate6"), 0.0, "", 5), 0, 0)
        d.AddParameterDec("@Markup6", u.OverrideBlank(item.Item("Markup6"), 0.0, "", 5))
        d.AddParameter("@BillableCost6", SqlDbType.Money, 16, u.OverrideBlank(item.Item("BillableCost6"), 0.0, "", 2), 0, 0)
        d.AddParameterDec("@Height6", u.OverrideBlank(item.Item("Height6"), 0.0, "", 2))
        d.AddParameterDec("@Width6", u.OverrideBlank(item.Item("Width6"), 0.0, "", 2))
        d.AddParameterDec("@ConversionMultiplier6", u.OverrideBlank(item.Item("ConversionMultiplier6"), 0.0, "", 2))
        ' Comments uses the two-argument OverrideBlank with an empty-string fallback and, like
        ' LongDescription, is added without a type or size.
        d.AddParameter("@Comments", u.DBValue(u.OverrideBlank(item.Item("Comments"), "")), 0, 0)
        ' The identity output is declared before the procedure runs so that the returned key can
        ' be read once it has finished.
        d.AddIdentity("@oIdentity")
        d.ExecNonQuery("sptEstimateTaskExpenseInsert")
        Return addIdentity("@oIdentity")
    End Function
    ''' <summary>
    ''' Removes one stored expense line by its key; a line whose key is blank or not positive is
    ''' skipped, so no delete is sent for it.
    ''' </summary>
    Private Sub deleteExpenseLine(ByVal item As ASObject)
        Dim estimateTaskExpenseKey As Long = u.OverrideBlank(item.Item("EstimateTaskExpenseKey"), 0L, "")
        If estimateTaskExpenseKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@EstimateTaskExpenseKey", estimateTaskExpenseKey, 0, 0)
            d.ExecNonQuery("sptEstimateTaskExpenseDelete")
        End If
    End Sub
    ''' <summary>
    ''' Builds quotes from several expense lines of one estimate. Request errors and access denial
    ''' return before any database work, so no temp table exists to clean up on those paths.
    ''' </summary>
    Public Function createQuoteMultiple(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        ' The estimate key comes from the request parameters and is stored in the class field that
        ' insertExpenseLine also reads.
        estimateKey = u.OverrideBlank(parms.Item("EstimateKey"), 0L, "")
        If Not checkAccess("tEstimate", estimateKey, "", True, False, False, "") Then
            Return setResponseAccessDenied()
        End If
        ' The client sends an array of objects, and each object is read below only for its
        ' EstimateTaskExpenseKey.
        Dim estimateExpenses As Array = CType(parms.Item("EstimateTaskExpenses"), Array)

        ' The connection must stay open across the create, inserts, procedure call, select and
        ' drop, or #tExpense would vanish between commands; the Finally below resets this.
        d.AutoCloseConnection = False
        Try
        d.RemoveParameters(False)
        Try
            ' Errors are swallowed here so that a #tExpense already present on the same session
            ' does not stop the request; the TRUNCATE that follows empties any rows left in it.
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tExpense (EstimateTaskExpenseKey int null, QuoteKey int null, QuoteDetailKey int null, QuoteNumber int null)", True)
        Catch
        End Try
        Try
            d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tExpense", True)
        Catch
        End Try
        ' create a list of everything needed to create a quote for
        For Each item In estimateExpenses
            ' Each key is converted to Long before it goes into the INSERT text. Only the first
            ' column is filled, so the quote columns stay null until the procedure runs.
            Dim estimateTaskExpenseKey As Long = item("EstimateTaskExpenseKey")
            d.RemoveParameters(False)
            Dim q As String = "INSERT #tExpense (EstimateTaskExpenseKey) VALUES (" & estimateTaskExpenseKey & ")"
            d.ExecNonQuery(CommandType.Text, q, True)
        Next
        Try
            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", estimateKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            ' Only the estimate and user are passed as parameters; the expense selection made
            ' above exists only in #tExpense on this session.
            d.ExecNonQuery("sptEstimateTaskExpenseToQuoteAll")
            If d.ErrorCount = 0 Then
                ' Negative return values -1 to -7 map one to one onto error codes -601 to -607, so
                ' -3 becomes -603. Other negative values add no error, and zero or positive values
                ' are treated as success.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -7
                            appendError(-607, "row", "", "")
                        Case -6
                            appendError(-606, "row", "", "")
                        Case -5
                            appendError(-605, "row", "", "")
                        Case -4
                            appendError(-604, "row", "", "")
                        Case -3
                            appendError(-603, "row", "", "")
                        Case -2
                            appendError(-602, "row", "", "")
                        Case -1
                            appendError(-601, "row", "", "")
                    End Select
                End If
            Else
                ' A nonzero error count without a thrown exception gets a general message instead
                ' of a numbered code.
                appendError("The quote could not be created", "row", "", "")
            End If
        Catch ex As Exception
            ' The exception is recorded rather than rethrown, so the select below still runs and
            ' returns whatever rows already have a quote detail.
            appendError(ex.Message, "row", "", "")
        End Try
        ' Rows with a QuoteDetailKey can only have been filled during the procedure call, because
        ' the inserts above set just the expense key.
        Dim sQuery = "select * from #tExpense where QuoteDetailKey is not null "
        d.RemoveParameters(False)
        Dim dtQuotes = d.ExecuteDataTable(CommandType.Text, sQuery)
        data.Add("quotes", dtQuotes)
        ' The estimate row supplies the name used in the log text and the project key for each
        ' logged event.
        Dim estimateRow As DataRow = f.GetEstimateRow(estimateKey)
        Dim sLog As String = ""
        ' quoteKey remembers the last quote logged, so consecutive rows of the same quote produce
        ' one "Quote Created" event. With QuoteKey values 5, 5, 8, events are logged for 5 and 8
        ' only, while 5, 8, 5 would log 5 twice.
        Dim quoteKey As Integer = 0
        For Each row In dtQuotes.Rows
            ' The message is rebuilt on every row, so each logged event carries the QuoteNumber of
            ' the first row in its run of that quote.
            sLog = "Quote Number: " & u.OverrideBlank(row("QuoteNumber")) & " was added to Estimate: " & u.OverrideBlank(estimateRow("EstimateName"))
            ' Rows with a blank or non-positive QuoteKey are neither logged nor queried for
            ' replies.
            If u.OverrideBlank(row("QuoteKey"), 0L, "") > 0 Then
                If quoteKey <> u.OverrideBlank(row("QuoteKey"), 0L, "") Then
                    quoteKey = u.OverrideBlank(row("QuoteKey"), 0L, "")
                    f.LogEvent(userKey, "Quote", u.OverrideBlank(row("QuoteKey"), 0L, ""), "Quote Created", u.OverrideBlank(estimateRow("ProjectKey"), 0L, ""), sLog, "", "", 0L)
                End If
                ' addTable is called once for each row that has a quote, not once per quote, so a
                ' quote spanning three rows fetches its reply list three times with the same key.
                d.RemoveParameters(False)
                d.AddParameter("@QuoteKey", quoteKey, 0, 0)
                addTable(d.ExecuteDataTable("sptQuoteReplyGetList"), "quotevendors", "")
            End If
        Next

        Finally
        Try
            ' The drop runs on success and on errors alike. Its own failures are ignored, so the
            ' connection setting below is still restored.
            d.ExecNonQuery(CommandType.Text, "DROP TABLE #tExpense", True)
        Catch
        End Try
        ' This restores the default on every path through the method.
        d.AutoCloseConnection = True
        End Try
        ' The response is built only after the Finally block, so it includes the quotes table, any
        ' quotevendors tables and every error appended above.
        Return setResponse()
    End Function
End Class
End Namespace
