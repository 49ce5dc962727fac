' Creates invoices in bulk for the rows picked in the mass billing grid: billRetainer bills
' retainers and billFF bills fixed-fee projects. Both read the picked rows from parms("selected")
' and the options from the criteria object. They share one data access object through params,
' clearing its parameters before each stored procedure or query call. When the AvalaraEnabled
' preference is set, each routine first checks that every picked item has a GL company address and
' a client address, stopping at the first gap with error -701 or -702 before anything is billed.
' It then returns the created invoice keys in data("invoiceKeys").
Imports WJFramework.ExceptionMonitor
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Billing
Partial Public Class MassBilling
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    ''' <summary>
    ''' Every database call in both routines goes through this single object, so parameters left
    ''' from an earlier call must be removed with RemoveParameters before new ones are added.
    ''' </summary>
    Private ReadOnly Property params As GALTEVIO.Framework.DAL
        Get
            Return d
        End Get
    End Property

#Region "Private Functions"

#Region "MassBilling"
    ''' <summary>
    ''' Bills the picked retainers either one retainer at a time or grouped by client, depending on
    ''' criteria("OneInvoicePer").
    ''' </summary>
    Private Sub billRetainer(ByVal criteria As ASObject)

        ' A blank value counts as 1, which bills each picked retainer on its own; 2 groups by each
        ' retainer's own client, and any other value rolls sub-level clients up to their parent
        ' before grouping.
        Dim intOneInvoicePer As Integer = OverrideBlank(criteria("OneInvoicePer"), 1)
        Dim selected As Array = parms("selected")
        Dim retainerKeys As String = ""
        Dim sqlClientKeys As String = ""
        Dim dv As DataView
        Dim rowView As DataRowView
        Dim lngClientKey As Long
        Dim intGLCompanyKey As Integer
        Dim output As ArrayList = New ArrayList
        Dim invoices As String = ""
        ' A missing or blank preference counts as 0, which skips the address checks and leaves
        ' data("invoiceKeys") unset.
        Dim AvalaraEnabled As Long = OverrideBlank(GetPreference(companyKey, "AvalaraEnabled"), 0)

        If intOneInvoicePer = 1 Then 'just bill the retainer that was selected. Tax is not applied at retainer level. Tax is only applied at invoice level using avalara.

            Try

                'make sure an address exist for the display company for each project on which we are going to bill and an address for the project client
                If AvalaraEnabled Then
                    ' All rows are checked before any billing starts, so an address gap found on a
                    ' later row still prevents invoices for the earlier ones.
                    For Each row As ASObject In selected
                        params.RemoveParameters()
                        params.AddParameter("@RetainerKey", row("RetainerKey"))
                        Dim retainerbillcriteria As ASObject = getASObjectFromDataRow(params.ExecuteDataRow("sptRetainerGet"))
                        intGLCompanyKey = OverrideBlank(retainerbillcriteria("GLCompanyKey"), 0)
                        Dim glcompany As ASObject = GetCompanyAddress(intGLCompanyKey, companyKey)

                        ' The error is tied to the row's ProjectKey (0 when blank), and Exit Sub
                        ' ends the whole method, not just this row.
                        If glcompany Is Nothing OrElse glcompany.Count = 0 Then
                            appendError("-701", "row", OverrideBlank(row("ProjectKey"), 0), "projects")
                            Exit Sub
                        End If
                        'get the client address for the selected project
                        Dim clientAddress As ASObject = GetClientAddress(retainerbillcriteria("ClientKey"), 0)
                        If clientAddress Is Nothing OrElse clientAddress.Count = 0 Then
                            appendError("-702", "row", OverrideBlank(row("ProjectKey"), 0), "projects")
                            Exit Sub
                        End If
                    Next
                End If

                ' Each retainer gets its own procedure call, passing a single key in the
                ' @RetainerKeys list parameter.
                For Each row As ASObject In selected
                    params.RemoveParameters()
                    params.AddParameter("@CompanyKey", companyKey)
                    params.AddParameter("@ClientKey", DBNull.Value) 'the client key is not used as input in the sp
                    params.AddParameter("@RetainerKeys", row("RetainerKey"))
                    ' On this branch OneInvoicePer is 1 or blank, so InvoiceBy is always sent as
                    ' 0.
                    params.AddParameter("@InvoiceBy", OverrideBlank(criteria("OneInvoicePer"), 1) - 1) '1:Client, 2:Retainer 
                    params.AddParameter("@ThruDate", DBValue(criteria("EndDate")))
                    params.AddParameter("@InvoiceDate", OverrideBlank(criteria("InvoiceDate"), Today))
                    params.AddParameter("@PostingDate", OverrideBlank(criteria("PostingDate"), Today))
                    params.AddParameter("@DefaultClassKey", DBValue(criteria("DefaultClassKey"), 0))
                    params.AddParameter("@CreateAsApproved", OverrideBlank(criteria("CreateAsApproved"), 0))
                    params.AddParameter("@WJAPP", 1)
                    params.AddParameter("@UserKey", userKey)
                    ' Output parameter of up to 8000 characters, read back after the call to
                    ' collect the keys of the invoices it created.
                    params.AddParameter("@InvoiceKeys", SqlDbType.VarChar, ParameterDirection.Output, 8000)
                    params.ExecNonQuery("spMassBillingBillRetainer")

                    ' The output may already hold several comma-separated keys; appending a comma
                    ' after each keeps one flat list, e.g. "101" then "102,103" gives
                    ' "101,102,103,".
                    If AvalaraEnabled Then invoices += params.GetParameterValue("@InvoiceKeys") + ","

                Next

                If AvalaraEnabled Then
                    ' Trimming the trailing comma and splitting turns "101,102,103," into three
                    ' elements; with no keys at all, Split on the empty string still yields one
                    ' element holding an empty string.
                    invoices = invoices.TrimEnd(",")
                    Dim output_array As Array = invoices.Split(",")
                    data("invoiceKeys") = output_array
                End If

            Catch ex As Exception
                ' Any exception, including one from the address checks above, is reported with its
                ' message, and the invoice keys gathered so far are not stored in data.
                appendError(ex.Message, "row")
            End Try

        Else

            ' Same address checks as the single-retainer branch, but this branch has no Try, so an
            ' exception here is not caught in this method.
            If AvalaraEnabled Then
                For Each row As ASObject In selected
                    params.RemoveParameters()
                    params.AddParameter("@RetainerKey", row("RetainerKey"))
                    Dim retainerbillcriteria As ASObject = getASObjectFromDataRow(params.ExecuteDataRow("sptRetainerGet"))
                    intGLCompanyKey = OverrideBlank(retainerbillcriteria("GLCompanyKey"), 0)
                    Dim glcompany As ASObject = GetCompanyAddress(intGLCompanyKey, companyKey)

                    If glcompany Is Nothing OrElse glcompany.Count = 0 Then
                        appendError("-701", "row", OverrideBlank(row("ProjectKey"), 0), "projects")
                        Exit Sub
                    End If
                    'get the client address for the selected project
                    Dim clientAddress As ASObject = GetClientAddress(retainerbillcriteria("ClientKey"), 0)
                    If clientAddress Is Nothing OrElse clientAddress.Count = 0 Then
                        appendError("-702", "row", OverrideBlank(row("ProjectKey"), 0), "projects")
                        Exit Sub
                    End If
                Next
            End If

            'otherwise bill everything, either at the client level or at the retainer level

            'of all of the retainers selected from the grid, compile a list of key values
            For Each row As ASObject In selected
                Dim lngRetainerKey As Long
                ' Blank or non-numeric keys are skipped, so picked keys 5, blank and 9 produce
                ' "5,9".
                If Not Long.TryParse(OverrideBlank(row("RetainerKey"), ""), lngRetainerKey) Then Continue For
                If Len(retainerKeys) > 0 Then
                    retainerKeys &= "," & lngRetainerKey
                Else
                    retainerKeys = CStr(lngRetainerKey)
                End If
            Next

            'now that we've compiled all of the retainers, either compile a list of clients in order to bill at the client level, or bill each of the individual retainers
            If Len(retainerKeys) > 0 Then
                If intOneInvoicePer = 2 Then
                    ' The key list is joined straight into the SQL text; only values that parsed
                    ' as Long can reach it.
                    sqlClientKeys = "SELECT DISTINCT ClientKey FROM tRetainer (NOLOCK) WHERE CompanyKey = "
                    sqlClientKeys &= companyKey & " AND RetainerKey IN (" & retainerKeys & ")"
                Else
                    ' MT-1376: convert sublevel ClientKeys to parent key in case of sublevel client
                    sqlClientKeys = "  SELECT DISTINCT"
                    ' A client whose ParentCompanyKey is 12 is reported as 12, and client 12
                    ' itself (parent 0 or NULL) is also 12, so DISTINCT leaves one row and one
                    ' billing call for both.
                    sqlClientKeys &= " CASE "
                    sqlClientKeys &= " WHEN  client.ParentCompanyKey IS NULL THEN client.CompanyKey "
                    sqlClientKeys &= " WHEN  client.ParentCompanyKey = 0     THEN client.CompanyKey "
                    sqlClientKeys &= " ELSE  client.ParentCompanyKey "
                    sqlClientKeys &= " END  AS ClientKey "
                    sqlClientKeys &= " FROM  tRetainer r (NOLOCK) "
                    sqlClientKeys &= " INNER JOIN tCompany client (NOLOCK) ON r.ClientKey = client.CompanyKey "
                    sqlClientKeys &= " WHERE r.CompanyKey = " & companyKey
                    sqlClientKeys &= " AND r.RetainerKey IN (" & retainerKeys & ")"
                End If

                params.RemoveParameters()
                ' Runs the assembled text as an ad hoc query rather than a stored procedure, with
                ' no parameters.
                dv = params.ExecuteDataView(CommandType.Text, sqlClientKeys)

                ' When the query returns no rows, no client is billed and no error is recorded.
                If params.Populated Then

                    For Each rowView In dv

                        ' A NULL ClientKey becomes 0 before it is sent.
                        lngClientKey = OverrideNull(rowView("ClientKey"), 0)

                        params.RemoveParameters()
                        params.AddParameter("@CompanyKey", companyKey)
                        params.AddParameter("@ClientKey", lngClientKey)
                        ' Each client call receives the full comma list of all picked retainers
                        ' together with that client's key.
                        params.AddParameter("@RetainerKeys", retainerKeys)
                        ' Sends 1 when OneInvoicePer is 2, and for example 2 when it is 3.
                        params.AddParameter("@InvoiceBy", intOneInvoicePer - 1) '1:Client, 2:Retainer 
                        params.AddParameter("@ThruDate", DBValue(criteria("EndDate")))
                        ' Unlike the single-retainer branch, the dates are typed explicitly as
                        ' SmallDateTime here.
                        params.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, OverrideBlank(criteria("InvoiceDate"), Today))
                        params.AddParameter("@PostingDate", SqlDbType.SmallDateTime, OverrideBlank(criteria("PostingDate"), Today))
                        params.AddParameter("@DefaultClassKey", DBValue(criteria("DefaultClassKey"), 0))
                        params.AddParameter("@CreateAsApproved", OverrideBlank(criteria("CreateAsApproved"), 0))
                        params.AddParameter("@WJAPP", 1)
                        params.AddParameter("@UserKey", userKey)
                        params.AddParameter("@InvoiceKeys", SqlDbType.VarChar, ParameterDirection.Output, 8000)
                        params.ExecNonQuery("spMassBillingBillRetainer")

                        ' A negative return adds a generic -1001 error but the loop moves on to
                        ' the next client; that client's invoice keys are not collected.
                        If params.ReturnValue < 0 Then
                            appendError("-1001", "row", "", "")
                        Else
                            If AvalaraEnabled Then
                                invoices += params.GetParameterValue("@InvoiceKeys") + ","
                            End If
                        End If

                    Next

                    ' Same trimming and splitting as the single-retainer branch, run once after
                    ' every client has been billed.
                    If AvalaraEnabled Then
                        invoices = invoices.TrimEnd(",")
                        Dim output_array As Array = invoices.Split(",")
                        data("invoiceKeys") = output_array
                    End If

                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Bills each picked fixed-fee project with one stored procedure call per row, after optional
    ''' address checks that cover split-billing clients.
    ''' </summary>
    Private Sub billFF(ByVal criteria As ASObject)

        Dim selected As Array = parms("selected")

        Try

            Dim intGLCompanyKey As Integer
            Dim output As ArrayList = New ArrayList
            Dim splitbillrow As Object
            Dim AvalaraEnabled As Long = OverrideBlank(GetPreference(companyKey, "AvalaraEnabled"), 0)

            If AvalaraEnabled Then

                ' Every project is checked before any is billed, so one missing address stops
                ' invoicing for all picked rows.
                For Each row As ASObject In selected

                    ' The project's own row supplies both the GL company and the default client to
                    ' check.
                    Dim rowASO As ASObject = getASObjectFromDataRow(GetProjectRow(row("ProjectKey")))
                    intGLCompanyKey = OverrideBlank(rowASO("GLCompanyKey"), 0)

                    'make sure an address exist for the display company for each project on which we are going to bill
                    Dim glcompany As ASObject = GetCompanyAddress(intGLCompanyKey, companyKey)

                    If glcompany Is Nothing OrElse glcompany.Count = 0 Then
                        appendError("-701", "row", OverrideBlank(row("ProjectKey"), 0), "projects")
                        ' Exit Sub inside the Try also skips the errorsExist check at the end, so
                        ' only the -701 error is added.
                        Exit Sub
                    End If

                    'first check for split billing
                    params.RemoveParameters()
                    params.AddParameter("@ProjectKey", OverrideBlank(row("ProjectKey"), 0))
                    Dim splitbilling As DataTable = params.ExecuteDataTable("sptProjectSplitBillingGetByProject")

                    ' When the project has split-billing rows, every split client must have an
                    ' address; only otherwise is the project's own client checked.
                    If params.Populated = True Then

                        'make sure an address exists for each of the splitbilling clients
                        For Each splitbillrow In splitbilling.Rows
                            'get the client address for the selected project
                            Dim clientAddress As ASObject = GetClientAddress(splitbillrow("ClientKey"), 0)
                            If clientAddress Is Nothing OrElse clientAddress.Count = 0 Then
                                appendError("-702", "row", OverrideBlank(row("ProjectKey"), 0), "projects")
                                Exit Sub
                            End If
                        Next
                    Else 'just check for the client on the project
                        'get the client address for the selected project
                        Dim clientAddress As ASObject = GetClientAddress(rowASO("ClientKey"), 0)
                        If clientAddress Is Nothing OrElse clientAddress.Count = 0 Then
                            appendError("-702", "row", OverrideBlank(row("ProjectKey"), 0), "projects")
                            Exit Sub
                        End If

                    End If

                Next

            End If

            ' Runs only after all checks pass or when the checks are off; each row supplies its
            ' own amount, percent and schedule values.
            For Each row As ASObject In selected

                params.RemoveParameters()
                params.AddParameter("@ProjectKey", OverrideBlank(row("ProjectKey"), 0))
                params.AddParameter("@CompanyKey", companyKey)
                params.AddParameter("@UserKey", userKey)
                params.AddParameter("@PercentBudget", row("PercentBudget"))
                params.AddParameter("@InvoiceAmount", OverrideBlank(row("BillAmount"), 0, "", 2))
                params.AddParameter("@EndDate", OverrideBlank(criteria("EndDate"), Today))
                params.AddParameter("@InvoiceDate", OverrideBlank(criteria("InvoiceDate"), Today))
                params.AddParameter("@PostingDate", OverrideBlank(criteria("PostingDate"), Today))
                params.AddParameter("@CreateAsApproved", OverrideBlank(criteria("CreateAsApproved"), 0))
                params.AddParameter("@DefaultClassKey", DBValue(criteria("DefaultClassKey"), 0))
                params.AddParameter("@BillingScheduleKey", DBValue(row("BillingScheduleKey"), 0))
                params.AddParameter("@AdvanceBilling", OverrideBlank(row("AdvanceBill"), 0))                  '1 = True
                params.AddParameter("@BillAs", OverrideBlank(row("BillAs"), 0))
                ' The source-type flags are sent as TinyInt values, each defaulting to 0 when
                ' blank.
                params.AddParameter("@Expense", SqlDbType.TinyInt, 16, OverrideBlank(criteria("Expense"), 0))
                params.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, OverrideBlank(criteria("ExpenseReport"), 0))
                params.AddParameter("@PO", SqlDbType.TinyInt, 16, OverrideBlank(criteria("PO"), 0))
                params.AddParameter("@IO", SqlDbType.TinyInt, 16, OverrideBlank(criteria("IO"), 0))
                params.AddParameter("@IOBeginDate", DBValue(criteria("IOBeginDate")))
                params.AddParameter("@IOEndDate", DBValue(criteria("IOEndDate")))
                params.AddParameter("@BC", SqlDbType.TinyInt, 16, OverrideBlank(criteria("BC"), 0))
                params.AddParameter("@BCBeginDate", DBValue(criteria("BCBeginDate")))
                params.AddParameter("@BCEndDate", DBValue(criteria("BCEndDate")))
                params.AddParameter("@OpenOrdersOnly", OverrideBlank(criteria("OpenOrdersOnly"), 1))
                ' Here InvoiceBy carries the line grouping from OneLinePer, defaulting to
                ' "Item/Service", not the numeric code used for retainers.
                params.AddParameter("@InvoiceBy", OverrideBlank(criteria("OneLinePer"), "Item/Service"))
                params.ExecNonQuery("spFixedFeesCreateProjectInvoiceMassBilling")

                ' Only a positive return value is kept as an invoice key; zero or negative results
                ' are left out of the list.
                If AvalaraEnabled And params.ReturnValue > 0 Then
                    output.Add(params.ReturnValue)
                End If

            Next

            ' Stored as an array of the collected return values, possibly empty.
            If AvalaraEnabled Then data("invoiceKeys") = output.ToArray()

        Catch ex As Exception
            ' An exception ends the loop, so later projects are not billed and the keys collected
            ' so far are not stored.
            appendError(ex.Message, "row")
        End Try

        ' Whenever errorsExist is true after the loop, a generic -1001 entry is added after the
        ' earlier messages.
        If errorsExist = True Then
            Call appendError("-1001", "row", "", "")
            Exit Sub
        End If

    End Sub
#End Region

#End Region

End Class
End Namespace
