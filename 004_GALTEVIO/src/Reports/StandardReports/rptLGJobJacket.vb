' Builds a job jacket for one project, driven by ReportStart, which reads the current record's
' fields once. ReportStart fills the project caption, address, company name and printed date, and
' shows only the key people who are named. It also attaches three subreports, each fed by its own
' query through the shared d field: custom fields via GetCF, the task schedule, and spec sheets.
' The public miShow* flags, msSpecSheetKeys, printFormat and specPageBreak are read only during
' that run, so a caller must change them before the report starts. On every detail print,
' Detail_Before_Print calls PositionFields to restack the variable-height blocks, and
' ReportFooter1_Format hides the image subreport.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports System.Web.HttpContext

Namespace Reports.StandardReports
''' <summary>
''' Job jacket sheet for one project. The detail section holds the project header fields. The group
''' footer holds the task schedule and spec sheet subreports, and the report footer holds an image
''' subreport.
''' </summary>
Public Class rptLGJobJacket
    Inherits ActiveReportBase

    ''' <summary>
    ''' One DAL serves every query in this report, so its parameters are reset before each new call.
    ''' </summary>
    Private d As DAL = New DAL
    ''' <summary>
    ''' Must be assigned before the report runs, because ReportStart reads customizations, rights
    ''' and language strings from it.
    ''' </summary>
    Public s As DBSession

#Region " Designer Generated Code "

    ''' <summary>
    ''' TextBox1 holds the Cell caption, which has its own translation entry in the constructor.
    ''' TextBox2 shows the Cell data field on the same row, Top 0.832, in the right-hand column.
    ''' </summary>
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents srImages As GrapeCity.ActiveReports.SectionReportModel.SubReport
    ''' <summary>
    ''' GroupHeader1 has zero height and no controls. GroupFooter1 stacks srTasks at Top 0 above
    ''' srSpec at Top 0.156, so the schedule prints before the spec sheets.
    ''' </summary>
    Friend WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Friend WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    ''' <summary>
    ''' srTasks gets a new rptLGJobJacketTasks only when the rights check passes, d.Populated is
    ''' true and the filtered view has at least one row. Otherwise its Report stays Nothing and it
    ''' stays hidden.
    ''' </summary>
    Private WithEvents srTasks As GrapeCity.ActiveReports.SectionReportModel.SubReport
    ''' <summary>
    ''' TextBox3 is the Campaign Name caption and TextBox4 shows CampaignName. TextBox4 may shrink
    ''' but not grow, and it does not wrap, so a long name is cut off at 1.95 inches.
    ''' </summary>
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    ''' <summary>
    ''' These Integer flags are assigned straight to Visible, so 0 hides a section and any other
    ''' value shows it. 1 is the default.
    ''' </summary>
    Public miShowSummaryTasksOnly As Integer = 1
    ''' <summary>
    ''' miShowCF is read in GetCF only after the custom field query returns data. A nonzero value
    ''' cannot make the subreport appear when there is no key or no data.
    ''' </summary>
    Public miShowCF As Integer = 1
    ''' <summary>
    ''' miShowDescription sets the visibility of txtDescription and its black heading TextBox45
    ''' together at the end of ReportStart.
    ''' </summary>
    Public miShowDescription As Integer = 1
    ''' <summary>
    ''' miShowSchedule matters only once the rights, data and row-count checks in ReportStart have
    ''' all passed. Before those checks, srTasks is forced hidden.
    ''' </summary>
    Public miShowSchedule As Integer = 1
    ''' <summary>
    ''' miShowSpecSheet is applied only when the spec sheet query comes back populated. Otherwise
    ''' srSpec is hidden regardless of this flag.
    ''' </summary>
    Public miShowSpecSheet As Integer = 1
    ''' <summary>
    ''' Comma-separated spec sheet keys with a leading comma, for example ",12,15". It is appended
    ''' after a literal 0 in the SQL IN list.
    ''' </summary>
    Public msSpecSheetKeys As String = ""
    ''' <summary>
    ''' printFormat and specPageBreak are copied unchanged onto the rptLGSpecSheetSub instance. This
    ''' class uses them for nothing else.
    ''' </summary>
    Public printFormat As Boolean = True
    Public specPageBreak As Boolean = False

    ''' <summary>
    ''' These fields start as Nothing from their initializers, which run before the constructor
    ''' body. InitializeComponent, called from New, then gives each one its control.
    ''' </summary>
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    ''' <summary>
    ''' txtCompanyName is Public, so a caller can set its text. ReportStart replaces that text only
    ''' when LoggedCompanyName or GLCompanyName is non-blank.
    ''' </summary>
    Public txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Field19, Total and Field52 are left-column value boxes at Left 1.542, bound to
    ''' ClientProjectNumber, AccountManagerName and OfficeName. None of them grows or wraps.
    ''' </summary>
    Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComment1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Percentage shows the StartDate field beside the Start Date caption. Its OutputFormat comes
    ''' from the resource file, as does the format of TextBox40, which shows CompleteDate beside the
    ''' Due Date caption.
    ''' </summary>
    Private Percentage As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSubject1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Total As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field52 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox26 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox27 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox28 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox29 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox30 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox31 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtClient As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Q33, Q34, Q35 and Q11 show BillingContactName, Phone, Fax and Email in the right-hand column
    ''' at Left 4.262. Each one is paired by row with a bold caption at Left 3.573.
    ''' </summary>
    Private Q33 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Q34 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Q35 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox32 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox33 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox34 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox35 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox36 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox40 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' txtDescription, txtStatusNotes and txtStatus can shrink and have very small design heights.
    ''' Their Tops set here are overwritten by PositionFields on every detail print.
    ''' </summary>
    Private txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtStatusNotes As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox44 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Q11 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblProject As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' CFSubReport sits at Top 1.578, between the header fields and the Status heading. Its Report
    ''' is filled, and its visibility decided, only in GetCF.
    ''' </summary>
    Private CFSubReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private TextBox45 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSubject2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComment2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSubject3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComment3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSubject4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComment4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSubject5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComment5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSubject6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComment6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSubject7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComment7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSubject8 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComment8 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox46 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox47 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSubject9 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComment9 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSubject10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSubject11 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSubject12 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComment10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComment11 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComment12 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtCreativeBrief As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' txtPageNumber uses a PageCount summary that runs over the whole report, so it shows the
    ''' current page. txtPageCount uses PageCount without a running summary, so it shows the total,
    ''' giving text such as "Page: 2 Of 5".
    ''' </summary>
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' txtDatePrinted is Public, but ReportStart overwrites its Text with datePrinted, so any value
    ''' set before the run is replaced.
    ''' </summary>
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    ''' <summary>
    ''' In the translation table passed below, entries with empty braces carry no text. Entries with
    ''' stringKey and text give the English caption plus FR, ES and DE versions, such as Status,
    ''' Statut, Estado, Status for TextBox44.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Keys match the control names declared above. Renaming a control without renaming its
        ' entry here leaves that control untranslated.
        loadLanguage("{'Field52':{},'txtClient':{},'txtComment6':{},'txtComment7':{},'txtComment4':{},'txtComment5':{},'txtComment9':{},'txtComment3':{},'txtAddress':{},'txtComment1':{},'txtSubject7':{},'txtSubject4':{},'txtSubject5':{},'txtSubject2':{},'txtSubject3':{},'TextBox1':{'FR':'Cellule','stringKey':34340,'text':'Cell','ES':'celda','DE':'Zelle'},'txtSubject1':{},'TextBox2':{},'TextBox3':{'FR':'Nom de la campagne','stringKey':34341,'text':'Campaign Name','ES':'Nombre de la campaña','DE':'Kampagnenname'},'TextBox34':{'FR':'Téléphone','stringKey':34342,'text':'Phone','ES':'Teléfono','DE':'Telefon'},'txtSubject8':{},'lblProject':{'FR':'Configuration du projet','stringKey':34343,'text':'Project Setup','ES':'Configuración del proyecto','DE':'Projekt-Setup'},'txtStatusNotes':{},'txtDatePrinted':{},'txtComment2':{},'TextBox33':{'FR':'Contact','stringKey':34355,'text':'Contact','ES':'Contacto','DE':'Kontakt'},'txtCreativeBrief':{'FR':'Mémoire créative','stringKey':34345,'text':'Creative Brief','ES':'Resumen creativo','DE':'Creative Brief'},'txtCompanyName':{},'TextBox28':{'FR':'Date d’échéance','stringKey':34346,'text':'Due Date','ES':'Fecha de vencimiento','DE':'Fälligkeitsdatum'},'TextBox29':{'FR':'Adresse','stringKey':34347,'text':'Address','ES':'Dirección','DE':'Adresse'},'txtSubject11':{},'txtPageNumber':{'FR':'#','stringKey':34348,'text':'#','ES':'#','DE':'#'},'Q35':{},'Q34':{},'TextBox35':{'FR':'Fax','stringKey':34344,'text':'Fax','ES':'Fax','DE':'Fax'},'TextBox36':{'FR':'email','stringKey':34351,'text':'Email','ES':'Correo electrónico','DE':'E-Mail'},'TextBox30':{'FR':'Bureau','stringKey':34352,'text':'Office','ES':'Oficina','DE':'Büro'},'TextBox31':{'FR':'Gestionnaire de compte','stringKey':34353,'text':'Account Manager','ES':'Gerente de cuenta','DE':'Account Manager'},'TextBox26':{'FR':'Numéro de projet du client','stringKey':34349,'text':'Client\'s Project Number','ES':'Número de proyecto del cliente','DE':'Projektnummer des Kunden'},'txtPageCount':{'FR':'M','stringKey':34338,'text':'m','ES':'M','DE':'M'},'TextBox4':{},'Q11':{},'Total':{},'txtComment11':{},'txtComment10':{},'txtSubject9':{},'Percentage':{},'TextBox27':{'FR':'Date de début','stringKey':34350,'text':'Start Date','ES':'Fecha de inicio','DE':'Startdatum'},'txtSubject10':{},'txtSubject6':{},'txtSubject12':{},'txtDescription':{},'Field19':{},'txtStatus':{},'TextBox44':{'FR':'Statut','stringKey':34356,'text':'Status','ES':'Estado','DE':'Status'},'TextBox45':{'FR':'Description du projet','stringKey':34339,'text':'Project Description','ES':'Descripción del proyecto','DE':'Projektbeschreibung'},'TextBox46':{},'TextBox47':{'FR':'Type de projet','stringKey':34357,'text':'Project Type','ES':'Tipo de proyecto','DE':'Projekttyp'},'TextBox40':{},'TextBox32':{'FR':'Client','stringKey':34354,'text':'Client','ES':'Cliente','DE':'Kunde'},'txtComment12':{},'Q33':{},'txtComment8':{}}")
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptJobJacket))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComment1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Percentage = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field52 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Q33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Q34 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Q35 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox34 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox35 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStatusNotes = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox44 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Q11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.CFSubReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.TextBox45 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComment2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComment3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComment4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComment5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComment6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComment7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComment8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox46 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox47 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComment9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComment10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComment11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComment12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCreativeBrief = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtKeyPeople5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtKeyPeopleLabel1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtKeyPeopleName1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtKeyPeopleLabel2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtKeyPeopleName2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtKeyPeopleLabel3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtKeyPeopleName3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtKeyPeopleLabel4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtKeyPeopleName4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtKeyPeopleLabel5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtKeyPeopleName5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtKeyPeopleLabel6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtKeyPeopleName6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.srImages = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.srTasks = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.srSpec = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtComment1, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Percentage, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtSubject1, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Total, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field52, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox29, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox30, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtClient, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Q33, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Q34, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Q35, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox34, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox35, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox40, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtStatusNotes, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Q11, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblProject, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox45, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtSubject2, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtComment2, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtSubject3, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtComment3, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtSubject4, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtComment4, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtSubject5, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtComment5, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtSubject6, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtComment6, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtSubject7, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtComment7, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtSubject8, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtComment8, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox46, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox47, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtSubject9, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtComment9, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtSubject10, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtSubject11, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtSubject12, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtComment10, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtComment11, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtComment12, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtCreativeBrief, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtKeyPeople5, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtKeyPeopleLabel1, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtKeyPeopleName1, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtKeyPeopleLabel2, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtKeyPeopleName2, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtKeyPeopleLabel3, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtKeyPeopleName3, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtKeyPeopleLabel4, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtKeyPeopleName4, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtKeyPeopleLabel5, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtKeyPeopleName5, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtKeyPeopleLabel6, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtKeyPeopleName6, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field19, Me.txtComment1, Me.Percentage, Me.txtSubject1, Me.Total, Me.Field52, Me.TextBox26, Me.TextBox27, Me.TextBox28, Me.TextBox29, Me.TextBox30, Me.TextBox31, Me.txtClient, Me.Q33, Me.Q34, Me.Q35, Me.TextBox32, Me.TextBox33, Me.TextBox34, Me.TextBox35, Me.TextBox36, Me.TextBox40, Me.txtDescription, Me.txtStatusNotes, Me.txtStatus, Me.TextBox44, Me.Q11, Me.txtAddress, Me.lblProject, Me.CFSubReport, Me.TextBox45, Me.txtSubject2, Me.txtComment2, Me.txtSubject3, Me.txtComment3, Me.txtSubject4, Me.txtComment4, Me.txtSubject5, Me.txtComment5, Me.txtSubject6, Me.txtComment6, Me.txtSubject7, Me.txtComment7, Me.txtSubject8, Me.txtComment8, Me.TextBox46, Me.TextBox47, Me.txtSubject9, Me.txtComment9, Me.txtSubject10, Me.txtSubject11, Me.txtSubject12, Me.txtComment10, Me.txtComment11, Me.txtComment12, Me.txtCreativeBrief, Me.TextBox1, Me.TextBox2, Me.TextBox3, Me.TextBox4, Me.txtKeyPeople5, Me.txtKeyPeopleLabel1, Me.txtKeyPeopleName1, Me.txtKeyPeopleLabel2, Me.txtKeyPeopleName2, Me.txtKeyPeopleLabel3, Me.txtKeyPeopleName3, Me.txtKeyPeopleLabel4, Me.txtKeyPeopleName4, Me.txtKeyPeopleLabel5, Me.txtKeyPeopleName5, Me.txtKeyPeopleLabel6, Me.txtKeyPeopleName6})
        Me.Detail.Height = 2.6!
        Me.Detail.Name = "Detail"
        '
        'Field19
        '
        Me.Field19.CanGrow = False
        Me.Field19.DataField = "ClientProjectNumber"
        Me.Field19.Height = 0.19!
        Me.Field19.Left = 1.542!
        Me.Field19.Name = "Field19"
        Me.Field19.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; white-space: nowrap; ddo-char-set: 0; ddo-wrap" & _
    "-mode: nowrap"
        Me.Field19.Text = Nothing
        Me.Field19.Top = 0.292!
        Me.Field19.Width = 1.973!
        '
        'txtComment1
        '
        Me.txtComment1.DataField = "Description1"
        Me.txtComment1.Height = 0!
        Me.txtComment1.Left = 3.563!
        Me.txtComment1.Name = "txtComment1"
        Me.txtComment1.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtComment1.Text = Nothing
        Me.txtComment1.Top = 2.25!
        Me.txtComment1.Width = 3.8125!
        '
        'Percentage
        '
        Me.Percentage.DataField = "StartDate"
        Me.Percentage.Height = 0.18!
        Me.Percentage.Left = 1.542!
        Me.Percentage.Name = "Percentage"
        Me.Percentage.OutputFormat = resources.GetString("Percentage.OutputFormat")
        Me.Percentage.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; ddo-char-set: 0"
        Me.Percentage.Text = Nothing
        Me.Percentage.Top = 0.839!
        Me.Percentage.Width = 0.875!
        '
        'txtSubject1
        '
        Me.txtSubject1.DataField = "Subject1"
        Me.txtSubject1.Height = 0!
        Me.txtSubject1.Left = 3.5625!
        Me.txtSubject1.Name = "txtSubject1"
        Me.txtSubject1.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtSubject1.Text = Nothing
        Me.txtSubject1.Top = 2.24!
        Me.txtSubject1.Width = 3.8125!
        '
        'Total
        '
        Me.Total.CanGrow = False
        Me.Total.DataField = "AccountManagerName"
        Me.Total.Height = 0.18!
        Me.Total.Left = 1.542!
        Me.Total.Name = "Total"
        Me.Total.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; white-space: nowrap; ddo-char-set: 0; ddo-wrap" & _
    "-mode: nowrap"
        Me.Total.Text = Nothing
        Me.Total.Top = 0.659!
        Me.Total.Width = 1.973!
        '
        'Field52
        '
        Me.Field52.CanGrow = False
        Me.Field52.DataField = "OfficeName"
        Me.Field52.Height = 0.18!
        Me.Field52.Left = 1.542!
        Me.Field52.Name = "Field52"
        Me.Field52.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; white-space: nowrap; ddo-char-set: 0; ddo-wrap" & _
    "-mode: nowrap"
        Me.Field52.Text = Nothing
        Me.Field52.Top = 0.479!
        Me.Field52.Width = 1.973!
        '
        'TextBox26
        '
        Me.TextBox26.Height = 0.19!
        Me.TextBox26.Left = 0.04166665!
        Me.TextBox26.Name = "TextBox26"
        Me.TextBox26.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox26.Text = "Client's Project Number"
        Me.TextBox26.Top = 0.2916664!
        Me.TextBox26.Width = 1.448334!
        '
        'TextBox27
        '
        Me.TextBox27.Height = 0.18!
        Me.TextBox27.Left = 0.042!
        Me.TextBox27.Name = "TextBox27"
        Me.TextBox27.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox27.Text = "Start Date"
        Me.TextBox27.Top = 0.839!
        Me.TextBox27.Width = 1.449!
        '
        'TextBox28
        '
        Me.TextBox28.Height = 0.18!
        Me.TextBox28.Left = 0.042!
        Me.TextBox28.Name = "TextBox28"
        Me.TextBox28.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox28.Text = "Due Date"
        Me.TextBox28.Top = 1.019!
        Me.TextBox28.Width = 1.449!
        '
        'TextBox29
        '
        Me.TextBox29.Height = 0.18!
        Me.TextBox29.Left = 3.573!
        Me.TextBox29.Name = "TextBox29"
        Me.TextBox29.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox29.Text = "Address"
        Me.TextBox29.Top = 1.372!
        Me.TextBox29.Width = 0.6470003!
        '
        'TextBox30
        '
        Me.TextBox30.Height = 0.18!
        Me.TextBox30.Left = 0.044!
        Me.TextBox30.Name = "TextBox30"
        Me.TextBox30.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox30.Text = "Office"
        Me.TextBox30.Top = 0.479!
        Me.TextBox30.Width = 1.449!
        '
        'TextBox31
        '
        Me.TextBox31.Height = 0.18!
        Me.TextBox31.Left = 0.042!
        Me.TextBox31.Name = "TextBox31"
        Me.TextBox31.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox31.Text = "Account Manager"
        Me.TextBox31.Top = 0.659!
        Me.TextBox31.Width = 1.449!
        '
        'txtClient
        '
        Me.txtClient.CanGrow = False
        Me.txtClient.DataField = "ClientFullName"
        Me.txtClient.Height = 0.19!
        Me.txtClient.Left = 4.262!
        Me.txtClient.Name = "txtClient"
        Me.txtClient.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; white-space: nowrap; ddo-char-set: 0; ddo-wrap" & _
    "-mode: nowrap"
        Me.txtClient.Text = Nothing
        Me.txtClient.Top = 0.292!
        Me.txtClient.Width = 3.154!
        '
        'Q33
        '
        Me.Q33.CanGrow = False
        Me.Q33.DataField = "BillingContactName"
        Me.Q33.Height = 0.18!
        Me.Q33.Left = 4.262!
        Me.Q33.Name = "Q33"
        Me.Q33.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; white-space: nowrap; ddo-char-set: 0; ddo-wrap" & _
    "-mode: nowrap"
        Me.Q33.Text = Nothing
        Me.Q33.Top = 0.472!
        Me.Q33.Width = 3.154!
        '
        'Q34
        '
        Me.Q34.CanGrow = False
        Me.Q34.DataField = "Phone"
        Me.Q34.Height = 0.18!
        Me.Q34.Left = 4.262!
        Me.Q34.Name = "Q34"
        Me.Q34.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; white-space: nowrap; ddo-char-set: 0; ddo-wrap" & _
    "-mode: nowrap"
        Me.Q34.Text = Nothing
        Me.Q34.Top = 0.652!
        Me.Q34.Width = 3.154!
        '
        'Q35
        '
        Me.Q35.CanGrow = False
        Me.Q35.DataField = "Fax"
        Me.Q35.Height = 0.18!
        Me.Q35.Left = 4.262!
        Me.Q35.Name = "Q35"
        Me.Q35.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; white-space: nowrap; ddo-char-set: 0; ddo-wrap" & _
    "-mode: nowrap"
        Me.Q35.Text = Nothing
        Me.Q35.Top = 1.012!
        Me.Q35.Width = 3.154!
        '
        'TextBox32
        '
        Me.TextBox32.Height = 0.19!
        Me.TextBox32.Left = 3.573!
        Me.TextBox32.Name = "TextBox32"
        Me.TextBox32.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox32.Text = "Client"
        Me.TextBox32.Top = 0.292!
        Me.TextBox32.Width = 0.6470003!
        '
        'TextBox33
        '
        Me.TextBox33.Height = 0.18!
        Me.TextBox33.Left = 3.573!
        Me.TextBox33.Name = "TextBox33"
        Me.TextBox33.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox33.Text = "Contact"
        Me.TextBox33.Top = 0.472!
        Me.TextBox33.Width = 0.6470003!
        '
        'TextBox34
        '
        Me.TextBox34.Height = 0.18!
        Me.TextBox34.Left = 3.573!
        Me.TextBox34.Name = "TextBox34"
        Me.TextBox34.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox34.Text = "Phone"
        Me.TextBox34.Top = 0.652!
        Me.TextBox34.Width = 0.6470003!
        '
        'TextBox35
        '
        Me.TextBox35.Height = 0.18!
        Me.TextBox35.Left = 3.573!
        Me.TextBox35.Name = "TextBox35"
        Me.TextBox35.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox35.Text = "Fax"
        Me.TextBox35.Top = 1.012!
        Me.TextBox35.Width = 0.6470003!
        '
        'TextBox36
        '
        Me.TextBox36.Height = 0.18!
        Me.TextBox36.Left = 3.573!
        Me.TextBox36.Name = "TextBox36"
        Me.TextBox36.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox36.Text = "Email"
        Me.TextBox36.Top = 1.192!
        Me.TextBox36.Width = 0.6470003!
        '
        'TextBox40
        '
        Me.TextBox40.DataField = "CompleteDate"
        Me.TextBox40.Height = 0.18!
        Me.TextBox40.Left = 1.542!
        Me.TextBox40.Name = "TextBox40"
        Me.TextBox40.OutputFormat = resources.GetString("TextBox40.OutputFormat")
        Me.TextBox40.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox40.Text = Nothing
        Me.TextBox40.Top = 1.019!
        Me.TextBox40.Width = 0.875!
        '
        'txtDescription
        '
        Me.txtDescription.CanShrink = True
        Me.txtDescription.DataField = "Description"
        Me.txtDescription.Height = 0.129!
        Me.txtDescription.Left = 3.563!
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtDescription.Text = Nothing
        Me.txtDescription.Top = 1.875!
        Me.txtDescription.Width = 3.813!
        '
        'txtStatusNotes
        '
        Me.txtStatusNotes.CanShrink = True
        Me.txtStatusNotes.DataField = "DetailedNotes"
        Me.txtStatusNotes.Height = 0.02899987!
        Me.txtStatusNotes.Left = 0.031!
        Me.txtStatusNotes.Name = "txtStatusNotes"
        Me.txtStatusNotes.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtStatusNotes.Text = Nothing
        Me.txtStatusNotes.Top = 1.971!
        Me.txtStatusNotes.Width = 3.447917!
        '
        'txtStatus
        '
        Me.txtStatus.CanShrink = True
        Me.txtStatus.DataField = "ProjectStatus"
        Me.txtStatus.Height = 0.03100002!
        Me.txtStatus.Left = 0.031!
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtStatus.Text = Nothing
        Me.txtStatus.Top = 1.875!
        Me.txtStatus.Width = 3.4375!
        '
        'TextBox44
        '
        Me.TextBox44.Height = 0.1875!
        Me.TextBox44.Left = 0.03125!
        Me.TextBox44.Name = "TextBox44"
        Me.TextBox44.Style = "background-color: Black; color: White; font-family: Arial; font-size: 9pt; font-" & _
    "weight: normal; text-align: left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox44.Text = "Status"
        Me.TextBox44.Top = 1.6875!
        Me.TextBox44.Width = 3.447917!
        '
        'Q11
        '
        Me.Q11.CanGrow = False
        Me.Q11.DataField = "Email"
        Me.Q11.Height = 0.18!
        Me.Q11.Left = 4.262!
        Me.Q11.Name = "Q11"
        Me.Q11.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; white-space: nowrap; ddo-char-set: 0; ddo-wrap" & _
    "-mode: nowrap"
        Me.Q11.Text = Nothing
        Me.Q11.Top = 1.192!
        Me.Q11.Width = 3.154!
        '
        'txtAddress
        '
        Me.txtAddress.Height = 0.18!
        Me.txtAddress.Left = 4.262!
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; white-space: inherit; ddo-char-set: 0; ddo-wra" & _
    "p-mode: inherit"
        Me.txtAddress.Text = Nothing
        Me.txtAddress.Top = 1.372!
        Me.txtAddress.Width = 3.154!
        '
        'lblProject
        '
        Me.lblProject.Height = 0.21875!
        Me.lblProject.Left = 0.03125!
        Me.lblProject.Name = "lblProject"
        Me.lblProject.Style = "background-color: Black; color: White; font-size: 12pt; font-weight: bold"
        Me.lblProject.Text = "Project Setup"
        Me.lblProject.Top = 0.02083331!
        Me.lblProject.Width = 7.411458!
        '
        'CFSubReport
        '
        Me.CFSubReport.CloseBorder = False
        Me.CFSubReport.Height = 0.05208331!
        Me.CFSubReport.Left = 0.031!
        Me.CFSubReport.Name = "CFSubReport"
        Me.CFSubReport.Report = Nothing
        Me.CFSubReport.Top = 1.578!
        Me.CFSubReport.Width = 7.385!
        '
        'TextBox45
        '
        Me.TextBox45.Height = 0.1875!
        Me.TextBox45.Left = 3.5625!
        Me.TextBox45.Name = "TextBox45"
        Me.TextBox45.Style = "background-color: Black; color: White; font-family: Arial; font-size: 9pt; font-" & _
    "weight: normal; text-align: left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox45.Text = "Project Description"
        Me.TextBox45.Top = 1.6875!
        Me.TextBox45.Width = 3.8125!
        '
        'txtSubject2
        '
        Me.txtSubject2.CanShrink = True
        Me.txtSubject2.DataField = "Subject2"
        Me.txtSubject2.Height = 0!
        Me.txtSubject2.Left = 3.563!
        Me.txtSubject2.Name = "txtSubject2"
        Me.txtSubject2.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtSubject2.Text = Nothing
        Me.txtSubject2.Top = 2.26!
        Me.txtSubject2.Width = 3.8125!
        '
        'txtComment2
        '
        Me.txtComment2.CanShrink = True
        Me.txtComment2.DataField = "Description2"
        Me.txtComment2.Height = 0!
        Me.txtComment2.Left = 3.563!
        Me.txtComment2.Name = "txtComment2"
        Me.txtComment2.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtComment2.Text = Nothing
        Me.txtComment2.Top = 2.27!
        Me.txtComment2.Width = 3.8125!
        '
        'txtSubject3
        '
        Me.txtSubject3.CanShrink = True
        Me.txtSubject3.DataField = "Subject3"
        Me.txtSubject3.Height = 0!
        Me.txtSubject3.Left = 3.563!
        Me.txtSubject3.Name = "txtSubject3"
        Me.txtSubject3.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtSubject3.Text = Nothing
        Me.txtSubject3.Top = 2.28!
        Me.txtSubject3.Width = 3.8125!
        '
        'txtComment3
        '
        Me.txtComment3.CanShrink = True
        Me.txtComment3.DataField = "Description3"
        Me.txtComment3.Height = 0!
        Me.txtComment3.Left = 3.563!
        Me.txtComment3.Name = "txtComment3"
        Me.txtComment3.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtComment3.Text = Nothing
        Me.txtComment3.Top = 2.29!
        Me.txtComment3.Width = 3.8125!
        '
        'txtSubject4
        '
        Me.txtSubject4.CanShrink = True
        Me.txtSubject4.DataField = "Subject4"
        Me.txtSubject4.Height = 0!
        Me.txtSubject4.Left = 3.563!
        Me.txtSubject4.Name = "txtSubject4"
        Me.txtSubject4.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtSubject4.Text = Nothing
        Me.txtSubject4.Top = 2.3!
        Me.txtSubject4.Width = 3.8125!
        '
        'txtComment4
        '
        Me.txtComment4.CanShrink = True
        Me.txtComment4.DataField = "Description4"
        Me.txtComment4.Height = 0!
        Me.txtComment4.Left = 3.563!
        Me.txtComment4.Name = "txtComment4"
        Me.txtComment4.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtComment4.Text = Nothing
        Me.txtComment4.Top = 2.31!
        Me.txtComment4.Width = 3.8125!
        '
        'txtSubject5
        '
        Me.txtSubject5.CanShrink = True
        Me.txtSubject5.DataField = "Subject5"
        Me.txtSubject5.Height = 0!
        Me.txtSubject5.Left = 3.563!
        Me.txtSubject5.Name = "txtSubject5"
        Me.txtSubject5.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtSubject5.Text = Nothing
        Me.txtSubject5.Top = 2.32!
        Me.txtSubject5.Width = 3.8125!
        '
        'txtComment5
        '
        Me.txtComment5.CanShrink = True
        Me.txtComment5.DataField = "Description5"
        Me.txtComment5.Height = 0!
        Me.txtComment5.Left = 3.563!
        Me.txtComment5.Name = "txtComment5"
        Me.txtComment5.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtComment5.Text = Nothing
        Me.txtComment5.Top = 2.33!
        Me.txtComment5.Width = 3.8125!
        '
        'txtSubject6
        '
        Me.txtSubject6.CanShrink = True
        Me.txtSubject6.DataField = "Subject6"
        Me.txtSubject6.Height = 0!
        Me.txtSubject6.Left = 3.563!
        Me.txtSubject6.Name = "txtSubject6"
        Me.txtSubject6.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtSubject6.Text = Nothing
        Me.txtSubject6.Top = 2.34!
        Me.txtSubject6.Width = 3.8125!
        '
        'txtComment6
        '
        Me.txtComment6.CanShrink = True
        Me.txtComment6.DataField = "Description6"
        Me.txtComment6.Height = 0!
        Me.txtComment6.Left = 3.563!
        Me.txtComment6.Name = "txtComment6"
        Me.txtComment6.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtComment6.Text = Nothing
        Me.txtComment6.Top = 2.35!
        Me.txtComment6.Width = 3.8125!
        '
        'txtSubject7
        '
        Me.txtSubject7.CanShrink = True
        Me.txtSubject7.DataField = "Subject7"
        Me.txtSubject7.Height = 0!
        Me.txtSubject7.Left = 3.563!
        Me.txtSubject7.Name = "txtSubject7"
        Me.txtSubject7.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtSubject7.Text = Nothing
        Me.txtSubject7.Top = 2.36!
        Me.txtSubject7.Width = 3.8125!
        '
        'txtComment7
        '
        Me.txtComment7.CanShrink = True
        Me.txtComment7.DataField = "Description7"
        Me.txtComment7.Height = 0!
        Me.txtComment7.Left = 3.563!
        Me.txtComment7.Name = "txtComment7"
        Me.txtComment7.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtComment7.Text = Nothing
        Me.txtComment7.Top = 2.37!
        Me.txtComment7.Width = 3.8125!
        '
        'txtSubject8
        '
        Me.txtSubject8.CanShrink = True
        Me.txtSubject8.DataField = "Subject8"
        Me.txtSubject8.Height = 0!
        Me.txtSubject8.Left = 3.563!
        Me.txtSubject8.Name = "txtSubject8"
        Me.txtSubject8.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtSubject8.Text = Nothing
        Me.txtSubject8.Top = 2.38!
        Me.txtSubject8.Width = 3.8125!
        '
        'txtComment8
        '
        Me.txtComment8.CanShrink = True
        Me.txtComment8.DataField = "Description8"
        Me.txtComment8.Height = 0!
        Me.txtComment8.Left = 3.563!
        Me.txtComment8.Name = "txtComment8"
        Me.txtComment8.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtComment8.Text = Nothing
        Me.txtComment8.Top = 2.39!
        Me.txtComment8.Width = 3.8125!
        '
        'TextBox46
        '
        Me.TextBox46.CanGrow = False
        Me.TextBox46.DataField = "ProjectTypeName"
        Me.TextBox46.Height = 0.18!
        Me.TextBox46.Left = 1.542!
        Me.TextBox46.Name = "TextBox46"
        Me.TextBox46.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; white-space: nowrap; ddo-char-set: 0; ddo-wrap" & _
    "-mode: nowrap"
        Me.TextBox46.Text = Nothing
        Me.TextBox46.Top = 1.199!
        Me.TextBox46.Width = 1.945!
        '
        'TextBox47
        '
        Me.TextBox47.Height = 0.18!
        Me.TextBox47.Left = 0.041!
        Me.TextBox47.Name = "TextBox47"
        Me.TextBox47.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox47.Text = "Project Type"
        Me.TextBox47.Top = 1.199!
        Me.TextBox47.Width = 1.449!
        '
        'txtSubject9
        '
        Me.txtSubject9.CanShrink = True
        Me.txtSubject9.DataField = "Subject9"
        Me.txtSubject9.Height = 0!
        Me.txtSubject9.Left = 3.563!
        Me.txtSubject9.Name = "txtSubject9"
        Me.txtSubject9.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtSubject9.Text = Nothing
        Me.txtSubject9.Top = 2.4!
        Me.txtSubject9.Width = 3.8125!
        '
        'txtComment9
        '
        Me.txtComment9.CanShrink = True
        Me.txtComment9.DataField = "Description9"
        Me.txtComment9.Height = 0!
        Me.txtComment9.Left = 3.563!
        Me.txtComment9.Name = "txtComment9"
        Me.txtComment9.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtComment9.Text = Nothing
        Me.txtComment9.Top = 2.41!
        Me.txtComment9.Width = 3.8125!
        '
        'txtSubject10
        '
        Me.txtSubject10.CanShrink = True
        Me.txtSubject10.DataField = "Subject10"
        Me.txtSubject10.Height = 0!
        Me.txtSubject10.Left = 3.563!
        Me.txtSubject10.Name = "txtSubject10"
        Me.txtSubject10.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtSubject10.Text = Nothing
        Me.txtSubject10.Top = 2.42!
        Me.txtSubject10.Width = 3.8125!
        '
        'txtSubject11
        '
        Me.txtSubject11.CanShrink = True
        Me.txtSubject11.DataField = "Subject11"
        Me.txtSubject11.Height = 0!
        Me.txtSubject11.Left = 3.563!
        Me.txtSubject11.Name = "txtSubject11"
        Me.txtSubject11.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtSubject11.Text = Nothing
        Me.txtSubject11.Top = 2.44!
        Me.txtSubject11.Width = 3.8125!
        '
        'txtSubject12
        '
        Me.txtSubject12.CanShrink = True
        Me.txtSubject12.DataField = "Subject12"
        Me.txtSubject12.Height = 0!
        Me.txtSubject12.Left = 3.563!
        Me.txtSubject12.Name = "txtSubject12"
        Me.txtSubject12.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtSubject12.Text = Nothing
        Me.txtSubject12.Top = 2.46!
        Me.txtSubject12.Width = 3.8125!
        '
        'txtComment10
        '
        Me.txtComment10.CanShrink = True
        Me.txtComment10.DataField = "Description10"
        Me.txtComment10.Height = 0!
        Me.txtComment10.Left = 3.563!
        Me.txtComment10.Name = "txtComment10"
        Me.txtComment10.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtComment10.Text = Nothing
        Me.txtComment10.Top = 2.43!
        Me.txtComment10.Width = 3.8125!
        '
        'txtComment11
        '
        Me.txtComment11.CanShrink = True
        Me.txtComment11.DataField = "Description11"
        Me.txtComment11.Height = 0!
        Me.txtComment11.Left = 3.563!
        Me.txtComment11.Name = "txtComment11"
        Me.txtComment11.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtComment11.Text = Nothing
        Me.txtComment11.Top = 2.45!
        Me.txtComment11.Width = 3.8125!
        '
        'txtComment12
        '
        Me.txtComment12.CanShrink = True
        Me.txtComment12.DataField = "Description12"
        Me.txtComment12.Height = 0!
        Me.txtComment12.Left = 3.563!
        Me.txtComment12.Name = "txtComment12"
        Me.txtComment12.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtComment12.Text = Nothing
        Me.txtComment12.Top = 2.47!
        Me.txtComment12.Width = 3.8125!
        '
        'txtCreativeBrief
        '
        Me.txtCreativeBrief.Height = 0.1875!
        Me.txtCreativeBrief.Left = 3.5625!
        Me.txtCreativeBrief.Name = "txtCreativeBrief"
        Me.txtCreativeBrief.Style = "background-color: Black; color: White; font-family: Arial; font-size: 9pt; font" & _
    "-weight: normal; text-align: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtCreativeBrief.Text = "Creative Brief"
        Me.txtCreativeBrief.Top = 2.03125!
        Me.txtCreativeBrief.Width = 3.8125!
        '
        'TextBox1
        '
        Me.TextBox1.Height = 0.18!
        Me.TextBox1.Left = 3.573!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox1.Text = "Cell"
        Me.TextBox1.Top = 0.832!
        Me.TextBox1.Width = 0.6470003!
        '
        'TextBox2
        '
        Me.TextBox2.CanGrow = False
        Me.TextBox2.DataField = "Cell"
        Me.TextBox2.Height = 0.18!
        Me.TextBox2.Left = 4.262!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-alig" & _
    "n: left; vertical-align: middle; white-space: nowrap; ddo-char-set: 0; ddo-wrap" & _
    "-mode: nowrap"
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.832!
        Me.TextBox2.Width = 3.154!
        '
        'TextBox3
        '
        Me.TextBox3.Height = 0.18!
        Me.TextBox3.Left = 0.042!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; vertical-al" & _
    "ign: middle; ddo-char-set: 0"
        Me.TextBox3.Text = "Campaign Name"
        Me.TextBox3.Top = 1.379!
        Me.TextBox3.Width = 1.45!
        '
        'TextBox4
        '
        Me.TextBox4.CanGrow = False
        Me.TextBox4.CanShrink = True
        Me.TextBox4.DataField = "CampaignName"
        Me.TextBox4.Height = 0.18!
        Me.TextBox4.Left = 1.537!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "color: Black; font-family: Arial; font-size: 9pt; vertical-align: middle; white" & _
    "-space: nowrap; ddo-char-set: 0; ddo-font-vertical: none; ddo-wrap-mode: nowrap"
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 1.379!
        Me.TextBox4.Width = 1.95!
        '
        'txtKeyPeople5
        '
        Me.txtKeyPeople5.Height = 0.1875!
        Me.txtKeyPeople5.Left = 0.03100002!
        Me.txtKeyPeople5.Name = "txtKeyPeople5"
        Me.txtKeyPeople5.Style = "background-color: Black; color: White; font-family: Arial; font-size: 9pt; font-" & _
    "weight: normal; text-align: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtKeyPeople5.Text = "Key People"
        Me.txtKeyPeople5.Top = 2.031!
        Me.txtKeyPeople5.Visible = False
        Me.txtKeyPeople5.Width = 3.447917!
        '
        'txtKeyPeopleLabel1
        '
        Me.txtKeyPeopleLabel1.Height = 0!
        Me.txtKeyPeopleLabel1.Left = 0.0309999!
        Me.txtKeyPeopleLabel1.Name = "txtKeyPeopleLabel1"
        Me.txtKeyPeopleLabel1.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.txtKeyPeopleLabel1.Text = Nothing
        Me.txtKeyPeopleLabel1.Top = 2.24!
        Me.txtKeyPeopleLabel1.Visible = False
        Me.txtKeyPeopleLabel1.Width = 1.462!
        '
        'txtKeyPeopleName1
        '
        Me.txtKeyPeopleName1.DataField = "KeyPeople1Name"
        Me.txtKeyPeopleName1.Height = 0!
        Me.txtKeyPeopleName1.Left = 1.542!
        Me.txtKeyPeopleName1.Name = "txtKeyPeopleName1"
        Me.txtKeyPeopleName1.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtKeyPeopleName1.Text = Nothing
        Me.txtKeyPeopleName1.Top = 2.24!
        Me.txtKeyPeopleName1.Visible = False
        Me.txtKeyPeopleName1.Width = 1.937!
        '
        'txtKeyPeopleLabel2
        '
        Me.txtKeyPeopleLabel2.Height = 0!
        Me.txtKeyPeopleLabel2.Left = 0.031!
        Me.txtKeyPeopleLabel2.Name = "txtKeyPeopleLabel2"
        Me.txtKeyPeopleLabel2.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.txtKeyPeopleLabel2.Text = Nothing
        Me.txtKeyPeopleLabel2.Top = 2.25!
        Me.txtKeyPeopleLabel2.Visible = False
        Me.txtKeyPeopleLabel2.Width = 1.462!
        '
        'txtKeyPeopleName2
        '
        Me.txtKeyPeopleName2.DataField = "KeyPeople2Name"
        Me.txtKeyPeopleName2.Height = 0!
        Me.txtKeyPeopleName2.Left = 1.542!
        Me.txtKeyPeopleName2.Name = "txtKeyPeopleName2"
        Me.txtKeyPeopleName2.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtKeyPeopleName2.Text = Nothing
        Me.txtKeyPeopleName2.Top = 2.25!
        Me.txtKeyPeopleName2.Visible = False
        Me.txtKeyPeopleName2.Width = 1.937!
        '
        'txtKeyPeopleLabel3
        '
        Me.txtKeyPeopleLabel3.Height = 0!
        Me.txtKeyPeopleLabel3.Left = 0.031!
        Me.txtKeyPeopleLabel3.Name = "txtKeyPeopleLabel3"
        Me.txtKeyPeopleLabel3.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.txtKeyPeopleLabel3.Text = Nothing
        Me.txtKeyPeopleLabel3.Top = 2.26!
        Me.txtKeyPeopleLabel3.Visible = False
        Me.txtKeyPeopleLabel3.Width = 1.462!
        '
        'txtKeyPeopleName3
        '
        Me.txtKeyPeopleName3.DataField = "KeyPeople3Name"
        Me.txtKeyPeopleName3.Height = 0!
        Me.txtKeyPeopleName3.Left = 1.542!
        Me.txtKeyPeopleName3.Name = "txtKeyPeopleName3"
        Me.txtKeyPeopleName3.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtKeyPeopleName3.Text = Nothing
        Me.txtKeyPeopleName3.Top = 2.26!
        Me.txtKeyPeopleName3.Visible = False
        Me.txtKeyPeopleName3.Width = 1.937!
        '
        'txtKeyPeopleLabel4
        '
        Me.txtKeyPeopleLabel4.Height = 0!
        Me.txtKeyPeopleLabel4.Left = 0.031!
        Me.txtKeyPeopleLabel4.Name = "txtKeyPeopleLabel4"
        Me.txtKeyPeopleLabel4.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.txtKeyPeopleLabel4.Text = Nothing
        Me.txtKeyPeopleLabel4.Top = 2.27!
        Me.txtKeyPeopleLabel4.Visible = False
        Me.txtKeyPeopleLabel4.Width = 1.462!
        '
        'txtKeyPeopleName4
        '
        Me.txtKeyPeopleName4.DataField = "KeyPeople4Name"
        Me.txtKeyPeopleName4.Height = 0!
        Me.txtKeyPeopleName4.Left = 1.542!
        Me.txtKeyPeopleName4.Name = "txtKeyPeopleName4"
        Me.txtKeyPeopleName4.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtKeyPeopleName4.Text = Nothing
        Me.txtKeyPeopleName4.Top = 2.27!
        Me.txtKeyPeopleName4.Visible = False
        Me.txtKeyPeopleName4.Width = 1.937!
        '
        'txtKeyPeopleLabel5
        '
        Me.txtKeyPeopleLabel5.Height = 0!
        Me.txtKeyPeopleLabel5.Left = 0.031!
        Me.txtKeyPeopleLabel5.Name = "txtKeyPeopleLabel5"
        Me.txtKeyPeopleLabel5.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.txtKeyPeopleLabel5.Text = Nothing
        Me.txtKeyPeopleLabel5.Top = 2.28!
        Me.txtKeyPeopleLabel5.Visible = False
        Me.txtKeyPeopleLabel5.Width = 1.462!
        '
        'txtKeyPeopleName5
        '
        Me.txtKeyPeopleName5.DataField = "KeyPeople5Name"
        Me.txtKeyPeopleName5.Height = 0!
        Me.txtKeyPeopleName5.Left = 1.542!
        Me.txtKeyPeopleName5.Name = "txtKeyPeopleName5"
        Me.txtKeyPeopleName5.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtKeyPeopleName5.Text = Nothing
        Me.txtKeyPeopleName5.Top = 2.28!
        Me.txtKeyPeopleName5.Visible = False
        Me.txtKeyPeopleName5.Width = 1.937!
        '
        'txtKeyPeopleLabel6
        '
        Me.txtKeyPeopleLabel6.Height = 0!
        Me.txtKeyPeopleLabel6.Left = 0.031!
        Me.txtKeyPeopleLabel6.Name = "txtKeyPeopleLabel6"
        Me.txtKeyPeopleLabel6.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: bold; text-align" & _
    ": left; vertical-align: middle; ddo-char-set: 0"
        Me.txtKeyPeopleLabel6.Text = Nothing
        Me.txtKeyPeopleLabel6.Top = 2.29!
        Me.txtKeyPeopleLabel6.Visible = False
        Me.txtKeyPeopleLabel6.Width = 1.462!
        '
        'txtKeyPeopleName6
        '
        Me.txtKeyPeopleName6.DataField = "KeyPeople6Name"
        Me.txtKeyPeopleName6.Height = 0!
        Me.txtKeyPeopleName6.Left = 1.542!
        Me.txtKeyPeopleName6.Name = "txtKeyPeopleName6"
        Me.txtKeyPeopleName6.Style = "color: Black; font-family: Arial; font-size: 9pt; font-weight: normal; text-ali" & _
    "gn: left; vertical-align: middle; ddo-char-set: 0"
        Me.txtKeyPeopleName6.Text = Nothing
        Me.txtKeyPeopleName6.Top = 2.29!
        Me.txtKeyPeopleName6.Visible = False
        Me.txtKeyPeopleName6.Width = 1.937!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCompanyName})
        Me.PageHeader.Height = 0.2708333!
        Me.PageHeader.Name = "PageHeader"
        '
        'txtCompanyName
        '
        Me.txtCompanyName.Height = 0.2520833!
        Me.txtCompanyName.Left = 0!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "color: Black; font-size: 12pt; font-weight: bold; ddo-char-set: 1"
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 2.980232E-08!
        Me.txtCompanyName.Width = 7.458333!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.2388889!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Height = 0.125!
        Me.txtPageNumber.Left = 3.270833!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.04166681!
        Me.txtPageNumber.Width = 0.40625!
        '
        'txtPageCount
        '
        Me.txtPageCount.Height = 0.125!
        Me.txtPageCount.Left = 3.989583!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.04166681!
        Me.txtPageCount.Width = 0.9375!
        '
        'Label18
        '
        Me.Label18.Height = 0.125!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 2.864583!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.04166681!
        Me.Label18.Width = 0.375!
        '
        'Label19
        '
        Me.Label19.Height = 0.125!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 3.739583!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.04166681!
        Me.Label19.Width = 0.1875!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 5.244792!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.05208343!
        Me.txtDatePrinted.Width = 2.1875!
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.srImages})
        Me.ReportFooter1.Height = 0.1666667!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'srImages
        '
        Me.srImages.CloseBorder = False
        Me.srImages.Height = 0.1041667!
        Me.srImages.Left = 0!
        Me.srImages.Name = "srImages"
        Me.srImages.Report = Nothing
        Me.srImages.Top = 0!
        Me.srImages.Width = 7.416667!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Height = 0!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.srTasks, Me.srSpec})
        Me.GroupFooter1.Height = 0.2916666!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'srTasks
        '
        Me.srTasks.CloseBorder = False
        Me.srTasks.Height = 0.1041667!
        Me.srTasks.Left = 0!
        Me.srTasks.Name = "srTasks"
        Me.srTasks.Report = Nothing
        Me.srTasks.Top = 0!
        Me.srTasks.Width = 7.427083!
        '
        'srSpec
        '
        Me.srSpec.CloseBorder = False
        Me.srSpec.Height = 0.08333334!
        Me.srSpec.Left = 0!
        Me.srSpec.Name = "srSpec"
        Me.srSpec.Report = Nothing
        Me.srSpec.Top = 0.156!
        Me.srSpec.Width = 7.427083!
        '
        'rptLGJobJacket
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.479167!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" & _
            "ze: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " & _
            "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" & _
            "ze: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtComment1, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Percentage, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtSubject1, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Total, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field52, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox29, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox30, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtClient, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Q33, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Q34, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Q35, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox34, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox35, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox40, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtStatusNotes, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Q11, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblProject, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox45, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtSubject2, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtComment2, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtSubject3, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtComment3, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtSubject4, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtComment4, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtSubject5, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtComment5, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtSubject6, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtComment6, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtSubject7, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtComment7, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtSubject8, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtComment8, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox46, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox47, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtSubject9, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtComment9, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtSubject10, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtSubject11, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtSubject12, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtComment10, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtComment11, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtComment12, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtCreativeBrief, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtKeyPeople5, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtKeyPeopleLabel1, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtKeyPeopleName1, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtKeyPeopleLabel2, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtKeyPeopleName2, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtKeyPeopleLabel3, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtKeyPeopleName3, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtKeyPeopleLabel4, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtKeyPeopleName4, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtKeyPeopleLabel5, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtKeyPeopleName5, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtKeyPeopleLabel6, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtKeyPeopleName6, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit

    End Sub
#End Region

    ''' <summary>
    ''' This handler is the only caller of PositionFields, so the stacking is redone for every
    ''' detail record printed rather than once per report.
    ''' </summary>
    Private Sub Detail_Before_Print(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.BeforePrint
        ' Rebuilds the vertical stacking of the status, description, creative brief and key people
        ' blocks for each detail print.
        PositionFields()

    End Sub

    ''' <summary>
    ''' Binds the custom field subreport. The subreport is hidden when the key is 0 or negative, or
    ''' when the query returns nothing.
    ''' </summary>
    Private Sub GetCF(ByVal lCustomFieldKey As Long)

        ' A key of 7 runs the query and may show the subreport. A key of 0 or -3 skips the query
        ' entirely and hides the subreport.
        If lCustomFieldKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@ObjectFieldSetKey", lCustomFieldKey, 0, 0)
            d.AddParameter("@PrintMode", 1, 0, 0)
            ' The stored procedure gets the field set key and a PrintMode of 1. Its view becomes
            ' the data source of a new rptLGJobJacketCF only when d reports it populated.
            Dim dv As DataView = d.ExecuteDataView("spCF_GetFieldData")
            If d.Populated = True Then
                ' A new subreport instance is built on every call, so no rows carry over from an
                ' earlier call.
                Dim sr As New rptLGJobJacketCF
                sr.DataSource = dv
                CFSubReport.Report = sr
                ' An Integer is assigned to a Boolean here, so miShowCF = 0 hides the subreport
                ' even when data exists.
                CFSubReport.Visible = miShowCF
            Else
                ' Data was requested but nothing came back, so the empty subreport area is hidden.
                CFSubReport.Visible = False
            End If
        Else
            CFSubReport.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Each control starts where the one above it ends. Every line reads a Top set by an earlier
    ''' line, so the order of the lines must be kept. For example, TextBox44 at 1.6875 with height
    ''' 0.1875 puts txtStatus at 1.875.
    ''' </summary>
    Private Sub PositionFields()

        txtStatus.Top = TextBox44.Top + TextBox44.Height
        txtStatusNotes.Top = txtStatus.Top + txtStatus.Height
        ' The Key People heading is stacked under the status notes, so longer notes push the whole
        ' key people list further down the page.
        txtKeyPeople5.Top = txtStatusNotes.Top + txtStatusNotes.Height

        ' The description column starts level with the status column to its left. From here it
        ' stacks on its own.
        txtDescription.Top = txtStatus.Top
        ' With the design heights, txtDescription at 1.875 and 0.129 high puts the creative brief
        ' heading at 2.004. That heading is 0.1875 high, which puts txtSubject1 at 2.1915.
        txtCreativeBrief.Top = txtDescription.Top + txtDescription.Height
        ' Subjects and comments alternate, twelve pairs in all. Each control starts under the one
        ' before, so a grown comment pushes every later pair down.
        txtSubject1.Top = txtCreativeBrief.Top + txtCreativeBrief.Height
        txtComment1.Top = txtSubject1.Top + txtSubject1.Height
        txtSubject2.Top = txtComment1.Top + txtComment1.Height
        txtComment2.Top = txtSubject2.Top + txtSubject2.Height
        txtSubject3.Top = txtComment2.Top + txtComment2.Height
        txtComment3.Top = txtSubject3.Top + txtSubject3.Height
        txtSubject4.Top = txtComment3.Top + txtComment3.Height
        txtComment4.Top = txtSubject4.Top + txtSubject4.Height
        txtSubject5.Top = txtComment4.Top + txtComment4.Height
        txtComment5.Top = txtSubject5.Top + txtSubject5.Height
        txtSubject6.Top = txtComment5.Top + txtComment5.Height
        txtComment6.Top = txtSubject6.Top + txtSubject6.Height
        txtSubject7.Top = txtComment6.Top + txtComment6.Height
        txtComment7.Top = txtSubject7.Top + txtSubject7.Height
        txtSubject8.Top = txtComment7.Top + txtComment7.Height
        txtComment8.Top = txtSubject8.Top + txtSubject8.Height
        txtSubject9.Top = txtComment8.Top + txtComment8.Height
        txtComment9.Top = txtSubject9.Top + txtSubject9.Height
        txtSubject10.Top = txtComment9.Top + txtComment9.Height
        txtComment10.Top = txtSubject10.Top + txtSubject10.Height
        txtSubject11.Top = txtComment10.Top + txtComment10.Height
        txtComment11.Top = txtSubject11.Top + txtSubject11.Height
        txtSubject12.Top = txtComment11.Top + txtComment11.Height
        txtComment12.Top = txtSubject12.Top + txtSubject12.Height


        ' Each key person's label and name share one row, so the name copies the label's Top.
        txtKeyPeopleLabel1.Top = txtKeyPeople5.Top + txtKeyPeople5.Height
        txtKeyPeopleName1.Top = txtKeyPeopleLabel1.Top
        ' With the design heights, txtStatusNotes starts at 1.906 and puts the heading at 1.935,
        ' and label 1 at 2.1225. Labels 2 to 6 have zero height, so they share that Top unless
        ' their rows grow.
        txtKeyPeopleLabel2.Top = txtKeyPeopleLabel1.Top + txtKeyPeopleLabel1.Height
        txtKeyPeopleName2.Top = txtKeyPeopleLabel2.Top
        txtKeyPeopleLabel3.Top = txtKeyPeopleLabel2.Top + txtKeyPeopleLabel2.Height
        txtKeyPeopleName3.Top = txtKeyPeopleLabel3.Top
        txtKeyPeopleLabel4.Top = txtKeyPeopleLabel3.Top + txtKeyPeopleLabel3.Height
        txtKeyPeopleName4.Top = txtKeyPeopleLabel4.Top
        txtKeyPeopleLabel5.Top = txtKeyPeopleLabel4.Top + txtKeyPeopleLabel4.Height
        txtKeyPeopleName5.Top = txtKeyPeopleLabel5.Top
        txtKeyPeopleLabel6.Top = txtKeyPeopleLabel5.Top + txtKeyPeopleLabel5.Height
        txtKeyPeopleName6.Top = txtKeyPeopleLabel6.Top
    End Sub

    ''' <summary>
    ''' Runs once per report and reads field values from the current record. It sets visibility
    ''' before any section is formatted.
    ''' </summary>
    Private Sub rptJobJacket_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart


        ' Without this customization, the creative brief heading and all twelve subject/comment
        ' pairs are hidden. Their Tops are still stacked by PositionFields.
        If Not s.HasCustomization("legacycreativebrief") Then
            txtCreativeBrief.Visible = False
            txtSubject1.Visible = False
            txtComment1.Visible = False
            txtSubject2.Visible = False
            txtComment2.Visible = False
            txtSubject3.Visible = False
            txtComment3.Visible = False
            txtSubject4.Visible = False
            txtComment4.Visible = False
            txtSubject5.Visible = False
            txtComment5.Visible = False
            txtSubject6.Visible = False
            txtComment6.Visible = False
            txtSubject7.Visible = False
            txtComment7.Visible = False
            txtSubject8.Visible = False
            txtComment8.Visible = False
            txtSubject9.Visible = False
            txtComment9.Visible = False
            txtSubject10.Visible = False
            txtComment10.Visible = False
            txtSubject11.Visible = False
            txtComment11.Visible = False
            txtSubject12.Visible = False
            txtComment12.Visible = False
        End If


        ' Overwrites any text the caller put in the public txtDatePrinted before the run.
        txtDatePrinted.Text = datePrinted

        ' Header shows the project as "number - name", for example "1042 - Spring Launch".
        lblProject.Text = Fields("ProjectNumber").Value & " - " & Fields("ProjectName").Value

        ' Seven address parts from the record go to FormatAddress in one call, and the result
        ' replaces the address box text, which has no data field of its own.
        txtAddress.Text = GALTEVIO.Reports.Framework.Common.FormatAddress(Fields("Address1").Value, Fields("Address2").Value, Fields("Address3").Value, Fields("City").Value, Fields("State").Value, Fields("PostalCode").Value, Fields("Country").Value)


        'This is for cross region reporting to know who the key people are
        If m.OverrideBlank(Fields("LoggedCompanyName").Value, "").Length > 0 Then
            ' Setting the text here does not clear it later. If both company fields are blank,
            ' txtCompanyName keeps whatever text it already had.
            txtCompanyName.Text = Fields("LoggedCompanyName").Value
        End If

        ' Checked after LoggedCompanyName, so a non-blank GLCompanyName always wins when both are
        ' set.
        If m.OverrideBlank(Fields("GLCompanyName").Value, "").Length > 0 Then
            txtCompanyName.Text = Fields("GLCompanyName").Value
        End If

        ' The "Key People" heading is shown only if at least one of the six names is non-blank.
        Dim bKeyPeople As Boolean = False 'determines whether or not to display the label
        ' Each of the six blocks works alone. For example, if only KeyPeople3Name is filled, label
        ' 3 and name 3 and the heading are shown, and the other pairs stay hidden as set in the
        ' designer. The label text comes from s.LangS with the key whose number matches the name.
        If m.OverrideBlank(Fields("KeyPeople1Name").Value, "").Length > 0 Then
            If Not bKeyPeople Then bKeyPeople = True
            txtKeyPeopleLabel1.Text = s.LangS("KeyUser1")
            txtKeyPeopleLabel1.Visible = True
            txtKeyPeopleName1.Visible = True
        End If

        If m.OverrideBlank(Fields("KeyPeople2Name").Value, "").Length > 0 Then
            If Not bKeyPeople Then bKeyPeople = True
            txtKeyPeopleLabel2.Text = s.LangS("KeyUser2")
            txtKeyPeopleLabel2.Visible = True
            txtKeyPeopleName2.Visible = True
        End If

        If m.OverrideBlank(Fields("KeyPeople3Name").Value, "").Length > 0 Then
            If Not bKeyPeople Then bKeyPeople = True
            txtKeyPeopleLabel3.Text = s.LangS("KeyUser3")
            txtKeyPeopleLabel3.Visible = True
            txtKeyPeopleName3.Visible = True
        End If

        If m.OverrideBlank(Fields("KeyPeople4Name").Value, "").Length > 0 Then
            If Not bKeyPeople Then bKeyPeople = True
            txtKeyPeopleLabel4.Text = s.LangS("KeyUser4")
            txtKeyPeopleLabel4.Visible = True
            txtKeyPeopleName4.Visible = True
        End If

        If m.OverrideBlank(Fields("KeyPeople5Name").Value, "").Length > 0 Then
            If Not bKeyPeople Then bKeyPeople = True
            txtKeyPeopleLabel5.Text = s.LangS("KeyUser5")
            txtKeyPeopleLabel5.Visible = True
            txtKeyPeopleName5.Visible = True
        End If

        If m.OverrideBlank(Fields("KeyPeople6Name").Value, "").Length > 0 Then
            If Not bKeyPeople Then bKeyPeople = True
            txtKeyPeopleLabel6.Text = s.LangS("KeyUser6")
            txtKeyPeopleLabel6.Visible = True
            txtKeyPeopleName6.Visible = True
        End If

        If bKeyPeople Then
            txtKeyPeople5.Visible = True
        End If

        ' A null CustomFieldKey becomes 0, which hides the custom field subreport.
        GetCF(m.OverrideNull(Fields("CustomFieldKey").Value, 0))

        ' Clears the custom field parameters left on d by GetCF before the task query runs as
        ' plain text.
        d.RemoveParameters(False)
        ' CLng forces the project key to a number before it is concatenated into the SQL. A null
        ' key becomes 0. Rows come in ProjectOrder so the schedule prints in project sequence.
        Dim dv As DataView = d.ExecuteDataView(CommandType.Text, "Select * from vTaskSummary (nolock) Where ScheduleTask = 1 and ProjectKey = " & m.OverrideNull(Fields("ProjectKey").Value, 0) & " order by ProjectOrder")
        ' This call runs on the full view before the summary-only RowFilter below is set, so it
        ' sees every schedule row, not just the rows shown.
        m.RollupValues(dv, "TaskKey", "SummaryTaskKey", "EstHours", "EstHours", "MoneyTask = 1")
        ' In summary-only mode, the view keeps rows with TaskType 1 and rows whose SummaryTaskKey
        ' is 0.
        If miShowSummaryTasksOnly = 1 Then dv.RowFilter = "TaskType = 1 Or SummaryTaskKey = 0 "


        ' The schedule starts hidden. It is shown only with the right rights, a populated result
        ' and at least one visible row.
        srTasks.Visible = False

        'Tasks
        If (s.Right("prjviewtasks") Or (s.ClientVendorLogin And s.Right("client_schedule"))) Then
            ' The rights check comes first, then d.Populated, then the row count. The count is
            ' taken after the RowFilter, so a filter that leaves no rows also keeps the schedule
            ' hidden.
            If d.Populated Then
                If dv.Count > 0 Then
                    ' Integer to Boolean: miShowSchedule = 0 builds the subreport but keeps it
                    ' hidden.
                    srTasks.Visible = miShowSchedule
                    ' Visible is set before the report is assigned. The order does not matter
                    ' here, because both happen before the section is formatted.
                    Dim sr As New rptLGJobJacketTasks
                    sr.miShowSummaryTasksOnly = miShowSummaryTasksOnly
                    sr.s = s
                    ' The subreport receives the same summary-only flag and session that were used
                    ' to filter the rows here.
                    sr.mlProjectKey = Fields("ProjectKey").Value
                    sr.DataSource = dv
                    srTasks.Report = sr
                End If
            End If
        End If

        ' The spec subreport is created before the Try. It is only attached when the query comes
        ' back populated.
        Dim rptSpec As New rptLGSpecSheetSub
        Try
            ' Only digits and commas survive. For example, ",12,a15" becomes ",1215". If
            ' msSpecSheetKeys is Nothing, it is treated as empty.
            Dim sSpecKeys As String = System.Text.RegularExpressions.Regex.Replace(If(msSpecSheetKeys, ""), "[^0-9,]", "")
            ' The leading 0 keeps the IN list valid when no keys are given. ",12,15" yields "in
            ' (0,12,15)".
            Dim sSQL As String = "Select ss.* From tSpecSheet ss (nolock) where SpecSheetKey  in (0" & sSpecKeys & ") Order by DisplayOrder"
            ' This query uses d with no parameters, because the RemoveParameters before the task
            ' query already cleared them and none were added since.
            Dim dvSpec As DataView = d.ExecuteDataView(CommandType.Text, sSQL)
            If d.Populated Then
                ' The previous subreport is detached before the new one is assigned.
                srSpec.Report = Nothing
                rptSpec.DataSource = dvSpec
                ' Both print options pass straight through from this report's public fields to the
                ' spec subreport.
                rptSpec.printFormat = printFormat
                rptSpec.specPageBreak = specPageBreak
                Me.srSpec.Report = rptSpec
                Me.srSpec.Visible = miShowSpecSheet
            Else
                Me.srSpec.Visible = False
            End If

        Catch ex As Exception
            ' A failure is only written to the trace. srSpec keeps the Report and Visible values
            ' it had, and ReportStart goes on to the description lines below.
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try

        ' These lines are outside the Try, so the description visibility is applied even if the
        ' spec query throws.
        Me.txtDescription.Visible = miShowDescription
        Me.TextBox45.Visible = miShowDescription


    End Sub


    ''' <summary>
    ''' srImages is the only control in ReportFooter1, so that footer prints nothing visible beyond
    ''' its own height.
    ''' </summary>
    Private Sub ReportFooter1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter1.Format

        ' The image subreport is always hidden.
        srImages.Visible = False

    End Sub

    ''' <summary>
    ''' Nothing is done when the report header formats. ReportHeader1 has no controls.
    ''' </summary>
    Private Sub ReportHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportHeader1.Format

    End Sub

    ''' <summary>
    ''' srSpec and the key people controls are declared here, after the methods, but
    ''' InitializeComponent still creates and places them with the other Detail and GroupFooter1
    ''' controls.
    ''' </summary>
    Private WithEvents srSpec As GrapeCity.ActiveReports.SectionReportModel.SubReport
    ''' <summary>
    ''' txtKeyPeople5 is the black Key People heading at Top 2.031. It starts hidden and is shown in
    ''' ReportStart only if at least one name is present.
    ''' </summary>
    Private WithEvents txtKeyPeople5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Every label and name pair starts hidden with zero height. ReportStart shows a pair only when
    ''' that person's name field is non-blank.
    ''' </summary>
    Private WithEvents txtKeyPeopleLabel1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtKeyPeopleName1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtKeyPeopleLabel2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtKeyPeopleName2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtKeyPeopleLabel3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtKeyPeopleName3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtKeyPeopleLabel4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtKeyPeopleName4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtKeyPeopleLabel5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtKeyPeopleName5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtKeyPeopleLabel6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtKeyPeopleName6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
