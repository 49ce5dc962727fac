' Handles remote requests for an invoice's splits, its applied advance bills, the sales tax on
' those applications and its project rollup. Each public function follows the same path.
' initRequest must succeed before parms is read. The shared cmd object is then cleared with
' RemoveParameters, loaded with parameters and run against a stored procedure or SQL text. Results
' are attached with addTable or data.Add, negative return codes become entries through
' appendError, and setResponse builds the reply. Because every call reuses cmd, each step clears
' its parameters before adding new ones. The Sub overload of projectRollup relies on a ready cmd
' and does no request handling of its own.
Imports System.Math
Imports GALTEVIO.Framework
Imports WJAPP.Modules.Projects
Imports GALTEVIO.Framework.Utilities
Imports WJAPI
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Billing
Partial Public Class ClientInvoice
    Inherits RemoteObjectHandler
    Implements IValidation

    Public Function insertSplit(ByVal request As ASObject) As ASObject
        '---------------------------------------------------------------------------------------------------------------------------------
        ' This method inserts a invoice split
        '---------------------------------------------------------------------------------------------------------------------------------

        If Not initRequest(request) Then Return response

        '---------------------------------------------------------------------------------------------------------------------------------
        ' We set-up the parameters to be passed to our stored procedure
        '---------------------------------------------------------------------------------------------------------------------------------
        Dim mySplit As ASObject = CType(parms("split"), ASObject)
        ' The parent key comes from the top level of parms, while the client and percentage come
        ' from the nested split object, so the caller must send both. A blank key becomes 0.
        Dim invoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0)

        Dim clientKey As Long = OverrideBlank(mySplit("ClientKey"), 0)
        Dim percentageSplit As Double = OverrideBlank(mySplit("PercentageSplit"), 0, "", 2)

        ' Clearing is required because cmd is shared; without it, parameters from an earlier
        ' command in the same handler would still be attached.
        cmd.RemoveParameters()
        cmd.AddParameter("@ParentInvoiceKey", SqlDbType.Int, 16, DBValue(invoiceKey))
        cmd.AddParameter("@ClientKey", SqlDbType.Int, 16, DBValue(clientKey))
        cmd.AddParameterDec("@PercentageSplit", percentageSplit)
        cmd.ExecNonQuery("sptInvoiceInsertSplit")

        ' Here a ReturnValue of zero counts as failure too, unlike the other writers, which only
        ' test for negative values. One generic row error is added whatever the code.
        If cmd.ReturnValue <= 0 Then
            Me.appendError("This record could not be added", "row")
        End If

        ' We set the response and error if any occurred
        Return Me.setResponse()

    End Function

    Public Function updateSplit(ByVal request As ASObject) As ASObject
        '---------------------------------------------------------------------------------------------------------------------------------
        ' This method updates invoice split
        '---------------------------------------------------------------------------------------------------------------------------------

        If Not initRequest(request) Then Return response

        '---------------------------------------------------------------------------------------------------------------------------------
        ' We set-up the parameters to be passed to our stored procedure
        '---------------------------------------------------------------------------------------------------------------------------------
        Dim mySplit As ASObject = CType(parms("split"), ASObject)

        Dim invoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0)

        ' The variable parentInvoiceKey holds the split row's own InvoiceKey and is sent as
        ' @InvoiceKey, while the request's top-level InvoiceKey is sent as @ParentInvoiceKey; keep
        ' that pairing when editing either line.
        Dim parentInvoiceKey As Long = OverrideBlank(mySplit("InvoiceKey"), 0)
        Dim percentageSplit As Double = OverrideBlank(mySplit("PercentageSplit"), 0, "", 2)

        cmd.RemoveParameters()
        cmd.AddParameter("@ParentInvoiceKey", SqlDbType.Int, 16, invoiceKey)
        cmd.AddParameter("@InvoiceKey", SqlDbType.Int, 16, parentInvoiceKey)
        cmd.AddParameterDec("@PercentageSplit", percentageSplit)
        cmd.ExecNonQuery("sptInvoiceUpdateSplit")

        ' We set the response and error if any occurred
        Return Me.setResponse()

    End Function


    ''' <summary>
    ''' Returns the rows of sptInvoiceGetChildren for the request's InvoiceKey under the table name
    ''' splits.
    ''' </summary>
    Public Function loadSplits(ByVal request As ASObject) As ASObject

        ' When initRequest fails, the shared response is returned as it stands and no SQL runs;
        ' every public function here begins with this guard.
        If Not initRequest(request) Then Return response

        ' We retrieve our parameters
        Dim invoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0)

        cmd.RemoveParameters()
        cmd.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey)

        Dim dt As DataTable
        ' The command type is given explicitly here, while most calls in this class pass only the
        ' procedure name.
        dt = cmd.ExecuteDataTable(CommandType.StoredProcedure, "sptInvoiceGetChildren")

        addTable(dt, "splits")
        ' We set the response and error if any occurred
        Return Me.setResponse()

    End Function

    Public Function deleteSplit(ByVal request As ASObject) As ASObject
        '---------------------------------------------------------------------------------------------------------------------------------
        ' Purpose:
        ' This method deletes the split selected by the user
        ' We set-up the parameters to be passed to our stored procedure
        '---------------------------------------------------------------------------------------------------------------------------------
        If Not initRequest(request) Then Return response

        Dim myInvoice As ASObject = CType(parms("invoice"), ASObject)
        Dim invoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0)

        cmd.RemoveParameters()
        ' This overload passes no explicit SQL type, unlike the typed parameters in the split
        ' insert and update.
        cmd.AddParameter("@InvoiceKey", invoiceKey)

        cmd.ExecNonQuery("sptInvoiceDelete")

        ' We test for an error
        ' If this object doesn't exist or is otherwise invalid
        If cmd.ErrorCount = 0 Then

            ' Return codes are mapped only when the command itself raised no errors. Each of -1
            ' through -10 is passed on as its own text code with the key and the invoicedelete
            ' context, and any other negative value adds nothing. For example, ReturnValue -3 on
            ' key 42 appends error "-3" for row 42.
            If cmd.ReturnValue < 0 Then
                ' We add a new error to our errors collection
                Select Case cmd.ReturnValue
                    Case -1
                        appendError("-1", "row", invoiceKey, "invoicedelete")
                    Case -2
                        appendError("-2", "row", invoiceKey, "invoicedelete")
                    Case -3
                        appendError("-3", "row", invoiceKey, "invoicedelete")
                    Case -4
                        appendError("-4", "row", invoiceKey, "invoicedelete")
                    Case -5
                        appendError("-5", "row", invoiceKey, "invoicedelete")
                    Case -6
                        appendError("-6", "row", invoiceKey, "invoicedelete")
                    Case -7
                        appendError("-7", "row", invoiceKey, "invoicedelete")
                    Case -8
                        appendError("-8", "row", invoiceKey, "invoicedelete")
                    Case -9
                        appendError("-9", "row", invoiceKey, "invoicedelete")
                    Case -10
                        appendError("-10", "row", invoiceKey, "invoicedelete")

                End Select

            End If
        End If

        ' We set the response and error if any occurred
        Return Me.setResponse()

    End Function

#Region "Advance Bills"
    Public Function loadAdvanceBills(ByVal request As ASObject) As ASObject
        '---------------------------------------------------------------------------------------------------------------------------------
        ' Purpose:
        ' This method loads up all advance bills applied to the invoice
        '---------------------------------------------------------------------------------------------------------------------------------
        If Not initRequest(request) Then Return response
        ' Access is checked before any SQL; without the billingeditinvoice right the reply is the
        ' access-denied response and nothing is read.
        If Not hasRight("billingeditinvoice", True) Then
            Return Me.setResponseAccessDenied()
        End If
        Dim ab As Long
        Dim openAmount, advbillAmount As Double
        '---------------------------------------------------------------------------------------------------------------------------------
        ' We set our system validation for all detail transactions
        '---------------------------------------------------------------------------------------------------------------------------------
        If Not loaded("loaded") Then
            ' Validation setup for the advanceBilling and advanceBillDetail packages runs only
            ' while loaded("loaded") is false, so a load that finds it set skips this step.
            packageSetup(data, , "accteditanytime", , "advanceBilling|advanceBillDetail")
        End If
        cmd.RemoveParameters()
        cmd.AddParameter("@InvoiceKey", OverrideBlank(parms("InvoiceKey"), 0))
        ' This row decides both the amounts reported to the client and the AdvanceBill flag passed
        ' to the list query below.
        Dim r As DataRow = cmd.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGetAppliedAmounts")
        ' When no row comes back, ab, openAmount and advbillAmount keep their default of 0, so the
        ' invoice is handled as a regular one with nothing open.
        If cmd.Populated Then
            ab = CType(OverrideNull(r("AdvanceBill")), Long)
            ' The column pairs differ by invoice kind. With AdvanceBill = 1 the open amount is
            ' UnappliedAmount and the billed amount is AdvBilledAmount; otherwise they are
            ' OpenAmount and AdvBillAmount. For example, a row with AdvanceBill 1, UnappliedAmount
            ' 250 and AdvBilledAmount 1000 yields OpenAmount 250 and AdvBillAmount 1000 in data.
            If ab = 1 Then
                openAmount = OverrideNull(r("UnappliedAmount"), 0, 2)
                advbillAmount = OverrideNull(r("AdvBilledAmount"), 0, 2)
            Else
                openAmount = OverrideNull(r("OpenAmount"), 0, 2)
                advbillAmount = OverrideNull(r("AdvBillAmount"), 0, 2)
            End If
        End If
        ' Both totals are added to data even when no row was found, so the reply carries the two
        ' keys in every case that reaches this point.
        data.Add("OpenAmount", openAmount)
        data.Add("AdvBillAmount", advbillAmount)
        cmd.RemoveParameters()
        ' Unlike getUnappliedAdvanceBills, this call asks for applied rows only (AppliedOnly 1),
        ' so the client, GL company and currency are sent as null and the sales tax as 0.
        cmd.AddParameter("@ClientKey", System.DBNull.Value)
        cmd.AddParameter("@GLCompanyKey", System.DBNull.Value)
        cmd.AddParameter("@RealInvoiceSalesTax", 0)
        cmd.AddParameter("@InvoiceKey", OverrideBlank(parms("InvoiceKey"), 0))
        cmd.AddParameter("@AdvanceBill", ab)
        cmd.AddParameter("@AppliedOnly", 1)
        cmd.AddParameter("@CurrencyID", System.DBNull.Value)
        Dim dt As DataTable = cmd.ExecuteDataTable("sptInvoiceAdvanceBillGetApplyListForClient")
        ' The rows are published under advanceBills, the same name refreshAdvanceBills uses.
        addTable(dt, "advanceBills")
        Return Me.setResponse()

    End Function

    ''' <summary>
    ''' Runs the same applied-only list query as loadAdvanceBills but skips the rights check, the
    ''' validation setup and the amount lookup.
    ''' </summary>
    Public Function refreshAdvanceBills(ByVal request As ASObject) As ASObject
        '---------------------------------------------------------------------------------------------------------------------------------
        ' Purpose:
        ' This method reloads the advance bills applied to the invoice
        '---------------------------------------------------------------------------------------------------------------------------------
        If Not initRequest(request) Then Return response

        ' The AdvanceBill flag comes from the caller rather than from sptInvoiceGetAppliedAmounts,
        ' so the caller must send the value that matches the invoice; a blank value becomes 0.
        Dim ab As Integer = OverrideBlank(parms("AdvanceBill"), 0)

        cmd.RemoveParameters()
        cmd.AddParameter("@ClientKey", System.DBNull.Value)
        cmd.AddParameter("@GLCompanyKey", System.DBNull.Value)
        cmd.AddParameter("@RealInvoiceSalesTax", 0)
        cmd.AddParameter("@InvoiceKey", OverrideBlank(parms("InvoiceKey"), 0))
        cmd.AddParameter("@AdvanceBill", ab)
        cmd.AddParameter("@AppliedOnly", 1)
        cmd.AddParameter("@CurrencyID", System.DBNull.Value)
        Dim dt As DataTable = cmd.ExecuteDataTable("sptInvoiceAdvanceBillGetApplyListForClient")

        addTable(dt, "advanceBills")
        Return Me.setResponse()

    End Function

    Public Function updateAdvanceBill(ByVal request As ASObject) As ASObject
        '---------------------------------------------------------------------------------------------------------------------------------
        ' Purpose:
        ' This method updates the amount of an advance bill applied to the invoice
        '---------------------------------------------------------------------------------------------------------------------------------
        If Not initRequest(request) Then Return response

        '---------------------------------------------------------------------------------------------------------------------------------
        ' We set-up the parameters to be passed to our stored procedure
        '---------------------------------------------------------------------------------------------------------------------------------
        Dim advanceBill As ASObject = CType(parms("advanceBill"), ASObject)
        Dim invoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0)

        ' The change is addressed purely by InvoiceAdvanceBillKey, and the new amount is sent as
        ' money.
        Dim invoiceAdvanceBillKey As Long = OverrideBlank(advanceBill("InvoiceAdvanceBillKey"), 0)
        Dim amount As Double = OverrideBlank(advanceBill("Amount"), 0, "", 2)
        cmd.RemoveParameters()
        cmd.AddParameter("@InvoiceAdvanceBillKey", SqlDbType.Int, 16, invoiceAdvanceBillKey)
        cmd.AddParameter("@Amount", SqlDbType.Money, 16, amount)
        cmd.ExecNonQuery("sptInvoiceAdvanceBillUpdate")

        ' We test for an error
        '---------------------------------------------------------------------------------------------------------------------------------
        ' If this object doesn't exist or is otherwise invalid
        If cmd.ReturnValue < 0 Then
            ' We add a new error to our errors collection
            Select Case cmd.ReturnValue
                ' Codes -1 through -5 each become a row error with the same text, keyed by the
                ' application's InvoiceAdvanceBillKey with the context invoiceAdvanceBills. Other
                ' negative values add no error, and zero or positive means no error is recorded.
                Case -1
                    appendError("-1", "row", OverrideBlank(advanceBill("InvoiceAdvanceBillKey"), 0), "invoiceAdvanceBills")
                Case -2
                    appendError("-2", "row", OverrideBlank(advanceBill("InvoiceAdvanceBillKey"), 0), "invoiceAdvanceBills")
                Case -3
                    appendError("-3", "row", OverrideBlank(advanceBill("InvoiceAdvanceBillKey"), 0), "invoiceAdvanceBills")
                Case -4
                    appendError("-4", "row", OverrideBlank(advanceBill("InvoiceAdvanceBillKey"), 0), "invoiceAdvanceBills")
                Case -5
                    appendError("-5", "row", OverrideBlank(advanceBill("InvoiceAdvanceBillKey"), 0), "invoiceAdvanceBills")
            End Select

        End If

        ' We set the response and error if any occurred
        Return Me.setResponse()

    End Function

    Public Function insertAdvanceBills(ByVal request As ASObject) As ASObject
        '---------------------------------------------------------------------------------------------------------------------------------
        ' Purpose:
        ' This method applies the selected advance bills to the invoice
        '---------------------------------------------------------------------------------------------------------------------------------
        Dim unappliedAdvanceBills As Array
        Dim ab, invoiceKey As Long
        Dim amount As Double
        Dim ctr As Integer

        '---------------------------------------------------------------------------------------------------------------------------------
        If Not initRequest(request) Then Return response

        ' The array must be present in parms, because For Each over Nothing raises a
        ' NullReferenceException; each element is treated as an ASObject.
        unappliedAdvanceBills = CType(parms("unappliedAdvanceBills"), Array)
        ' The AdvanceBill flag from the request decides below which key fills which procedure
        ' parameter.
        ab = OverrideBlank(parms("AdvanceBill"), 0)
        ctr = 0
        For Each myRow As ASObject In unappliedAdvanceBills
            invoiceKey = OverrideBlank(myRow("InvoiceKey"), 0)
            amount = OverrideBlank(myRow("Amount"), 0, "", 2)
            ' Zero amounts are skipped and cause no database call.
            If amount = 0 Then
                Continue For
            End If
            cmd.RemoveParameters()
            ' With the flag at 0, the current invoice is @InvoiceKey and the listed row is
            ' @AdvBillInvoiceKey; with any other value the roles swap. Example: current invoice
            ' 100, row InvoiceKey 200, amount 50. Flag 0 sends InvoiceKey 100 and
            ' AdvBillInvoiceKey 200, while flag 1 sends InvoiceKey 200 and AdvBillInvoiceKey 100,
            ' both with Amount 50 and FromAB equal to the flag.
            If ab = 0 Then
                cmd.AddParameter("@InvoiceKey", SqlDbType.Int, 16, OverrideBlank(parms("InvoiceKey"), 0))
                cmd.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, 16, invoiceKey)
            Else

                cmd.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey)
                cmd.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, 16, OverrideBlank(parms("InvoiceKey"), 0))
            End If
            cmd.AddParameter("@Amount", SqlDbType.Money, 16, amount)
            cmd.AddParameter("@FromAB", SqlDbType.Int, 16, ab)
            ' Each row is a separate call, so a failure on one row adds its error and the loop
            ' moves on; rows already inserted are not undone by this method.
            cmd.ExecNonQuery("sptInvoiceAdvanceBillInsert")

            ' If an return value < 0 is sent from our stored procedure
            ' An error has occured while performing our insert
            If cmd.ReturnValue < 0 Then

                ' We add a new error to our errors collection
                Select Case cmd.ReturnValue
                    ' Codes -1 to -4 are recorded against the listed row's InvoiceKey, not the
                    ' current invoice; other negative codes add no error.
                    Case -1
                        appendError("-1", "row", invoiceKey, "invoiceAdvanceBills")
                    Case -2
                        appendError("-2", "row", invoiceKey, "invoiceAdvanceBills")
                    Case -3
                        appendError("-3", "row", invoiceKey, "invoiceAdvanceBills")
                    Case -4
                        appendError("-4", "row", invoiceKey, "invoiceAdvanceBills")

                End Select

            End If

        Next

        ' We set the response and error if any occurred
        Return Me.setResponse()

    End Function

    ''' <summary>
    ''' Removes one application identified by both the current invoice key and the application key.
    ''' </summary>
    Public Function deleteAdvanceBill(ByVal request As ASObject) As ASObject
        '---------------------------------------------------------------------------------------------------------------------------------
        ' Purpose:
        ' This method deletes the advance bill application selected by the user
        ' We set-up the parameters to be passed to our stored procedure
        '---------------------------------------------------------------------------------------------------------------------------------
        If Not initRequest(request) Then Return response

        Dim invoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0)

        Dim invoiceAdvanceBillKey As Long = OverrideBlank(parms("InvoiceAdvanceBillKey"), 0)

        cmd.RemoveParameters()
        cmd.AddParameter("@InvoiceKey", invoiceKey)
        cmd.AddParameter("@InvoiceAdvanceBillKey", invoiceAdvanceBillKey)
        cmd.ExecNonQuery("sptInvoiceAdvanceBillDelete")

        ' We test for an error
        ' If this object doesn't exist or is otherwise invalid
        If cmd.ReturnValue < 0 Then

            ' We add a new error to our errors collection
            Select Case cmd.ReturnValue
                ' Only -1 is mapped; other negative codes add no error.
                Case -1
                    appendError("-1", "row", OverrideBlank(invoiceAdvanceBillKey, 0), "invoiceAdvanceBillsDelete")
            End Select

        End If

        ' We set the response and error if any occurred
        Return Me.setResponse()

    End Function


    Public Function getUnappliedAdvanceBills(ByVal request As ASObject) As ASObject
        '---------------------------------------------------------------------------------------------------------------------------------
        ' Purpose:
        ' This method loads up the advance bills that can be applied to the invoice
        '---------------------------------------------------------------------------------------------------------------------------------
        If Not initRequest(request) Then Return response

        ' The filters come from the nested invoice object, while the key comes from the top level
        ' of parms. A missing invoice object makes the indexer calls below fail.
        Dim invoice As ASObject = CType(parms("invoice"), ASObject)
        Dim invoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0)
        Dim clientKey As Long = OverrideBlank(invoice("ClientKey"), 0)
        Dim glCompanyKey As Long = OverrideBlank(invoice("GLCompanyKey"), 0)
        Dim currencyID As String = OverrideBlank(invoice("CurrencyID"), "")
        Dim advanceBill As Long = OverrideBlank(invoice("AdvanceBill"), 0)
        Dim salesTaxAmount As Double = OverrideBlank(invoice("SalesTaxAmount"), 0, "", 2)

        cmd.RemoveParameters()

        cmd.AddParameter("@ClientKey", SqlDbType.Int, 16, clientKey)
        cmd.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, glCompanyKey)
        ' The real sales tax, client, GL company and currency narrow the candidates, and
        ' AppliedOnly 0 separates this call from the applied-only list. The result is published as
        ' unappliedAdvanceBills, the same name insertAdvanceBills reads its array from.
        cmd.AddParameter("@RealInvoiceSalesTax", SqlDbType.Money, 0, salesTaxAmount)
        cmd.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey)
        cmd.AddParameter("@AdvanceBill", advanceBill)
        cmd.AddParameter("@AppliedOnly", 0)
        cmd.AddParameter("@CurrencyID", currencyID)

        Dim dt As DataTable = cmd.ExecuteDataTable("sptInvoiceAdvanceBillGetApplyListForClient")

        addTable(dt, "unappliedAdvanceBills")

        Return Me.setResponse()

    End Function

    ''' <summary>
    ''' Returns the sales tax lines of one advance bill application. The application row is read
    ''' first to learn its two invoice keys, which the tax procedure takes instead of the
    ''' application key.
    ''' </summary>
    Public Function getAdvanceBillTaxes(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim ab As Long = OverrideBlank(parms("InvoiceAdvanceBillKey"), 0)
        ' The key is a Long, so only its numeric text is appended. The NOLOCK hint reads the row
        ' without waiting on locks, so it may see uncommitted changes.
        Dim sql As String = "Select * From tInvoiceAdvanceBill (NOLOCK)  Where InvoiceAdvanceBillKey = " & ab
        Dim invoiceKey, advBillInvoiceKey As Long

        cmd.RemoveParameters()
        Dim r As DataRow = cmd.ExecuteDataRow(CommandType.Text, sql)
        ' If no row is found, both keys stay 0 and the tax list is requested with zeros.
        If cmd.Populated Then
            invoiceKey = OverrideNull(r("InvoiceKey"), 0)
            advBillInvoiceKey = OverrideNull(r("AdvBillInvoiceKey"), 0)
        End If

        cmd.RemoveParameters()
        cmd.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey)
        cmd.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, 16, advBillInvoiceKey)
        Dim dt As DataTable = cmd.ExecuteDataTable("sptInvoiceAdvanceBillTaxGetList")

        addTable(dt, "advanceBillTaxes")

        Return Me.setResponse()
    End Function

    ''' <summary>
    ''' Sends the tax amounts in taxes for one application to sptInvoiceAdvanceBillTaxInsertMultiple
    ''' through a temporary table. It resolves the two invoice keys with the same lookup as
    ''' getAdvanceBillTaxes.
    ''' </summary>
    Public Function updateAdvanceBillTaxes(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim taxes As Array = CType(parms("taxes"), Array)
        Dim ab As Long = OverrideBlank(parms("InvoiceAdvanceBillKey"), 0)
        Dim invoiceKey, advBillInvoiceKey As Long
        Dim sql As String = "Select * From tInvoiceAdvanceBill (NOLOCK)  Where InvoiceAdvanceBillKey = " & ab

        cmd.RemoveParameters()
        Dim r As DataRow = cmd.ExecuteDataRow(CommandType.Text, sql)
        If cmd.Populated Then
            invoiceKey = OverrideNull(r("InvoiceKey"), 0)
            advBillInvoiceKey = OverrideNull(r("AdvBillInvoiceKey"), 0)
        End If

        ' Turning off auto close keeps one connection open across the following commands. #Applied
        ' is a local temporary table that SQL Server drops when its session ends, so it must
        ' survive until the procedure runs on the same connection.
        cmd.AutoCloseConnection = False
        ' Only SalesTaxKey and Amount are filled below; SalesTaxID and ErrorReturn stay null
        ' unless the procedure sets them.
        sql = "create table #Applied ( "
        sql &= " SalesTaxKey INT NULL, "
        sql &= " SalesTaxID VARCHAR(100) null, "
        sql &= " Amount money null, "
        sql &= " ErrorReturn int null "
        sql &= ")"

        cmd.RemoveParameters()
        cmd.ExecNonQuery(CommandType.Text, sql, True)

        ' There is one parameterised insert per tax row. An empty array leaves #Applied empty, and
        ' the procedure still runs.
        For Each tax As Object In taxes
            Dim salesTaxKey As Long = OverrideBlank(tax("SalesTaxKey"), 0)
            Dim appliedAmount As Double = OverrideBlank(tax("AppliedAmount"), 0, "", 2)
            sql = "insert #Applied (SalesTaxKey, Amount) "
            sql &= " values ( @SalesTaxKey, @Amount )"
            cmd.RemoveParameters()
            cmd.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, salesTaxKey)
            cmd.AddParameter("@Amount", SqlDbType.Money, 16, appliedAmount)
            cmd.ExecNonQuery(CommandType.Text, sql, True)
        Next

        cmd.RemoveParameters()
        cmd.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey)
        cmd.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, 16, advBillInvoiceKey)
        cmd.ExecNonQuery("sptInvoiceAdvanceBillTaxInsertMultiple")
        ' Auto close is restored so that later commands on cmd close their connection again.
        cmd.AutoCloseConnection = True
        Return Me.setResponse()
    End Function
#End Region

    ''' <summary>
    ''' A request wrapper that reads InvoiceKey and delegates to the Sub overload, which is chosen
    ''' by its Long argument.
    ''' </summary>
    Public Function projectRollup(ByVal request As ASObject) As ASObject
        '---------------------------------------------------------------------------------------------------------------------------------
        ' This method recalculates the project rollup for the invoice
        '---------------------------------------------------------------------------------------------------------------------------------
        If Not initRequest(request) Then Return response

        Dim invoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0)

        projectRollup(invoiceKey)

        ' We set the response and error if any occurred
        Return Me.setResponse()

    End Function

    ''' <summary>
    ''' Recalculates project rollup data for the tInvoice entity with RecalcAll and ApprovedOnly
    ''' both 0. It does no initRequest, rights check or setResponse, so callers must already have
    ''' cmd ready and must build their own reply.
    ''' </summary>
    Public Sub projectRollup(ByVal invoiceKey As Long)
        cmd.RemoveParameters()
        cmd.AddParameter("@Entity", SqlDbType.VarChar, 50, "tInvoice")
        cmd.AddParameter("@EntityKey", SqlDbType.Int, 16, invoiceKey)
        cmd.AddParameter("@RecalcAll", SqlDbType.Int, 16, 0)
        cmd.AddParameter("@ApprovedOnly", SqlDbType.Int, 16, 0)
        cmd.ExecNonQuery("sptProjectRollupUpdateEntity")
    End Sub

End Class
End Namespace
