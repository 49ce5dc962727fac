' Sets up the "Project Tasks By Person" report. The constructor builds the components and loads a
' translation table. When the report starts, it sets the title layout, and for Excel export it
' stops wrapping in three text boxes.
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
Partial Public Class rptTasks_ByUser
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        ' In this JSON, only key 36089 carries German, Spanish and French text; the other controls
        ' have empty entries.
        Me.loadLanguage("{'Field22':{},'txtEstHrs':{},'txtSummaryTask':{},'S_36089':{'text':'Project Tasks By Person','DE':'Projektaufgaben nach Person','stringKey':36089,'ES':'Tareas del proyecto por persona','FR':'Tâches de projet par personne'},'Comments1':{},'Comments2':{},'txtProjectName':{},'txtTaskName':{},'Field25':{},'Field24':{},'txtAssignedName':{},'Field21':{},'Field20':{}}")
    End Sub

    Private Sub rptTasks_ByUser_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ReportStart
        ' The key 36089 in this title string matches the entry loaded in the constructor.
        Call setLayout(Me, localize("|36089|Project Tasks By Person|"), 1, "", 1, Nothing, "")


        ' Only Excel export changes wrapping; every other export type keeps the designer's wrap
        ' settings.
        If Me.reportExportType = Framework.ReportRunManager.exportType.EXCEL Then
            With Me
                txtProjectName.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtSummaryTask.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtTaskName.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            End With
        End If

    End Sub
End Class
End Namespace
