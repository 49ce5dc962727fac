' Builds the opportunity activity report: the constructor loads per-language captions, report
' start applies the layout, and each detail row picks which date to show and renders notes as
' HTML.
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Partial Public Class rptOpportunitySnapshotActivity
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Passed to ToLocalDate on every detail row; stays 0 unless assigned before rendering.
    ''' </summary>
    Public culture As Integer

    Public Sub New()
        InitializeComponent()
        ' Maps each caption box to English text, a string key, and French, Spanish and German
        ' variants.
        loadLanguage("{'txtSubject':{'FR':'Objet','stringKey':34468,'text':'Subject','ES':'Asunto','DE':'Betreff'},'txtAssignedUserName':{'FR':'AssignedUserName','stringKey':34469,'text':'AssignedUserName','ES':'AssignedUserName','DE':'AssignedUserName'},'txtActivityType':{'FR':'ActivitéType','stringKey':34470,'text':'ActivityType','ES':'ActivityType','DE':'Activitytype'},'txtContactUserName':{'FR':'ContactezUserName','stringKey':34472,'text':'ContactUserName','ES':'ContactUserName','DE':'ContactUserName'},'txtActivityDate':{'FR':'ActivitéDate','stringKey':34473,'text':'ActivityDate','ES':'ActivityDate','DE':'ActivityDate'},'txtCompany':{'FR':'Companyname','stringKey':34471,'text':'CompanyName','ES':'Companyname','DE':'Companyname'}}")
    End Sub

    Private Sub rptOpportunitySnapshotActivity_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        Me.setLayout(Me, "", 1, "", 1, Nothing, "")
    End Sub

    Private Sub Detail1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.Format
        ' Completed rows show DateCompleted, others ActivityDate; IIf runs both ToLocalDate calls
        ' before choosing.
        txtActivityDate.Value = IIf(CBool(Me.Fields("Completed").Value), ToLocalDate(Me.Fields("DateCompleted").Value, culture), ToLocalDate(Me.Fields("ActivityDate").Value, culture))
        ' Turns encoded apostrophes in stored notes back into plain ones.
        txtNotes.Html = Replace(OverrideBlank(Me.Fields("Notes").Value), "&apos;", "'")
    End Sub

End Class
End Namespace
