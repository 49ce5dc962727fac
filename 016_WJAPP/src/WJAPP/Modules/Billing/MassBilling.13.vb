' Runs fixed-fee mass billing for projects grouped by client and for campaigns, and refreshes
' project rollups. billFFClient and billFFCampaign share one pattern. When the AvalaraEnabled
' preference is set, they first check that every selected item has an invoicing-company address
' and a client address, and they stop at the first gap. They then call a fixed-fee invoice
' procedure through the inherited dataProvider and record failures with appendError. billFFClient
' loads the selection into a #projects temp table and must keep the connection open from its
' creation until the per-client procedure calls finish. Both routines return created invoice keys
' in data("invoiceKeys") only when the preference is on.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Core

Namespace WJAPP.Modules.Billing

    Partial Public Class MassBilling

        Inherits RemoteObjectHandler

#Region "Private Methods"

        ''' <summary>
        ''' Bills the selected projects client by client: it validates addresses, loads the
        ''' selection into #projects, finds the distinct billing clients and calls the client
        ''' invoice procedure once for each client.
        ''' </summary>
        Private Sub billFFClient(criteria As ASObject)
            Dim item As ASObject
            ' A blank OneInvoicePer counts as 1, which groups by each project's own client; any
            ' other value groups by the client's parent company.
            Dim invoiceBy As Long = OverrideBlank(criteria("OneInvoicePer"), 1, "")
            ' Each element must expose ProjectKey, BillAmount, BillingScheduleKey, AdvanceBill,
            ' PercentBudget and BillAs, which feed the temp table rows.
            Dim selected As Array = parms("selected")
            Dim invoiceError As Boolean = False
            Dim glCompanyKey As Integer
            Dim projectAd As ASObject
            Dim invoiceKeys As New ArrayList
            Dim clientAd As ASObject
            ' A blank preference counts as 0; a nonzero value turns on both the address validation
            ' and the collection of new invoice keys.
            Dim AvalaraEnabled As Long = OverrideBlank(GetPreference(companyKey, "AvalaraEnabled"), 0, "")
            Dim strProjectInsert As String
            Dim clients As DataView
            Dim existingRow As DataRowView
            Dim dvProjects As DataTable
            Dim proj As Object

            Try

                ' Validation
                If AvalaraEnabled <> 0 Then
                    ' all projects must have an address on them
                    For Each item In selected
                        projectAd = getASObjectFromDataRow(GetProjectRow(item("ProjectKey")), False)
                        ' A blank GL company on the project becomes 0 before the invoicing
                        ' company's address is looked up.
                        glCompanyKey = OverrideBlank(projectAd("GLCompanyKey"), 0, "")
                        Dim invoicingCompany As ASObject = GetCompanyAddress(glCompanyKey, Me.companyKey)
                        ' Returning here exits the Try without reaching the trailing -1001 check,
                        ' so only the -701 error tagged with the project key is reported. Nothing
                        ' has been written yet, because the temp table is created later.
                        If invoicingCompany Is Nothing OrElse invoicingCompany.Count = 0 Then
                            appendError("-701", "row", OverrideBlank(item("ProjectKey"), 0, ""), "projects")
                            Return
                        End If

                        dataProvider.RemoveParameters(False)
                        dataProvider.AddParameter("@ProjectKey", OverrideBlank(item("ProjectKey"), 0, ""), 0, 0)
                        ' Split-billed projects need an address for every split client; projects
                        ' without split rows fall back to the project's own ClientKey in the Else
                        ' branch.
                        dvProjects = dataProvider.ExecuteDataTable("sptProjectSplitBillingGetByProject")
                        If dataProvider.Populated Then
                            For Each proj In dvProjects.Rows
                                clientAd = GetClientAddress(proj("ClientKey"), 0)
                                If clientAd Is Nothing OrElse clientAd.Count = 0 Then
                                    appendError("-702", "row", OverrideBlank(item("ProjectKey"), 0, ""), "projects")
                                    Return
                                End If
                            Next
                        Else
                            clientAd = GetClientAddress(projectAd("ClientKey"), 0)
                            If clientAd Is Nothing OrElse clientAd.Count = 0 Then
                                appendError("-702", "row", OverrideBlank(item("ProjectKey"), 0, ""), "projects")
                                Return
                            End If
                        End If

                    Next
                End If

                ' #projects is a session temp table, so every command from its creation to the
                ' last procedure call must share one connection; the setting is restored at the
                ' end even after an exception, because the Catch does not return.
                dataProvider.AutoCloseConnection = False

                ' set up the temp table for the projects and billAmounts selected
                strProjectInsert = "create table #projects(ProjectKey int null, BillAmount money null, BillingScheduleKey int null, AdvanceBill int null, " &
                    "PercentBudget decimal(24,4) null, BillAs int null) "
                dataProvider.RemoveParameters(False)
                ' The temp table mirrors the per-project fields of the selection and is filled one
                ' row per selected item below.
                dataProvider.ExecNonQuery(CommandType.Text, strProjectInsert, True)


                ' Parameters are cleared before each insert so values from the previous item are
                ' never reused.
                For Each item In selected
                    strProjectInsert = "insert #projects (ProjectKey, BillAmount, BillingScheduleKey, AdvanceBill, PercentBudget, BillAs)"
                    strProjectInsert &= " values (@ProjectKey, @BillAmount, @BillingScheduleKey, @AdvanceBill, @PercentBudget, @BillAs) "
                    dataProvider.RemoveParameters(False)
                    dataProvider.AddParameter("@ProjectKey", OverrideBlank(item("ProjectKey"), 0, ""), 0, 0)
                    ' BillAmount and PercentBudget go through the four-argument OverrideBlank
                    ' overload, while the key and flag fields use the three-argument form with a
                    ' default of 0.
                    dataProvider.AddParameter("@BillAmount", OverrideBlank(item("BillAmount"), 0, "", 2), 0, 0)
                    dataProvider.AddParameter("@BillingScheduleKey", OverrideBlank(item("BillingScheduleKey"), 0, ""), 0, 0)
                    dataProvider.AddParameter("@AdvanceBill", OverrideBlank(item("AdvanceBill"), 0, ""), 0, 0)
                    dataProvider.AddParameter("@PercentBudget", OverrideBlank(item("PercentBudget"), 0, "", 2), 0, 0)
                    dataProvider.AddParameter("@BillAs", OverrideBlank(item("BillAs"), 0, ""), 0, 0)
                    dataProvider.ExecNonQuery(CommandType.Text, strProjectInsert, True)
                Next

                ' get the project list
                If invoiceBy = 1 Then
                    ' ISNULL maps projects without a client to 0, and the RowFilter below removes
                    ' those rows.
                    strProjectInsert = "SELECT DISTINCT ISNULL(ClientKey, 0) AS ClientKey "
                    strProjectInsert &= " FROM tProject (nolock) "
                    ' The company key is concatenated as a number, while the project keys come
                    ' from #projects, so no parameters are needed for this query.
                    strProjectInsert &= " WHERE CompanyKey = " & companyKey.ToString()
                    strProjectInsert &= " AND ProjectKey IN (SELECT ProjectKey FROM #projects)"
                Else
                    'Using same fixed fee method where parent client will be retrieved from the project's client row
                    strProjectInsert = "  SELECT DISTINCT"
                    ' Picks the parent company when one is set, otherwise the client itself. For
                    ' example, client 50 with parent 12 gives 12, and client 50 with a parent of 0
                    ' or NULL gives 50. DISTINCT then merges sibling clients under one parent.
                    strProjectInsert &= " CASE "
                    strProjectInsert &= " WHEN  client.ParentCompanyKey IS NULL THEN client.CompanyKey "
                    strProjectInsert &= " WHEN  client.ParentCompanyKey = 0     THEN client.CompanyKey "
                    strProjectInsert &= " ELSE  client.ParentCompanyKey "
                    strProjectInsert &= " END  AS ClientKey "
                    strProjectInsert &= " FROM  tProject p (NOLOCK) "
                    ' The inner join drops projects whose client has no tCompany row, so those
                    ' projects never reach the invoice procedure in this mode.
                    strProjectInsert &= " INNER JOIN tCompany client (NOLOCK) ON p.ClientKey = client.CompanyKey "

                    strProjectInsert &= " WHERE p.CompanyKey = " & companyKey.ToString()
                    strProjectInsert &= " AND p.ProjectKey IN (SELECT ProjectKey FROM #projects)"
                End If
                dataProvider.RemoveParameters(False)
                clients = dataProvider.ExecuteDataView(CommandType.Text, strProjectInsert)

                ' When every row had ClientKey 0, nothing is billed and -1002 is reported instead.
                clients.RowFilter = "ClientKey > 0"
                If clients.Count = 0 Then
                    appendError("-1002", "row", "", "")
                Else
                    ' Each distinct client gets its own procedure call with the same criteria; the
                    ' procedure has access to #projects because it runs on the same open
                    ' connection.
                    For Each existingRow In clients
                        dataProvider.RemoveParameters(False)
                        dataProvider.AddParameter("@CompanyKey", companyKey, 0, 0)
                        dataProvider.AddParameter("@ClientKey", OverrideBlank(existingRow("ClientKey"), 0, ""), 0, 0)
                        dataProvider.AddParameter("@UserKey", Me.userKey, 0, 0)
                        dataProvider.AddParameter("@InvoiceBy", invoiceBy, 0, 0)
                        ' The end, invoice and posting dates each default to Today when blank.
                        dataProvider.AddParameter("@EndDate", OverrideBlank(criteria("EndDate"), Me.Today, ""), 0, 0)
                        dataProvider.AddParameter("@InvoiceDate", OverrideBlank(criteria("InvoiceDate"), Me.Today, ""), 0, 0)
                        dataProvider.AddParameter("@PostingDate", OverrideBlank(criteria("PostingDate"), Me.Today, ""), 0, 0)
                        dataProvider.AddParameter("@CreateAsApproved", OverrideBlank(criteria("CreateAsApproved"), 0, ""), 0, 0)
                        dataProvider.AddParameter("@DefaultClassKey", DBValue(criteria("DefaultClassKey"), 0L), 0, 0)
                        dataProvider.AddParameter("@AdvanceBilling", OverrideBlank(criteria("AdvanceBilling"), 0, ""), 0, 0)
                        dataProvider.AddParameter("@Expense", SqlDbType.TinyInt, 16, OverrideBlank(criteria("Expense"), 0, ""), 0, 0)
                        dataProvider.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, OverrideBlank(criteria("ExpenseReport"), 0, ""), 0, 0)
                        dataProvider.AddParameter("@PO", SqlDbType.TinyInt, 16, OverrideBlank(criteria("PO"), 0, ""), 0, 0)
                        dataProvider.AddParameter("@IO", SqlDbType.TinyInt, 16, OverrideBlank(criteria("IO"), 0, ""), 0, 0)
                        dataProvider.AddParameter("@IOBeginDate", DBValue(criteria("IOBeginDate")), 0, 0)
                        dataProvider.AddParameter("@IOEndDate", DBValue(criteria("IOEndDate")), 0, 0)
                        dataProvider.AddParameter("@BC", SqlDbType.TinyInt, 16, OverrideBlank(criteria("BC"), 0, ""), 0, 0)
                        dataProvider.AddParameter("@BCBeginDate", DBValue(criteria("BCBeginDate")), 0, 0)
                        dataProvider.AddParameter("@BCEndDate", DBValue(criteria("BCEndDate")), 0, 0)
                        dataProvider.AddParameter("@OpenOrdersOnly", OverrideBlank(criteria("OpenOrdersOnly"), 1, ""), 0, 0)
                        dataProvider.AddParameter("@OneLinePer", OverrideBlank(criteria("OneLinePer"), ""), 0, 0)
                        ' The output parameter carries the new invoice key, which is read only on
                        ' success and only when the preference is on.
                        dataProvider.AddParameter("@NewInvoiceKey", SqlDbType.Int, ParameterDirection.Output)

                        dataProvider.ExecNonQuery("spFixedFeesCreateClientInvoiceMassBilling")

                        ' Any return value other than 1 marks the run as failed, but the loop
                        ' keeps billing the remaining clients.
                        If dataProvider.ReturnValue <> 1 Then
                            invoiceError = True
                        Else
                            If AvalaraEnabled <> 0 Then
                                invoiceKeys.Add(dataProvider.GetParameterValue("@NewInvoiceKey"))
                            End If
                        End If
                    Next

                    If AvalaraEnabled <> 0 Then
                        ' Keys come back in client order. When the preference is off,
                        ' data("invoiceKeys") is not set at all.
                        data("invoiceKeys") = invoiceKeys.ToArray()
                    End If

                End If

            Catch ex As Exception
                ' An exception ends the remaining work, and its message is recorded as a row
                ' error; the -1001 summary below still runs.
                appendError(ex.Message, "row", "", "")
            End Try

            ' The -1001 summary is added whenever any error is present, including a failed
            ' procedure return that added no error of its own.
            If errorsExist Or invoiceError Then
                appendError("-1001", "row", "", "")
            End If

            dataProvider.AutoCloseConnection = True
        End Sub


        ''' <summary>
        ''' Bills each selected campaign with a direct procedure call. It uses the same optional
        ''' address validation as billFFClient but has no split-billing check and no temp table, so
        ''' the connection setting is left unchanged.
        ''' </summary>
        Private Sub billFFCampaign(criteria As ASObject)

            Dim selected As Array = parms("selected")
            Dim glCompanyKey As Integer
            Dim projectAd As ASObject
            Dim invoiceKeys As New ArrayList
            Dim clientAd As ASObject
            Dim AvalaraEnabled As Long = OverrideBlank(GetPreference(companyKey, "AvalaraEnabled"), 0, "")


            Try

                ' Validation
                If AvalaraEnabled <> 0 Then
                    ' all projects must have an address on them
                    For Each item As ASObject In selected
                        ' The campaign row supplies GLCompanyKey and ClientKey through the same
                        ' ASObject conversion used for projects.
                        projectAd = getASObjectFromDataRow(GetCampaignRow(item("CampaignKey")), False)
                        glCompanyKey = OverrideBlank(projectAd("GLCompanyKey"), 0, "")
                        Dim invoicingCompany As ASObject = GetCompanyAddress(glCompanyKey, Me.companyKey)
                        If invoicingCompany Is Nothing OrElse invoicingCompany.Count = 0 Then
                            appendError("-701", "row", OverrideBlank(item("CampaignKey"), 0, ""), "campaigns")
                            ' As in billFFClient, this early return skips the -1001 summary and
                            ' stops before any invoice is created.
                            Return
                        End If

                        clientAd = GetClientAddress(projectAd("ClientKey"), 0)
                        If clientAd Is Nothing OrElse clientAd.Count = 0 Then
                            appendError("-702", "row", OverrideBlank(item("CampaignKey"), 0, ""), "campaigns")
                            Return
                        End If
                    Next
                End If


                For Each item As ASObject In selected
                    dataProvider.RemoveParameters(False)
                    dataProvider.AddParameter("@CampaignKey", OverrideBlank(item("CampaignKey"), 0, ""), 0, 0)
                    dataProvider.AddParameter("@CompanyKey", companyKey, 0, 0)
                    dataProvider.AddParameter("@UserKey", userKey, 0, 0)
                    ' PercentBudget is passed as received, with no blank default, unlike the other
                    ' item fields.
                    dataProvider.AddParameter("@PercentBudget", item("PercentBudget"), 0, 0)
                    dataProvider.AddParameter("@InvoiceAmount", OverrideBlank(item("BillAmount"), 0, "", 2), 0, 0)
                    dataProvider.AddParameter("@EndDate", OverrideBlank(criteria("EndDate"), Today, ""), 0, 0)
                    dataProvider.AddParameter("@InvoiceDate", OverrideBlank(criteria("InvoiceDate"), Today, ""), 0, 0)
                    dataProvider.AddParameter("@PostingDate", OverrideBlank(criteria("PostingDate"), Today, ""), 0, 0)
                    dataProvider.AddParameter("@CreateAsApproved", OverrideBlank(criteria("CreateAsApproved"), 0, ""), 0, 0)
                    dataProvider.AddParameter("@DefaultClassKey", DBValue(criteria("DefaultClassKey"), 0L), 0, 0)
                    dataProvider.AddParameter("@BillingScheduleKey", DBValue(item("BillingScheduleKey"), 0L), 0, 0)
                    dataProvider.AddParameter("@AdvanceBilling", OverrideBlank(item("AdvanceBill"), 0, ""), 0, 0)
                    dataProvider.AddParameter("@BillAs", OverrideBlank(item("BillAs"), 0, ""), 0, 0)
                    dataProvider.AddParameter("@Expense", SqlDbType.TinyInt, 16, OverrideBlank(criteria("Expense"), 0, ""), 0, 0)
                    dataProvider.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, OverrideBlank(criteria("ExpenseReport"), 0, ""), 0, 0)
                    dataProvider.AddParameter("@PO", SqlDbType.TinyInt, 16, OverrideBlank(criteria("PO"), 0, ""), 0, 0)
                    dataProvider.AddParameter("@IO", SqlDbType.TinyInt, 16, OverrideBlank(criteria("IO"), 0, ""), 0, 0)
                    dataProvider.AddParameter("@IOBeginDate", DBValue(criteria("IOBeginDate")), 0, 0)
                    dataProvider.AddParameter("@IOEndDate", DBValue(criteria("IOEndDate")), 0, 0)
                    dataProvider.AddParameter("@BC", SqlDbType.TinyInt, 16, OverrideBlank(criteria("BC"), 0, ""), 0, 0)
                    dataProvider.AddParameter("@BCBeginDate", DBValue(criteria("BCBeginDate")), 0, 0)
                    dataProvider.AddParameter("@BCEndDate", DBValue(criteria("BCEndDate")), 0, 0)
                    dataProvider.AddParameter("@OpenOrdersOnly", OverrideBlank(criteria("OpenOrdersOnly"), 1, ""), 0, 0)
                    ' The OneLinePer criterion feeds @InvoiceBy here and defaults to
                    ' "Item/Service" when blank.
                    dataProvider.AddParameter("@InvoiceBy", OverrideBlank(criteria("OneLinePer"), "Item/Service"), 0, 0)
                    dataProvider.AddParameter("@AddTopLine", OverrideBlank(criteria("AddTopLine"), 0, ""), 0, 0)
                    dataProvider.ExecNonQuery("spFixedFeesCreateCampaignInvoiceMassBilling")
                    ' This procedure signals through its return value: a negative value is an
                    ' error code and is appended as the message, and a positive value is taken as
                    ' the new invoice key.
                    If dataProvider.ReturnValue < 0 Then
                        appendError(dataProvider.ReturnValue.ToString(), "row", OverrideBlank(item("ProjectKey"), 0, ""), "projects")
                    Else
                        ' A return of 0 is neither an error nor a key, so nothing is recorded for
                        ' that campaign.
                        If AvalaraEnabled And dataProvider.ReturnValue > 0 Then
                            invoiceKeys.Add(dataProvider.ReturnValue)
                        End If
                    End If

                Next

                If AvalaraEnabled <> 0 Then
                    data("invoiceKeys") = invoiceKeys.ToArray()
                End If


            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
            End Try

            ' There is no separate failure flag here, because negative returns are already
            ' appended as errors inside the loop.
            If errorsExist Then
                appendError("-1001", "row", "", "")
            End If

        End Sub

        ''' <summary>
        ''' Remote entry point. If initRequest fails, the response it prepared is returned
        ''' unchanged; otherwise both the selected and otherSelected lists are rolled up before the
        ''' response is built.
        ''' </summary>
        Public Function projectRollup(request As ASObject) As ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim selected As Array = parms("selected")
            Dim otherSelected As Array = parms("otherSelected")

            ' The two lists are processed one after the other with identical settings, and a
            ' project in both lists is rolled up twice.
            projectRollup(selected)
            projectRollup(otherSelected)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Calls sptProjectRollupUpdate once for each item; only ProjectKey varies, and a blank key
        ''' becomes 0.
        ''' </summary>
        Private Sub projectRollup(selectedItems As Array)

            Dim item As Object
            Dim projectKey As Int64

            For Each item In selectedItems
                projectKey = OverrideBlank(item("ProjectKey"), 0, "")
                dataProvider.RemoveParameters(False)
                dataProvider.AddParameter("@ProjectKey", projectKey, 0, 0)
                ' These flag values are fixed for every item: TranType 6, Unbilled 1, and
                ' BaseRollup, Approved and WriteOff all 0.
                dataProvider.AddParameter("@TranType", 6, 0, 0)
                dataProvider.AddParameter("@BaseRollup", 0, 0, 0)
                dataProvider.AddParameter("@Approved", 0, 0, 0)
                dataProvider.AddParameter("@Unbilled", 1, 0, 0)
                dataProvider.AddParameter("@WriteOff", 0, 0, 0)

                ' There is no Try block here, so a failing call propagates to the caller and skips
                ' the remaining items.
                dataProvider.ExecNonQuery(CommandType.StoredProcedure, "sptProjectRollupUpdate", True)
            Next

        End Sub

        ''' <summary>
        ''' Maps a procedure return code to display text.
        ''' </summary>
        Private Function getErrorMessage(ReturnCode As Long) As String

            ' Codes not listed below, such as -1 or any positive value, yield Nothing, so callers
            ' must handle a missing message.
            getErrorMessage = Nothing

            Select Case ReturnCode

                Case -25
                    getErrorMessage = "No client was found on the project"

                Case -5
                    '                         *create the invoice record itself
                    getErrorMessage = "The invoice record itself could not be created"

                Case -100
                    '* bogus return code is used by the bill at full fee version to stop the process and show an alert
                    '* do not set return code
                    getErrorMessage = "Some transactions have been billed"

                Case -101
                    '* bogus return code is used by the bill at full fee version to stop the process and show an alert
                    '* do not set return code
                    getErrorMessage = "Some transactions are on a billing worksheet"

                Case -1000
                    getErrorMessage = "A company is required on the project "


            End Select

        End Function


#End Region

    End Class

End Namespace
