' Validates and normalizes one imported project row, then offers request handlers for follow-up
' project work. prepImport turns names or codes in the row into keys, fills defaults and records
' row errors. validateData then adds required-field rules that depend on company preferences, the
' project numbering style, and whether the project is new or a template. Both methods read and
' write the same Validation object and report success only when it holds no row errors. The
' remaining handlers each start with initRequest, read project keys from parms, run stored
' procedures or SQL through d, and fill response or data.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Modules.Common
Imports MELVOTRO
Namespace WJAPP.Modules.Projects
  Partial Public Class Setup
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    'PROJECT IMPORT EXPORT========================================================================================================
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
      Dim nClientKey As Long
      Dim nClientDivisionKey As Long
      Dim nRateFrom As Long
      Dim nMarkupFrom As Long
      Dim nBillingMethod As Long
      Dim nCampaignKey As Long
      Dim nGLCompanyKey As Long
      Dim f As New GALTEVIO.Framework.Functions
      Dim bGLRestrict As Boolean = False
      Dim dr As DataRow
      Dim dtRow As DataRow
      Dim roClient As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

      ' This runs before the With block, and the ScheduleDirection check further down reads
      ' htScheduleDirections.
      Me.setupScheduleDirectionValues(validation)

      With validation
        Dim bIsTemplate As Boolean
        Dim sHourlyRateSheetKey As String
        Dim sCustomizations As String
        Dim bIsSelnorex As Boolean

        bGLRestrict = .s.RestrictToGLCompany
        ' The object's companyKey and userKey are taken from the validation here, before the
        ' preference lookups and lookup helpers below read them.
        Me.companyKey = .companyKey
        Me.userKey = .userKey

        sCustomizations = OverrideBlank(f.GetPreference(companyKey, "Customizations"))
        bIsSelnorex = sCustomizations.IndexOf("selnorex") > -1

        ' A non-numeric GLCompanyKey is treated as a code or name and resolved. When
        ' RestrictToGLCompany is on, it is limited to GL companies the user may use. A numeric
        ' value is kept as given.
        If IsNumeric(.getFieldValue("GLCompanyKey")) = False Then
          If bGLRestrict Then
            nGLCompanyKey = f.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
          Else
            nGLCompanyKey = f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"))
          End If
        Else
          nGLCompanyKey = .getFieldValue("GLCompanyKey")
        End If

        .validBoolean("Template", False)
        bIsTemplate = .getFieldValue("Template")
        .setEntityKey("GLCompanyKey", nGLCompanyKey)

        .validLength("ProjectName", 100)
        .validLength("ProjectNumber", 100)
        .validLength("ClientProjectNumber", 200)
        .setEntityKey("UserKey", userKey)

        If .columnExists("CopyTasksFrom") Then
          .setEntityKey("CopyTasksFrom", 0, True)
        Else
          If .getFieldValue("CopyTasksFrom") = "" Then
            .setEntityKey("CopyTasksFrom", 0, True)
          Else
            .setEntityKey("CopyTasksFrom", 1)
          End If
        End If

        .validBoolean("CopyEstimate", False)
        .validBoolean("CopyFiles", False)
        .validBoolean("AutoIDTask", False)
        .setEntityKey("ProjectTypeKey", f.validProjectType(companyKey, .getFieldValue("ProjectTypeKey")))

        If .columnExists("ProjectColor") Then
          Dim sProjectColor As String = .getFieldValue("ProjectColor")
          Dim hexIndex As Integer

          ' An empty color is left untouched. A leading # allows 7 characters. A bare value allows
          ' 6 and gets the # added, so FF0000 is stored as #FF0000. A # anywhere later, as in
          ' FF#000, is a row error.
          If sProjectColor.Length > 0 Then
            hexIndex = sProjectColor.IndexOf("#")
            If hexIndex = 0 Then
              .validLength("ProjectColor", 7)
            ElseIf hexIndex > 0 Then
              .addRowError("Invalid Project Color")
            Else
              .validLength("ProjectColor", 6)
              sProjectColor = "#" & sProjectColor
            End If
            .setFieldValue("ProjectColor", sProjectColor)
          End If
        End If

        ' With GL restriction on and a GL company chosen, the client must be valid for that GL
        ' company's transactions. Otherwise any client of the company is accepted. OfficeKey
        ' follows the same pattern below.
        If bGLRestrict And nGLCompanyKey > 0 Then
          .setEntityKey("ClientKey", f.ValidClientRestrict(companyKey, .getFieldValue("ClientKey"), 0, -1, nGLCompanyKey, .userKey, "transactions"), False, "client")
        Else
          .setEntityKey("ClientKey", f.ValidClient(companyKey, .getFieldValue("ClientKey")), False, "client")
        End If

        ' This reads back the resolved client key with 0 as the default. Division and product are
        ' resolved only when a client was found, and the RequestKey and RetainerKey lookups below
        ' also receive this key.
        nClientKey = .getFieldValue("ClientKey", 0)

        If nClientKey > 0 Then
          nClientDivisionKey = f.validClientDivision(companyKey, nClientKey, .getFieldValue("ClientDivisionKey"))
          .setEntityKey("ClientDivisionKey", nClientDivisionKey)
          .setEntityKey("ClientProductKey", f.validClientProduct(companyKey, nClientKey, nClientDivisionKey, .getFieldValue("ClientProductKey")))
        End If

        nCampaignKey = f.ValidCampaign(companyKey, f.ValidClient(companyKey, .getFieldValue("CampaignKey")), .getFieldValue("CampaignKey"))
        .setEntityKey("CampaignKey", nCampaignKey)

        ' The segment is given by name. The campaign's segment list is filtered on SegmentName,
        ' with single quotes doubled so a name containing an apostrophe stays a valid filter
        ' literal. No match stores 0. If the list query returned nothing, the field is left as
        ' imported.
        If .columnExists("CampaignSegmentKey") Then
          Dim dv As DataView
          Dim campaignSegmentKey As Long = 0

          d.RemoveParameters()
          d.AddParameter("@CampaignKey", nCampaignKey)
          dv = d.ExecuteDataView("sptCampaignSegmentGetList")

          If d.Populated Then
            dv.RowFilter = "SegmentName = '" & .getFieldValue("CampaignSegmentKey").Replace("'", "''") & "'"

            If dv.Count > 0 Then campaignSegmentKey = dv(0)("CampaignSegmentKey")
            .setEntityKey("CampaignSegmentKey", campaignSegmentKey)
          End If
        End If

        .setEntityKey("AccountManager", f.validUser(companyKey, .getFieldValue("AccountManager")))
        ' sCustomizations is reused here for the EmployeePrimaryContact preference. When that
        ' preference is blank or 0, BillingContact must be a billing-type user; otherwise any user
        ' is accepted.
        sCustomizations = OverrideBlank(f.GetPreference(companyKey, "EmployeePrimaryContact"))
        If OverrideBlank(sCustomizations, "0") = "0" Then
          .setEntityKey("BillingContact", f.validUser(companyKey, .getFieldValue("BillingContact"), GALTEVIO.Framework.UserType.Billing))
        Else
          .setEntityKey("BillingContact", f.validUser(companyKey, .getFieldValue("BillingContact")))
        End If
        .setEntityKey("ProjectManager", f.validUser(companyKey, .getFieldValue("ProjectManager")))

        .validBoolean("AssignBillingContact", False)
        .setEntityKey("Opportunity", f.validLeadSubject(companyKey, .getFieldValue("OpportunityID")))
        .setEntityKey("RequestKey", f.ValidProjectRequest(companyKey, nClientKey, .getFieldValue("RequestKey"), -1, 4))

        If bGLRestrict And nGLCompanyKey > 0 Then
          .setEntityKey("OfficeKey", f.ValidOfficeRestrict(companyKey, .getFieldValue("OfficeKey"), -1, nGLCompanyKey, 0, "transactions"))
        Else
          .setEntityKey("OfficeKey", f.ValidOffice(companyKey, .getFieldValue("OfficeKey")))
        End If

        .setEntityKey("ClassKey", f.ValidClassID(companyKey, .getFieldValue("ClassKey")))

        nBillingMethod = f.validBillingMethod(.getFieldValue("BillingMethod"))
        .setEntityKey("BillingMethod", nBillingMethod)
        .validBoolean("ExpensesNotIncluded", False)

        ' Billing method 3 makes RetainerKey required. The retainer is then resolved against the
        ' row's client.
        If nBillingMethod = 3 Then .required("RetainerKey")

        .setEntityKey("RetainerKey", f.ValidRetainer(companyKey, nClientKey, .getFieldValue("RetainerKey")))
        .setEntityKey("ProjectStatusKey", f.validProjectStatus(companyKey, .getFieldValue("ProjectStatusKey")))
        .setEntityKey("ProjectBillingStatusKey", f.validProjectBillingStatus(companyKey, .getFieldValue("ProjectBillingStatusKey")))
        .setEntityKey("TeamKey", f.ValidTeamName(companyKey, .getFieldValue("TeamKey")))
        .setEntityKey("LeadKey", f.validLeadSubject(companyKey, .getFieldValue("LeadKey")))
        .validBoolean("Closed", False)
        .validBoolean("NonBillable", False)
        .validBoolean("AnyoneChargeTime", False)
        .validBoolean("DoNotPostWIP", False)
        ' ScheduleDirection is checked against htScheduleDirections with 1 as the default. The
        ' header value, or 1 if absent, is then copied onto every detail row so the tasks carry
        ' the project's direction.
        .validStaticValue("ScheduleDirection", htScheduleDirections, CShort(1))
        .setValueOnEveryDetailRow("ScheduleDirection", .getFieldValue("ScheduleDirection", 1))

        nRateFrom = f.validRateFrom(.getFieldValue("GetRateFrom"))

        ' A rate source below 2 falls back to the client's GetRateFrom. If that is blank or not
        ' positive, it falls back to the company preference row. For example, an import value of 1
        ' with a blank client setting gives -1 from the client row, so the preference value is
        ' used. With no client row found, the preference is consulted directly.
        If nRateFrom < 2 Then
          dr = f.GetCompanyRow(nClientKey)
          If Not IsNothing(dr) Then nRateFrom = OverrideBlank(dr("GetRateFrom"), -1)
          If nRateFrom <= 0 Then
            dtRow = f.GetPreferenceRow(.companyKey)
            nRateFrom = OverrideBlank(dtRow("GetRateFrom"), -1)
          End If
        End If

        .setEntityKey("GetRateFrom", nRateFrom)
        ' The raw ItemRateSheetKey text is captured before the labor-rate step can overwrite the
        ' field. This way the markup step below validates what was imported rather than an
        ' already-resolved key.
        sHourlyRateSheetKey = .getFieldValue("ItemRateSheetKey")

        '===================================================================================
        .validNumber("HourlyRate", 0, False)
        ' Each branch resolves the sheet for its own source and sets the title or time sheet keys
        ' it does not use to -1. ItemRateSheetKey is settled afterwards by the markup step.
        Select Case nRateFrom
          Case GetLaborRateFrom.ItemRateSheet
            .setEntityKey("ItemRateSheetKey", f.ValidItemRateSheet(.companyKey, .getFieldValue("ItemRateSheetKey")))
            .setEntityKey("TitleRateSheetKey", -1)
            .setEntityKey("TimeRateSheetKey", -1)
          Case GetLaborRateFrom.ServiceRateSheet
            .setEntityKey("TimeRateSheetKey", f.ValidServiceRateSheet(.companyKey, .getFieldValue("TimeRateSheetKey")))
            .setEntityKey("TitleRateSheetKey", -1)
          Case GetLaborRateFrom.BillingTitleRateSheet
            .setEntityKey("TitleRateSheetKey", f.ValidTitleRateSheet(.companyKey, .getFieldValue("TitleRateSheetKey")))
            .setEntityKey("TimeRateSheetKey", -1)
          Case Else
            .setEntityKey("TitleRateSheetKey", -1)
            .setEntityKey("TimeRateSheetKey", -1)
        End Select

        nMarkupFrom = f.validMarkupFrom(.getFieldValue("GetMarkupFrom"))
        .setEntityKey("GetMarkupFrom", nMarkupFrom)

        ' This always overwrites ItemRateSheetKey. It keeps a sheet only when markup comes from an
        ' item rate sheet and sets -1 otherwise, even if the labor step above had resolved one.
        Select Case nMarkupFrom
          Case MarkupFromName.ItemRateSheet : .setEntityKey("ItemRateSheetKey", f.ValidItemRateSheet(.companyKey, sHourlyRateSheetKey))
          Case Else : .setEntityKey("ItemRateSheetKey", -1)
        End Select

        ' Using And rather than AndAlso means both dates are validated even when the first fails.
        ' Their order is compared only when both are present, so a blank CompleteDate is accepted.
        If .validDate("StartDate") And .validDate("CompleteDate") Then
          If OverrideBlank(.getFieldValue("CompleteDate")).Length > 0 And OverrideBlank(.getFieldValue("StartDate")).Length > 0 Then
            If CDate(.getFieldValue("StartDate")) > CDate(.getFieldValue("CompleteDate")) Then
              .addRowError("Complete Date cannot be before Start Date")
            End If
          End If
        End If

        .validDate("FlightStartDate")
        .validDate("FlightEndDate")
        .validBoolean("ForecastForceToFF", False)

        If .columnExists("FlightInterval") Then
          ' Only the first letter counts, in any case. Daily or d gives 1, Weekly or w gives 2,
          ' and anything starting with s gives 3. Any other value leaves the field as imported.
          Dim flightInterval As String = LCase(Left(.getFieldValue("FlightInterval"), 1))
          Dim flightIntervalKey As Byte = 0

          Select Case flightInterval
            Case "d" : flightIntervalKey = 1
            Case "w" : flightIntervalKey = 2
            Case "s" : flightIntervalKey = 3
          End Select

          If flightIntervalKey > 0 Then
            .setEntityKey("FlightInterval", flightIntervalKey)
          End If
        End If

        ' The six key-people fields are each resolved as users of any type, using the same extra
        ' arguments.
        .setEntityKey("KeyPeople1", f.validUser(companyKey, .getFieldValue("KeyPeople1"), GALTEVIO.Framework.UserType.None, -1, 0))
        .setEntityKey("KeyPeople2", f.validUser(companyKey, .getFieldValue("KeyPeople2"), GALTEVIO.Framework.UserType.None, -1, 0))
        .setEntityKey("KeyPeople3", f.validUser(companyKey, .getFieldValue("KeyPeople3"), GALTEVIO.Framework.UserType.None, -1, 0))
        .setEntityKey("KeyPeople4", f.validUser(companyKey, .getFieldValue("KeyPeople4"), GALTEVIO.Framework.UserType.None, -1, 0))
        .setEntityKey("KeyPeople5", f.validUser(companyKey, .getFieldValue("KeyPeople5"), GALTEVIO.Framework.UserType.None, -1, 0))
        .setEntityKey("KeyPeople6", f.validUser(companyKey, .getFieldValue("KeyPeople6"), GALTEVIO.Framework.UserType.None, -1, 0))

        ' When CopyProjectNumber is present, it is written onto every detail row and CopyTasksFrom
        ' is reset to 0, overriding the value set near the top.
        If .columnExists("CopyProjectNumber") Then
          .setValueOnEveryDetailRow("CopyProjectNumber", .getFieldValue("CopyProjectNumber"))
          .setFieldValue("CopyTasksFrom", 0)
        End If

        .setEntityKey("BillingGroupKey", f.ValidBillingGroup(companyKey, .getFieldValue("BillingGroupKey"), 1, , nGLCompanyKey, .userKey, "transactions"))
        .setEntityKey("BillingManagerKey", f.validUser(companyKey, .getFieldValue("BillingManagerKey"), GALTEVIO.Framework.UserType.None, -1, 0))
        .setEntityKey("LayoutKey", f.ValidLayout(companyKey, .getFieldValue("LayoutKey"), "billing"))

        .setEntityKey("AvalaraTaxCodeKey", f.ValidAvalaraTaxCode(companyKey, .getFieldValue("AvalaraTaxCodeKey")))

        'Make sure the currency is valid before we save.
        If OverrideBlank(.s.Session("MultiCurrency"), 0) = 1 Then
          Dim sCurrencyID As String = ""

          ' This runs only when the MultiCurrency session value is 1. The code is uppercased
          ' before lookup, and a blank code is skipped. A result of -1 or -3 is a row error, -2
          ' clears the currency ID, and any other result leaves the field as imported.
          sCurrencyID = UCase(.getFieldValue("CurrencyID"))
          If sCurrencyID.Length > 0 Then
            Dim nCurrencyID As Long = f.validCurrency(.companyKey, sCurrencyID)
            Select Case nCurrencyID
              Case -1
                .addRowError("Invalid currency")
              Case -2
                .setFieldValue("CurrencyID", "")
              Case -3
                .addRowError("You must have a bank account for this currency")
            End Select
          End If
        End If

        'Split Billing
        If .columnExists("SplitBilling") Then
          Dim splitBillings As New ASObject
          Dim aSplitBillings As ArrayList = New ArrayList
          Dim nPercent As Integer = 0
          Dim nTotalPercent As Integer = 0
          Dim sSplitBilling As String()
          Dim nSplitClientKey As Long
          Dim aSBillings As ASObject

          ' SplitBilling holds entries such as ClientA:60|ClientB:40. Empty entries, such as one
          ' after a trailing bar, are skipped. The percentages are summed, so 60 plus 40 passes
          ' while 60 plus 30 gives a row error.
          sSplitBilling = .getFieldValue("SplitBilling").Split("|")
          For Each billingItem As String In sSplitBilling
            If billingItem.Length > 0 Then
              nSplitClientKey = f.ValidClient(.companyKey, billingItem.Split(":")(0).ToString, 1)
              ' Each entry's client is also written to ClientKey, so the header ends with the last
              ' listed client.
              .setEntityKey("ClientKey", nSplitClientKey)
              nPercent = Integer.Parse(billingItem.Split(":")(1))
              nTotalPercent += nPercent
              aSBillings = New ASObject
              aSBillings("ClientKey") = nSplitClientKey
              aSBillings("PercentageSplit") = nPercent
              aSplitBillings.Add(aSBillings)
            End If
          Next

          If nTotalPercent <> 100 Then
            .addRowError("Split Billing must total 100%")
          End If

          ' The client and percentage pairs are stored under SplitBillings as an ASObject whose
          ' insertedItems holds them as an array.
          splitBillings.Add("insertedItems", aSplitBillings.ToArray())
          .setFieldValue("SplitBillings", splitBillings)
        End If

        ' Tasks are classified in two passes. The first collects every SummaryTaskID that any
        ' detail names. The second marks a detail TaskType 1 when its TaskID is in that set and 2
        ' otherwise. With tasks A and B, where B names A as its summary, A becomes 1 and B becomes
        ' 2.
        If .row("details") IsNot Nothing Then
          If TypeOf .row("details") Is Array Then
            Dim sSummaryTaskID As String
            Dim sTaskID As String
            Dim htParents As New Hashtable

            For Each asoDetail As ASObject In .row("details")
              sSummaryTaskID = OverrideBlank(asoDetail("SummaryTaskID"))
              If sSummaryTaskID.Length > 0 Then
                If Not htParents.ContainsKey(sSummaryTaskID) Then htParents.Add(sSummaryTaskID, sSummaryTaskID)
              End If
            Next

            For Each asoDetail As ASObject In .row("details")
              ' A blank TaskID becomes "*", so it can match only a summary ID of "*" and never the
              ' blank IDs the first pass skipped.
              sTaskID = OverrideBlank(asoDetail("TaskID"), "*")

              If htParents.ContainsKey(sTaskID) Then
                asoDetail("TaskType") = 1
              Else
                asoDetail("TaskType") = 2
              End If
            Next

            ' The ContainsKey check keeps repeated imports from adding TaskType to the internal
            ' detail columns twice.
            If Not .internalColumnsDetail.ContainsKey("TaskType") Then
              .internalColumnsDetail.Add("TaskType", "TaskType")
            End If
          End If

        End If
      End With

      ' Success means no row error was recorded by any check above, including those made inside
      ' the lookup helpers.
      Return Not validation.rowErrorsExist
    End Function

    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
      Dim sProjectNumStyle As String = OverrideBlank(f.GetPreference(companyKey, "ProjectNumStyle"))
      Dim sCustomizations As String = OverrideBlank(f.GetPreference(companyKey, "Customizations"))
      Dim bIsSelnorex As Boolean = sCustomizations.IndexOf("selnorex") > -1
      Dim requireClientProjectNumber As Boolean = OverrideBlank(f.GetPreference(companyKey, "RequireClientProjectNumber"), 0) <> 0
      Dim bClientSet As Boolean = False
      Dim bIsTemplate As Boolean

      With validation
        ' When no row is attached to the validation, the project object from the request
        ' parameters is validated instead.
        If .row Is Nothing Then .row = parms("project")
        bIsTemplate = .getFieldValue("Template")

        ' A MultipleSegments value of 1 requires a campaign segment for new and existing projects
        ' alike.
        If OverrideBlank(.getFieldValue("MultipleSegments"), 0) = 1 Then
          .required("CampaignSegmentKey")
        End If

        ' All the remaining rules apply only to new projects, where ProjectKey is blank or 0.
        If OverrideBlank(.getFieldValue("ProjectKey"), 0) = 0 Then
          .required("ProjectName")

          If bIsTemplate = False AndAlso OverrideNull(.rights.Pref("RequireOffice"), False) Then
            .required("OfficeKey")
          End If

          If bIsTemplate = False AndAlso OverrideNull(.rights.Pref("RequireClasses"), False) Then
            .required("ClassKey")
          End If

          If bIsTemplate = False Then .required("ProjectStatusKey")
          ' A schedule direction of 1, or blank, requires StartDate; any other value requires
          ' CompleteDate.
          If OverrideBlank(.getFieldValue("ScheduleDirection"), 1) = 1 Then .required("StartDate") Else .required("CompleteDate")
          If .s.RequireGLCompanies Then .required("GLCompanyKey")

          ' The numbering styles in this list require a client on non-template projects.
          ' bClientSet then stops the later checks from requiring ClientKey again.
          Dim requireClient As New List(Of String)({"2", "3", "4", "7", "9", "10", "11", "12"})

          If requireClient.Contains(sProjectNumStyle) Then
            If bIsTemplate = False Then
              .required("ClientKey")
              bClientSet = True
            End If
          End If

          ' When the Customizations preference contains selnorex, a non-template project needs a
          ' client, and every project needs a project type, client product and model year.
          If bIsSelnorex Then

            'We must set the Client here in order to set order project number
            If bClientSet = False Then
              If bIsTemplate = False Then
                .required("ClientKey")
                bClientSet = True
              End If
            End If

            .required("ProjectTypeKey")
            .required("ClientProductKey")
            .required("ModelYear")
          End If

          ' When ProjectNumber is blank and selnorex is off, the numbering style decides what must
          ' be present. Styles 2 to 4, 9 and 10 need a client, 5 needs an office, 6 a project type
          ' and 7 a client division. For example, style 5 with no project number requires
          ' OfficeKey.
          If OverrideBlank(.getFieldValue("ProjectNumber")).Length = 0 Then
            If bIsSelnorex = False Then
              Select Case sProjectNumStyle
                Case 2 To 4
                  If bClientSet = False Then
                    If bIsTemplate = False Then
                      .required("ClientKey")
                      bClientSet = True
                    End If
                  End If
                Case 5 : .required("OfficeKey")
                Case 6 : .required("ProjectTypeKey")
                Case 7 : .required("ClientDivisionKey")
                Case 9
                  If bClientSet = False Then
                    If bIsTemplate = False Then
                      .required("ClientKey")
                      bClientSet = True
                    End If
                  End If
                Case 10
                  If bClientSet = False Then
                    If bIsTemplate = False Then
                      .required("ClientKey")
                      bClientSet = True
                    End If
                  End If
              End Select
            End If
          End If
          ' The client project number is enforced only for new projects, since this check sits
          ' inside the new-project block.
          If requireClientProjectNumber = True Then .required("ClientProjectNumber")
        End If
      End With

      Return Not validation.rowErrorsExist
    End Function

    Public Function hasOpenOrders(request As ASObject) As ASObject
      If initRequest(request) = False Then Return response
      ' A missing projectKey becomes 0.
      Dim nProjectKey As Long = OverrideBlank(parms("projectKey"), 0)
      Dim nHasOpenOrders As Integer = 0

      d.RemoveParameters()
      d.AddParameter("@ProjectKey", nProjectKey)
      d.AddParameter("@OpenOrderCheck", 1)
      d.ExecNonQuery("sptProjectHasOpenPrebilledOrders")

      ' Only a procedure return value of 1 reports open orders; any other value gives 0.
      If d.ReturnValue = 1 Then nHasOpenOrders = 1
      response("HasOpenOrders") = nHasOpenOrders

      setEndTime()
      Return response
    End Function

    Public Function closePurchaseOrders(request As ASObject) As ASObject
      If initRequest(request) = False Then Return response
      Dim nProjectKey As Long = OverrideBlank(parms("projectKey"), 0)
      Dim dt As DataTable
      Dim dr As DataRow
      Dim sql As String = ""

      ' This selects purchase orders that still have open lines on the project, where
      ' InvoiceLineKey is null or positive. DISTINCT makes sure an order with several such lines
      ' is closed only once.
      sql = "Select DISTINCT(PurchaseOrderKey) from tPurchaseOrderDetail (nolock) " &
            "Where ProjectKey = " & nProjectKey & " and (InvoiceLineKey is null or InvoiceLineKey > 0) and Closed = 0 "

      dt = d.ExecuteDataTable(CommandType.Text, sql)
      ' Each selected purchase order is closed by the procedure under the current user's key.
      For Each dr In dt.Rows
        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, dr("PurchaseOrderKey"))
        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
        d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
        d.ExecNonQuery("sptPurchaseOrderClose")
      Next

      setEndTime()
      Return response
    End Function

    'SLACK=========================================================================================================================
    Public Function addProjectTeamToSlackChannel(request As ASObject) As ASObject
      If initRequest(request) = False Then Return response

      Dim oSlackConnect As New SlackConnect(companyKey, timeZoneIndex)

      Dim strTeamName As String = OverrideBlank(parms("name"))
      Dim strUsersAdded As String = ""
      Dim strChannelID As String = OverrideBlank(parms("channelID"))

      Dim o_SlackResponse As SlackResponse = Nothing

      d.RemoveParameters()
      d.AddParameter("@ProjectKey", parms("projectKey"))
      d.AddParameter("@EstimateKey", 0)
      Dim dt As DataTable = d.ExecuteDataTable("sptProjectTeamList")

      ' Each team member with a SlackMemberID is added to the channel. A member counts as added
      ' only when the response has no error and no error_code. o_SlackResponse keeps only the last
      ' call's response.
      For Each dr As DataRow In dt.Rows
        Dim asoUser As ASObject = getASObjectFromDataRow(f.GetUserRow(dr("UserKey")), False)
        If OverrideBlank(asoUser("SlackMemberID")) <> "" Then
          o_SlackResponse = oSlackConnect.addSlackUsersToTeam(strTeamName, CStr(asoUser("SlackMemberID")), strChannelID)
          If o_SlackResponse.hasError = False And (OverrideBlank(o_SlackResponse.resp("error_code")) = "") Then
            strUsersAdded &= asoUser("UserName") & ", "
          End If
        End If
      Next

      ' When nobody was added, the generic message is shown if no call was made or the last call
      ' had no errorCode. Otherwise the last call's errorMessage is shown.
      If strUsersAdded.Length = 0 Then
        If o_SlackResponse Is Nothing OrElse o_SlackResponse.errorCode = "" Then
          appendError("Some users were not added.  Possible reasons could be: User does not have a Slack User ID, or User already exists in Slack Channel.")
        Else
          'I don't know what else could cause an error.  If we need it we can add more messaging.
          appendError(o_SlackResponse.errorMessage)
        End If
      Else
        ' The names are joined with a comma and space, and Substring drops the final separator, so
        ' "UserA, UserB, " becomes "UserA, UserB".
        data.Add("usersAdded", strUsersAdded.Substring(0, strUsersAdded.Length - 2))
      End If

      Return setResponse()
    End Function

  End Class
End Namespace
