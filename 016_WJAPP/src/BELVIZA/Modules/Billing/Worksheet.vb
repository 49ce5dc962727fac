' Server-side handlers for billing worksheet requests: generating a client invoice from a
' worksheet, deleting one or many worksheets, detaching a child worksheet from its master, listing
' invoice line formats, looking up a time entry's rate and fetching minimal project data. Each
' public function starts with initRequest, reads its arguments from parms, runs stored procedures
' or SQL through ds, puts results into data or errors, and returns the response. ds is one shared
' object, so each call clears parameters first with RemoveParameters. Invoice generation and bulk
' delete turn AutoCloseConnection off while they use a #tBilling temp table, so that table still
' exists for the calls that follow. Successful changes are recorded with flds.LogEvent and
' billingUpdatedRTN.
Option Explicit On

Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Billing
Partial Public Class Worksheet
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	''' <summary>
	''' Every database call in this class goes through this accessor.
	''' </summary>
	Private ReadOnly Property ds As GALTEVIO.Framework.DAL
	    Get
	        Return d
	    End Get
	End Property

#Region "===================================Billing Work Sheet Functions==================================="

	''' <summary>
	''' UseClient is 0, so a variable of this type that is never assigned holds UseClient.
	''' </summary>
	Private Enum MassChangeType
		LaborOnly = 1
		ExpenseOnly = 2
		UseClient = 0
	End Enum


#Region "Generate Invoice"

	''' <summary>
	''' Creates an invoice from the worksheet in parms("worksheet"), using the settings in
	''' parms("options"). If the AvalaraEnabled preference is on, it first checks tax addresses, and
	''' after billing it either clears or recalculates tax. When it succeeds, it returns the new
	''' invoice row in data("invoice").
	''' </summary>
	Public Function generateInvoice(request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim worksheetData As ASObject = parms("worksheet")
        Dim options As ASObject = parms("options")
        ' The status name is looked up even when no status change is requested. It is only used in
        ' the project event logged further down.
        Dim billingStatusName As String = flds.GetBillingStatusName(OverrideBlank(options("ProjectBillingStatusKey"), 0, ""))
        Dim billingStatusMessage As String = "Billing Status was changed To " & billingStatusName

        ' Any nonzero preference value turns on both the address check below and the tax steps
        ' that run after the invoice is created.
        Dim AvalaraEnabled As Long = OverrideBlank(flds.GetPreference(companyKey, "AvalaraEnabled"), 0, "")

        Dim billingKeys As New ArrayList()
        If AvalaraEnabled <> 0 Then
            ' When BillingMethod is 0, the keys to check come from sptBillingGetList. For any
            ' other method, only the worksheet's own BillingKey is checked.
            If worksheetData("BillingMethod") = 0 Then
                ds.RemoveParameters()
                ds.AddParameter("@BillingKey", worksheetData("BillingKey"))
                dt = ds.ExecuteDataTable("sptBillingGetList")
                For Each row As DataRow In dt.Rows
                    billingKeys.Add(OverrideBlank(row("BillingKey"), 0, ""))
                Next
            Else
                billingKeys.Add(worksheetData("BillingKey"))
            End If


            Dim billingKey As Integer
            For Each billingKey In billingKeys

                ' Every billing key must have both a from and a to address. The first key missing
                ' either one ends the request with error -701 (from) or -702 (to) against the
                ' project. This happens before anything is written, so no invoice exists yet.
                Dim projectAddress As ASObject = getAvalaraAddresses(billingKey)
                Dim FromAddress As ASObject = projectAddress("FromAddress")
                Dim ToAddress As ASObject = projectAddress("ToAddress")
                ' how can we validate this object, changed to 0
                If FromAddress Is Nothing OrElse FromAddress.Count = 0 Then
                    appendError("-701", "row", OverrideBlank(worksheetData("ProjectKey"), 0, ""), "projects")
                    Return setResponse()
                End If

                If ToAddress Is Nothing OrElse ToAddress.Count = 0 Then
                    appendError("-702", "row", OverrideBlank(worksheetData("ProjectKey"), 0, ""), "projects")
                    Return setResponse()
                End If

            Next
        End If

        'Create work table on the fly
        '-----------------------------------------------------
        ds.AutoCloseConnection = False

        ds.RemoveParameters()
        ' Local temp tables last only as long as their connection. With AutoCloseConnection off,
        ' #tBilling stays visible to the stored procedure calls that follow on the same
        ' connection.
        ds.ExecNonQuery(CommandType.Text, "CREATE TABLE #tBilling(BillingKey int NULL, " _
                        & "DisplayOrder int NULL, " _
                        & "BillingCount int NULL, " _
            & "CampaignSegmentKey INT NULL, " _
            & "SegmentDisplayOrder INT NULL, " _
            & "ProjectKey INT NULL, " _
            & "CampaignKey INT NULL)", True)
        '-----------------------------------------------------


        ds.RemoveParameters()
        ' Blank option values go through DBValue. CreateAsApproved defaults to 0 when blank.
        ds.AddParameter("@TopBillingKey", worksheetData("BillingKey"))
        ds.AddParameter("@UserKey", userKey)
        ds.AddParameter("@BillingStatusKey", DBValue(options("ProjectBillingStatusKey")))
        ds.AddParameter("@InvoiceDate", DBValue(options("InvoiceDate")))
        ds.AddParameter("@PostingDate", DBValue(options("PostingDate")))
        ds.AddParameter("@CreateAsApproved", OverrideBlank(options("CreateAsApproved"), 0, ""))
        ds.ExecNonQuery("spBillingInvoiceBill")

        ' The procedure's return value is the new invoice key. A negative value is an error code
        ' and is passed straight to appendError.
        Dim invoiceKey As Long = ds.ReturnValue
        If invoiceKey < 0 Then
            appendError(invoiceKey, "row")
        Else

            ' The invoice row is read back to decide the tax path. An advance bill (AdvanceBill =
            ' 1) gets no tax: its tax rows are deleted, tax is set to 0, and the amounts are
            ' recalculated. Any other invoice has its tax calculated by ClientInvoice.
            If AvalaraEnabled <> 0 Then
                Dim asoInvoice As ASObject = getASObjectFromDataRow(flds.GetInvoiceRow(invoiceKey), False)
                Dim advanceBill As Long = OverrideBlank(asoInvoice("AdvanceBill"), 0, "")
                If advanceBill = 1 Then
                    ds.RemoveParameters()
                    ds.AddParameter("@InvoiceKey", invoiceKey)
                    ds.ExecNonQuery("sptInvoiceTaxAvalaraDelete")
                    ds.RemoveParameters()
                    ds.AddParameter("@InvoiceKey", invoiceKey)
                    ds.AddParameter("@SalesTaxAmount", 0L)
                    ds.ExecNonQuery("sptInvoiceUpdateTaxAvalara")
                    ds.RemoveParameters()
                    ds.AddParameter("@InvoiceKey", invoiceKey)
                    ds.ExecNonQuery("sptInvoiceRecalcAmounts")
                Else
                    ' A new request object is built from the incoming one so that ClientInvoice
                    ' can be called in-process with its own parameters.
                    Dim arr As New GALTEVIO.Framework.RemoteObjectRequest(request)
                    Dim clientInvoice As New ClientInvoice
                    arr.addParam("invoiceKey", invoiceKey)
                    arr.addParam("newTransaction", True)
                    arr.addParam("deleteInvoice", True)

                    Dim objResp As ASObject = clientInvoice.calculateTaxesAvalara(arr)

                    ' If tax calculation reports errors, the new invoice is deleted here. Only the
                    ' message of the first error is returned to the caller.
                    If objResp.ContainsKey("errors") Then
                        ds.RemoveParameters()
                        ds.AddParameter("@InvoiceKey", invoiceKey)
                        ds.ExecNonQuery("sptInvoiceDelete")
                        appendError(objResp("errors")(0)("message"), "row")
                        Return setResponse()
                    End If
                End If


                ' Advance bills are applied after either tax path, but only when the tax
                ' preference is on.
                ds.RemoveParameters()
                ds.AddParameter("@TopBillingKey", worksheetData("BillingKey"))
                ds.AddParameter("@NewInvoiceKey", invoiceKey)
                ds.ExecNonQuery("spBillingApplyAdvanceBill")
            End If

            ds.AutoCloseConnection = True


            Dim projectKey As Long = 0
            ' A status change is logged only when a status key above 0 was sent and the worksheet
            ' has a project. For example, status key 4 on project 120 logs one event on project
            ' 120.
            If OverrideBlank(options("ProjectBillingStatusKey"), 0, "") > 0 Then

                projectKey = OverrideBlank(worksheetData("ProjectKey"), 0, "")

                If projectKey > 0 Then
                    Dim row As DataRow = flds.GetProjectRow(projectKey)

                    flds.LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Status Changed", projectKey, billingStatusMessage, OverrideBlank(row("ProjectNumber"), ""), "", 0L)
                End If
            End If

            ' The invoice is read again after the tax updates, so the returned row shows the
            ' recalculated amounts.
            Dim invoiceRow As DataRow = flds.GetInvoiceRow(invoiceKey)

            If invoiceRow IsNot Nothing Then
                ' Events are logged only for an invoice that belongs to the caller's company.
                If OverrideBlank(invoiceRow("CompanyKey"), 0, "") = companyKey Then
                    ' A campaign invoice gets one event with project 0. Then each distinct project
                    ' on its lines gets its own event. billingUpdatedRTN runs after every event,
                    ' so a campaign invoice with lines on three projects triggers four
                    ' notifications.
                    If OverrideNull(invoiceRow("CampaignKey"), 0) > 0 Then
                        flds.LogEvent(userKey,
                            "Client Invoice",
                            invoiceRow("InvoiceKey"),
                            "Generated",
                            0L,
                            "Client Invoice " & OverrideNull(invoiceRow("InvoiceNumber")) & " was generated",
                            OverrideNull(invoiceRow("InvoiceNumber"), "Worksheet " & worksheetData("BillingID")),
                            "",
                            OverrideNull(invoiceRow("CampaignKey"), 0))

                        Me.billingUpdatedRTN(invoiceRow("InvoiceKey"), RTNUpdateEntity.Invoice, False)
                    End If

                    ds.RemoveParameters()
                    ds.AddParameter("@invoiceKey", invoiceKey)
                    ' DISTINCT and the null filter give exactly one row per project that appears
                    ' on the invoice lines.
                    Dim sqlProject As String = "select distinct ProjectKey from tInvoiceLine (nolock) where InvoiceKey = @invoiceKey And ProjectKey Is Not null"
                    Dim dtProjects As DataTable = ds.ExecuteDataTable(CommandType.Text, sqlProject)

                    For Each dtr As DataRow In dtProjects.Rows
                        Dim thisProjectKey As Long = dtr("ProjectKey")

                        flds.LogEvent(userKey,
                                      "Client Invoice",
                                      invoiceRow("InvoiceKey"),
                                      "Generated",
                                      OverrideNull(thisProjectKey, 0),
                                      "Client Invoice " & OverrideNull(invoiceRow("InvoiceNumber")) & " was generated",
                                      OverrideNull(invoiceRow("InvoiceNumber"), "Worksheet " & worksheetData("BillingID")),
                                      "",
                                      0L)

                        Me.billingUpdatedRTN(invoiceRow("InvoiceKey"), RTNUpdateEntity.Invoice, False)
                    Next
                End If


                ' The invoice is added to the response whenever the row is found, whether or not
                ' it passed the company check above.
                data.Add("invoice", getASObjectFromDataRow(invoiceRow, False))

            End If
        End If


        Return setResponse()

    End Function

#End Region

    ''' <summary>
    ''' Deletes a single worksheet by key, after checking access. billingID, projectKey and
    ''' campaignKey are used only for the log entry.
    ''' </summary>
    Public Function deleteWorksheet(request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        ' A blank or missing key becomes 0.
        Dim billingKey As Long = OverrideBlank(parms("billingKey"), 0, "")
        Dim billingID As String = OverrideBlank(parms("billingID"))
        Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0, "")
        Dim campaignKey As Long = OverrideBlank(parms("campaignKey"), 0, "")

        If Not checkAccess("tBilling", billingKey, "", True, False, False, "") Then
            Return setResponseAccessDenied()
        End If

        ds.RemoveParameters()
        ds.AddParameter("@BillingKey", billingKey)
        ds.ExecNonQuery("sptBillingDelete")

        ' A negative result from sptBillingDelete is shifted down by 200 before it is reported.
        ' For example, -2 is reported as -202.
        If ds.ReturnValue < 0 Then
            appendError(ds.ReturnValue - 200, "row")
        Else

            flds.LogEvent(userKey, "Billing Worksheet", billingKey, "Deleted", projectKey, "Billing Worksheet " & billingID & " was deleted.", "ID " & billingID, "", campaignKey)
            Me.billingUpdatedRTN(billingKey, RTNUpdateEntity.Worksheet, True)

        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Detaches the worksheet in parms("selectedWorksheet") from its master worksheet and logs the
    ''' removal against the worksheet's project.
    ''' </summary>
    Public Function removeChildWorksheet(request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim selected As Object = parms("selectedWorksheet")
        Dim billingKey As Long = OverrideBlank(selected("BillingKey"), 0, "")
        Dim billingID As String = OverrideBlank(selected("BillingID"))

        If Not checkAccess("tBilling", billingKey, "", True, False, False, "") Then
            Return setResponseAccessDenied()
        End If

        Dim projectKey As Long
        ' A key of 0 passes the access check above but changes nothing. The response comes back
        ' with no error.
        If billingKey > 0 Then
            ds.RemoveParameters()
            ds.AddParameter("@BillingKey", billingKey)
            ds.AddParameter("@UserKey", userKey)
            ds.ExecNonQuery("sptBillingRemoveChild")

            ' The project key is read after the detach, only so it can be attached to the event. A
            ' null value becomes 0.
            ds.RemoveParameters()
            ds.AddParameter("@BillingKey", billingKey)
            Dim sql As String = "SELECT ProjectKey from tBilling where BillingKey = @BillingKey"


            projectKey = OverrideNull(ds.ExecScalar(CommandType.Text, sql), 0)

            flds.LogEvent(userKey, "Billing Worksheet", billingKey, "Removed", projectKey, "Billing Worksheet " & billingID & " was removed from its Master.", "ID " & billingID, "", 0L)
            Me.billingUpdatedRTN(billingKey, RTNUpdateEntity.Worksheet, True)
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Deletes a batch of worksheets given as a comma-separated key string, for example "12,15,18".
    ''' It returns one result row per key in data("billing"), each with an ErrorMessage.
    ''' </summary>
    Public Function deleteWorksheets(request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim billingKeys As String = parms("billingKeys")


        ' An empty string returns the response directly, with a message in data("error") rather
        ' than an appended error.
        If billingKeys.Length = 0 Then
            data("error") = "No Worksheets have been selected"
            Return response
        End If

        Dim asbillingKeys As String() = billingKeys.Split(","C)

        ' Every key is checked before anything is deleted. A single denied key rejects the whole
        ' batch.
        For Each keyToCheck As String In asbillingKeys
            If Not checkAccess("tBilling", keyToCheck, "", True, False, False, "") Then
                Return setResponseAccessDenied()
            End If
        Next

        ' The connection must stay open so that the inserts, the procedure and the result query
        ' all see the same #tBilling.
        ds.AutoCloseConnection = False

        ds.RemoveParameters()

        Try
            ' Creating the table fails if it already exists on this connection, and that error is
            ' swallowed. The truncate below then clears any rows left in it, so only this batch's
            ' keys are present.
            ds.ExecNonQuery(CommandType.Text, "CREATE TABLE #tBilling (BillingKey int null, BillingID int null, ParentWorksheet int null, ErrorNum int null)", True)
        Catch
        End Try
        Try
            ds.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tBilling", True)
        Catch
        End Try

        Dim aBillingKeys() As String = Split(billingKeys, ",")
        For Each billingKey As String In aBillingKeys
            ' CLng converts each key before it goes into the SQL text. A key that is not numeric
            ' throws instead of reaching the query.
            ds.ExecNonQuery(CommandType.Text, "INSERT #tBilling (BillingKey) VALUES (" & CLng(billingKey) & ")", True)
        Next

        ' RemoveParameters was called before the inserts, so @CompanyKey is the only parameter
        ' sptBillingDeleteMultiple receives.
        ds.AddParameter("@CompanyKey", companyKey)
        ds.ExecNonQuery("sptBillingDeleteMultiple")

        ' ErrorNum becomes a message: 1 means deleted, -1 means a master with children, -2 means
        ' already billed, -4 means the project is closed. Any other value, including null, gives
        ' the generic failure text.
        Dim sql As String = "SELECT * "
        sql += " ,CASE "
        sql += " WHEN ErrorNum = 1 THEN 'Successfully deleted.' "
        sql += " WHEN ErrorNum = -1 THEN 'The master worksheet could not be deleted because it contains other worksheets.' "
        sql += " WHEN ErrorNum = -2 THEN 'The worksheet could not be deleted because it has been billed.' "
        sql += " WHEN ErrorNum = -4 THEN 'The worksheet could not be deleted because the project has been closed.' "
        sql += " ELSE 'The worksheet could not be deleted' "
        sql += " END AS ErrorMessage "
        sql += " FROM #tBilling ORDER BY BillingID "

        ds.RemoveParameters()
        Dim dt As DataTable = ds.ExecuteDataTable(CommandType.Text, sql)
        data.Add("billing", dt)

        Try
            ' Dropping the table frees it on the pooled connection. A failure here is ignored.
            ds.ExecNonQuery(CommandType.Text, "DROP TABLE #tBilling", True)
        Catch
        End Try

        ds.AutoCloseConnection = True

        'Reset Open Items
        Dim bt As New BillingToday
        ' Deleting worksheets changes these three open-item lists, so their cached results are
        ' expired.
        bt.expireCache(bt.getProcessString(BillingToday.OpenItemQuery.BillingWorksheetsInReview))
        bt.expireCache(bt.getProcessString(BillingToday.OpenItemQuery.BillingWorksheetsToApprove))
        bt.expireCache(bt.getProcessString(BillingToday.OpenItemQuery.ReadyToCreateInvoices))
        ' Key 0 sends one general worksheet notification instead of one for each deleted
        ' worksheet.
        Me.billingUpdatedRTN(0, RTNUpdateEntity.Worksheet, False)
        setEndTime()
        ' The response is returned after setEndTime rather than through setResponse.
        Return response
    End Function

    'Agency Properties

    Public Function loadLineFormats(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        data.Add("lineFormats", getLineFormat)
        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds the line-format choices as key and label pairs. The labels depend on whether a layout
    ''' is chosen, whether the worksheet has a parent, and whether billing titles are on. For
    ''' example, layoutKey 5, parentWorksheet 0, defaultARLineFormat 3 and no titles give keys 0, 1,
    ''' 9, 8, 2, 14 and 3, in that order.
    ''' </summary>
    Private Function getLineFormat() As Array

        Dim lineFormat As New ArrayList
        ' With a layout, billing item alone (key 3) is offered only when 3 is already the default,
        ' and it is labelled Legacy.
        If OverrideBlank(parms("layoutKey"), 0, "") > 0 Then
            If OverrideBlank(parms("parentWorksheet"), 0, "") = 0 Then
                setLineFormat(lineFormat, 0, "Invoice")
            Else
                setLineFormat(lineFormat, 0, "Project")
            End If
            setLineFormat(lineFormat, 1, "Project and Task")
            setLineFormat(lineFormat, 9, "Billing Item and Item")
            setLineFormat(lineFormat, 8, "Project then Billing Item and Item")
            setLineFormat(lineFormat, 2, "Project and Service")
            setLineFormat(lineFormat, 14, "Project and Service/Item")
            If OverrideBlank(parms("defaultARLineFormat"), 0, "") = 3 Then
                setLineFormat(lineFormat, 3, "Project and Billing Item (Legacy)")
            End If
        Else
            ' Without a layout, keys 0 to 3 and 14 get labels that start with Project when the
            ' worksheet has a parent, because its lines are then grouped by project first.
            If OverrideBlank(parms("parentWorksheet"), 0, "") = 0 Then
                setLineFormat(lineFormat, 0, "Invoice")
                setLineFormat(lineFormat, 1, "Task")
                setLineFormat(lineFormat, 2, "Service")
                setLineFormat(lineFormat, 14, "Service/Item")
                setLineFormat(lineFormat, 3, "Billing Item")
                setLineFormat(lineFormat, 9, "Billing Item and Item")
                setLineFormat(lineFormat, 8, "Project then Billing Item and Item")
            Else
                setLineFormat(lineFormat, 0, "Project")
                setLineFormat(lineFormat, 1, "Project and Task")
                setLineFormat(lineFormat, 2, "Project and Service")
                setLineFormat(lineFormat, 14, "Project and Service/Item")
                setLineFormat(lineFormat, 3, "Project and Billing Item")
                setLineFormat(lineFormat, 8, "Project then Billing Item and Item")
            End If
        End If

        'handle billing titles if exists
        If OverrideBlank(permissions.Pref("UseBillingTitles"), False, "") Then
            If OverrideBlank(parms("parentWorksheet"), 0, "") = 0 Then
                setLineFormat(lineFormat, 11, "Title")
                setLineFormat(lineFormat, 12, "Title and Service")
                setLineFormat(lineFormat, 13, "Service and Title")
            Else
                setLineFormat(lineFormat, 11, "Project and Title")
                setLineFormat(lineFormat, 12, "Project then Title and Service")
                setLineFormat(lineFormat, 13, "Project then Service and Title")
            End If
        End If

        Return lineFormat.ToArray

    End Function


    Public Enum RTNUpdateEntity
        Worksheet = 1
        Invoice = 2
    End Enum

    ''' <summary>
    ''' Each entry stores the same key and label twice, under the full names and under the short
    ''' names k and l.
    ''' </summary>
    Private Sub setLineFormat(ByRef lineFormat As ArrayList, key As Long, value As String)
        Dim ao As New ASObject
        ao.Add("LineFormatKey", key)
        ao.Add("k", key)
        ao.Add("LineFormatDesc", value)
        ao.Add("l", value)
        lineFormat.Add(ao)
    End Sub

    ''' <summary>
    ''' Maps a worksheet status number to its display name. Status 5 is shown as Billed only when an
    ''' invoice key above 0 is given. Any value outside 1 to 5 returns an empty string.
    ''' </summary>
    Private Function getStatusName(status As Byte, Optional ByVal invoiceKey As Long = 0) As String

        Dim name As String = ""
        Select Case status
            Case 1 : name = "In Review"
            Case 2 : name = "Sent for Approval"
            Case 3 : name = "Rejected"
            Case 4 : name = "Approved"
            Case 5 : If invoiceKey > 0 Then name = "Billed" Else name = "Marked as Billed, no Invoice"
        End Select

        Return name

    End Function


#End Region

#Region "Edit Time Get Rates"

    ''' <summary>
    ''' Returns the hourly rate for a time entry being edited. The user and task come from the
    ''' stored time record; the project, service and rate level come from the client.
    ''' </summary>
    Public Function getNewRate(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim tran As ASObject = parms("transaction")
        Dim timeKey As String = OverrideBlank(tran("TranKey"), "")

        Dim billingKey As Long = OverrideBlank(tran("BillingKey"), 0, "")
        Dim projectKey As Long = OverrideBlank(tran("ProjectKey"), 0, "")
        Dim userRateLevel As Integer = OverrideBlank(tran("RateLevel"), 0, "")
        Dim userKeyForRate As Long
        Dim serviceKey As Long = OverrideBlank(tran("ItemKey"), 0, "")
        Dim taskKey As Long

        ds.RemoveParameters()
        ds.AddParameter("@TimeKey", timeKey)
        ds.AddParameter("@BillingKey", billingKey)
        ' If no time record is found, the user and task keys stay 0 and the rate is looked up with
        ' those zeros.
        Dim row As DataRow = ds.ExecuteDataRow("spBillingEditTimeGet")
        If ds.Populated Then
            userKeyForRate = OverrideNull(row("UserKey"), 0)
            taskKey = OverrideNull(row("TaskKey"), 0)
        End If

        ds.RemoveParameters()
        ds.AddParameter("@UserKey", userKeyForRate)
        ds.AddParameter("@ProjectKey", projectKey)
        ds.AddParameter("@TaskKey", DBValue(taskKey, 0))
        ds.AddParameter("@ServiceKey", DBValue(serviceKey, 0))
        ds.AddParameter("@RateLevel", userRateLevel)
        ' The rate comes back through a money output parameter. A null output is returned as 0.0.
        ds.AddParameter("@oHourlyRate", SqlDbType.Money, ParameterDirection.Output)
        ds.ExecNonQuery("sptTimeGetRate")
        Dim newRate As Double = OverrideNull(ds.GetParameterValue("@oHourlyRate"), 0.0, 3)

        data.Add("Rate", newRate)
        Return setResponse()

    End Function


#End Region

#Region "Credit Application"

    ''' <summary>
    ''' Reads this user's saved UnappliedAdvancesFromClient choice for the worksheet editor. It
    ''' returns 0 when no session row exists or its value is null.
    ''' </summary>
    Private Function getUnappliedAdvanceOption() As Long

        ds.RemoveParameters()

        'Get UnappliedAdvancesFromClient session var for this user, if any
        Dim sql As String = "select Value from tAppSession (nolock)  "
        sql += " where Entity = 'user' and GroupID = 'editBillingWorksheet' and SessionID = 'UnappliedAdvancesFromClient' "
        ' userKey is a number, so it is joined directly into the SQL text.
        sql += " and EntityKey = " & userKey

        Dim row As DataRow = ds.ExecuteDataRow(CommandType.Text, sql)


        If ds.Populated Then
            Return OverrideNull(row("Value"), 0)
        Else
            Return 0
        End If
    End Function

#End Region

    ''' <summary>
    ''' Returns the minimal project record for parms("ProjectKey") in data("project"). A blank key
    ''' is sent as 0.
    ''' </summary>
    Public Function getProjectData(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0, "")
        ds.RemoveParameters()
        ds.AddParameter("@ProjectKey", projectKey)
        Dim project As ASObject = ds.ExecuteASObject("sptProjectGetMinimal")

        data.Add("project", project)

        Return setResponse()
    End Function

End Class
End Namespace
