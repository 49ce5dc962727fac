' Applies one set of bulk changes to many opportunity (tLead) rows at once and can also close the
' project linked to each of them. The single function first validates the comma-separated lead
' keys and checks access for each one, along with the right to edit opportunities owned by others.
' It then works in a fixed order: close projects and their purchase orders, run one combined tLead
' update built from the selected option flags, run separate start-date and financial updates,
' insert the queued history rows, log events and write custom fields. The rebuilt key list is the
' IN list that every later SQL statement reuses. Errors are added to the response instead of being
' thrown.
Imports System.Math
Imports System.Web
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.CM
Partial Public Class Opportunity
  Inherits RemoteObjectHandler
  Implements IValidation

#Region " V4 Public Methods "


  ' ------------------
  ' Update Multiple
  ' ------------------
  Function updateMultiple(ByVal request As ASObject) As ASObject
    ' If initRequest returns False, the response is returned as it stands and nothing below runs;
    ' setEndTime is not called on this path.
    If initRequest(request, True, False) = False Then Return response
    Try
      ' The options object holds every change flag and new value; parms("keys") is a
      ' comma-separated string of lead keys.
      Dim OPTS As ASObject = DirectCast(parms("options"), ASObject)
      Dim keys As String = CStr(parms("keys"))
      Dim key As Long = 0

      'set to false if no change
      Dim changeStage As Boolean = False
      ' These two flags record whether stage or status was changed, so that per-lead events are
      ' logged for them after all updates have run.
      Dim changeStatus As Boolean = False

      ' Perform a manual access check for each object
      Dim keyList As String = ""
      ' Each entry must parse as a Long and pass checkAccess, or the whole request is refused
      ' before any write. An empty keys string splits into one empty entry, which fails TryParse.
      For Each leadKey In keys.Split(",")
        Dim parsedKey As Long
        If Long.TryParse(leadKey.Trim(), parsedKey) = False Then Return setResponseAccessDenied()
        If checkAccess("tLead", leadKey, "", True, False, False, "") = False Then Return setResponseAccessDenied()
        ' The key list is rebuilt from the parsed numbers, so " 12, 7" becomes "12,7". Every IN
        ' clause below is built from this normalized text.
        If keyList.Length > 0 Then keyList &= ","
        keyList &= parsedKey.ToString()
      Next
      ' From here on, keys holds only digits and commas.
      keys = keyList

      'standard options
      Dim leadStatus As Integer = u.OverrideBlank(OPTS("closeStatus"), 0, "")
      Dim switchClosedProj As Integer = u.OverrideBlank(OPTS("changeCloseProject"), 0, "")

      'get data needed on opportunities
      Dim sql As String = "Select l.LeadKey, l.AccountManagerKey, l.CMFolderKey, l.ProjectKey, p.Closed, ps.ProjectStatus " & _
          "from tLead l (NOLOCK) left outer join tProject p (nolock) on l.ProjectKey = p.ProjectKey left outer join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey " & _
          "Where l.LeadKey in (" & keys & ")"
      ' The view joins each lead to its project and project status. It is used both for the
      ' ownership check and for the list of projects to close.
      Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sql)
      'Log activities
      Dim alLogs As New ArrayList

      'make sure the use can edit stuff
      If hasRight("editOtherOpp", True) = False Then
        ' Without the editOtherOpp right, any selected lead whose AccountManagerKey is not the
        ' current user stops the request with error -4 before anything is changed.
        dv.RowFilter = "AccountManagerKey <> " & userKey
        If dv.Count > 0 Then
          appendError("-4", "row", "", "") 'can't edit row 
          Return response
        End If
        ' The filter is cleared so that the closing loop sees every selected row again.
        dv.RowFilter = ""
      End If


      'close open purchase orders 

      If leadStatus = 1 Then
        ' rightObj is created here but is not read again in this function.
        Dim rightObj As New Rights(userKey, True)
        Dim l As Long
        For Each row As DataRowView In dv
          Dim r As DataRow = row.Row
          ' ProjectKey defaults to 0 when blank, and leads with no linked project are skipped.
          l = u.OverrideBlank(r.Item("ProjectKey"), 0, "")
          Dim leadKey As Long = u.OverrideBlank(r.Item("LeadKey"), 0, "")
          If l > 0 Then
            Dim p As New ASObject
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", l, 0, 0)
            ' The project is reloaded through spProjectLoadProject so that its full setup can be
            ' written back unchanged. If no row comes back, Rows(0) throws and the outer Catch
            ' records the message.
            Dim dtt As DataTable = d.ExecuteDataTable("spProjectLoadProject")

            p = u.getASObjectFromDataRow(dtt.Rows(0), False)

            ' Only projects that are still open go on. A project that is already closed gets no
            ' billing change, no PO closing and no new log entry.
            If u.OverrideBlank(p("Closed"), 0, "") = 0 Then
              ' Marking as billed is optional and happens only when MarkAsBilledDate holds a value
              ' that IsDate accepts.
              If IsDate(OPTS("MarkAsBilledDate")) Then
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                d.AddParameter("@ProjectKey", SqlDbType.Int, 16, l, 0, 0)
                d.AddParameter("@BillDate", SqlDbType.SmallDateTime, 16, OPTS("MarkAsBilledDate"), 0, 0)
                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
                d.AddParameter("@UserName", SqlDbType.NVarChar, 512, f.GetUserName(userKey), 0, 0)
                d.ExecNonQuery("spMarkProjectAsBilled")
              End If
              'Close POs (if applicable)
              Dim poSql As String
              ' The query selects each purchase order that still has an open line on this project
              ' whose InvoiceLineKey is null or positive. DISTINCT makes an order with several
              ' such lines appear only once.
              poSql = "Select DISTINCT(PurchaseOrderKey) from tPurchaseOrderDetail (nolock) " & _
              "Where ProjectKey = " & l & " and (InvoiceLineKey is null or InvoiceLineKey > 0) and Closed = 0 "
              Dim po As DataTable = d.ExecuteDataTable(CommandType.Text, poSql)
              For Each poRow As Object In po.Rows
                'Close PO
                d.RemoveParameters(False)
                ' Each order is closed in turn by sptPurchaseOrderClose. The @VoucherKey output is
                ' declared but its value is not read afterwards.
                d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, poRow("PurchaseOrderKey"), 0, 0)
                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
                d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
                d.ExecNonQuery("sptPurchaseOrderClose")
              Next

              'Update Project to Closed
              d.RemoveParameters(False)
              ' sptProjectUpdateSetup takes the whole project setup. Every parameter except
              ' @Closed and @ProjectStatusKey is copied from the reloaded row p, so only the
              ' closed flag and the status change.
              d.AddParameter("@ProjectKey", SqlDbType.Int, l)
              d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
              d.AddParameter("@ProjectName", p("ProjectName"), 0, 0)

              d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, p("ProjectNumber"), 0, 0)
              d.AddParameter("@ProjectTypeKey", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("ProjectTypeKey"), 0, ""), 0))
              d.AddParameter("@ClientDivisionKey", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("ClientDivisionKey"), 0, ""), 0))
              d.AddParameter("@ClientProductKey", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("ClientProductKey"), 0, ""), 0))

              d.AddParameter("@ClientKey", SqlDbType.Int, u.DBValue(p("ClientKey"), 0))
              'added projectkey to AddParameter for future use. 
              d.AddParameter("@CampaignKey", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("CampaignKey"), 0, ""), 0))

              d.AddParameter("@ClientProjectNumber", SqlDbType.VarChar, 200, u.DBValue(u.OverrideBlank(p("ClientProjectNumber"))), 0, 0)

              d.AddParameter("@RequestKey", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("RequestKey"), 0, ""), 0))
              d.AddParameter("@BillingContact", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("BillingContact"), 0, ""), 0))
              d.AddParameter("@CustomFieldKey", SqlDbType.Int, u.OverrideBlank(p("CustomFieldKey"), 0, ""))
              d.AddParameter("@OfficeKey", SqlDbType.Int, u.DBValue(p("OfficeKey"), 0))
              d.AddParameter("@GLCompanyKey", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("GLCompanyKey"), 0, ""), 0))
              d.AddParameter("@GLCompanySource", SqlDbType.Int, u.OverrideBlank(p("GLCompanySource"), 0, ""))
              d.AddParameter("@ClassKey", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("ClassKey"), 0, ""), 0))
              d.AddParameter("@AccountManager", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("AccountManager"), 0, ""), 0))
              d.AddParameter("@ProjectManager", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("ProjectManager"), 0, ""), 0))
              ' This is the step that marks the project closed.
              d.AddParameter("@Closed", 1, 0, 0)
              ' The new status is the same for every project and comes from the options, not from
              ' the project row.
              d.AddParameter("@ProjectStatusKey", SqlDbType.Int, OPTS("ProjectStatusKey"))
              d.AddParameter("@ProjectBillingStatusKey", SqlDbType.Int, 10, u.DBValue(u.OverrideBlank(p("ProjectBillingStatusKey"), 0, ""), 0), 0, 0)
              d.AddParameter("@StatusNotes", u.DBValue(u.OverrideBlank(p("StatusNotes"))), 0, 0)
              d.AddParameter("@DetailedNotes", u.DBValue(u.OverrideBlank(p("DetailedNotes"))), 0, 0)
              d.AddParameter("@ClientNotes", u.DBValue(u.OverrideBlank(p("ClientNotes"))), 0, 0)
              d.AddParameter("@Description", u.DBValue(u.OverrideBlank(p("Description"))), 0, 0)
              d.AddParameter("@ImageFolderKey", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("ImageFolderKey"), 0, ""), 0))
              d.AddParameter("@KeyPeople1", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("KeyPeople1"), 0, ""), 0))
              d.AddParameter("@KeyPeople2", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("KeyPeople2"), 0, ""), 0))
              d.AddParameter("@KeyPeople3", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("KeyPeople3"), 0, ""), 0))
              d.AddParameter("@KeyPeople4", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("KeyPeople4"), 0, ""), 0))
              d.AddParameter("@KeyPeople5", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("KeyPeople5"), 0, ""), 0))
              d.AddParameter("@KeyPeople6", SqlDbType.Int, u.DBValue(u.OverrideBlank(p("KeyPeople6"), 0, ""), 0))
              d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(u.OverrideBlank(p("StartDate")), False), 0, 0)
              d.AddParameter("@CompleteDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(u.OverrideBlank(p("CompleteDate")), False), 0, 0)
              ' If blank, the working-day flags default to 1 for Monday through Friday and to 0
              ' for Saturday and Sunday.
              d.AddParameter("@WorkMon", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(p("WorkMon"), 1, "")), 0, 0)
              d.AddParameter("@WorkTue", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(p("WorkTue"), 1, "")), 0, 0)
              d.AddParameter("@WorkWed", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(p("WorkWed"), 1, "")), 0, 0)
              d.AddParameter("@WorkThur", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(p("WorkThur"), 1, "")), 0, 0)
              d.AddParameter("@WorkFri", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(p("WorkFri"), 1, "")), 0, 0)
              d.AddParameter("@WorkSat", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(p("WorkSat"), 0, "")), 0, 0)
              d.AddParameter("@WorkSun", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(p("WorkSun"), 0, "")), 0, 0)
              d.AddParameter("@ScheduleDirection", SqlDbType.TinyInt, 16, u.OverrideBlank(p("ScheduleDirection"), 1, ""), 0, 0)
              d.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(u.OverrideBlank(p("FlightStartDate")), False), 0, 0)
              d.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(u.OverrideBlank(p("FlightEndDate")), False), 0, 0)
              d.AddParameter("@FlightInterval", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(p("FlightInterval"), 0, "")), 0, 0)
              '@ProjectColor
              d.AddParameter("@ProjectColor", SqlDbType.VarChar, 10, u.OverrideBlank(p("ProjectColor")), 0, 0)

              'new in 4.0
              d.AddParameter("@CampaignBudgetKey", u.DBValue(u.OverrideBlank(p("CampaignBudgetKey"), 0, ""), 0), 0, 0)
              d.AddParameter("@TeamKey", u.DBValue(u.OverrideBlank(p("TeamKey"), 0, ""), 0), 0, 0)
              d.AddParameter("@LeadKey", u.DBValue(u.OverrideBlank(p("LeadKey"), 0, ""), 0), 0, 0)
              d.AddParameter("@LayoutKey", u.DBValue(u.OverrideBlank(p("LayoutKey"), 0, ""), 0), 0, 0)

              'added 5.0
              d.AddParameter("@CampaignSegmentKey", u.DBValue(u.OverrideBlank(p("CampaignSegmentKey"), 0, ""), 0), 0, 0)

              'added 3.5
              d.AddParameter("@GetRateFrom", u.OverrideBlank(p("GetRateFrom"), 0, ""), 0, 0)
              ' Money and decimal fields default to 0.0 when blank; the last argument passed is 2.
              d.AddParameter("@HourlyRate", SqlDbType.Money, u.OverrideBlank(p("HourlyRate"), 0.0#, "", 2))
              d.AddParameter("@TimeRateSheetKey", SqlDbType.Int, u.OverrideBlank(p("TimeRateSheetKey"), 0, ""))
              d.AddParameter("@OverrideRate", u.OverrideBlank(p("OverrideRate"), 0, ""), 0, 0)
              d.AddParameter("@NonBillable", u.OverrideBlank(p("NonBillable"), 0, ""), 0, 0)
              d.AddParameter("@UtilizationType", u.OverrideBlank(p("UtilizationType")), 0, 0)
              d.AddParameter("@GetMarkupFrom", SqlDbType.SmallInt, u.OverrideBlank(p("GetMarkupFrom"), 0, ""))
              d.AddParameter("@ItemRateSheetKey", SqlDbType.Int, u.OverrideBlank(p("ItemRateSheetKey"), 0, ""))
              d.AddParameterDec("@ItemMarkup", u.OverrideBlank(p("ItemMarkup"), 0.0#, "", 2))
              d.AddParameterDec("@IOCommission", u.OverrideBlank(p("IOCommission"), 0.0#, "", 2))
              d.AddParameterDec("@BCCommission", u.OverrideBlank(p("BCCommission"), 0.0#, "", 2))
              d.AddParameter("@Template", SqlDbType.TinyInt, 16, u.OverrideBlank(p("Template"), 0, ""), 0, 0)
              d.AddParameter("@RetainerKey", SqlDbType.Int, 16, u.OverrideBlank(p("RetainerKey"), 0, ""), 0, 0)
              d.AddParameter("@BillingMethod", SqlDbType.SmallInt, 16, u.OverrideBlank(p("BillingMethod"), 0, ""), 0, 0)
              d.AddParameter("@ExpensesNotIncluded", SqlDbType.TinyInt, 16, u.OverrideBlank(p("ExpensesNotIncluded"), 0, ""), 0, 0)
              d.AddParameter("@AutoIDTask", u.OverrideBlank(p("AutoIDTask"), 0, ""), 0, 0)
              d.AddParameter("@SimpleSchedule", u.OverrideBlank(p("SimpleSchedule"), 0, ""), 0, 0)

              'more with the 5.0 version:
              d.AddParameter("@ClientBHours", SqlDbType.TinyInt, 16, u.OverrideBlank(p("ClientBHours"), 1, ""), 0, 0)
              d.AddParameter("@ClientBLabor", SqlDbType.TinyInt, 16, u.OverrideBlank(p("ClientBLabor"), 1, ""), 0, 0)
              d.AddParameter("@ClientBCO", SqlDbType.TinyInt, 16, u.OverrideBlank(p("ClientBCO"), 1, ""), 0, 0)
              d.AddParameter("@ClientBExpenses", SqlDbType.TinyInt, 16, u.OverrideBlank(p("ClientBExpenses"), 1, ""), 0, 0)
              d.AddParameter("@ClientAHours", SqlDbType.TinyInt, 16, u.OverrideBlank(p("ClientAHours"), 1, ""), 0, 0)
              d.AddParameter("@ClientALabor", SqlDbType.TinyInt, 16, u.OverrideBlank(p("ClientALabor"), 1, ""), 0, 0)
              d.AddParameter("@ClientAPO", SqlDbType.TinyInt, 16, u.OverrideBlank(p("ClientAPO"), 1, ""), 0, 0)
              d.AddParameter("@ClientAExpenses", SqlDbType.TinyInt, 16, u.OverrideBlank(p("ClientAExpenses"), 1, ""), 0, 0)

              'more with the 5.0 version:
              d.AddParameter("@ShowTransactionsOnInvoices", SqlDbType.TinyInt, 16, u.OverrideBlank(p("ShowTransactionsOnInvoices"), 0, ""), 0, 0)
              d.AddParameter("@DoNotPostWIP", SqlDbType.TinyInt, 16, u.OverrideBlank(p("DoNotPostWIP"), 0, ""), 0, 0)
              d.AddParameter("@BillingGroupKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(p("BillingGroupKey"), 0, ""), 0), 0, 0)
              d.AddParameter("@ModelYear", SqlDbType.VarChar, 10, p("ModelYear"), 0, 0)
              d.AddParameter("@BillingManagerKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(p("BillingManagerKey"), 0, ""), 0), 0, 0)
              d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(p("CurrencyID")), 0, 0)
              d.AddParameter("@TitleRateSheetKey", SqlDbType.Int, u.OverrideBlank(p("TitleRateSheetKey"), 0, ""))
              d.AddParameter("@AnyoneChargeTime", u.OverrideBlank(p("AnyoneChargeTime"), 0, ""), 0, 0)
              d.AddParameter("@ForecastForceToFF", u.OverrideBlank(p("ForecastForceToFF"), 0, ""), 0, 0)
              'set taxable fields		
              d.AddParameter("@SetTaxableOnInvoice", u.OverrideBlank(p("SetTaxableOnInvoice"), 0, ""), 0, 0)
              d.AddParameter("@AvalaraTaxCodeKey", u.DBValue(p("AvalaraTaxCodeKey")), 0, 0)
              d.AddParameter("@LimitProjectServices", u.OverrideBlank(p("LimitProjectServices"), 0, ""), 0, 0)
              ' Each project is saved separately, so a failure on one lead does not stop the loop
              ' from moving on to the next.
              d.ExecNonQuery("sptProjectUpdateSetup")
              ' A negative return code is recorded together with the lead key. Only the listed
              ' codes are added to the errors, so other negative codes, such as -3, pass without a
              ' message or a log entry.
              If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                  Case -310, -305, -304, -303, -302, -301
                    appendError(d.ReturnValue.ToString, "", CStr(leadKey), "updateOpportunityMulti")
                  Case -13, -12, -11, -10, -9, -8, -7, -6, -5, -4, -2, -1
                    appendError(d.ReturnValue.ToString, "", CStr(leadKey), "updateOpportunityMulti")
                End Select


              Else
                'Log it
                f.LogEvent(companyKey, userKey, "Project", l, "Project Closed", l, "Project was closed by " & userName, u.OverrideBlank(p("ProjectNumber"), ""), "", 0)
                ' A second event records the status change from the project's prior status to the
                ' text given in InactiveProjectStatus. A blank prior status is shown as "No
                ' Status".
                If u.OverrideBlank(OPTS.Item("InactiveProjectStatus"), "") <> "" Then
                  f.LogEvent(companyKey, userKey, "Project", l, "Inactive Project Status Code Changed", l, "Prior Status: " & u.OverrideBlank(p("ProjectStatus"), "No Status") & " Current status:  " & OPTS.Item("InactiveProjectStatus"), "", "", 0)
                End If

              End If
            End If
          End If
        Next
      End If

      'build update statement
      Dim upSql As String = ""

      'get the user who owns the file
      If CBool(OPTS("changeOpportunityOwner")) = True Then
        ' This is the first possible clause, so no separator is needed before it.
        upSql &= "AccountManagerKey = " & u.SQLValue(OPTS("OwnerKey"), False)
      End If

      'get folderkey
      If CBool(OPTS("changeOpportunityFolder")) = True Then
        If upSql.Length > 0 Then upSql &= ", "
        upSql &= "CMFolderKey = " & u.SQLValue(OPTS.Item("CMFolderKey"), 0)
      End If

      'get stage
      If CBool(OPTS("changeStage")) = True Then
        If upSql.Length > 0 Then upSql &= ", "
        upSql &= "LeadStageKey = " & u.SQLValue(OPTS("LeadStageKey"), 0)
        ' The stage history insert is queued rather than run now. It runs after the tLead updates,
        ' so CurrentStatus, SaleAmount and EstCloseDate are copied from the already-updated rows,
        ' while the stage key is written as the new value.
        alLogs.Add("Insert tLeadStageHistory (LeadKey, LeadStageKey, HistoryDate, Comment, Probability, SaleAmount, EstCloseDate) " & _
        "SELECT LeadKey, " & u.SQLValue(OPTS("LeadStageKey"), 0) & ", GETUTCDATE(), CurrentStatus, Probability, SaleAmount, EstCloseDate " & _
        "from tLead (NOLOCK) Where LeadKey in (" & keys & ")")
        changeStage = True
      End If

      'get status
      If CBool(OPTS("changeStatus")) = True Then
        If upSql.Length > 0 Then upSql &= ", "
        ' A status change writes no history row here; it is only logged as an event later.
        upSql &= "LeadStatusKey = " & u.SQLValue(OPTS("LeadStatusKey"), 0)
        changeStatus = True
      End If

      'get next steps
      If CBool(OPTS("changeNextSteps")) = True Then
        If upSql.Length > 0 Then upSql &= ", "
        upSql &= "CurrentStatus = " & u.SQLValueSafe(OPTS("NextSteps"), True)
      End If


      'get outcome
      If CBool(OPTS("changeOutcome")) = True Then
        If upSql.Length > 0 Then upSql &= ", "
        upSql &= "LeadOutcomeKey = " & u.SQLValue(OPTS("LeadOutcomeKey"), 0)
      End If

      'get projectTypeKey
      If CBool(OPTS("changeProjectType")) = True Then
        If upSql.Length > 0 Then upSql &= ", "
        upSql &= "ProjectTypeKey = " & u.SQLValue(OPTS("ProjectTypeKey"), 0)
      End If

      'get probability
      If CBool(OPTS("changeProbability")) = True Then
        If upSql.Length > 0 Then upSql &= ", "
        upSql &= "Probability = " & u.SQLValue(OPTS("Probability"), 0)
        ' This history row takes LeadStageKey from tLead after the update. If stage and
        ' probability both change, two history rows are added per lead, and both carry the new
        ' stage.
        alLogs.Add("Insert tLeadStageHistory (LeadKey, LeadStageKey, HistoryDate, Comment, Probability, SaleAmount, EstCloseDate) " & _
        "SELECT LeadKey, LeadStageKey, GETUTCDATE(), CurrentStatus, " & u.SQLValue(OPTS("Probability"), 0) & ", SaleAmount, EstCloseDate " & _
        "from tLead (NOLOCK) Where LeadKey in (" & keys & ")")
      End If

      'get closeDate
      If CBool(OPTS("changeForcastedDate")) = True Then
        If upSql.Length > 0 Then upSql &= ", "
        upSql &= "EstCloseDate = " & u.SQLValue(OPTS("ForcastedCloseDate"), False)
      End If

      'get closeDate
      If CBool(OPTS("changeActualCloseDate")) = True Then
        If upSql.Length > 0 Then upSql &= ", "
        upSql &= "ActualCloseDate = " & u.SQLValue(OPTS("ActualCloseDate"), False)
      End If

      'get GLCompany
      If OPTS("changeGLCompany") And u.OverrideBlank(OPTS.Item("GLCompanyKey"), 0, "") > 0 Then
        If upSql.Length > 0 Then upSql &= ", "
        upSql &= "GLCompanyKey = " & u.OverrideBlank(OPTS.Item("GLCompanyKey"), 0, "")
      End If


      'update now if we have something to update
      If upSql.Length > 0 Then
        ' The audit columns are added only when at least one field changes, so a request with no
        ' flags set leaves DateUpdated alone.
        upSql &= ", DateUpdated = GETUTCDATE() "
        upSql &= ", UpdatedByKey = " & userKey
        d.RemoveParameters(False)
        ' All selected leads receive the same values in one statement.
        d.ExecNonQuery(CommandType.Text, "Update tLead Set " & upSql & " Where LeadKey in (" & keys & ")", True)
      End If


      ' The start date uses its own statement with parameters, and the CompanyKey condition limits
      ' it to the current company.
      If CBool(OPTS("changeStartDate")) = True Then
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, u.DBValue(OPTS("StartDate")))
        d.ExecNonQuery(CommandType.Text, "Update tLead Set StartDate = @StartDate, DateUpdated = GETUTCDATE(), UpdatedByKey = @UserKey Where CompanyKey = @CompanyKey And LeadKey in (" & keys & ")", True)
      End If


      If CBool(OPTS("changeFinancials")) = True Then
        Dim saleAmount As Double = u.OverrideBlank(OPTS("SaleAmount"), 0.0, "", 2)
        Dim labor As Double = u.OverrideBlank(OPTS("Labor"), 0.0, "", 2)
        Dim gross As Double = u.OverrideBlank(OPTS("OutsideCostsGross"), 0.0, "", 2)
        ' The percentages are capped at 100, so an input of 150 becomes 100 and removes that cost
        ' entirely from the deduction. Only the upper bound is applied.
        Dim perc As Double = Min(u.OverrideBlank(OPTS("OutsideCostsPerc"), 0.0, "", 2), 100)
        Dim mGross As Double = u.OverrideBlank(OPTS("MediaGross"), 0.0, "", 2)
        Dim mPerc As Double = Min(u.OverrideBlank(OPTS("MediaPerc"), 0.0, "", 2), 100)
        ' Example: a sale of 10000, outside costs of 4000 at 15 and media of 2000 at 10 give 10000
        ' - 3400 - 1800 = 4800. Labor does not enter the VALLELOR.
        Dim VALLELOR As Double = saleAmount - (gross * (1.0 - (perc / 100))) - (mGross * (1.0 - (mPerc / 100)))

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@SaleAmount", SqlDbType.Money, saleAmount)
        d.AddParameter("@Labor", SqlDbType.Money, labor)
        d.AddParameter("@OutsideCostsGross", SqlDbType.Money, gross)
        d.AddParameterDec("@OutsideCostsPerc", perc)
        d.AddParameter("@MediaGross", SqlDbType.Money, mGross)
        d.AddParameterDec("@MediaPerc", mPerc)
        d.AddParameter("@VALLELOR", SqlDbType.Money, VALLELOR)
        ' Every selected lead gets the same amounts and VALLELOR, because all inputs come from the
        ' shared options.
        d.ExecNonQuery(CommandType.Text, "Update tLead Set SaleAmount = @SaleAmount, Labor = @Labor, OutsideCostsGross = @OutsideCostsGross, OutsideCostsPerc = @OutsideCostsPerc, MediaGross = @MediaGross, MediaPerc = @MediaPerc, VALLELOR = @VALLELOR, DateUpdated = GETUTCDATE(), UpdatedByKey = @UserKey Where CompanyKey = @CompanyKey And LeadKey in (" & keys & ")", True)
        'for refresh which is going on...
        data("VALLELOR") = VALLELOR
      End If


      ' The queued history inserts run here, after every tLead update, so the rows they copy
      ' already contain the new values.
      For Each sql In alLogs
        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, sql, True)
      Next

      'Log tLeadStatus History if applicable
      If (changeStage Or changeStatus) Then
        ' Events are logged per lead because each one needs that lead's own subject and company
        ' name.
        Dim arrKeys() As String = keys.Split(",")
        Dim k As Long
        Dim r As DataRow

        For i As Long = 0 To arrKeys.Length - 1

          ' Every key was checked to be numeric above, so converting each string entry to Long
          ' cannot fail here.
          k = arrKeys.GetValue(i)
          ' The row is read after the update, so LeadStageName and LeadStatusName give the new
          ' values written to the event.
          r = f.GetLeadRow(k)

          'log many as many events as needed
          If changeStage = True Then
            'Log it
            f.LogEvent(userKey, "Opportunity", k, "Stage Changed", 0, "Opportunity Subject: " & u.OverrideBlank(r.Item("Subject")) & " was part of an update multiple in which it's stage was set to " & u.OverrideBlank(r.Item("LeadStageName"), ""), u.OverrideBlank(r.Item("CompanyName")), "", 0)
          End If

          ' When both stage and status changed, each lead gets two events.
          If changeStatus = True Then
            'Log it
            f.LogEvent(userKey, "Opportunity", k, "Status Changed", 0, "Opportunity Subject: " & u.OverrideBlank(r.Item("Subject")) & " was part of an update multiple in which it's Status was set to " & u.OverrideBlank(r.Item("LeadStatusName"), ""), u.OverrideBlank(r.Item("CompanyName")), "", 0)
          End If
        Next
      End If

      'handle custom fields
      If OPTS.ContainsKey("CF") Then
        ' The client sends CF with a list of field definitions and a values object whose entries
        ' are keyed by "f" plus the FieldDefKey.
        Dim cffields As Object = OPTS("CF")("fields")
        Dim cfvalues As ASObject = OPTS("CF")("values")
        ' With an empty field list, no custom field is written.
        If cffields.Length > 0 Then
          Dim arrKeys() As String = keys.Split(",")
          Dim k As Long
          Dim sCF As String = ""

          For i As Long = 0 To arrKeys.Length - 1

            k = arrKeys.GetValue(i)

            ' Loop through the fields and see if we need to update the field
            For Each field In cffields
              ' Each field has its own change flag; for example, FieldDefKey 42 is written only
              ' when OPTS("change42") equals 1, and its value is read from cfvalues("f42").
              sCF = "change" & field("FieldDefKey").ToString
              If OPTS.Item(sCF) = 1 Then

                d.RemoveParameters(False)
                d.AddParameter("@Entity", "tLead", 0, 0) ' added 9/6, so customfields works on sub entities
                d.AddParameter("@EntityKey", k, 0, 0)
                d.AddParameter("@FieldSetKey", field("FieldSetKey"), 0, 0)
                d.AddParameter("@FieldDefKey", field("FieldDefKey"), 0, 0)
                d.AddParameter("@FieldValue", u.DBValue(cfvalues("f" & field("FieldDefKey"))), 0, 0)
                d.AddParameter("@UserKey", userKey, 0, 0)
                ' Each selected lead gets its own write for each flagged field, so 3 leads and 2
                ' flagged fields make 6 calls.
                d.ExecNonQuery("spCF_tFieldValueInsertUpdate")

              End If
            Next

          Next
        End If
      End If

    Catch ex As Exception
      ' Any exception is turned into an error on the response. Statements that had already run
      ' before the exception are not reversed here.
      appendError(ex.Message, "row", "", "")
    End Try

    ' This runs after both a normal finish and a caught exception. The early Return statements
    ' above skip it.
    setEndTime()
    Return response
  End Function

#End Region

End Class
End Namespace
