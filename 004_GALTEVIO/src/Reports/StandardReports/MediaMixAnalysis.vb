' Runs the media mix report for one user: it loads a small language table, initializes the
' request, queries spRptMediaMixAnalysis with the selected filters and fills the report object
' from the resulting view. When rows come back, it builds condition text from the end date and the
' project or client name. It then binds the conditions, data and logged-in company name. With no
' rows it records an error instead, and the report only runs when no errors exist.
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Framework

Namespace Reports.StandardReports
Public Class MediaMixAnalysis
    Inherits StandardReportBase
    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        loadLanguage("{'S_35260':{'text':'Client: ','DE':'Kunde: ','stringKey':35260,'ES':'Cliente: ','FR':'Client: '},'S_35258':{'text':'For the Year Ending ','DE':'Zum Jahresende ','stringKey':35258,'ES':'Para el fin del año ','FR':'Pour la fin de l’année '},'S_35259':{'text':'Project: ','DE':'Projekt: ','stringKey':35259,'ES':'Proyecto: ','FR':'Projet: '}}")
        ' If initReport fails, the response is returned at once, before any query runs or the end
        ' time is set.
        If (Not initReport(request, False)) Then Return response
        reportName = "MediaMixAnalysis"
        rpt = New rptMediaMixAnalysis

        Dim session As New GALTEVIO.Framework.DBSession
        session.Load("user", userKey)
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        ' Blank client or project selections become 0, which the checks below treat as not chosen.
        d.AddParameter("@ClientKey", SqlDbType.Int, u.OverrideBlank(parms("ClientKey"), 0L))
        d.AddParameter("@ProjectKey", SqlDbType.Int, u.OverrideBlank(parms("ProjectKey"), 0L))
        d.AddParameter("@EndDate", SqlDbType.DateTime, parms("EndDate"))
        d.AddParameter("@UserKey", SqlDbType.Int, userKey)

        dv = d.ExecuteDataView("spRptMediaMixAnalysis")

        ' Insert the conditions that the user selected
        If d.Populated Then
            ' Each condition carries a string key and default text that match an entry in the
            ' language table loaded above.
            addCondition("|35258|For the Year Ending |" & u.FormatDate(parms("EndDate"), culture), 100)

            ' Project wins over client: with ProjectKey 7 and ClientKey 3, only the Project
            ' condition is added.
            If u.OverrideBlank(parms("ProjectKey"), 0L) > 0 Then
                addCondition("|35259|Project: |" & f.GetProjectName(u.OverrideBlank(parms("ProjectKey"), 0L)), 100)
            ElseIf u.OverrideBlank(parms("ClientKey"), 0L) > 0 Then
                addCondition("|35260|Client: |" & f.GetCompanyName(u.OverrideBlank(parms("ClientKey"), 0L)), 100)
            End If
            rpt.conditions = conditions
            rpt.txtConditions.Text = conditions
            rpt.DataSource = dv
            rpt.txtCompanyName.Text = session.Session("LoggedCompanyName")
        Else
            appendError("No Data Found", "row")
        End If
        ' Any recorded error, including the no-data one, skips runReport, but setEndTime still
        ' runs.
        If (Not errorsExist) Then runReport()
        setEndTime()
        Return response
    End Function

End Class
End Namespace
