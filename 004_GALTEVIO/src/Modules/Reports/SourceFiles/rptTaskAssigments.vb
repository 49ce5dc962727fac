' Prints one subreport row per task assignment, showing the title, the assigned users' initials,
' the planned and actual dates, the actual hours and the percent complete. ReportStart reads the
' public task and layout fields, moves the text boxes to match, and loads the task's assigned
' users into a DataView once. Each Detail Format then fills the boxes from the current row and
' filters that view by the row's TaskAssignmentKey to build the initials. GetAssigned must run
' before GetAssignedInitals, because dvAssigned stays Nothing until then.
Imports System.ComponentModel
Imports GALTEVIO.Framework
Namespace Modules.Reports.SourceFiles
Public Class rptTaskAssigments
    Inherits GrapeCity.ActiveReports.SectionReport
    ''' <summary>
    ''' TaskKey, TaskLevel and the Left and Right fields below are read only in ReportStart, so
    ''' changing them after the report has started has no effect.
    ''' </summary>
    Public TaskKey As Long
    Public TaskLevel As Long
    Public PlanStartLeft As Double
    Public PlanCompleteLeft As Double
    Public ActStartLeft As Double
    Public ActCompleteLeft As Double
    Public PercLeft As Double
    Dim u As New Utilities
    ''' <summary>
    ''' Filled once per run by GetAssigned, then refiltered for every detail row.
    ''' </summary>
    Dim dvAssigned As DataView
    Public AssignedRight As Double

#Region " ActiveReports Designer generated code "

    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private txtPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPlanComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtActHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtActStart As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtActComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTitle As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAssigned As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim resources As New ComponentResourceManager(GetType(rptTaskAssigments))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtPlanStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanComplete = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActComplete = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTitle = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAssigned = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        CType(Me.txtPlanStart, ISupportInitialize).BeginInit()
        CType(Me.txtPlanComplete, ISupportInitialize).BeginInit()
        CType(Me.txtActHours, ISupportInitialize).BeginInit()
        CType(Me.txtActStart, ISupportInitialize).BeginInit()
        CType(Me.txtActComplete, ISupportInitialize).BeginInit()
        CType(Me.txtPerc, ISupportInitialize).BeginInit()
        CType(Me.txtTitle, ISupportInitialize).BeginInit()
        CType(Me.txtAssigned, ISupportInitialize).BeginInit()
        CType(Me, ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPlanStart, Me.txtPlanComplete, Me.txtActHours, Me.txtActStart, Me.txtActComplete, Me.txtPerc, Me.txtTitle, Me.txtAssigned})
        Me.Detail.Height = 0.1354167!
        Me.Detail.Name = "Detail"
        '
        'txtPlanStart
        '
        Me.txtPlanStart.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPlanStart.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPlanStart.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPlanStart.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPlanStart.Border.RightColor = System.Drawing.Color.Black
        Me.txtPlanStart.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPlanStart.Border.TopColor = System.Drawing.Color.Black
        Me.txtPlanStart.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPlanStart.Height = 0.125!
        Me.txtPlanStart.Left = 2.875!
        Me.txtPlanStart.Name = "txtPlanStart"
        Me.txtPlanStart.OutputFormat = resources.GetString("txtPlanStart.OutputFormat")
        Me.txtPlanStart.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtPlanStart.Text = Nothing
        Me.txtPlanStart.Top = 0.0!
        Me.txtPlanStart.Width = 0.703125!
        '
        'txtPlanComplete
        '
        Me.txtPlanComplete.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPlanComplete.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPlanComplete.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPlanComplete.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPlanComplete.Border.RightColor = System.Drawing.Color.Black
        Me.txtPlanComplete.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPlanComplete.Border.TopColor = System.Drawing.Color.Black
        Me.txtPlanComplete.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPlanComplete.Height = 0.125!
        Me.txtPlanComplete.Left = 3.625!
        Me.txtPlanComplete.Name = "txtPlanComplete"
        Me.txtPlanComplete.OutputFormat = resources.GetString("txtPlanComplete.OutputFormat")
        Me.txtPlanComplete.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtPlanComplete.Text = Nothing
        Me.txtPlanComplete.Top = 0.0!
        Me.txtPlanComplete.Width = 0.734375!
        '
        'txtActHours
        '
        Me.txtActHours.Border.BottomColor = System.Drawing.Color.Black
        Me.txtActHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtActHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtActHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtActHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActHours.DataField = "ActHours"
        Me.txtActHours.Height = 0.125!
        Me.txtActHours.Left = 4.4375!
        Me.txtActHours.Name = "txtActHours"
        Me.txtActHours.OutputFormat = resources.GetString("txtActHours.OutputFormat")
        Me.txtActHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtActHours.Text = Nothing
        Me.txtActHours.Top = 0.0!
        Me.txtActHours.Width = 0.5!
        '
        'txtActStart
        '
        Me.txtActStart.Border.BottomColor = System.Drawing.Color.Black
        Me.txtActStart.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActStart.Border.LeftColor = System.Drawing.Color.Black
        Me.txtActStart.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActStart.Border.RightColor = System.Drawing.Color.Black
        Me.txtActStart.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActStart.Border.TopColor = System.Drawing.Color.Black
        Me.txtActStart.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActStart.Height = 0.125!
        Me.txtActStart.Left = 5.0!
        Me.txtActStart.Name = "txtActStart"
        Me.txtActStart.OutputFormat = resources.GetString("txtActStart.OutputFormat")
        Me.txtActStart.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtActStart.Text = Nothing
        Me.txtActStart.Top = 0.0!
        Me.txtActStart.Width = 0.765625!
        '
        'txtActComplete
        '
        Me.txtActComplete.Border.BottomColor = System.Drawing.Color.Black
        Me.txtActComplete.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActComplete.Border.LeftColor = System.Drawing.Color.Black
        Me.txtActComplete.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActComplete.Border.RightColor = System.Drawing.Color.Black
        Me.txtActComplete.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActComplete.Border.TopColor = System.Drawing.Color.Black
        Me.txtActComplete.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActComplete.Height = 0.125!
        Me.txtActComplete.Left = 5.9375!
        Me.txtActComplete.Name = "txtActComplete"
        Me.txtActComplete.OutputFormat = resources.GetString("txtActComplete.OutputFormat")
        Me.txtActComplete.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtActComplete.Text = Nothing
        Me.txtActComplete.Top = 0.0!
        Me.txtActComplete.Width = 0.765625!
        '
        'txtPerc
        '
        Me.txtPerc.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPerc.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPerc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPerc.Border.RightColor = System.Drawing.Color.Black
        Me.txtPerc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPerc.Border.TopColor = System.Drawing.Color.Black
        Me.txtPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPerc.DataField = "PercComp"
        Me.txtPerc.Height = 0.125!
        Me.txtPerc.Left = 6.8125!
        Me.txtPerc.Name = "txtPerc"
        Me.txtPerc.OutputFormat = resources.GetString("txtPerc.OutputFormat")
        Me.txtPerc.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtPerc.Text = Nothing
        Me.txtPerc.Top = 0.0!
        Me.txtPerc.Width = 0.4375!
        '
        'txtTitle
        '
        Me.txtTitle.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTitle.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTitle.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTitle.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTitle.Border.RightColor = System.Drawing.Color.Black
        Me.txtTitle.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTitle.Border.TopColor = System.Drawing.Color.Black
        Me.txtTitle.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTitle.Height = 0.125!
        Me.txtTitle.Left = 0.0625!
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.OutputFormat = resources.GetString("txtTitle.OutputFormat")
        Me.txtTitle.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtTitle.Text = Nothing
        Me.txtTitle.Top = 0.0!
        Me.txtTitle.Width = 1.947917!
        '
        'txtAssigned
        '
        Me.txtAssigned.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAssigned.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAssigned.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAssigned.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAssigned.Border.RightColor = System.Drawing.Color.Black
        Me.txtAssigned.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAssigned.Border.TopColor = System.Drawing.Color.Black
        Me.txtAssigned.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAssigned.Height = 0.125!
        Me.txtAssigned.Left = 2.03125!
        Me.txtAssigned.Name = "txtAssigned"
        Me.txtAssigned.OutputFormat = resources.GetString("txtAssigned.OutputFormat")
        Me.txtAssigned.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; "
        Me.txtAssigned.Text = Nothing
        Me.txtAssigned.Top = 0.0!
        Me.txtAssigned.Width = 0.7916667!
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'rptTaskAssigments
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.833333!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        CType(Me.txtPlanStart, ISupportInitialize).EndInit()
        CType(Me.txtPlanComplete, ISupportInitialize).EndInit()
        CType(Me.txtActHours, ISupportInitialize).EndInit()
        CType(Me.txtActStart, ISupportInitialize).EndInit()
        CType(Me.txtActComplete, ISupportInitialize).EndInit()
        CType(Me.txtPerc, ISupportInitialize).EndInit()
        CType(Me.txtTitle, ISupportInitialize).EndInit()
        CType(Me.txtAssigned, ISupportInitialize).EndInit()
        CType(Me, ISupportInitialize).EndInit()
    End Sub

#End Region

    ''' <summary>
    ''' ReportStart runs before any Detail Format, so the assigned-user list is loaded here, once
    ''' per task, for every row to filter. All position fields are 0 unless set before the report
    ''' runs.
    ''' </summary>
    Private Sub rptTaskAssignments_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' These values replace the designer positions set in InitializeComponent, so the column
        ' layout comes from whoever sets the public fields.
        txtPlanStart.Left = PlanStartLeft
        txtPlanComplete.Left = PlanCompleteLeft
        txtActStart.Left = ActStartLeft
        txtActComplete.Left = ActCompleteLeft
        txtPerc.Left = PercLeft
        ' AssignedRight is the right edge of the initials column.
        txtAssigned.Left = AssignedRight - txtAssigned.Width
        ' Indents the title a quarter inch per level plus an eighth. Level 2 gives a left of
        ' 0.625.
        txtTitle.Left = (TaskLevel + 0.5) * 0.25
        ' The title ends where the assigned column starts, so deeper levels get a narrower title.
        txtTitle.Width = AssignedRight - txtAssigned.Width - ((TaskLevel + 0.5) * 0.25)
        'get assigned users
        GetAssigned(TaskKey)
    End Sub

    Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
        txtTitle.Text = u.OverrideNull(Fields("Title").Value, Fields("TaskName").Value)
        ' ActHours and PercComp are bound through DataField and need no code here, while the date
        ' columns are formatted through Common.FormatDayDate.
        txtPlanStart.Text = Common.FormatDayDate(Fields("PlanStart").Value)
        txtPlanComplete.Text = Common.FormatDayDate(Fields("PlanComplete").Value)
        ' The initials come from the view loaded at ReportStart, so no query runs per row.
        txtAssigned.Text = GetAssignedInitals(Fields("TaskAssignmentKey").Value)
        txtActStart.Text = Common.FormatDayDate(Fields("ActStart").Value)
        txtActComplete.Text = Common.FormatDayDate(Fields("ActComplete").Value)
    End Sub

    Private Sub GetAssigned(ByVal lTaskKey As Long)
        Dim oDal As New DAL
        oDal.RemoveParameters(False)
        oDal.AddParameter("@TaskKey", SqlDbType.Int, lTaskKey)
        ' The procedure returns users for every assignment of the task, and each row must carry
        ' the TaskAssignmentKey and Initials columns that GetAssignedInitals filters and reads.
        dvAssigned = oDal.ExecuteDataView("sptTaskAssignmentUserGetUserList")
    End Sub

    Private Function GetAssignedInitals(ByVal lTaskAssignmentKey As Long) As String
        Dim sRet As String = ""

        ' Each row replaces the filter, so the view only ever shows one assignment's users.
        dvAssigned.RowFilter = "TaskAssignmentKey = " & lTaskAssignmentKey
        For Each drv As DataRowView In dvAssigned
            sRet &= drv("Initials") & ", "
        Next
        ' Drops the trailing ", ": "AB, CD, " becomes "AB, CD". With no users it returns "".
        If Len(sRet) > 0 Then
            Return Left(sRet, Len(sRet) - 2)
        Else
            Return ""
        End If
    End Function

End Class
End Namespace
