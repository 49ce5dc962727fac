' Saves an opportunity (lead) from a remoting request, and may also close or reopen the project
' linked to it. updateOpportunity first checks access and rights, then writes the lead through
' sptLeadUpdate. Next it records event-log entries for creation or for status and stage changes,
' and sends a new-opportunity notification. When the request names a project, it loads that
' project and can mark its transactions billed, close its open purchase orders, set it closed, or
' reopen it and apply an active status. The lead row is read before the update so that old and new
' values can be compared, and the project row is read before any project change so that its prior
' closed flag is known.
Imports System.Data.SqlClient
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.DB
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.Modules.CM
Partial Public Class Opportunity
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

#Region "Leads"

    ''' <summary>
    ''' Works on the "opportunity" object inside the request parameters and returns the shared
    ''' response object. The lead is always written before any project work, so a failure or early
    ''' return in the project section leaves the lead saved. A new lead's key and its LeadID are
    ''' passed back through data.
    ''' </summary>
    Public Function updateOpportunity(ByVal request As ASObject) As ASObject
        Dim LeadStatusKey As Long

        ' initRequest fills the request state used below, such as parms, userKey and companyKey;
        ' when it fails, the response it already built is returned unchanged.
        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim userSession As New DBSession
        userSession.Load("user", userKey)

        '3. create or update the project and lead rows.
        Dim oppParms As ASObject = parms("opportunity")
        ' CloseStatus and OpenStatus decide which project branch runs later; a missing or blank
        ' flag counts as False, so neither branch runs unless the caller sets it.
        Dim CloseStatus As Boolean = OverrideBlank(oppParms("CloseStatus"), False)
        Dim OpenStatus As Boolean = OverrideBlank(oppParms("OpenStatus"), False)
        LeadStatusKey = OverrideBlank(oppParms("LeadStageKey"), 0, "")
        Dim drLead As DataRow = Nothing
        ' Despite its name, this local holds the ProjectKey field, meaning the project linked to
        ' the opportunity. Every later check and statement that uses LeadKey acts on the tProject
        ' row of that key, not on tLead. A blank value gives 0, which skips the project section
        ' entirely.
        Dim LeadKey As Long = OverrideBlank(oppParms("ProjectKey"), 0, "")

        'Permission check if we are in adding mode
        If Not checkAccess("tLead", OverrideNull(oppParms("LeadKey"), 0)) Then Return setResponseAccessDenied()
        ' For a brand-new opportunity, LeadKey in the request is 0 and tLead is checked with key
        ' 0. When no project is linked, the project check is skipped, so only the addOpp right
        ' below stands between the caller and a new lead.
        If LeadKey > 0 AndAlso Not checkAccess("tProject", LeadKey) Then Return setResponseAccessDenied()
        ' A lead key of 0 means insert mode, which needs the addOpp right in addition to the
        ' access checks above.
        If oppParms("LeadKey") = 0 Then
            If Not hasRight("addOpp") Then Return setResponseAccessDenied()
        Else
        End If

        ' The existing lead row is read before sptLeadUpdate runs, so drLead keeps the old status
        ' and stage that the event-log comparisons below need. Reading it after the update would
        ' make the values match and suppress those log entries. For new leads it stays Nothing and
        ' is never touched.
        If OverrideNull(oppParms("LeadKey"), 0) > 0 Then
            drLead = GetLeadRow(OverrideNull(oppParms("LeadKey"), 0))
        End If

        'Update tLead
        dba.RemoveParameters()

        ' A LeadKey of 0 (missing or null) asks sptLeadUpdate to insert; any other value updates
        ' that lead. The procedure's return value is read back as the lead key.
        dba.AddParameter("@LeadKey", OverrideNull(oppParms("LeadKey"), 0))
        dba.AddParameter("@CompanyKey", companyKey)
        dba.AddParameter("@Subject", DBValue(oppParms("Subject")))
        dba.AddParameter("@ContactCompanyKey", DBValue(oppParms("ContactCompanyKey"), 0L))
        dba.AddParameter("@ContactKey", DBValue(oppParms("ContactKey"), 0L))
        dba.AddParameter("@AccountManagerKey", DBValue(oppParms("AccountManagerKey"), 0L))
        dba.AddParameter("@ProjectTypeKey", DBValue(oppParms("ProjectTypeKey"), 0L))
        dba.AddParameter("@Competitors", DBValue(oppParms("Competitors")))
        dba.AddParameter("@LeadStatusKey", DBValue(oppParms("LeadStatusKey"), 0L))
        dba.AddParameter("@LeadStageKey", DBValue(oppParms("LeadStageKey"), 0L))
        dba.AddParameter("@LeadOutcomeKey", DBValue(oppParms("LeadOutcomeKey"), 0L))
        dba.AddParameter("@CurrentStatus", DBValue(oppParms("CurrentStatus")))
        dba.AddParameter("@OutcomeComment", DBValue(oppParms("OutcomeComment")))
        ' Numeric fields pass through OverrideBlank with a default of 0 (or 0.0 for money and
        ' percentages), so a blank entry from the client is saved as zero rather than as an empty
        ' string.
        dba.AddParameter("@Probability", SqlDbType.Int, OverrideBlank(oppParms("Probability"), 0, ""))
        dba.AddParameter("@SaleAmount", SqlDbType.Money, OverrideBlank(oppParms("SaleAmount"), 0.0, "", 2))
        dba.AddParameter("@OutsideCostsGross", SqlDbType.Money, OverrideBlank(oppParms("OutsideCostsGross"), 0.0, "", 2))
        dba.AddParameter("@MediaGross", SqlDbType.Money, OverrideBlank(oppParms("MediaGross"), 0.0, "", 2))
        dba.AddParameterDec("@OutsideCostsPerc", OverrideBlank(oppParms("OutsideCostsPerc"), 0.0, "", 2))
        dba.AddParameterDec("@MediaPerc", OverrideBlank(oppParms("MediaPerc"), 0.0, "", 2))
        ' The VALLELOR field is handled like the other money amounts: a blank value becomes 0.0.
        dba.AddParameter("@VALLELOR", SqlDbType.Money, OverrideBlank(oppParms("VALLELOR"), 0.0, "", 2))
        ' Unlike the money fields above, SubAmount, Margin, Bid and BidDate go through DBValue
        ' only, with no blank-to-zero default.
        dba.AddParameter("@SubAmount", SqlDbType.Money, DBValue(oppParms("SubAmount")))
        dba.AddParameter("@Margin", DBValue(oppParms("Margin")))
        dba.AddParameter("@Bid", DBValue(oppParms("Bid")))
        dba.AddParameter("@BidDate", DBValue(oppParms("BidDate")))
        dba.AddParameter("@StartDate", SqlDbType.SmallDateTime, DBValue(oppParms("StartDate")))
        dba.AddParameter("@EstCloseDate", SqlDbType.SmallDateTime, DBValue(oppParms("EstCloseDate")))
        dba.AddParameter("@ActualCloseDate", SqlDbType.SmallDateTime, DBValue(oppParms("ActualCloseDate")))
        dba.AddParameter("@Comments", DBValue(oppParms("Comments")))
        dba.AddParameter("@WWPCurrentLevel", DBValue(oppParms("WWPCurrentLevel")))
        dba.AddParameter("@WWPNeedSupply", DBValue(oppParms("WWPNeedSupply")))
        dba.AddParameter("@WWPNeedSupplyComment", SqlDbType.Text, DBValue(oppParms("WWPNeedSupplyComment")))
        dba.AddParameter("@WWPTimeline", DBValue(oppParms("WWPTimeline")))
        dba.AddParameter("@WWPTimelineComment", SqlDbType.Text, DBValue(oppParms("WWPTimelineComment")))
        dba.AddParameter("@WWPDecisionMakers", DBValue(oppParms("WWPDecisionMakers")))
        dba.AddParameter("@WWPDecisionMakersComment", SqlDbType.Text, DBValue(oppParms("WWPDecisionMakersComment")))
        dba.AddParameter("@WWPBudget", DBValue(oppParms("WWPBudget")))
        dba.AddParameter("@WWPBudgetComment", SqlDbType.Text, DBValue(oppParms("WWPBudgetComment")))
        dba.AddParameter("@UpdatedByKey", userKey)
        dba.AddParameter("@CMFolderKey", DBValue(oppParms("CMFolderKey"), 0L))
        ' DateConverted uses DBDateValue rather than DBValue, while the other dates above use
        ' DBValue with a SmallDateTime type.
        dba.AddParameter("@DateConverted", SqlDbType.SmallDateTime, DBDateValue(oppParms("DateConverted")))
        ' A blank EstimateType defaults to 1, not 0; the other integer options here default to 0.
        dba.AddParameter("@EstimateType", OverrideBlank(oppParms("EstimateType"), 1, ""))
        dba.AddParameter("@TemplateProjectKey", DBValue(OverrideBlank(oppParms("TemplateProjectKey"), 0, ""), 0L))
        dba.AddParameter("@MultipleSegments", OverrideBlank(oppParms("MultipleSegments"), 0, ""))
        dba.AddParameter("@LayoutKey", DBValue(OverrideBlank(oppParms("LayoutKey"), 0, ""), 0L))
        dba.AddParameter("@ConvertEntity", DBValue(OverrideBlank(oppParms("ConvertEntity"))))
        dba.AddParameter("@ConvertEntityKey", DBValue(OverrideBlank(oppParms("ConvertEntityKey"), 0, ""), 0L))
        dba.AddParameter("@GLCompanyKey", DBValue(OverrideBlank(oppParms("GLCompanyKey"), 0, ""), 0L))
        dba.AddParameter("@Labor", SqlDbType.Money, OverrideBlank(oppParms("Labor"), 0.0, "", 2))
        dba.AddParameter("@Months", OverrideBlank(oppParms("Months"), 0, ""))
        dba.AddParameter("@SpreadExpense", OverrideBlank(oppParms("SpreadExpense"), 0, ""))
        dba.AddParameter("@ClientDivisionKey", SqlDbType.Int, DBValue(OverrideBlank(oppParms("ClientDivisionKey"), 0, ""), 0L))
        dba.AddParameter("@ClientProductKey", SqlDbType.Int, DBValue(OverrideBlank(oppParms("ClientProductKey"), 0, ""), 0L))
        ' The key that sptLeadUpdate returns goes into data("LeadKey"). For an insert this is the
        ' new lead's key, and every later step that needs the lead uses it.
        dba.ExecNonQuery("sptLeadUpdate")
        data("LeadKey") = dba.ReturnValue

        ' The request's original LeadKey, not the returned one, decides whether this was a
        ' creation; data("LeadKey") is non-zero in both cases.
        If OverrideNull(oppParms("LeadKey"), 0) = 0 Then
            LogEvent(userKey, "Opportunity", data("LeadKey"), "Created", 0, "Opportunity Subject: " & OverrideBlank(oppParms("Subject")) & " was created", OverrideBlank(oppParms("CompanyName")))
            ' The notification and the LeadID lookup both rely on the key just returned by
            ' sptLeadUpdate, so they must come after the update.
            Notifications.notifyNewOpportunity(companyKey, userKey, userEmail, data("LeadKey"))
            ' The lead row is reloaded after the insert so that the LeadID assigned to the new row
            ' can be returned alongside its key.
            Dim drNewLead As DataRow = GetLeadRow(OverrideNull(data("LeadKey"), 0))
            data("LeadID") = drNewLead("LeadID")
        Else
            ' Generate an event log that the lead status changed
            If Not OverrideBlank(drLead("LeadStatusKey"), 0, "") = OverrideBlank(oppParms("LeadStatusKey"), 0, "") Then
                LogEvent(userKey, "Opportunity", data("LeadKey"), "Status Changed", 0, "Opportunity Subject: " & OverrideBlank(oppParms("Subject")) & " status was changed to " & GetLeadStatusName(OverrideBlank(oppParms("LeadStatusKey"), 0, "")) & " from " & OverrideBlank(drLead("LeadStatusName")), OverrideBlank(oppParms("CompanyName")))
            End If

            ' Generate an event log that the lead stage changed
            If Not OverrideBlank(drLead("LeadStageKey"), 0, "") = OverrideBlank(oppParms("LeadStageKey"), 0, "") Then
                LogEvent(userKey, "Opportunity", data("LeadKey"), "Stage Changed", 0, "Opportunity Subject: " & OverrideBlank(oppParms("Subject")) & " stage was changed to " & OverrideBlank(oppParms("LeadStageName"), "") & " from " & OverrideBlank(drLead("LeadStageName")), OverrideBlank(oppParms("CompanyName")))
            End If

        End If


        ' The project section runs only when the request linked a project (ProjectKey > 0), and
        ' only after the lead has been saved and logged.
        If LeadKey > 0 Then
            'Update the linked project when the opportunity closes or reopens it
            Dim oProject As New ASObject
            ' PreviousValue first holds the purchase-order query text in the close branch. In the
            ' open branch it is reset and then holds the SET clause fragment.
            Dim PreviousValue As String = ""
            ' The Rights object is built only to supply the user's full name for the reopen log
            ' entry.
            Dim rights As New Rights(userKey)
            dba.RemoveParameters()

            dba.AddParameter("@ProjectKey", LeadKey)
            dt = dba.ExecuteDataTable("spProjectLoadProject")
            ' If the project cannot be loaded, the method returns here with the lead already
            ' saved, and no close or reopen work is done.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return setResponse()
            oProject = getASObjectFromDataRow(dt.Rows(0))
            ' The closed flag is captured from the row as loaded, before the close branch runs.
            ' The reopen branch therefore sees the state from before this request: on a project
            ' that was open, setting both flags leaves the close from the branch below in place.
            Dim PriorClosed As Int16 = OverrideNull(oProject("Closed"), 0)

            If CloseStatus = True Then
                'Save transaction mark bill
                If IsDate(oppParms("MarkAsBilledDate")) Then     'Mark all transactions as billed
                    dba.RemoveParameters()
                    dba.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                    dba.AddParameter("@ProjectKey", SqlDbType.Int, 16, LeadKey)
                    dba.AddParameter("@BillDate", SqlDbType.SmallDateTime, 16, oppParms("MarkAsBilledDate"))
                    dba.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                    dba.AddParameter("@UserName", SqlDbType.NVarChar, 512, GetUserName(userKey))
                    dba.ExecNonQuery("spMarkProjectAsBilled")
                End If
                'close POs
                PreviousValue = "Select DISTINCT(PurchaseOrderKey) from tPurchaseOrderDetail (nolock) Where ProjectKey = " & LeadKey & " and (InvoiceLineKey is null or InvoiceLineKey > 0) and Closed = 0 "
                Dim dtPO As DataTable
                dtPO = dba.ExecuteDataTable(CommandType.Text, PreviousValue)
                ' Each purchase order is closed with a separate sptPurchaseOrderClose call on
                ' freshly built parameters. The VoucherKey output is requested but not read.
                For Each dr In dtPO.Rows
                    dba.RemoveParameters()
                    dba.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, dr("PurchaseOrderKey"))
                    dba.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                    dba.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
                    dba.ExecNonQuery("sptPurchaseOrderClose")
                Next
                'Update the project record
                dba.RemoveParameters()
                ' sptProjectUpdateSetup receives the full project setup. Every value is copied
                ' from the row loaded by spProjectLoadProject, so the project's settings are sent
                ' back as they were stored, apart from the fields set from the request.
                dba.AddParameter("@ProjectKey", SqlDbType.Int, LeadKey)
                dba.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                dba.AddParameter("@ProjectName", oProject("ProjectName"))
                dba.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, oProject("ProjectNumber"))
                dba.AddParameter("@ProjectTypeKey", SqlDbType.Int, DBValue(OverrideBlank(oProject("ProjectTypeKey"), 0, ""), 0L))
                dba.AddParameter("@ClientDivisionKey", SqlDbType.Int, DBValue(OverrideBlank(oProject("ClientDivisionKey"), 0, ""), 0L))
                dba.AddParameter("@ClientProductKey", SqlDbType.Int, DBValue(OverrideBlank(oProject("ClientProductKey"), 0, ""), 0L))
                dba.AddParameter("@ClientKey", SqlDbType.Int, DBValue(oProject("ClientKey"), 0L))
                dba.AddParameter("@CampaignKey", SqlDbType.Int, DBValue(OverrideBlank(oProject("CampaignKey"), 0, ""), 0L))
                dba.AddParameter("@ClientProjectNumber", SqlDbType.VarChar, 200, DBValue(OverrideBlank(oProject("ClientProjectNumber"))))
                dba.AddParameter("@RequestKey", SqlDbType.Int, DBValue(OverrideBlank(oProject("RequestKey"), 0, ""), 0L))
                dba.AddParameter("@BillingContact", SqlDbType.Int, DBValue(OverrideBlank(oProject("BillingContact"), 0, ""), 0L))
                dba.AddParameter("@CustomFieldKey", SqlDbType.Int, OverrideBlank(oProject("CustomFieldKey"), 0, ""))
                dba.AddParameter("@OfficeKey", SqlDbType.Int, DBValue(oProject("OfficeKey"), 0L))
                dba.AddParameter("@GLCompanyKey", SqlDbType.Int, DBValue(OverrideBlank(oProject("GLCompanyKey"), 0, ""), 0L))
                dba.AddParameter("@GLCompanySource", SqlDbType.Int, OverrideBlank(oProject("GLCompanySource"), 0, ""))
                dba.AddParameter("@ClassKey", SqlDbType.Int, DBValue(OverrideBlank(oProject("ClassKey"), 0, ""), 0L))
                dba.AddParameter("@AccountManager", SqlDbType.Int, DBValue(OverrideBlank(oProject("AccountManager"), 0, ""), 0L))
                dba.AddParameter("@ProjectManager", SqlDbType.Int, DBValue(OverrideBlank(oProject("ProjectManager"), 0, ""), 0L))
                ' Closed is forced to 1, and ProjectStatusKey comes from the request's
                ' ProjectStatusKey rather than from the loaded project; these are the only fields
                ' taken from the request here.
                dba.AddParameter("@Closed", 1)
                dba.AddParameter("@ProjectStatusKey", SqlDbType.Int, oppParms("ProjectStatusKey"))
                dba.AddParameter("@ProjectBillingStatusKey", SqlDbType.Int, 10, DBValue(OverrideBlank(oProject("ProjectBillingStatusKey"), 0, ""), 0L))
                dba.AddParameter("@StatusNotes", DBValue(OverrideBlank(oProject("StatusNotes"))))
                dba.AddParameter("@DetailedNotes", DBValue(OverrideBlank(oProject("DetailedNotes"))))
                dba.AddParameter("@ClientNotes", DBValue(OverrideBlank(oProject("ClientNotes"))))
                dba.AddParameter("@Description", DBValue(OverrideBlank(oProject("Description"))))
                dba.AddParameter("@ImageFolderKey", SqlDbType.Int, DBValue(OverrideBlank(oProject("ImageFolderKey"), 0, ""), 0L))
                dba.AddParameter("@KeyPeople1", SqlDbType.Int, DBValue(OverrideBlank(oProject("KeyPeople1"), 0, ""), 0L))
                dba.AddParameter("@KeyPeople2", SqlDbType.Int, DBValue(OverrideBlank(oProject("KeyPeople2"), 0, ""), 0L))
                dba.AddParameter("@KeyPeople3", SqlDbType.Int, DBValue(OverrideBlank(oProject("KeyPeople3"), 0, ""), 0L))
                dba.AddParameter("@KeyPeople4", SqlDbType.Int, DBValue(OverrideBlank(oProject("KeyPeople4"), 0, ""), 0L))
                dba.AddParameter("@KeyPeople5", SqlDbType.Int, DBValue(OverrideBlank(oProject("KeyPeople5"), 0, ""), 0L))
                dba.AddParameter("@KeyPeople6", SqlDbType.Int, DBValue(OverrideBlank(oProject("KeyPeople6"), 0, ""), 0L))
                dba.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, DBDateValue(OverrideBlank(oProject("StartDate"))))
                dba.AddParameter("@CompleteDate", SqlDbType.SmallDateTime, 16, DBDateValue(OverrideBlank(oProject("CompleteDate"))))
                ' When a stored workday flag is blank, it defaults to 1 for Monday through Friday
                ' and to 0 for Saturday and Sunday.
                dba.AddParameter("@WorkMon", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(oProject("WorkMon"), 1, "")))
                dba.AddParameter("@WorkTue", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(oProject("WorkTue"), 1, "")))
                dba.AddParameter("@WorkWed", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(oProject("WorkWed"), 1, "")))
                dba.AddParameter("@WorkThur", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(oProject("WorkThur"), 1, "")))
                dba.AddParameter("@WorkFri", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(oProject("WorkFri"), 1, "")))
                dba.AddParameter("@WorkSat", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(oProject("WorkSat"), 0, "")))
                dba.AddParameter("@WorkSun", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(oProject("WorkSun"), 0, "")))
                dba.AddParameter("@ScheduleDirection", SqlDbType.TinyInt, 16, OverrideBlank(oProject("ScheduleDirection"), 1, ""))
                dba.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, 16, DBDateValue(OverrideBlank(oProject("FlightStartDate"))))
                dba.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, 16, DBDateValue(OverrideBlank(oProject("FlightEndDate"))))
                dba.AddParameter("@FlightInterval", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(oProject("FlightInterval"), 0, "")))
                dba.AddParameter("@ProjectColor", SqlDbType.VarChar, 10, OverrideBlank(oProject("ProjectColor")))
                dba.AddParameter("@CampaignBudgetKey", DBValue(OverrideBlank(oProject("CampaignBudgetKey"), 0, ""), 0L))
                dba.AddParameter("@TeamKey", DBValue(OverrideBlank(oProject("TeamKey"), 0, ""), 0L))
                dba.AddParameter("@LeadKey", DBValue(OverrideBlank(oProject("LeadKey"), 0, ""), 0L))
                dba.AddParameter("@LayoutKey", DBValue(OverrideBlank(oProject("LayoutKey"), 0, ""), 0L))
                dba.AddParameter("@CampaignSegmentKey", DBValue(OverrideBlank(oProject("CampaignSegmentKey"), 0, ""), 0L))
                dba.AddParameter("@GetRateFrom", OverrideBlank(oProject("GetRateFrom"), 0, ""))
                dba.AddParameter("@HourlyRate", SqlDbType.Money, OverrideBlank(oProject("HourlyRate"), 0.0, "", 2))
                dba.AddParameter("@TimeRateSheetKey", SqlDbType.Int, OverrideBlank(oProject("TimeRateSheetKey"), 0, ""))
                dba.AddParameter("@OverrideRate", OverrideBlank(oProject("OverrideRate"), 0, ""))
                dba.AddParameter("@NonBillable", OverrideBlank(oProject("NonBillable"), 0, ""))
                dba.AddParameter("@UtilizationType", OverrideBlank(oProject("UtilizationType")))
                dba.AddParameter("@GetMarkupFrom", SqlDbType.SmallInt, OverrideBlank(oProject("GetMarkupFrom"), 0, ""))
                dba.AddParameter("@ItemRateSheetKey", SqlDbType.Int, OverrideBlank(oProject("ItemRateSheetKey"), 0, ""))
                dba.AddParameterDec("@ItemMarkup", OverrideBlank(oProject("ItemMarkup"), 0.0, "", 2))
                dba.AddParameterDec("@IOCommission", OverrideBlank(oProject("IOCommission"), 0.0, "", 2))
                dba.AddParameterDec("@BCCommission", OverrideBlank(oProject("BCCommission"), 0.0, "", 2))
                dba.AddParameter("@Template", SqlDbType.TinyInt, 16, OverrideBlank(oProject("Template"), 0, ""))
                dba.AddParameter("@RetainerKey", SqlDbType.Int, 16, OverrideBlank(oProject("RetainerKey"), 0, ""))
                dba.AddParameter("@BillingMethod", SqlDbType.SmallInt, 16, OverrideBlank(oProject("BillingMethod"), 0, ""))
                dba.AddParameter("@ExpensesNotIncluded", SqlDbType.TinyInt, 16, OverrideBlank(oProject("ExpensesNotIncluded"), 0, ""))
                dba.AddParameter("@AutoIDTask", OverrideBlank(oProject("AutoIDTask"), 0, ""))
                dba.AddParameter("@SimpleSchedule", OverrideBlank(oProject("SimpleSchedule"), 0, ""))
                ' When stored client flags are blank, they default to 1, while most other tiny-int
                ' options default to 0.
                dba.AddParameter("@ClientBHours", SqlDbType.TinyInt, 16, OverrideBlank(oProject("ClientBHours"), 1, ""))
                dba.AddParameter("@ClientBLabor", SqlDbType.TinyInt, 16, OverrideBlank(oProject("ClientBLabor"), 1, ""))
                dba.AddParameter("@ClientBCO", SqlDbType.TinyInt, 16, OverrideBlank(oProject("ClientBCO"), 1, ""))
                dba.AddParameter("@ClientBExpenses", SqlDbType.TinyInt, 16, OverrideBlank(oProject("ClientBExpenses"), 1, ""))
                dba.AddParameter("@ClientAHours", SqlDbType.TinyInt, 16, OverrideBlank(oProject("ClientAHours"), 1, ""))
                dba.AddParameter("@ClientALabor", SqlDbType.TinyInt, 16, OverrideBlank(oProject("ClientALabor"), 1, ""))
                dba.AddParameter("@ClientAPO", SqlDbType.TinyInt, 16, OverrideBlank(oProject("ClientAPO"), 1, ""))
                dba.AddParameter("@ClientAExpenses", SqlDbType.TinyInt, 16, OverrideBlank(oProject("ClientAExpenses"), 1, ""))
                dba.AddParameter("@ShowTransactionsOnInvoices", SqlDbType.TinyInt, 16, OverrideBlank(oProject("ShowTransactionsOnInvoices"), 0, ""))
                dba.AddParameter("@DoNotPostWIP", SqlDbType.TinyInt, 16, OverrideBlank(oProject("DoNotPostWIP"), 0, ""))
                dba.AddParameter("@BillingGroupKey", SqlDbType.Int, 16, DBValue(OverrideBlank(oProject("BillingGroupKey"), 0, ""), 0L))
                dba.AddParameter("@ModelYear", SqlDbType.VarChar, 10, oProject("ModelYear"))
                dba.AddParameter("@BillingManagerKey", SqlDbType.Int, 16, DBValue(OverrideBlank(oProject("BillingManagerKey"), 0, ""), 0L))
                dba.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(oProject("CurrencyID")))
                dba.AddParameter("@TitleRateSheetKey", SqlDbType.Int, OverrideBlank(oProject("TitleRateSheetKey"), 0, ""))
                dba.AddParameter("@AnyoneChargeTime", OverrideBlank(oProject("AnyoneChargeTime"), 0, ""))
                dba.AddParameter("@ForecastForceToFF", OverrideBlank(oProject("ForecastForceToFF"), 0, ""))
                dba.AddParameter("@SetTaxableOnInvoice", OverrideBlank(oProject("SetTaxableOnInvoice"), 0, ""))
                dba.AddParameter("@AvalaraTaxCodeKey", DBValue(oProject("AvalaraTaxCodeKey")))
                dba.AddParameter("@LimitProjectServices", OverrideBlank(oProject("LimitProjectServices"), 0, ""))
                dba.ExecNonQuery("sptProjectUpdateSetup")
                ' A negative return means the project was not updated. Each code listed below is
                ' sent to the client as an error string against "row". A negative code not listed,
                ' such as -3 or -14, adds no error and no log entry.
                If dba.ReturnValue < 0 Then
                    'Project update failed
                    Select Case dba.ReturnValue
                        Case -501
                            appendError(dba.ReturnValue.ToString, "row")
                        Case -1
                            appendError(dba.ReturnValue.ToString, "row")
                        Case -2
                            appendError(dba.ReturnValue.ToString, "row")
                            ' For -2, -9, -301 to -305 and -310, the response also gets setClosed
                            ' = 0, in addition to the error.
                            response("setClosed") = 0
                        Case -4
                            appendError(dba.ReturnValue.ToString, "row")
                        Case -5
                            appendError(dba.ReturnValue.ToString, "row")
                        Case -6
                            appendError(dba.ReturnValue.ToString, "row")
                        Case -7
                            appendError(dba.ReturnValue.ToString, "row")
                        Case -8
                            appendError(dba.ReturnValue.ToString, "row")
                        Case -9
                            appendError(dba.ReturnValue.ToString, "row")
                            response("setClosed") = 0
                        Case -10
                            appendError(dba.ReturnValue.ToString, "row")
                        Case -11
                            appendError(dba.ReturnValue.ToString, "row")
                        Case -12
                            appendError(dba.ReturnValue.ToString, "row")
                        Case -13
                            appendError(dba.ReturnValue.ToString, "row")
                        Case -15
                            appendError(dba.ReturnValue.ToString, "row")
                        Case -301
                            appendError(dba.ReturnValue.ToString, "row")
                            response("setClosed") = 0
                        Case -302
                            appendError(dba.ReturnValue.ToString, "row")
                            response("setClosed") = 0
                        Case -303
                            appendError(dba.ReturnValue.ToString, "row")
                            response("setClosed") = 0
                        Case -304
                            appendError(dba.ReturnValue.ToString, "row")
                            response("setClosed") = 0
                        Case -305
                            appendError(dba.ReturnValue.ToString, "row")
                            response("setClosed") = 0
                        Case -310
                            appendError(dba.ReturnValue.ToString, "row")
                            response("setClosed") = 0
                    End Select
                Else
                    ' The close is logged only on a non-negative return. A second entry is added
                    ' when the request supplies an InactiveProjectStatus text, with "No Status"
                    ' standing in for a blank prior status.
                    LogEvent(companyKey, userKey, "Project", LeadKey, "Project Closed", LeadKey, "Project was closed by " & userName, oProject("ProjectNumber"))
                    If OverrideBlank(oppParms("InactiveProjectStatus"), "") <> "" Then
                        LogEvent(companyKey, userKey, "Project", LeadKey, "Inactive Project Status Code Changed", LeadKey, "Prior Status: " & OverrideBlank(oProject("ProjectStatus"), "No Status") & " Current status:  " & oppParms("InactiveProjectStatus"))
                    End If
                End If
            End If

            ' The reopen branch runs on its own flag, independent of CloseStatus, and uses the
            ' PriorClosed value read before any change in this request.
            If OpenStatus = True Then
                Dim ProjectNumber As String = OverrideNull(oProject("ProjectNumber"), "")
                PreviousValue = ""
                ' The Closed flag is cleared and ProjectCloseDate nulled only if the project was
                ' closed when loaded; a project that was already open gets no reopen entry.
                If PriorClosed = 1 Then
                    dba.RemoveParameters()
                    dba.ExecNonQuery(CommandType.Text, "Update tProject Set Closed = 0, ProjectCloseDate = Null Where ProjectKey = " & LeadKey, True)
                    LogEvent(companyKey, userKey, "Project", LeadKey, "Project Reopened", LeadKey, "Project was reopened by " & rights.FullName, ProjectNumber)
                End If

                ' A status is applied only when ActiveProjectStatusKey is present and positive;
                ' blank gives 0, which skips it.
                If OverrideBlank(oppParms("ActiveProjectStatusKey"), 0, "") > 0 Then
                    Dim ProjectStatusKey As Int64
                    Dim activeStatus As Integer = 0
                    ' The project status key is read through SQLValue before it is placed into the
                    ' statement text below.
                    ProjectStatusKey = SQLValue(oppParms("ActiveProjectStatusKey"))
                    dba.RemoveParameters()
                    dba.AddParameter("@ProjectStatusKey", ProjectStatusKey)
                    Dim stsRow As DataRow = dba.ExecuteDataRow("sptProjectStatusGet")
                    ' Active takes the status row's IsActive value. If sptProjectStatusGet returns
                    ' no row, activeStatus stays 0 and the project is written as inactive.
                    If dba.Populated Then activeStatus = SQLValue(stsRow("IsActive"))
                    ' PreviousValue was reset to "" above, so it holds just this clause. For
                    ' example, status 42 with IsActive 1 on project 7 runs "Update tProject Set
                    ' ProjectStatusKey = 42, Active = 1 Where ProjectKey in (7)".
                    PreviousValue = PreviousValue & "ProjectStatusKey = " & ProjectStatusKey
                    dba.ExecNonQuery(CommandType.Text, "Update tProject Set " & PreviousValue & ", Active = " & activeStatus & " Where ProjectKey in (" & LeadKey & ")", True)
                    ' The log pairs the prior status name from the loaded project ("No Status" if
                    ' blank) with the new name from the status row, or an empty string when no
                    ' status row came back.
                    LogEvent(companyKey, userKey, "Project", LeadKey, "Project Status Updated", LeadKey, "Prior Status: " & OverrideBlank(oProject("ProjectStatus"), "No Status") & "  Current Status: " & OverrideBlank(If(stsRow IsNot Nothing, stsRow("ProjectStatus"), ""), ""), OverrideNull(ProjectNumber))
                End If

            End If

        End If

        ' The final response is built after both the lead and the optional project work; any
        ' errors appended in the close branch travel with it.
        Return setResponse()

    End Function
#End Region

End Class
End Namespace
