' Builds a spec sheet report for a project, a campaign or a lead. The sign of ProjectKey and the
' Entity parameter choose which header row is read. That row supplies the client, title, dates,
' report-name prefix and GL company logo. The requested spec sheet keys, reduced to numeric
' values, then select the detail rows bound to rptSpecSheet_Project. The header parameters are
' removed from the shared dbCommand before each later query, so one command object serves every
' step in sequence.
Imports com.TheSilentGroup.Fluorine
Imports WJFramework
Imports WJApplicationFramework
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
Public Class ProjectSpecSheet : Inherits StandardReportBase
    ''' <summary>
    ''' Uses the base class's data access object, so parameters added here stay on it until
    ''' RemoveParameters is called.
    ''' </summary>
    Private dbCommand As GALTEVIO.Framework.DAL = d

    Public Overrides Function run(ByVal request As ASObject) As ASObject
        Dim aspxCaller As Boolean = OverrideBlank(request("aspxCaller"), False)
        ' When initReport fails, the response it prepared is returned untouched and nothing is
        ' queried.
        If initReport(request, aspxCaller) = False Then Return response

        reportName = "ProjectSpecSheet"

        dbCommand.RemoveParameters(False)

        Dim specView As DataView, txt As Object
        'Parameter variables
        Dim specSheetKey As String = OverrideBlank(parms("SpecSheetKey"))
        ' ProjectKey carries three meanings: a negative value is a negated campaign key, and a
        ' non-negative value is a lead key when Entity is "Lead" or a project key otherwise.
        Dim projectKey As Int64 = OverrideBlank(parms("ProjectKey"), 0)
        Dim entity As String = OverrideBlank(parms("Entity"), "Project")
        Dim leadKey As Long = 0
        Dim campaignKey As Long = 0
        Dim displayProjDates As Boolean = OverrideBlank(parms("DisplayProjectDates"), True)

        Dim runReportOnly As Boolean = OverrideBlank(parms("runReportOnly"), False)

        'variables
        Dim reportID As String = ""
        Dim GLCompanyKey As Int64 = 0
        Dim glCompanyLogo As String = ""
        Dim clientName As String = ""
        Dim title1 As String = ""
        Dim startDate As String = ""
        Dim endDate As String = ""
        Dim CampaignView As Boolean = False
        Dim OpportunityView As Boolean = False
        'Fixed Params
        If projectKey < 0 Then
            ' For example, ProjectKey -25 gives campaignKey 25, which later selects the campaign
            ' branch.
            campaignKey = (projectKey * -1)
        Else
            If entity = "Lead" Then
                leadKey = projectKey
            End If
        End If
        'Build the in clause list
        If specSheetKey.Length > 0 Then
            ' A leading comma is added so every key, including the first, is preceded by a comma
            ' when appended after the literal 0 in the IN clause.
            If specSheetKey.StartsWith(",") = False Then specSheetKey = "," & specSheetKey
        End If
        'Keep only numeric keys in the in clause list
        Dim safeKeys As String = ""
        ' Each part is trimmed and kept only if it parses as a Long, and the result is rebuilt as
        ' ",n,n". For example, "12, x,7" becomes ",12, x,7", splits into "", "12", " x" and "7",
        ' and yields ",12,7". An empty input yields an empty string.
        For Each keyPart As String In specSheetKey.Split(","c)
            Dim keyValue As Long
            If Long.TryParse(keyPart.Trim(), keyValue) Then safeKeys &= "," & keyValue.ToString()
        Next
        specSheetKey = safeKeys

        'Get variable parameters
        Dim row As DataRow
        'campaignKey
        If campaignKey > 0 Then
            CampaignView = True
            dbCommand.AddParameter("@CampaignKey", SqlDbType.Int, campaignKey)
            row = dbCommand.ExecuteDataRow("sptCampaignGet")
            ' Spaces in the ID become underscores because the ID is used as a prefix of
            ' reportName.
            reportID = OverrideNull(row("CampaignID"), "").Replace(" ", "_")
            GLCompanyKey = OverrideNull(row("GLCompanyKey"), 0)
            clientName = OverrideNull(row("ClientFullName"))
            title1 = OverrideNull(row("CampaignFullName"))
            startDate = FormatDate(row("StartDate"), culture, 0)
            endDate = FormatDate(row("EndDate"), culture, 0)
            CampaignView = True
            OpportunityView = False
            'opportunityKey
        Else
            If leadKey > 0 Then
                OpportunityView = True
                dbCommand.AddParameter("@LeadKey", SqlDbType.Int, leadKey)
                row = dbCommand.ExecuteDataRow("sptLeadGet")
                reportID = OverrideNull(row("LeadID"), "").Replace(" ", "_")
                GLCompanyKey = OverrideNull(row("GLCompanyKey"), 0)
                clientName = OverrideNull(row("CompanyName"))
                title1 = OverrideNull(row("Subject"))
                startDate = ""
                endDate = ""
                CampaignView = False
                OpportunityView = True
            Else
                ' A ProjectKey of 0 with Entity other than "Lead" also reaches this branch and is
                ' passed as 0.
                dbCommand.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
                row = dbCommand.ExecuteDataRow("sptProjectGetBasic")
                reportID = OverrideNull(row("ProjectNumber"), "").Replace(" ", "_")
                GLCompanyKey = OverrideNull(row("GLCompanyKey"), 0)
                clientName = OverrideNull(row("ClientName"))
                title1 = OverrideNull(row("ProjectNumber")) & " - " & OverrideNull(row("ProjectName"))
                startDate = FormatDate(row("StartDate"), culture, 0)
                endDate = FormatDate(row("CompleteDate"), culture, 0)
                CampaignView = False
                OpportunityView = False
            End If
        End If
        If reportID.Length > 0 Then
            ' For example, ProjectNumber "P 100" gives reportName "P_100-ProjectSpecSheet".
            reportName = reportID & "-" & reportName
        End If
        'get glCompany info
        If GLCompanyKey > 0 Then
            Dim GLCompanyRow As DataRow = GetGLCompanyRow(GLCompanyKey)
            If GLCompanyRow IsNot Nothing Then
                glCompanyLogo = OverrideNull(GLCompanyRow("ReportLogo"), "")
            End If
        End If

        ' Populated reports whether the header lookup just run on dbCommand returned data. If it
        ' did not, the report stops with a No Data Found error.
        If dbCommand.Populated Then
            ' The header-lookup parameter is cleared so it is not sent with the text query below.
            dbCommand.RemoveParameters(False)
            'get data
            Dim sql As String = "Select ss.*, fs.FieldSetName from tSpecSheet ss (nolock) "
            sql &= "LEFT JOIN tObjectFieldSet ofs (nolock) ON ss.CustomFieldKey = ofs.ObjectFieldSetKey "
            sql &= "LEFT JOIN tFieldSet fs (nolock) ON ofs.FieldSetKey = fs.FieldSetKey "
            ' The leading 0 keeps the IN list valid when no numeric keys were supplied. For
            ' example, ",12,7" produces "in (0,12,7)" and an empty list produces "in (0)".
            sql &= "where ss.SpecSheetKey in (0" & specSheetKey & ") Order by DisplayOrder"

            specView = dbCommand.ExecuteDataView(CommandType.Text, sql)
            ' With no matching spec sheet rows, the branch below falls back to the spec sheet list
            ' for the entity.
            If dbCommand.Populated Then
                txt = Nothing
                rpt = New rptSpecSheet_Project
                rpt.ShowProjDates = displayProjDates
                rpt.printFormat = OverrideBlank(parms("PrintFormat"), False)
                rpt.specPageBreak = OverrideBlank(parms("SpecSheetPageBreak"), True)
                rpt.txtClientName.Text = clientName
                rpt.txtProjectName.Text = title1
                rpt.txtStartDate.Value = startDate
                rpt.txtEndDate.Value = endDate
                rpt.CampaignView = CampaignView
                rpt.OpportunityView = OpportunityView

                rpt.glCompanyLogo = glCompanyLogo
                rpt.DataSource = specView


                rpt.ClientLabel = parms("ClientLabel")
                If errorsExist = False Then
                    runReport()
                    ' When runReportOnly is set, the built report object is also returned to the
                    ' caller in the response.
                    If runReportOnly Then response("report") = rpt
                End If
            Else
                dbCommand.AddParameter("@Entity", "Project")
                dbCommand.AddParameter("@EntityKey", parms("ProjectKey"))
                ' Only the header text boxes, print format and page break are set here.
                ' ShowProjDates, CampaignView, OpportunityView and the logo keep the report's own
                ' values.
                dv = dbCommand.ExecuteDataView("sptSpecSheetGetList")

                rpt = New rptSpecSheet_Project
                ' The header here is filled from the values read from the row fetched above.
                rpt.txtClientName.Text = clientName
                rpt.txtProjectName.Text = title1
                rpt.txtStartDate.Value = startDate
                rpt.txtEndDate.Value = endDate
                rpt.printFormat = OverrideBlank(parms("PrintFormat"), False)
                rpt.specPageBreak = OverrideBlank(parms("SpecSheetPageBreak"), True)
                rpt.DataSource = dv

                rpt.ClientLabel = parms("ClientLabel")
                If errorsExist = False Then runReport()
            End If
        Else
            ' This error is reached only when the header lookup returned no data. setEndTime still
            ' runs afterward.
            appendError("No Data Found", "row")
        End If

        setEndTime()

        Return response


    End Function

End Class
End Namespace
