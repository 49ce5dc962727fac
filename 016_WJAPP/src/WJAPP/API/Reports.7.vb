' Two Project P&L report endpoints on the Reports API class read their options from the request
' query string and check each one against lookups on ag, d and validDate. Every failure is
' collected into one pipe-joined message, so checking does not stop at the first error.
' getProjectPandLDetail turns the validated inputs into keys and parallel start/end date lists,
' runs FinancialProfitByProjectDetail, flattens its tree through buildProjectPAndLDetailDataTable
' and writes the JSON body straight to the response. getProjectPandL loads a saved layout through
' a ReportingManager, fills a dynamicOptions object with validated keys and runs the listing only
' when nothing failed. When validation fails, both return an ASObject whose errors entry carries
' the joined message.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Components

Namespace WJAPP.API
  Partial Public Class Reports
    Inherits APIBase

    ' =====================================================================
    ' Method: getProjectPandLDetail
    '  Purpose: this method is used to run the Project P&L Detail Report
    '  Returns: error or record
    '  Parameters: ()
    ' =====================================================================
    Public Function getProjectPandLDetail() As ASObject
      ' args carries the company and user context and collects the named parameters that getReport
      ' reads once validation has passed.
      Dim args As New RemoteObjectRequest(companyKey, userKey)
      Dim results As New ASObject
      ' i counts the rows written to the response, so a comma goes before every row except the
      ' first.
      Dim i As Long = 0, recNo As Long
      Dim runMode As Integer
      ' A blank runMode becomes 1. A value that is not an integer becomes 0, which then fails the
      ' 1-3 range check below and is reported instead of thrown.
      If Not Integer.TryParse(Convert.ToString(OverrideBlank(request.QueryString("runMode"), 1)), runMode) Then runMode = 0
      ' Kept as a string because it is later tested directly as a Boolean in runMode 1,
      ' overwritten with False in the other modes, and then handed to the table builder.
      Dim includeYTD As String = OverrideBlank(request.QueryString("includeYTD"), 0)
      Dim useYTD As Integer
      ' Blank dates fall back to a very wide range, so the report is unbounded when the caller
      ' gives no dates.
      Dim startDate As String = OverrideBlank(request.QueryString("startDate"), "1900-01-02T00:00:00")
      Dim endDate As String = OverrideBlank(request.QueryString("endDate"), "2079-01-01T00:00:00")
      Dim startDateComp As String = OverrideBlank(request.QueryString("startDateComp"), "1900-01-02T00:00:00")
      Dim endDateComp As String = OverrideBlank(request.QueryString("endDateComp"), "2079-01-01T00:00:00")
      Dim year As Integer
      ' A missing or unparsable year stays at 1900, which the runMode 3 check treats as not
      ' supplied.
      If Not Integer.TryParse(Convert.ToString(OverrideBlank(request.QueryString("year"), 1900)), year) Then year = 1900
      Dim projectMode As Integer
      ' A blank projectMode means 0. A value that is not an integer becomes -1, so the 0-2 range
      ' check below records it as an error.
      If Not Integer.TryParse(Convert.ToString(OverrideBlank(request.QueryString("projectMode"), 0)), projectMode) Then projectMode = -1
      Dim project As String = OverrideBlank(request.QueryString("project"))
      Dim projectKey As Integer
      Dim projectKeys As String
      Dim campaign As String = OverrideBlank(request.QueryString("campaign"))
      Dim campaignKey As Long
      ' campaignProjects and campaigns are pipe-separated lists, read by projectMode 1 and
      ' projectMode 2 respectively.
      Dim campaignProjects As String = OverrideBlank(request.QueryString("campaignProjects"))
      Dim campaigns As String = OverrideBlank(request.QueryString("campaigns"))
      Dim campaignKeys As String
      Dim glCompany As String = OverrideBlank(request.QueryString("glCompany"), String.Empty)
      Dim glKey As Long = 0
      Dim glCompanyKeys As String = String.Empty
      ' allocate defaults to hours and is turned into an overhead allocation key by
      ' GetAllocateOHKey further down.
      Dim allocate As String = OverrideBlank(request.QueryString("allocate"), "hours")
      Dim allocateKey As Integer
      Dim sumSubTotalString As String = OverrideBlank(request.QueryString("sumSubTotals"), String.Empty)
      Dim sumSubTotals As Boolean
      Dim subtractCostsString As String = OverrideBlank(request.QueryString("subtractCosts"), String.Empty)
      Dim subtractCosts As Boolean
      Dim includeBudget As String = OverrideBlank(request.QueryString("includeBudget"), 0)
      Dim incBudgetNo As Integer
      Dim startDates As String = String.Empty
      Dim endDates As String = String.Empty
      Dim numMonths As Integer
      Dim invalidData As Boolean = False
      Dim errString As String = String.Empty
      Dim month As Integer
      Dim yearToUse As Long = 0
      ' Every error message is appended to errString, and this separator is added only when
      ' errString already has text, so two failures read as first|second with no leading or
      ' trailing pipe.
      Dim delimiter As String = "|"

      ' firstMonth comes from the FirstMonth preference on rights and defaults to 1. It sets both
      ' the YTD start month and the first of the twelve months in runMode 3.
      Dim firstMonth As Integer = OverrideBlank(rights.Pref("FirstMonth"), 1)
      'First, test the form paramters to the action Params
      'runMode... default is validated for IN 1-3
      If runMode > 0 And runMode <= 3 Then
      Else
        ' A failed check sets invalidData and carries on, so the caller gets every problem in one
        ' reply.
        If errString.Length > 0 Then errString &= delimiter
        errString &= "Valid runMode values are 1-3"
        invalidData = True
      End If
      'includeYTD
      If includeYTD.Length > 0 Then useYTD = ValidBoolean(includeYTD, 0)

      'Report Specific validations
      'startDate
      If Not validDate(startDate) Then
        If errString.Length > 0 Then errString &= delimiter
        errString &= "The value '" & startDate & "' in field startDate is not valid"
        invalidData = True
      End If
      'endDate
      If Not validDate(endDate) Then
        If errString.Length > 0 Then errString &= delimiter
        errString &= "The value '" & endDate & "' in field endDate is not valid"
        invalidData = True
      End If
      'startDate Comparison
      If Not validDate(startDateComp) Then
        If errString.Length > 0 Then errString &= delimiter
        errString &= "The value '" & startDateComp & "' in field startDateComp is not valid"
        invalidData = True
      End If
      'endDate Comparison
      If Not validDate(endDateComp) Then
        If errString.Length > 0 Then errString &= delimiter
        errString &= "The value '" & endDateComp & "' in field endendDateCompate is not valid"
        invalidData = True

      End If

      'Double check the year field
      If runMode = 3 And year = 1900 Then
        ' runMode 3 builds twelve monthly periods from year, so the 1900 value left by the parse
        ' above means the caller gave no year.
        If errString.Length > 0 Then errString &= delimiter
        errString &= "The field year is required when using runMode 3 (1 Year Monthly)."
        invalidData = True
      End If
      '
      'Custom or YTD dates are frequently enough used that I'm going to go to their level here
      If runMode = 1 Then
        ' includeYTD is a string here and is converted to Boolean implicitly, so the default "0"
        ' selects the custom-date branch.
        If includeYTD Then
          'P&L by Project Detail expects YTD startDate only
          '
          '''' there is a  little wierd stuff here as Using YTD is just confusing, but have to keep
          includeBudget = "0"
          'the includeBudget off fo rYTD
          Dim SD As Date = Date.Parse(startDate)
          ' The YTD period starts in firstMonth of the year that contains startDate's month. If
          ' startDate's month is earlier than firstMonth, that start falls in the previous
          ' calendar year. For example, startDate in month 3 of year Y with firstMonth 7 gives a
          ' YTD start of 07-01 in year Y-1. With firstMonth 1 the start is always 01-01 of year Y.
          Dim YTDStartYear, YTDMonth As Integer
          YTDStartYear = SD.Year
          YTDMonth = SD.Month

          'Build the startDate and endDate lists
          If YTDMonth < firstMonth Then YTDStartYear -= 1
          ' firstMonth is zero-padded so the built value has the same yyyy-MM-dd shape as the
          ' other list entries.
          Dim YTDStartDate As String = YTDStartYear.ToString & "-" &
            IIf(firstMonth < 10, "0" & firstMonth.ToString, firstMonth.ToString) & "-01"
          ' The two lists run in parallel. Entry one is the requested period and entry two is the
          ' YTD period, and both periods end on endDate.
          startDates = startDate & "," & YTDStartDate
          endDates = endDate & "," & endDate
        Else
          'Need ot populate the comparison on the custom dates
          startDates = startDate & "," & startDate
          ' The custom period is repeated as its own comparison, so the report still receives two
          ' entries in each list.
          endDates = endDate & "," & endDate
        End If
      Else
        'set it to false
        includeYTD = False
      End If
      'Now certain data is required based on runMode value:

      'Validate project if runMode is 1 (1 Project))
      If projectMode >= 0 And projectMode <= 2 Then
        ' project mode is allowed by user
      Else
        If errString.Length > 0 Then errString &= delimiter
        errString &= "Valid projectMode values are 0-2"
        invalidData = True
      End If

      ' projectMode 0 reports one project. A project number must be given and must resolve to a
      ' non-zero key, which is later sent as ProjectKey.
      If projectMode = 0 Then
        If project = "" Then
          If errString.Length > 0 Then errString &= delimiter
          errString &= "The field project is required when using runMode 1 (Single Project)"
          invalidData = True
        End If
        projectKey = ag.ValidProjectNumber(companyKey, project)
        If projectKey = 0 Then
          If errString.Length > 0 Then errString &= delimiter
          errString &= "The value '" & project & "' in field project is not valid"
          invalidData = True
        End If
      End If

      ' projectMode 1 reports a chosen set of projects inside one campaign. Both the campaign ID
      ' and at least one project number are needed.
      If projectMode = 1 Then
        'Require a campaign and campaign projects
        If campaignProjects.Length > 0 Then
          If campaign.Length = 0 Then
            If errString.Length > 0 Then errString &= delimiter
            errString &= "A campaign is required when using projectMode 1."
            invalidData = True
          Else
            Dim projectNumbers As [String]() = campaignProjects.Split(CType("|", [Char]))
            Dim validatedProjectsKeyList As List(Of Long) = New List(Of Long)()
            ' d is a member reused for every lookup, so its parameters are cleared first to keep
            ' values from any earlier call out of this query.
            d.removeParameters()
            d.addParameter("@CompanyKey", companyKey)
            d.addParameter("@CampaignID", campaign)
            ' The campaign ID is resolved to its CampaignKey through the sptCampaignGetByID
            ' procedure. If no row comes back, campaignKey keeps its default.
            Dim campaignRecord As ASObject = getASObjectFromDataRow(d.executeDataRow("sptCampaignGetByID"))
            If Not campaignRecord Is Nothing Then
              campaignKey = CType(campaignRecord("CampaignKey"), Long)
            End If
            ' Each listed project must resolve to a key and must belong to the campaign looked up
            ' above. Each failing entry adds its own message.
            For j As Integer = 0 To projectNumbers.Length - 1
              projectKey = ag.ValidProjectNumber(companyKey, projectNumbers(j))
              If projectKey > 0 Then
                Dim projectRecord As ASObject = getASObjectFromDataRow(ag.GetProjectRow(projectKey))
                ' OverrideBlank turns a blank CampaignKey on the project into 0 before it is
                ' compared with the campaign's key.
                If OverrideBlank(projectRecord("CampaignKey"), 0) = campaignKey Then
                  validatedProjectsKeyList.Add(CType(projectKey, Long))
                Else
                  If errString.Length > 0 Then errString &= delimiter
                  errString &= "The value '" & projectNumbers(j) & "' is not a valid project within the campaign '" & campaign
                  invalidData = True
                End If
              Else
                If errString.Length > 0 Then errString &= delimiter
                errString &= "The value '" & projectNumbers(j) & "' in field campaignProjects is not valid"
                invalidData = True
              End If
            Next
            ' invalidData covers every check made so far, so a failure in any earlier field also
            ' leaves projectKeys unset. The method returns the errors before projectKeys is used.
            If Not invalidData Then
              projectKeys = getCommaSeparatedList(validatedProjectsKeyList)
            End If
          End If
        Else
          If errString.Length > 0 Then errString &= delimiter
          errString &= "At least 1 campaign project is required when using projectMode 1."
          invalidData = True
        End If
      End If

      ' projectMode 2 reports whole campaigns. Each pipe-separated campaign ID is looked up, and
      ' the list, despite its name, collects campaign keys that become campaignKeys.
      If projectMode = 2 Then
        'require campaigns
        If campaigns.Length > 0 Then
          Dim campaignNumbers As [String]() = campaigns.Split("|"c)
          Dim validatedProjectsKeyList As List(Of Long) = New List(Of Long)()
          For j As Integer = 0 To campaignNumbers.Length - 1
            ' camKey is reset on each pass, so a failed lookup cannot reuse the previous
            ' campaign's key.
            Dim camKey As Long = 0
            d.removeParameters()
            d.addParameter("@CompanyKey", companyKey)
            d.addParameter("@CampaignID", campaignNumbers(j))
            Dim campaignRecord As ASObject = getASObjectFromDataRow(d.executeDataRow("sptCampaignGetByID"))
            If Not campaignRecord Is Nothing Then
              camKey = CType(campaignRecord("CampaignKey"), Long)
            End If
            If camKey > 0 Then
              validatedProjectsKeyList.Add(camKey)
            Else
              If errString.Length > 0 Then errString &= delimiter
              errString &= "The value '" & campaignNumbers(j) & "' in field campaigns is not valid"
              invalidData = True
            End If
          Next
          If Not invalidData Then
            campaignKeys = getCommaSeparatedList(validatedProjectsKeyList)
          End If
        Else
          If errString.Length > 0 Then errString &= delimiter
          errString &= "At least 1 campaign is required when using projectMode 2."
          invalidData = True
        End If
      End If

      ' glCompany is optional. When it is given, each pipe-separated entry must resolve to a key
      ' above zero. The resolved keys become glCompanyKeys, which otherwise stays empty.
      If glCompany.Length > 0 Then
        Dim glCos As [String]() = glCompany.Split(CType("|", [Char]))
        Dim validatedGLCompanyList As List(Of Long) = New List(Of Long)()
        For j As Integer = 0 To glCos.Length - 1
          glKey = ag.ValidGLCompany(companyKey, glCos(j))
          If glKey > 0 Then
            validatedGLCompanyList.Add(glKey)
          Else
            If errString.Length > 0 Then errString &= delimiter
            errString &= "The value '" & glCompany & "' in field glCompany is not valid"
            invalidData = True
          End If
        Next
        If Not invalidData Then
          glCompanyKeys = getCommaSeparatedList(validatedGLCompanyList)
        End If
      End If

      If allocate.Length > 0 Then
        allocateKey = ag.GetAllocateOHKey(allocate)
        ' A key of zero or less means the allocation name was not recognised.
        If allocateKey <= 0 Then
          If errString.Length > 0 Then errString &= delimiter
          errString &= "The value '" & allocate & "' in field allocateBy is not valid"
          invalidData = True
        End If
      End If
      ' Optional flags stay False when their parameters are absent, and only non-blank values go
      ' through ValidBoolean.
      If sumSubTotalString.Length > 0 Then
        sumSubTotals = ValidBoolean(sumSubTotalString)
      End If

      If subtractCostsString.Length > 0 Then
        subtractCosts = ValidBoolean(subtractCostsString)
      End If

      ' In YTD mode includeBudget was forced to "0" above, so incBudgetNo is derived from that
      ' value there.
      If includeBudget.Length > 0 Then
        incBudgetNo = ValidBoolean(includeBudget, 0)
      End If

      Dim res As ASObject = New ASObject()
      'If we have an error then we need to return the error message
      'Otherwise run the report.
      If invalidData Then
        ' On any failure the report is not run. The reply is an ASObject with an errors entry
        ' whose message holds every collected message. For example, a runMode of 5 together with a
        ' bad startDate gives "Valid runMode values are 1-3|The value '...' in field startDate is
        ' not valid".
        Dim ex As ASObject = New ASObject()
        ex("message") = errString
        res.Add("errors", ex)
        Return res
      End If

      ' The date lists for runModes 2 and 3 are built only after validation. runMode 2 pairs the
      ' main period with the comparison period: entry one is startDate to endDate and entry two is
      ' startDateComp to endDateComp.
      If runMode = 2 Then
        startDates = startDate & "," & startDateComp
        endDates = endDate & "," & endDateComp
      ElseIf runMode = 3 Then
        'one year.
        numMonths = 12
        Dim yearChange As Boolean = False
        ' In runMode 3 the lists are still empty at this point, because only runMode 1 fills them
        ' above.
        If startDates.Length = 0 Then
          ' The loop covers twelve months starting at firstMonth. Once the month number passes 12
          ' it wraps, and year is raised exactly once. With firstMonth 7 and year Y, the lists run
          ' from month 07 to 12 of Y and then 01 to 06 of Y+1. With firstMonth 1 there is no wrap
          ' and all twelve months fall in Y.
          For j As Byte = 1 To CByte(numMonths)
            month = firstMonth + j - 1
            If month > 12 Then
              If Not yearChange Then
                ' we need to increment the year when we first roll
                year += 1
                yearChange = True
              End If
              month -= 12
            End If

            ' Commas go only between entries, which keeps the start and end lists the same length
            ' and in step.
            If startDates.Length > 0 Then
              startDates = startDates & ","
              endDates = endDates & ","
            End If
            startDates = startDates & year.ToString & "-" &
              IIf(month < 10, "0" & month.ToString, month.ToString) & "-01"
            ' Each end date uses LastDayOfMonth for that month and year, so every period covers
            ' its whole month.
            endDates = endDates & year.ToString & "-" &
              IIf(month < 10, "0" & month.ToString, month.ToString) & "-" &
              LastDayOfMonth(month, year)
          Next
        End If
      End If

      ' projectKey, projectKeys, campaignKey and campaignKeys are all sent whatever the
      ' projectMode, and they hold their defaults where the mode did not set them.
      Dim plDet As New GALTEVIO.Reports.StandardReports.FinancialProfitByProjectDetail
      args.addParam("RunMode", runMode)
      args.addParam("GLCompanyKeys", glCompanyKeys)
      args.addParam("GLCompanyNames", "")
      ' StartDate and EndDate carry the single requested period, while StartDateList and
      ' EndDateList carry the parallel periods built above.
      args.addParam("StartDate", startDate)
      args.addParam("EndDate", endDate)
      args.addParam("StartDateList", startDates)
      args.addParam("EndDateList", endDates)
      args.addParam("Allocate", allocateKey)
      args.addParam("SubtractCostsBeforeAllocation", subtractCosts)
      args.addParam("IncludeYTD", useYTD)
      args.addParam("ProjectMode", projectMode)
      args.addParam("ProjectKey", projectKey)
      args.addParam("ProjectKeys", projectKeys)
      args.addParam("CampaignKey", campaignKey)
      args.addParam("CampaignKeys", campaignKeys)
      args.addParam("sumSubTotals", sumSubTotals)
      args.addParam("IncludeBudget", incBudgetNo)

      ' getReport returns data holding columnDefinitions, a PLTree and numColumns.
      ' buildProjectPAndLDetailDataTable flattens these into rows using runMode, sumSubTotals and
      ' the YTD flag.
      results = plDet.getReport(args)
      Dim DT As DataTable = New DataTable()
      DT = buildProjectPAndLDetailDataTable(results("data")("columnDefinitions"),
                                            results("data")("PLTree"),
                                            CInt(results("data")("numColumns")), runMode,
                                            sumSubTotals, includeYTD)

      ' The JSON body is written by hand instead of being returned. Status 200 and the JSON
      ' content type are set first, then the envelope is written with an empty event, this
      ' request's logid and a data.report array.
      setupResponse(context, StatusCodes.OK, 0, "application/json")

      response.Write("{""event"": """",")
      response.Write("""logid"":""" & guid & """,")
      response.Write("""data"": {")
      response.Write("""report"":[")

      For Each dr As DataRow In DT.Rows
        If i > 0 Then response.Write(",")
        ' Each row becomes an ASObject and is serialized with this format string, so date cells
        ' read as yyyy-MM-ddTHH:mm:ss.
        response.Write(jsonSer.SerializeASObject(getASObjectFromDataRow(dr), "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))
        i += 1
        If i = recNo Then Exit For
      Next
      ' Closes the report array, the data object and the outer object, in that order.
      response.Write("]}}")
      response.Flush()

      ' res is still the empty ASObject created before the error check, because the report has
      ' already been written to the response body.
      Return res

    End Function
    '
    ' =====================================================================
    'end method


    ' Method: getProjectPandL
    '  Purpose: this method is used to run the Project P&L Report
    '  Returns: error or record
    '  Parameters: ()
    ' =====================================================================
    Public Function getProjectPandL() As ASObject
      ' layout names a saved report and is required. It selects the report definition and, at the
      ' end, the shape of the returned table.
      Dim layout As String = OverrideBlank(request.QueryString("layout"), String.Empty)
      Dim allocateByValue As String = OverrideBlank(request.QueryString("allocateBy"), String.Empty)
      Dim startDate As String = OverrideBlank(request.QueryString("startDate"), "1900-01-02T00:00:00")
      Dim endDate As String = OverrideBlank(request.QueryString("endDate"), "2079-01-01T00:00:00")
      Dim allocateBy As Long = 0, glKey As Long = 0, companyTypeKey As Long = 0, officeKey As Long = 0
      Dim projectTypeKey As Long = 0, projectStatusKey As Long = 0, _
        clientKey As Long = 0, campaignKey As Long = 0, _
        clientDivisionKey As Long = 0, clientProductKey As Long = 0, _
        accountManagerKey As Long = 0, salesPersonKey As Long = 0, _
        parentCompanyKey As Long = 0

      Dim glCompany As String = OverrideBlank(request.QueryString("glCompany"), String.Empty)
      Dim companyType As String = OverrideBlank(request.QueryString("companyType"), String.Empty)
      Dim office As String = OverrideBlank(request.QueryString("office"), String.Empty)
      Dim projectType As String = OverrideBlank(request.QueryString("projectType"), String.Empty)
      Dim projectStatus As String = OverrideBlank(request.QueryString("projectStatus"), String.Empty)
      Dim client As String = OverrideBlank(request.QueryString("client"), String.Empty)
      Dim campaignID As String = OverrideBlank(request.QueryString("campaignID"), String.Empty)
      Dim clientDivion As String = OverrideBlank(request.QueryString("clientDivion"), String.Empty)
      Dim clientPrducts As String = OverrideBlank(request.QueryString("clientPrducts"), String.Empty)
      Dim accountManager As String = OverrideBlank(request.QueryString("accountManager"), String.Empty)
      Dim salesPerson As String = OverrideBlank(request.QueryString("salesPerson"), String.Empty)
      Dim parentCompany As String = OverrideBlank(request.QueryString("parentCompany"), String.Empty)

      Dim subtractCostsString As String = OverrideBlank(request.QueryString("subtractCosts"), String.Empty)
      Dim projectClosed As String = OverrideBlank(request.QueryString("projectClosed"), String.Empty)
      Dim projectClosedNo As Short = 0  ' Report Codes -1=ALL, 0=Open,  1=Closed
      Dim reportKey As Long = 0
      Dim delimiter As String = "|"
      ' dynamicOptions collects only the options that were supplied and passed validation, keyed
      ' by the names the report runner reads. Filters that were not given are simply left out.
      Dim dynamicOptions As New ASObject
      Dim invalidData As Boolean = False
      Dim errString As String = String.Empty

      ' ------- layout ---
      If layout.Length > 0 Then
        ' getReportKeyByName resolves the layout name. A key above zero is stored as reportKey,
        ' and any other result is an error.
        reportKey = getReportKeyByName(layout)
        If reportKey > 0 Then
          dynamicOptions("reportKey") = reportKey
        Else
          If errString.Length > 0 Then errString &= delimiter
          errString &= "The value '" & layout & "' in field layout is not valid"
          invalidData = True
        End If
      Else
        If errString.Length > 0 Then errString = errString & delimiter
        errString &= "The field layout is required"
        invalidData = True
      End If

      ' The report definition is loaded before the remaining fields are checked, using whatever
      ' reportKey was found. When the layout check failed, that key is 0.
      Dim myReportingManager As GALTEVIO.Reports.Framework.Platinum.ReportingManager = New GALTEVIO.Reports.Framework.Platinum.ReportingManager()
      Dim aso As New RemoteObjectRequest(companyKey, userKey)
      aso.clearParams()
      aso.addParam("reportKey", reportKey)
      Dim report As ASObject = myReportingManager.loadReport(aso)
      loadReport(report)

      ' ------ allocateBy --------------
      If allocateByValue.Length > 0 Then
        ' allocateBy is required here, unlike the detail report, where allocate has a default. The
        ' name is resolved to an overhead allocation key.
        allocateBy = ag.GetAllocateOHKey(allocateByValue)
        If allocateBy > 0 Then
          dynamicOptions("AllocateKey") = allocateBy
        Else
          If errString.Length > 0 Then errString &= delimiter
          errString &= "The value '" & allocateByValue & "' in field allocateBy is not valid"
          invalidData = True
        End If
      Else
        If errString.Length > 0 Then errString &= delimiter
        errString &= "The field allocatedBy is required"
        invalidData = True
      End If

      ' ------ startDate ----
      If validDate(startDate) Then
        dynamicOptions("StartDate") = startDate
      Else
        If errString.Length > 0 Then errString &= delimiter
        errString &= "The value '" & startDate & "' in field startDate is not valid"
        invalidData = True
      End If

      ' ------endDate-----------
      If validDate(endDate) Then
        dynamicOptions("EndDate") = endDate
      Else
        If errString.Length > 0 Then errString &= delimiter
        errString &= "The value '" & endDate & "' in field endDate is not valid"
        invalidData = True
      End If

      ' --- project type -----
      If projectType.Length > 0 Then
        ' Project types, project statuses, GL companies and offices each accept several
        ' pipe-separated names. Each name must resolve to a key above zero, and the keys are
        ' stored through getCommaSeparatedList only if no error has been recorded so far.
        Dim projectTypes As [String]() = projectType.Split(CType("|", [Char]))
        Dim validTypeList As List(Of Long) = New List(Of Long)()
        For i As Integer = 0 To projectTypes.Length - 1

          projectTypeKey = ag.ValidProjectType(companyKey, projectTypes(i))
          If projectTypeKey > 0 Then
            validTypeList.Add(projectTypeKey)
          Else
            If errString.Length > 0 Then errString &= delimiter
            errString &= "The value '" & projectType & "' in field Project Type is not valid"
            invalidData = True
          End If
        Next

        If Not invalidData Then
          dynamicOptions("ProjectTypeKey") = getCommaSeparatedList(validTypeList)
        End If
      End If

      ' --- project Status--
      If projectStatus.Length > 0 Then
        Dim projectStatusList As [String]() = projectStatus.Split(CType("|", [Char]))
        Dim validprojectStstusList As List(Of Long) = New List(Of Long)()
        For j As Integer = 0 To projectStatusList.Length - 1

          projectStatusKey = ag.ValidProjectStatus(companyKey, projectStatusList(j))
          If projectStatusKey > 0 Then
            validprojectStstusList.Add(projectStatusKey)
          Else
            If errString.Length > 0 Then errString &= delimiter
            errString &= "The value '" & projectStatus & "' in field Project Status is not valid"
            invalidData = True
          End If
        Next
        If Not invalidData Then
          dynamicOptions("ProjectStatusKey") = getCommaSeparatedList(validprojectStstusList)
        End If
      End If


      ' ------ glCompanyKeys--
      If glCompany.Length > 0 Then
        Dim glComapnys As [String]() = glCompany.Split(CType("|", [Char]))
        Dim validComList As List(Of Long) = New List(Of Long)()
        For k As Integer = 0 To glComapnys.Length - 1
          glKey = ag.ValidGLCompany(companyKey, glComapnys(k))
          If glKey > 0 Then
            validComList.Add(glKey)
          Else
            If errString.Length > 0 Then errString &= delimiter
            errString &= "The value '" & glCompany & "' in field glCompany is not valid"
            invalidData = True
          End If
        Next
        If Not invalidData Then
          dynamicOptions("GLCompanyKeys") = getCommaSeparatedList(validComList)
        End If
      End If

      '---- companyType
      If companyType.Length > 0 Then
        companyTypeKey = ag.ValidCompanyType(companyKey, companyType)
        ' A company type that does not resolve is still accepted when it is the literal "all
        ' company types" in any letter case, and then key 0 is stored.
        If companyTypeKey > 0 Or companyType.ToLower = "all company types" Then
          dynamicOptions("CompanyTypeKey") = companyTypeKey
        Else
          If errString.Length > 0 Then errString &= delimiter
          errString &= "The value '" & companyType & "' in field Company Type is not valid"
          invalidData = True
        End If
      End If

      '---- client ------------
      If client.Length > 0 Then
        clientKey = ag.ValidClient(companyKey, client)
        If clientKey > 0 Then
          dynamicOptions("ClientKey") = clientKey
        Else
          If errString.Length > 0 Then errString &= delimiter
          errString &= "The value '" & client & "' in field Client is not valid"
          invalidData = True
        End If
      End If

      '----campaignID--------
      If campaignID.Length > 0 Then
        ' The campaign is looked up under clientKey, so client must be processed first, and a
        ' blank client gives the lookup 0. The literal "all campaigns" in any letter case is
        ' accepted and stored with key 0.
        campaignKey = ag.ValidCampaign(companyKey, clientKey, campaignID)
        If campaignKey > 0 Or campaignID.ToLower = "all campaigns" Then
          dynamicOptions("CampaignKey") = campaignKey
        Else
          If errString.Length > 0 Then errString &= delimiter
          errString &= "The value '" & campaignID & "' in field Campaign ID is not valid"
          invalidData = True
        End If
      End If
      '----Client Division ------
      If clientDivion.Length > 0 Then
        ' Client division is resolved within clientKey, and client product within both clientKey
        ' and clientDivisionKey. These three blocks must therefore stay in this order.
        clientDivisionKey = ag.validClientDivision(companyKey, clientKey, clientDivion)
        If clientDivisionKey > 0 Then
          dynamicOptions("ClientDivisionKey") = clientDivisionKey
        Else
          If errString.Length > 0 Then errString &= delimiter
          errString &= "The value '" & clientDivion & "' in field Client Division is not valid"
          invalidData = True
        End If
      End If

      '----Client Products -----------
      If clientPrducts.Length > 0 Then
        clientProductKey = ag.validClientProduct(companyKey, clientKey, clientDivisionKey, clientPrducts)
        If clientProductKey > 0 Then
          dynamicOptions("ClientProductsKey") = clientProductKey
        Else
          If errString.Length > 0 Then errString &= delimiter
          errString &= "The value '" & clientPrducts & "' in field Client Products is not valid"
          invalidData = True
        End If
      End If

      '---salesPerson-----------
      If salesPerson.Length > 0 Then
        ' The sales person is matched as an Employee user, using the query string value read
        ' directly here.
        salesPersonKey = ag.validUser(companyKey, request.QueryString("salesPerson"),
                                   GALTEVIO.Framework.UserType.Employee)
        If salesPersonKey > 0 Then
          dynamicOptions("SalesPersonKey") = salesPersonKey
        Else
          If errString.Length > 0 Then errString &= delimiter
          errString &= "The value '" & salesPerson & "' in field salesPerson is not valid"
          invalidData = True
        End If
      End If

      ' --- accountManager---------------

      If accountManager.Length > 0 Then
        ' The account manager is matched the same way, as an Employee user.
        accountManagerKey = ag.validUser(companyKey, accountManager, GALTEVIO.Framework.UserType.Employee)
        If accountManagerKey > 0 Then
          dynamicOptions("AccountManagerKey") = accountManagerKey
        Else
          If errString.Length > 0 Then errString &= delimiter
          errString &= "The value '" & accountManager & "' in field accountManager is not valid"
          invalidData = True
        End If
      End If

      '----- office --------------
      If office.Length > 0 Then
        Dim officeName As [String]() = office.Split(CType("|", [Char]))
        Dim validofficeList As List(Of Long) = New List(Of Long)()
        For j As Integer = 0 To officeName.Length - 1

          officeKey = ag.ValidOffice(companyKey, officeName(j))
          If officeKey > 0 Then
            validofficeList.Add(officeKey)
          Else
            If errString.Length > 0 Then errString &= delimiter
            errString &= "The value '" & office & "' in field office is not valid"
            invalidData = True
          End If
        Next
        If Not invalidData Then
          dynamicOptions("OfficeKeys") = getCommaSeparatedList(validofficeList)
        End If
      End If

      ' -----parentCompaniesr
      If parentCompany.Length > 0 Then
        ' The parent company is resolved by company name.
        parentCompanyKey = ag.ValidCompanyName(companyKey, parentCompany)
        If parentCompanyKey > 0 Then
          dynamicOptions("ParentCompanyKey") = parentCompanyKey
        Else
          If errString.Length > 0 Then errString &= delimiter
          errString &= "The value '" & parentCompany & "' in field parentCompany is not valid"
          invalidData = True
        End If
      End If

      ' ----subtractCosts --------------
      If subtractCostsString.Length > 0 Then
        ' When subtractCosts is absent, no SubtractCostsBeforeAllocation option is added.
        dynamicOptions("SubtractCostsBeforeAllocation") = ValidBoolean(subtractCostsString)
      End If

      ' ---projectClosed
      If projectClosed.Length > 0 Then
        ' validProjectClosed maps the text to a report code, and any result below -1 is treated as
        ' not recognised.
        projectClosedNo = validProjectClosed(projectClosed)
        If projectClosedNo >= -1 Then
          dynamicOptions("ProjectClosed") = projectClosedNo
        Else
          If errString.Length > 0 Then errString &= delimiter
          errString &= "The value '" & projectClosed & "' in field Project Closed is not valid"
          invalidData = True
        End If
      End If

      ' -----Now run the report
      '   Run the report
      aso.addParam("dynamicOptions", dynamicOptions)
      ' The request already holds reportKey. dynamicOptions and the loaded report definition are
      ' added to it before the listing runs.
      aso.addParam("report", report)

      Dim results As ASObject = New ASObject()
      If Not invalidData Then
        ' runListing runs only when every check passed. Otherwise results carries the errors entry
        ' with the pipe-joined message.
        results = myReportingManager.runListing(aso)
      Else
        Dim ex As ASObject = New ASObject()
        ex("message") = errString
        results.Add("errors", ex)
      End If

      'Change The Responses to match the layout requested in the API Call if there is one
      If layout.Length > 0 Then
        ' We will need to use the layout report used for the second pass of the command execution.
        reformatTableToMatchLayout(report, results)
      End If
      ' Whenever a layout was given, results has first gone through reformatTableToMatchLayout
      ' with the loaded report, including when it holds only errors.
      Return results
    End Function
    '
    ' =====================================================================
    'end method
  End Class
End Namespace
