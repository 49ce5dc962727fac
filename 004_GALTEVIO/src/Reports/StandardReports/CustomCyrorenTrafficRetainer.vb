' Runs the retainer traffic report. It registers localized label strings, sets up the request,
' then calls spRptCyrorenTrafficRetainer with the company key, optional client and campaign IDs
' and a date range. An exception from that call, or an empty result, is recorded as an error
' rather than thrown. The filters are still written as condition lines, and the report renders
' only if no error exists.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports System.Windows.Forms

Namespace Reports.StandardReports
Public Class CustomCyrorenTrafficRetainer
    Inherits StandardReportBase


    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        ' The stringKey values here match the numeric keys inside the addCondition texts below,
        ' for example 35067 for 'Client: '.
        loadLanguage("{'S_35067':{'text':'Client: ','DE':'Kunde: ','stringKey':35067,'ES':'Cliente: ','FR':'Client: '},'S_35070':{'text':'End Date: ','DE':'Enddatum: ','stringKey':35070,'ES':'Fecha de finalización: ','FR':'Date de fin: '},'S_35068':{'text':'Campaign: ','DE':'Kampagne: ','stringKey':35068,'ES':'Campaña: ','FR':'Campagne: '},'S_35069':{'text':'Start Date: ','DE':'Startdatum: ','stringKey':35069,'ES':'Fecha de inicio: ','FR':'Date de début: '}}")
        If Not Me.initReport(request) Then Return Me.response


        Me.reportName = "CyrorenTrafficRetainer"
        Me.rpt = New rptCyrorenTrafficRetainer

        Dim companyKey As String = CStr(Me.companyKey)
        ' Blank IDs become empty strings, so the condition lines below then show only their label.
        Dim clientID As String = Me.u.OverrideBlank(Me.parms.Item("ClientID"), "")
        Dim campaignID As String = Me.u.OverrideBlank(Me.parms.Item("CampaignID"), "")

        Try
            Me.d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            Me.d.AddParameter("@ClientID", SqlDbType.VarChar, 50, Me.u.DBValue(clientID), 0, 0)
            Me.d.AddParameter("@CampaignID", SqlDbType.VarChar, 50, Me.u.DBValue(campaignID), 0, 0)

            Me.d.AddParameter("@StartDate", SqlDbType.DateTime, Me.u.DBValue(Me.parms.Item("StartDate")))
            Me.d.AddParameter("@EndDate", SqlDbType.DateTime, Me.u.DBValue(Me.parms.Item("EndDate")))

            Me.dv = Me.d.ExecuteDataView("spRptCyrorenTrafficRetainer")
        Catch ex As Exception
            Me.appendError(ex.Message, "row", "", "")
        End Try

        If Me.d.Populated Then
            Me.rpt.DataSource = Me.dv
        Else
            Me.appendError("No Data Found", "row", "", "")
        End If

        Me.addCondition("|35067|Client: |" & clientID, 100)
        Me.addCondition("|35068|Campaign: |" & campaignID, 100)
        ' Dates are formatted with the report culture for display, while the raw parameter values
        ' are what went to the procedure.
        Me.addCondition("|35069|Start Date: |" & Me.u.FormatDate(Me.parms.Item("StartDate"), culture, 0), 100)
        Me.addCondition("|35070|End Date: |" & Me.u.FormatDate(Me.parms.Item("EndDate"), culture, 0), 100)
        Me.rpt.conditions = Me.conditions

        If Not Me.errorsExist Then Me.runReport()

        Me.setEndTime()
        Return Me.response
    End Function
End Class
End Namespace
