' Prints a landscape project status summary grouped by CustomerID, with one detail row per project
' showing status, manager initials, due date, estimated and actual hours, percent of estimate, a
' health label and notes. The embedded data source has empty connection and SQL strings, so the
' caller supplies the data. Detail_Format computes the derived cells and, when tasks are
' requested, calls GetTasks, which queries vTaskSummary for that project and attaches a new
' rptTaskDetail_SF subreport. The customer heading is not bound to a field: ReportStart and
' GroupFooter2_Format store it in msCustName, and GroupHeader2_Format prints it.
Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports.Document.Section
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Utility
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Namespace Reports.StandardReports
Public Class rptProjectStatus
    Inherits ActiveReportBase

    ''' <summary>
    ''' These public options must be set before the report runs, because GetTasks and Detail_Format
    ''' read them while each row is formatted.
    ''' </summary>
    Public dteStartDate As Date
    ''' <summary>
    ''' The range is written into the task query as MM/dd/yyyy text. Within this class the dates are
    ''' read only by GetTasks, so they narrow the task subreport and not the project rows.
    ''' </summary>
    Public dteEndDate As Date
    ''' <summary>
    ''' An empty string turns the TaskID filter off, and any other value becomes a prefix match.
    ''' </summary>
    Public sTaskID As String = ""
    ''' <summary>
    ''' True adds PercComp &lt; 100 to the filter on scheduled tasks.
    ''' </summary>
    Public bExludeCompleted As Boolean = False
    ''' <summary>
    ''' False hides the task subreport on every row and skips the per-project query entirely.
    ''' </summary>
    Public bShowTasks As Boolean = False
    ''' <summary>
    ''' Passed unchanged to each task subreport. This report's own hour columns do not read it.
    ''' </summary>
    Public bHideHours As Boolean = False
    Public notToWrap As Boolean = False
''' <summary>
''' Holds "CustomerID - CompanyName", or the localized no-client text, until the next group header
''' prints it.
''' </summary>
Private msCustName As String
''' <summary>
''' Overwritten on every Detail format. It both fills txtEstHrs and is the divisor for txtPercComp.
''' </summary>
Private mdEstimatedHours As Double

    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter

Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
	Private lblTask As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field28 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field29 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field30 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field31 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field32 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field33 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field34 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field35 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtCustomerName As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtProjectNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtEstHrs As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPercComp As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field22 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field25 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field27 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtHealth As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtDetailedNotes As GrapeCity.ActiveReports.SectionReportModel.TextBox
Private srTasks As GrapeCity.ActiveReports.SectionReportModel.SubReport

    ''' <summary>
    ''' InitializeComponent must run first because loadLanguage translates controls by name, and the
    ''' controls exist only after it creates them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Keys named after controls translate those controls. The S_ keys hold the strings that
        ' localize looks up by number.
        loadLanguage("{'Field22':{},'txtEstHrs':{},'S_36048':{'text':'RED','DE':'Rot','stringKey':36048,'ES':'Rojo','FR':'Rouge'},'S_36049':{'text':'NA','DE':'Na','stringKey':36049,'ES':'Na','FR':'Na'},'Field18':{},'Field20':{},'Field25':{},'Field30':{'FR':'Due','stringKey':34637,'text':'Due','ES':'pendiente','DE':'es ist an der Zeit'},'txtPercComp':{},'txtHealth':{},'S_36044':{'text':'Project Status Summary','DE':'Projektstatuszusammenfassung','stringKey':36044,'ES':'Resumen del estado del proyecto','FR':'Résumé de l’état du projet'},'S_36045':{'text':'No Assigned Client','DE':'Kein zugewiesener Client','stringKey':36045,'ES':'No hay cliente asignado','FR':'Aucun client affecté'},'Field28':{'FR':'Statut','stringKey':34630,'text':'Status','ES':'Estado','DE':'Status'},'txtCustomerName':{'FR':'Non affecté','stringKey':34631,'text':'Not Assigned','ES':'No asignado','DE':'Nicht zugewiesen'},'S_36047':{'text':'YELLOW','DE':'Gelb','stringKey':36047,'ES':'Amarillo','FR':'Jaune'},'S_36046':{'text':'GREEN','DE':'Grün','stringKey':36046,'ES':'Verde','FR':'Vert'},'Field29':{'FR':'Suis','stringKey':34632,'text':'AM','ES':'Soy','DE':'Bin'},'txtProjectNumber':{},'lblTask':{'FR':'Projet','stringKey':34633,'text':'Project','ES':'Proyecto','DE':'Projekt'},'Field32':{'FR':'Loi Hrs','stringKey':34629,'text':'Act Hrs','ES':'Act Hrs','DE':'Act Hrs'},'Field35':{'FR':'Commentaires','stringKey':34634,'text':'Comments','ES':'Comentarios','DE':'Kommentare'},'Field34':{'FR':'Santé','stringKey':34635,'text':'Health','ES':'Salud','DE':'Gesundheit'},'Field27':{},'Field31':{'FR':'Est Hrs','stringKey':34636,'text':'Est Hrs','ES':'Est Hrs','DE':'Est Hrs'},'Field33':{'FR':'% Loi/Est','stringKey':34638,'text':'% Act/Est','ES':'% Ley/Est','DE':'% Akt/Est'},'txtDetailedNotes':{}}")
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.    
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptProjectStatus))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtProjectNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstHrs = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPercComp = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field25 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHealth = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDetailedNotes = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.srTasks = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field34 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field35 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtCustomerName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        CType(Me.txtProjectNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercComp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHealth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDetailedNotes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field34, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCustomerName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtProjectNumber, Me.Field18, Me.txtEstHrs, Me.Field20, Me.txtPercComp, Me.Field22, Me.Field25, Me.Field27, Me.txtHealth, Me.txtDetailedNotes, Me.srTasks})
        Me.Detail.Height = 0.53125!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'txtProjectNumber
        '
        Me.txtProjectNumber.Height = 0.15625!
        Me.txtProjectNumber.Left = 0.15625!
        Me.txtProjectNumber.Name = "txtProjectNumber"
        Me.txtProjectNumber.OutputFormat = resources.GetString("txtProjectNumber.OutputFormat")
        Me.txtProjectNumber.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtProjectNumber.Tag = "detail"
        Me.txtProjectNumber.Text = Nothing
        Me.txtProjectNumber.Top = 0.0!
        Me.txtProjectNumber.Width = 2.5!
        '
        'Field18
        '
        Me.Field18.CanGrow = False
        Me.Field18.DataField = "ProjectStatus"
        Me.Field18.Height = 0.15625!
        Me.Field18.Left = 2.65625!
        Me.Field18.Name = "Field18"
        Me.Field18.OutputFormat = resources.GetString("Field18.OutputFormat")
        Me.Field18.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Field18.Tag = "detail"
        Me.Field18.Text = Nothing
        Me.Field18.Top = 0.0!
        Me.Field18.Width = 1.122!
        '
        'txtEstHrs
        '
        Me.txtEstHrs.DataField = "EstHours"
        Me.txtEstHrs.Height = 0.15625!
        Me.txtEstHrs.Left = 4.984!
        Me.txtEstHrs.Name = "txtEstHrs"
        Me.txtEstHrs.OutputFormat = resources.GetString("txtEstHrs.OutputFormat")
        Me.txtEstHrs.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtEstHrs.Tag = "detail"
        Me.txtEstHrs.Text = Nothing
        Me.txtEstHrs.Top = 0.0!
        Me.txtEstHrs.Width = 0.53!
        '
        'Field20
        '
        Me.Field20.DataField = "ActHours"
        Me.Field20.Height = 0.15625!
        Me.Field20.Left = 5.51!
        Me.Field20.Name = "Field20"
        Me.Field20.OutputFormat = resources.GetString("Field20.OutputFormat")
        Me.Field20.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field20.Tag = "detail"
        Me.Field20.Text = Nothing
        Me.Field20.Top = 0.0!
        Me.Field20.Width = 0.5!
        '
        'txtPercComp
        '
        Me.txtPercComp.Height = 0.15625!
        Me.txtPercComp.Left = 6.006001!
        Me.txtPercComp.Name = "txtPercComp"
        Me.txtPercComp.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPercComp.Tag = "detail"
        Me.txtPercComp.Text = Nothing
        Me.txtPercComp.Top = 0.0!
        Me.txtPercComp.Width = 0.5615001!
        '
        'Field22
        '
        Me.Field22.DataField = "StatusNotes"
        Me.Field22.Height = 0.15625!
        Me.Field22.Left = 7.1!
        Me.Field22.Name = "Field22"
        Me.Field22.OutputFormat = resources.GetString("Field22.OutputFormat")
        Me.Field22.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Field22.Tag = "detail"
        Me.Field22.Text = Nothing
        Me.Field22.Top = 0.0!
        Me.Field22.Width = 2.8!
        '
        'Field25
        '
        Me.Field25.DataField = "CompleteDate"
        Me.Field25.Height = 0.15625!
        Me.Field25.Left = 4.26!
        Me.Field25.Name = "Field25"
        Me.Field25.OutputFormat = resources.GetString("Field25.OutputFormat")
        Me.Field25.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.Field25.Tag = "detail"
        Me.Field25.Text = Nothing
        Me.Field25.Top = 0.0!
        Me.Field25.Width = 0.7204997!
        '
        'Field27
        '
        Me.Field27.DataField = "AccountManagerInitials"
        Me.Field27.Height = 0.15625!
        Me.Field27.Left = 3.77975!
        Me.Field27.Name = "Field27"
        Me.Field27.OutputFormat = resources.GetString("Field27.OutputFormat")
        Me.Field27.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.Field27.Tag = "detail"
        Me.Field27.Text = Nothing
        Me.Field27.Top = 0.0!
        Me.Field27.Width = 0.4792504!
        '
        'txtHealth
        '
        Me.txtHealth.Height = 0.15625!
        Me.txtHealth.Left = 6.57!
        Me.txtHealth.Name = "txtHealth"
        Me.txtHealth.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtHealth.Tag = "detail"
        Me.txtHealth.Text = Nothing
        Me.txtHealth.Top = 0.0!
        Me.txtHealth.Width = 0.53125!
        '
        'txtDetailedNotes
        '
        Me.txtDetailedNotes.CanShrink = True
        Me.txtDetailedNotes.DataField = "DetailedNotes"
        Me.txtDetailedNotes.Height = 0.15625!
        Me.txtDetailedNotes.Left = 0.375!
        Me.txtDetailedNotes.Name = "txtDetailedNotes"
        Me.txtDetailedNotes.OutputFormat = resources.GetString("txtDetailedNotes.OutputFormat")
        Me.txtDetailedNotes.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: left; ddo-char-se" &
    "t: 1"
        Me.txtDetailedNotes.Tag = "detail"
        Me.txtDetailedNotes.Text = Nothing
        Me.txtDetailedNotes.Top = 0.1875!
        Me.txtDetailedNotes.Width = 9.4375!
        '
        'srTasks
        '
        Me.srTasks.CloseBorder = False
        Me.srTasks.Height = 0.125!
        Me.srTasks.Left = 0.40625!
        Me.srTasks.Name = "srTasks"
        Me.srTasks.Report = Nothing
        Me.srTasks.Tag = "detail"
        Me.srTasks.Top = 0.34375!
        Me.srTasks.Width = 9.46875!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTask, Me.Field28, Me.Field29, Me.Field30, Me.Field31, Me.Field32, Me.Field33, Me.Field34, Me.Field35})
        Me.PageHeader.Height = 0.1875!
        Me.PageHeader.Name = "PageHeader"
        '
        'lblTask
        '
        Me.lblTask.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Height = 0.15625!
        Me.lblTask.Left = 0.0!
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Style = "background-color: rgb(255,255,255); font-family: Arial; font-size: 7pt; text-align" &
    ": center; vertical-align: middle; ddo-char-set: 1"
        Me.lblTask.Tag = "heading"
        Me.lblTask.Text = "Project"
        Me.lblTask.Top = 0.0!
        Me.lblTask.Width = 2.65625!
        '
        'Field28
        '
        Me.Field28.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field28.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field28.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field28.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Height = 0.15625!
        Me.Field28.Left = 2.655!
        Me.Field28.Name = "Field28"
        Me.Field28.Style = "background-color: rgb(255,255,255); font-family: Arial; font-size: 7pt; text-align" &
    ": center; vertical-align: middle; ddo-char-set: 1"
        Me.Field28.Tag = "heading"
        Me.Field28.Text = "Status"
        Me.Field28.Top = 0.0!
        Me.Field28.Width = 1.122!
        '
        'Field29
        '
        Me.Field29.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field29.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field29.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field29.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field29.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Height = 0.15625!
        Me.Field29.Left = 3.779!
        Me.Field29.Name = "Field29"
        Me.Field29.Style = "background-color: rgb(255,255,255); font-family: Arial; font-size: 7pt; text-align" &
    ": center; vertical-align: middle; ddo-char-set: 1"
        Me.Field29.Tag = "heading"
        Me.Field29.Text = "AM"
        Me.Field29.Top = 0.0!
        Me.Field29.Width = 0.5!
        '
        'Field30
        '
        Me.Field30.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field30.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field30.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field30.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field30.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field30.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field30.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field30.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field30.Height = 0.15625!
        Me.Field30.Left = 4.278!
        Me.Field30.Name = "Field30"
        Me.Field30.Style = "background-color: rgb(255,255,255); font-family: Arial; font-size: 7pt; text-align" &
    ": center; vertical-align: middle; ddo-char-set: 1"
        Me.Field30.Tag = "heading"
        Me.Field30.Text = "Due"
        Me.Field30.Top = 0.0!
        Me.Field30.Width = 0.7160001!
        '
        'Field31
        '
        Me.Field31.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field31.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field31.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field31.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field31.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field31.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field31.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field31.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field31.Height = 0.15625!
        Me.Field31.Left = 4.99!
        Me.Field31.Name = "Field31"
        Me.Field31.Style = "background-color: rgb(255,255,255); font-family: Arial; font-size: 7pt; text-align" &
    ": center; vertical-align: middle; ddo-char-set: 1"
        Me.Field31.Tag = "heading"
        Me.Field31.Text = "Est Hrs"
        Me.Field31.Top = 0.0!
        Me.Field31.Width = 0.53125!
        '
        'Field32
        '
        Me.Field32.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field32.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field32.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field32.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field32.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field32.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field32.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field32.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field32.Height = 0.15625!
        Me.Field32.Left = 5.516!
        Me.Field32.Name = "Field32"
        Me.Field32.Style = "background-color: rgb(255,255,255); font-family: Arial; font-size: 7pt; text-align" &
    ": center; vertical-align: middle; ddo-char-set: 1"
        Me.Field32.Tag = "heading"
        Me.Field32.Text = "Act Hrs"
        Me.Field32.Top = 0.0!
        Me.Field32.Width = 0.5!
        '
        'Field33
        '
        Me.Field33.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field33.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field33.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field33.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field33.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field33.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field33.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field33.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field33.Height = 0.15625!
        Me.Field33.Left = 6.016!
        Me.Field33.Name = "Field33"
        Me.Field33.Style = "background-color: rgb(255,255,255); font-family: Arial; font-size: 7pt; text-align" &
    ": center; vertical-align: middle; ddo-char-set: 1"
        Me.Field33.Tag = "heading"
        Me.Field33.Text = "% Act/Est"
        Me.Field33.Top = 0.0!
        Me.Field33.Width = 0.5615001!
        '
        'Field34
        '
        Me.Field34.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field34.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field34.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field34.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field34.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field34.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field34.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field34.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field34.Height = 0.15625!
        Me.Field34.Left = 6.5755!
        Me.Field34.Name = "Field34"
        Me.Field34.Style = "background-color: rgb(255,255,255); font-family: Arial; font-size: 7pt; text-align" &
    ": center; vertical-align: middle; ddo-char-set: 1"
        Me.Field34.Tag = "heading"
        Me.Field34.Text = "Health"
        Me.Field34.Top = 0.0!
        Me.Field34.Width = 0.5324998!
        '
        'Field35
        '
        Me.Field35.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field35.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field35.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field35.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field35.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field35.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field35.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field35.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field35.Height = 0.15625!
        Me.Field35.Left = 7.1!
        Me.Field35.Name = "Field35"
        Me.Field35.Style = "background-color: rgb(255,255,255); font-family: Arial; font-size: 7pt; text-align" &
    ": center; vertical-align: middle; ddo-char-set: 1"
        Me.Field35.Tag = "heading"
        Me.Field35.Text = "Comments"
        Me.Field35.Top = 0.0!
        Me.Field35.Width = 2.797001!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCustomerName})
        Me.GroupHeader2.DataField = "CustomerID"
        Me.GroupHeader2.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.GroupHeader2.Height = 0.1666667!
        Me.GroupHeader2.KeepTogether = True
        Me.GroupHeader2.Name = "GroupHeader2"
        Me.GroupHeader2.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
        '
        'txtCustomerName
        '
        Me.txtCustomerName.Height = 0.1875!
        Me.txtCustomerName.Left = 0.0!
        Me.txtCustomerName.Name = "txtCustomerName"
        Me.txtCustomerName.OutputFormat = resources.GetString("txtCustomerName.OutputFormat")
        Me.txtCustomerName.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
        Me.txtCustomerName.Text = "Not Assigned"
        Me.txtCustomerName.Top = 0.0!
        Me.txtCustomerName.Width = 9.0!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Height = 0.0!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'rptProjectStatus
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.96875!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" &
            "ze: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Norma" &
            "l"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" &
            "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2" &
            "", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" &
            "ze: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Norma" &
            "l"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtProjectNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercComp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHealth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDetailedNotes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field34, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCustomerName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

End Sub

''' <summary>
''' Sets the report title and the heading for the first customer group.
''' </summary>
Private Sub rptProjectStatus_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
	
	' The |36044|...| string is resolved through the S_36044 entry that the constructor loads.
	setLayout(Me, localize("|36044|Project Status Summary|"), 1, "", 1, Nothing, "")

    ' A DBNull CompanyName converts to an empty string here and takes the else branch. For
    ' example, CustomerID 12 with CompanyName North gives "12 - North".
    If Len(Fields("CompanyName").Value.ToString()) > 0 Then
        msCustName = Fields("CustomerID").Value.ToString() + " - " + Fields("CompanyName").Value.ToString()
    Else
        msCustName = localize("|36045|No Assigned Client|")
    End If

End Sub


Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
    ' With Option Strict Off, the value returned below converts implicitly to Long.
    Dim lStatus As Long

    ' A null status falls back to 1, so it shows as GREEN.
    lStatus = m.OverrideNull(Fields("ProjectTaskStatus").Value, 1)

    ' There is no Case Else, so a status other than 1, 2 or 3 sets nothing and txtHealth keeps the
    ' text the previous row left.
    Select Case lStatus
        Case 1
            txtHealth.Text = localize("|36046|GREEN|")
        Case 2
            txtHealth.Text = localize("|36047|YELLOW|")
        Case 3
            txtHealth.Text = localize("|36048|RED|")
    End Select

    ' The text is built here rather than bound. For example, ProjectNumber 1042 and ProjectName
    ' Website give "1042 - Website".
    txtProjectNumber.Text = Fields("ProjectNumber").Value.ToString() & " - " & Fields("ProjectName").Value.ToString()

    ' The estimate shown includes approved change-order hours. For example, 40 estimated plus 10
    ' approved gives 50, and this replaces the bound EstHours value in the cell.
    mdEstimatedHours = m.OverrideNull(Fields("EstHours").Value, 0, 3) + m.OverrideNull(Fields("ApprovedCOHours").Value, 0, 3)
    txtEstHrs.Value = mdEstimatedHours

    ' A zero estimate shows NA instead of dividing by zero.
    If mdEstimatedHours = 0 Then
        txtPercComp.Text = localize("|36049|NA|")
    Else
        ' The result is rounded to a whole percent. For example, 60 actual hours against 50
        ' estimated gives 120%.
        txtPercComp.Text = CStr(Math.Round(m.OverrideNull(Fields("ActHours").Value, 0, 3) / mdEstimatedHours * 100, 0)) + "%"
    End If

    If bShowTasks Then
        ' Under Option Strict Off the Object value converts implicitly to the Long parameter, and
        ' a value that cannot convert raises an error here.
        GetTasks(Fields("ProjectKey").Value)
    Else
        srTasks.Visible = False
    End If

    ' NoWrap is only ever set, never reset, so this relies on notToWrap staying unchanged for the
    ' whole run.
    If notToWrap Then
        txtProjectNumber.WrapMode = WrapMode.NoWrap
        Field28.WrapMode = WrapMode.NoWrap
        Field22.WrapMode = WrapMode.NoWrap
        Field20.WrapMode = WrapMode.NoWrap
    End If

End Sub
''' <summary>
''' Groups break on CustomerID, but the printed name comes from msCustName and not from the current
''' row.
''' </summary>
Private Sub GroupHeader2_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader2.Format
    txtCustomerName.Text = msCustName

End Sub
''' <summary>
''' Builds and attaches the task subreport for one project, or hides it when the query returns
''' nothing. Both branches set srTasks.Visible because the Detail section is reused for every row,
''' so a value left from the previous project would carry over.
''' </summary>
Private Sub GetTasks(ByVal lProjectKey As Long)

    ' A new DAL and a separate query are created for each detail row, so with bShowTasks on the
    ' report runs one query per project.
    Dim oDB As New GALTEVIO.Framework.DAL
    Dim sSQL As String
    Dim oData As System.Data.DataView
    ' A fresh subreport instance is made per project, so each row's srTasks gets its own data
    ' source.
    Dim oReport As New rptTaskDetail_SF

    ' ProjectKey is inserted as a bare number. The "((" added on the next line opens the group
    ' that the final ") OR TaskType = 1)" closes.
    sSQL = "Select * from vTaskSummary ts (nolock) Where ProjectKey = " & lProjectKey
    ' Both ends of the date range are inclusive.
    sSQL = sSQL + " and ((PlanComplete >= '" + m.ShortDate(dteStartDate, "MM/dd/yyyy") & "' and PlanComplete <= '" & m.ShortDate(dteEndDate, "MM/dd/yyyy") & "'"
    ' These conditions sit inside the open group, so they combine with the date range and apply
    ' only to that branch.
    sSQL = sSQL + " and TaskType = 2 and ScheduleTask = 1"
    If bExludeCompleted Then
        sSQL = sSQL + " and PercComp < 100"
    End If
	If Len(sTaskID) > 0 Then
		' This is a prefix match on TaskID. Single quotes are doubled so the value stays inside
		' the SQL literal.
		sSQL = sSQL + " and TaskID like '" & Replace(sTaskID, "'", "''") & "%'"
	End If
    ' Closing the outer group makes TaskType 1 rows bypass every filter above, so they are always
    ' included. The date range, exclusion and task ID filters apply only to scheduled TaskType 2
    ' rows.
    sSQL = sSQL + ") OR TaskType = 1)"

    oData = oDB.ExecuteDataView(CommandType.Text, sSQL)

    If oDB.Populated Then

        ' The rollup must run before the TaskCount filter below, because that filter reads the
        ' counts the rollup produces.
        m.RollupValues(oData, "TaskKey", "SummaryTaskKey", "TaskCount")

        ' RowFilter and Sort change only this view. The subreport sees just the rows with
        ' TaskCount above zero, in ProjectOrder.
        oData.RowFilter = "TaskCount > 0"
        oData.Sort = "ProjectOrder"

        ' The options are set on the subreport before it is attached to srTasks, so it renders
        ' with them.
        oReport.bHideHours = bHideHours
        oReport.showFooterPageNbr = False
        oReport.DataSource = oData

        srTasks.Report = oReport
        srTasks.Visible = True
    Else
        srTasks.Visible = False
    End If

End Sub
''' <summary>
''' GroupHeader2 reads msCustName rather than Fields. ReportStart sets it for the first customer,
''' and this handler refreshes it for each later one. If an error occurs here, it is swallowed and
''' the previous name is kept.
''' </summary>
Private Sub GroupFooter2_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupFooter2.Format
    Try
        If Len(Fields("CompanyName").Value.ToString()) > 0 Then
            msCustName = Fields("CustomerID").Value.ToString() + " - " + Fields("CompanyName").Value.ToString()
        Else
            msCustName = localize("|36045|No Assigned Client|")
        End If
    Catch
    End Try
End Sub
End Class
End Namespace
