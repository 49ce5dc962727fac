Namespace Reports.StandardReports
Partial Public Class rptJobJacket
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents srImages As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Friend WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Friend WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents srTasks As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents srSpec As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents KeyPeopleLabel1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents KeyPeopleLabel2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents KeyPeopleLabel3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents KeyPeopleLabel4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents KeyPeopleLabel5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents KeyPeopleLabel6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents KeyPeople1Name As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents KeyPeople2Name As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents KeyPeople3Name As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents KeyPeople4Name As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents KeyPeople5Name As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents KeyPeople6Name As GrapeCity.ActiveReports.SectionReportModel.TextBox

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
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.KeyPeopleLabel1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.KeyPeopleLabel2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.KeyPeopleLabel3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.KeyPeopleLabel4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.KeyPeopleLabel5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.KeyPeopleLabel6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.KeyPeople1Name = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.KeyPeople2Name = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.KeyPeople3Name = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.KeyPeople4Name = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.KeyPeople5Name = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.KeyPeople6Name = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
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
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComment1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Percentage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field52, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Q33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Q34, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Q35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox34, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox40, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStatusNotes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Q11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblProject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox45, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComment2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComment3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComment4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComment5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComment6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComment7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComment8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox46, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox47, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComment9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComment10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComment11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComment12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCreativeBrief, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KeyPeopleLabel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KeyPeopleLabel2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KeyPeopleLabel3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KeyPeopleLabel4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KeyPeopleLabel5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KeyPeopleLabel6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KeyPeople1Name, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KeyPeople2Name, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KeyPeople3Name, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KeyPeople4Name, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KeyPeople5Name, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KeyPeople6Name, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field19, Me.txtComment1, Me.Percentage, Me.txtSubject1, Me.Total, Me.Field52, Me.TextBox26, Me.TextBox27, Me.TextBox28, Me.TextBox29, Me.TextBox30, Me.TextBox31, Me.txtClient, Me.Q33, Me.Q34, Me.Q35, Me.TextBox32, Me.TextBox33, Me.TextBox34, Me.TextBox35, Me.TextBox36, Me.TextBox40, Me.txtDescription, Me.txtStatusNotes, Me.txtStatus, Me.TextBox44, Me.Q11, Me.txtAddress, Me.lblProject, Me.CFSubReport, Me.TextBox45, Me.txtSubject2, Me.txtComment2, Me.txtSubject3, Me.txtComment3, Me.txtSubject4, Me.txtComment4, Me.txtSubject5, Me.txtComment5, Me.txtSubject6, Me.txtComment6, Me.txtSubject7, Me.txtComment7, Me.txtSubject8, Me.txtComment8, Me.TextBox46, Me.TextBox47, Me.txtSubject9, Me.txtComment9, Me.txtSubject10, Me.txtSubject11, Me.txtSubject12, Me.txtComment10, Me.txtComment11, Me.txtComment12, Me.txtCreativeBrief, Me.TextBox1, Me.TextBox2, Me.TextBox3, Me.TextBox4, Me.TextBox5, Me.KeyPeopleLabel1, Me.KeyPeopleLabel2, Me.KeyPeopleLabel3, Me.KeyPeopleLabel4, Me.KeyPeopleLabel5, Me.KeyPeopleLabel6, Me.KeyPeople1Name, Me.KeyPeople2Name, Me.KeyPeople3Name, Me.KeyPeople4Name, Me.KeyPeople5Name, Me.KeyPeople6Name})
        Me.Detail.Height = 2.627!
        Me.Detail.Name = "Detail"
        '
        'Field19
        '
        Me.Field19.CanGrow = False
        Me.Field19.DataField = "ClientProjectNumber"
        Me.Field19.Height = 0.18!
        Me.Field19.Left = 1.3125!
        Me.Field19.Name = "Field19"
        Me.Field19.OutputFormat = resources.GetString("Field19.OutputFormat")
        Me.Field19.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.Field19.Text = Nothing
        Me.Field19.Top = 0.2916664!
        Me.Field19.Width = 2.09375!
        '
        'txtComment1
        '
        Me.txtComment1.DataField = "Description1"
        Me.txtComment1.Height = 0!
        Me.txtComment1.Left = 3.563!
        Me.txtComment1.Name = "txtComment1"
        Me.txtComment1.OutputFormat = resources.GetString("txtComment1.OutputFormat")
        Me.txtComment1.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtComment1.Text = Nothing
        Me.txtComment1.Top = 2.27!
        Me.txtComment1.Width = 3.8125!
        '
        'Percentage
        '
        Me.Percentage.DataField = "StartDate"
        Me.Percentage.Height = 0.18!
        Me.Percentage.Left = 1.312!
        Me.Percentage.Name = "Percentage"
        Me.Percentage.OutputFormat = resources.GetString("Percentage.OutputFormat")
        Me.Percentage.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.Percentage.Text = Nothing
        Me.Percentage.Top = 0.839!
        Me.Percentage.Width = 0.875!
        '
        'txtSubject1
        '
        Me.txtSubject1.DataField = "Subject1"
        Me.txtSubject1.Height = 0!
        Me.txtSubject1.Left = 3.563!
        Me.txtSubject1.Name = "txtSubject1"
        Me.txtSubject1.OutputFormat = resources.GetString("txtSubject1.OutputFormat")
        Me.txtSubject1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtSubject1.Text = Nothing
        Me.txtSubject1.Top = 2.26!
        Me.txtSubject1.Width = 3.8125!
        '
        'Total
        '
        Me.Total.CanGrow = False
        Me.Total.DataField = "AccountManagerName"
        Me.Total.Height = 0.18!
        Me.Total.Left = 1.312!
        Me.Total.Name = "Total"
        Me.Total.OutputFormat = resources.GetString("Total.OutputFormat")
        Me.Total.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-alig" &
    "n: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.Total.Text = Nothing
        Me.Total.Top = 0.659!
        Me.Total.Width = 2.09375!
        '
        'Field52
        '
        Me.Field52.CanGrow = False
        Me.Field52.DataField = "OfficeName"
        Me.Field52.Height = 0.18!
        Me.Field52.Left = 1.312!
        Me.Field52.Name = "Field52"
        Me.Field52.OutputFormat = resources.GetString("Field52.OutputFormat")
        Me.Field52.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.Field52.Text = Nothing
        Me.Field52.Top = 0.479!
        Me.Field52.Width = 2.09375!
        '
        'TextBox26
        '
        Me.TextBox26.Height = 0.1875!
        Me.TextBox26.Left = 0.04166665!
        Me.TextBox26.Name = "TextBox26"
        Me.TextBox26.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox26.Text = "Client's Project Number"
        Me.TextBox26.Top = 0.2916664!
        Me.TextBox26.Width = 1.208333!
        '
        'TextBox27
        '
        Me.TextBox27.Height = 0.18!
        Me.TextBox27.Left = 0.042!
        Me.TextBox27.Name = "TextBox27"
        Me.TextBox27.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox27.Text = "Start Date"
        Me.TextBox27.Top = 0.839!
        Me.TextBox27.Width = 1.208333!
        '
        'TextBox28
        '
        Me.TextBox28.Height = 0.18!
        Me.TextBox28.Left = 0.042!
        Me.TextBox28.Name = "TextBox28"
        Me.TextBox28.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox28.Text = "Due Date"
        Me.TextBox28.Top = 1.019!
        Me.TextBox28.Width = 1.208333!
        '
        'TextBox29
        '
        Me.TextBox29.Height = 0.18!
        Me.TextBox29.Left = 3.573!
        Me.TextBox29.Name = "TextBox29"
        Me.TextBox29.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox29.Text = "Address"
        Me.TextBox29.Top = 1.372!
        Me.TextBox29.Width = 0.6875!
        '
        'TextBox30
        '
        Me.TextBox30.Height = 0.18!
        Me.TextBox30.Left = 0.04166665!
        Me.TextBox30.Name = "TextBox30"
        Me.TextBox30.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox30.Text = "Office"
        Me.TextBox30.Top = 0.4791664!
        Me.TextBox30.Width = 1.208333!
        '
        'TextBox31
        '
        Me.TextBox31.Height = 0.18!
        Me.TextBox31.Left = 0.042!
        Me.TextBox31.Name = "TextBox31"
        Me.TextBox31.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox31.Text = "Account Manager"
        Me.TextBox31.Top = 0.659!
        Me.TextBox31.Width = 1.208333!
        '
        'txtClient
        '
        Me.txtClient.CanGrow = False
        Me.txtClient.DataField = "ClientFullName"
        Me.txtClient.Height = 0.18!
        Me.txtClient.Left = 4.302083!
        Me.txtClient.Name = "txtClient"
        Me.txtClient.OutputFormat = resources.GetString("txtClient.OutputFormat")
        Me.txtClient.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtClient.Text = Nothing
        Me.txtClient.Top = 0.2916665!
        Me.txtClient.Width = 3.083333!
        '
        'Q33
        '
        Me.Q33.CanGrow = False
        Me.Q33.DataField = "BillingContactName"
        Me.Q33.Height = 0.18!
        Me.Q33.Left = 4.302!
        Me.Q33.Name = "Q33"
        Me.Q33.OutputFormat = resources.GetString("Q33.OutputFormat")
        Me.Q33.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.Q33.Text = Nothing
        Me.Q33.Top = 0.472!
        Me.Q33.Width = 3.083333!
        '
        'Q34
        '
        Me.Q34.CanGrow = False
        Me.Q34.DataField = "Phone"
        Me.Q34.Height = 0.18!
        Me.Q34.Left = 4.302!
        Me.Q34.Name = "Q34"
        Me.Q34.OutputFormat = resources.GetString("Q34.OutputFormat")
        Me.Q34.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.Q34.Text = Nothing
        Me.Q34.Top = 0.652!
        Me.Q34.Width = 3.083333!
        '
        'Q35
        '
        Me.Q35.CanGrow = False
        Me.Q35.DataField = "Fax"
        Me.Q35.Height = 0.18!
        Me.Q35.Left = 4.302!
        Me.Q35.Name = "Q35"
        Me.Q35.OutputFormat = resources.GetString("Q35.OutputFormat")
        Me.Q35.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.Q35.Text = Nothing
        Me.Q35.Top = 1.012!
        Me.Q35.Width = 3.083333!
        '
        'TextBox32
        '
        Me.TextBox32.Height = 0.18!
        Me.TextBox32.Left = 3.572917!
        Me.TextBox32.Name = "TextBox32"
        Me.TextBox32.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox32.Text = "Client"
        Me.TextBox32.Top = 0.2916665!
        Me.TextBox32.Width = 0.6875!
        '
        'TextBox33
        '
        Me.TextBox33.Height = 0.18!
        Me.TextBox33.Left = 3.573!
        Me.TextBox33.Name = "TextBox33"
        Me.TextBox33.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox33.Text = "Contact"
        Me.TextBox33.Top = 0.472!
        Me.TextBox33.Width = 0.6875!
        '
        'TextBox34
        '
        Me.TextBox34.Height = 0.18!
        Me.TextBox34.Left = 3.573!
        Me.TextBox34.Name = "TextBox34"
        Me.TextBox34.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox34.Text = "Phone"
        Me.TextBox34.Top = 0.652!
        Me.TextBox34.Width = 0.6875!
        '
        'TextBox35
        '
        Me.TextBox35.Height = 0.18!
        Me.TextBox35.Left = 3.573!
        Me.TextBox35.Name = "TextBox35"
        Me.TextBox35.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox35.Text = "Fax"
        Me.TextBox35.Top = 1.019!
        Me.TextBox35.Width = 0.6875!
        '
        'TextBox36
        '
        Me.TextBox36.Height = 0.18!
        Me.TextBox36.Left = 3.573!
        Me.TextBox36.Name = "TextBox36"
        Me.TextBox36.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox36.Text = "Email"
        Me.TextBox36.Top = 1.199!
        Me.TextBox36.Width = 0.6875!
        '
        'TextBox40
        '
        Me.TextBox40.DataField = "CompleteDate"
        Me.TextBox40.Height = 0.18!
        Me.TextBox40.Left = 1.312!
        Me.TextBox40.Name = "TextBox40"
        Me.TextBox40.OutputFormat = resources.GetString("TextBox40.OutputFormat")
        Me.TextBox40.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.TextBox40.Text = Nothing
        Me.TextBox40.Top = 1.019!
        Me.TextBox40.Width = 0.875!
        '
        'txtDescription
        '
        Me.txtDescription.CanShrink = True
        Me.txtDescription.DataField = "Description"
        Me.txtDescription.Height = 0.1290001!
        Me.txtDescription.Left = 3.562!
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.OutputFormat = resources.GetString("txtDescription.OutputFormat")
        Me.txtDescription.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtDescription.Text = Nothing
        Me.txtDescription.Top = 1.875!
        Me.txtDescription.Width = 3.8125!
        '
        'txtStatusNotes
        '
        Me.txtStatusNotes.CanShrink = True
        Me.txtStatusNotes.DataField = "DetailedNotes"
        Me.txtStatusNotes.Height = 0.04100019!
        Me.txtStatusNotes.Left = 0.031!
        Me.txtStatusNotes.Name = "txtStatusNotes"
        Me.txtStatusNotes.OutputFormat = resources.GetString("txtStatusNotes.OutputFormat")
        Me.txtStatusNotes.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtStatusNotes.Text = Nothing
        Me.txtStatusNotes.Top = 1.963!
        Me.txtStatusNotes.Width = 3.447917!
        '
        'txtStatus
        '
        Me.txtStatus.CanShrink = True
        Me.txtStatus.DataField = "ProjectStatus"
        Me.txtStatus.Height = 0.06075013!
        Me.txtStatus.Left = 0.031!
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.OutputFormat = resources.GetString("txtStatus.OutputFormat")
        Me.txtStatus.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtStatus.Text = Nothing
        Me.txtStatus.Top = 1.875!
        Me.txtStatus.Width = 3.44775!
        '
        'TextBox44
        '
        Me.TextBox44.Height = 0.1875!
        Me.TextBox44.Left = 0.03125!
        Me.TextBox44.Name = "TextBox44"
        Me.TextBox44.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold; text-" &
    "align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox44.Text = "Status"
        Me.TextBox44.Top = 1.6875!
        Me.TextBox44.Width = 3.447917!
        '
        'Q11
        '
        Me.Q11.CanGrow = False
        Me.Q11.DataField = "Email"
        Me.Q11.Height = 0.18!
        Me.Q11.Left = 4.302!
        Me.Q11.Name = "Q11"
        Me.Q11.OutputFormat = resources.GetString("Q11.OutputFormat")
        Me.Q11.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.Q11.Text = Nothing
        Me.Q11.Top = 1.192!
        Me.Q11.Width = 3.083333!
        '
        'txtAddress
        '
        Me.txtAddress.Height = 0.18!
        Me.txtAddress.Left = 4.302!
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.OutputFormat = resources.GetString("txtAddress.OutputFormat")
        Me.txtAddress.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; white-space: inherit; ddo-char-set: 1; ddo-wrap-mode: inherit"
        Me.txtAddress.Text = Nothing
        Me.txtAddress.Top = 1.372!
        Me.txtAddress.Width = 3.083333!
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
        Me.CFSubReport.Width = 7.354!
        '
        'TextBox45
        '
        Me.TextBox45.Height = 0.1875!
        Me.TextBox45.Left = 3.5625!
        Me.TextBox45.Name = "TextBox45"
        Me.TextBox45.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold; text-" &
    "align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox45.Text = "Project Description"
        Me.TextBox45.Top = 1.6875!
        Me.TextBox45.Width = 3.8125!
        '
        'txtSubject2
        '
        Me.txtSubject2.CanShrink = True
        Me.txtSubject2.DataField = "Subject2"
        Me.txtSubject2.Height = 0!
        Me.txtSubject2.Left = 3.5625!
        Me.txtSubject2.Name = "txtSubject2"
        Me.txtSubject2.OutputFormat = resources.GetString("txtSubject2.OutputFormat")
        Me.txtSubject2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtSubject2.Text = Nothing
        Me.txtSubject2.Top = 2.28!
        Me.txtSubject2.Width = 3.8125!
        '
        'txtComment2
        '
        Me.txtComment2.CanShrink = True
        Me.txtComment2.DataField = "Description2"
        Me.txtComment2.Height = 0!
        Me.txtComment2.Left = 3.563!
        Me.txtComment2.Name = "txtComment2"
        Me.txtComment2.OutputFormat = resources.GetString("txtComment2.OutputFormat")
        Me.txtComment2.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtComment2.Text = Nothing
        Me.txtComment2.Top = 2.29!
        Me.txtComment2.Width = 3.8125!
        '
        'txtSubject3
        '
        Me.txtSubject3.CanShrink = True
        Me.txtSubject3.DataField = "Subject3"
        Me.txtSubject3.Height = 0!
        Me.txtSubject3.Left = 3.563!
        Me.txtSubject3.Name = "txtSubject3"
        Me.txtSubject3.OutputFormat = resources.GetString("txtSubject3.OutputFormat")
        Me.txtSubject3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtSubject3.Text = Nothing
        Me.txtSubject3.Top = 2.3!
        Me.txtSubject3.Width = 3.8125!
        '
        'txtComment3
        '
        Me.txtComment3.CanShrink = True
        Me.txtComment3.DataField = "Description3"
        Me.txtComment3.Height = 0!
        Me.txtComment3.Left = 3.563!
        Me.txtComment3.Name = "txtComment3"
        Me.txtComment3.OutputFormat = resources.GetString("txtComment3.OutputFormat")
        Me.txtComment3.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtComment3.Text = Nothing
        Me.txtComment3.Top = 2.31!
        Me.txtComment3.Width = 3.8125!
        '
        'txtSubject4
        '
        Me.txtSubject4.CanShrink = True
        Me.txtSubject4.DataField = "Subject4"
        Me.txtSubject4.Height = 0!
        Me.txtSubject4.Left = 3.563!
        Me.txtSubject4.Name = "txtSubject4"
        Me.txtSubject4.OutputFormat = resources.GetString("txtSubject4.OutputFormat")
        Me.txtSubject4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtSubject4.Text = Nothing
        Me.txtSubject4.Top = 2.32!
        Me.txtSubject4.Width = 3.8125!
        '
        'txtComment4
        '
        Me.txtComment4.CanShrink = True
        Me.txtComment4.DataField = "Description4"
        Me.txtComment4.Height = 0!
        Me.txtComment4.Left = 3.563!
        Me.txtComment4.Name = "txtComment4"
        Me.txtComment4.OutputFormat = resources.GetString("txtComment4.OutputFormat")
        Me.txtComment4.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtComment4.Text = Nothing
        Me.txtComment4.Top = 2.33!
        Me.txtComment4.Width = 3.8125!
        '
        'txtSubject5
        '
        Me.txtSubject5.CanShrink = True
        Me.txtSubject5.DataField = "Subject5"
        Me.txtSubject5.Height = 0!
        Me.txtSubject5.Left = 3.563!
        Me.txtSubject5.Name = "txtSubject5"
        Me.txtSubject5.OutputFormat = resources.GetString("txtSubject5.OutputFormat")
        Me.txtSubject5.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtSubject5.Text = Nothing
        Me.txtSubject5.Top = 2.34!
        Me.txtSubject5.Width = 3.8125!
        '
        'txtComment5
        '
        Me.txtComment5.CanShrink = True
        Me.txtComment5.DataField = "Description5"
        Me.txtComment5.Height = 0!
        Me.txtComment5.Left = 3.563!
        Me.txtComment5.Name = "txtComment5"
        Me.txtComment5.OutputFormat = resources.GetString("txtComment5.OutputFormat")
        Me.txtComment5.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtComment5.Text = Nothing
        Me.txtComment5.Top = 2.35!
        Me.txtComment5.Width = 3.8125!
        '
        'txtSubject6
        '
        Me.txtSubject6.CanShrink = True
        Me.txtSubject6.DataField = "Subject6"
        Me.txtSubject6.Height = 0!
        Me.txtSubject6.Left = 3.563!
        Me.txtSubject6.Name = "txtSubject6"
        Me.txtSubject6.OutputFormat = resources.GetString("txtSubject6.OutputFormat")
        Me.txtSubject6.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtSubject6.Text = Nothing
        Me.txtSubject6.Top = 2.36!
        Me.txtSubject6.Width = 3.8125!
        '
        'txtComment6
        '
        Me.txtComment6.CanShrink = True
        Me.txtComment6.DataField = "Description6"
        Me.txtComment6.Height = 0!
        Me.txtComment6.Left = 3.563!
        Me.txtComment6.Name = "txtComment6"
        Me.txtComment6.OutputFormat = resources.GetString("txtComment6.OutputFormat")
        Me.txtComment6.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtComment6.Text = Nothing
        Me.txtComment6.Top = 2.37!
        Me.txtComment6.Width = 3.8125!
        '
        'txtSubject7
        '
        Me.txtSubject7.CanShrink = True
        Me.txtSubject7.DataField = "Subject7"
        Me.txtSubject7.Height = 0!
        Me.txtSubject7.Left = 3.563!
        Me.txtSubject7.Name = "txtSubject7"
        Me.txtSubject7.OutputFormat = resources.GetString("txtSubject7.OutputFormat")
        Me.txtSubject7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtSubject7.Text = Nothing
        Me.txtSubject7.Top = 2.38!
        Me.txtSubject7.Width = 3.8125!
        '
        'txtComment7
        '
        Me.txtComment7.CanShrink = True
        Me.txtComment7.DataField = "Description7"
        Me.txtComment7.Height = 0!
        Me.txtComment7.Left = 3.563!
        Me.txtComment7.Name = "txtComment7"
        Me.txtComment7.OutputFormat = resources.GetString("txtComment7.OutputFormat")
        Me.txtComment7.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtComment7.Text = Nothing
        Me.txtComment7.Top = 2.39!
        Me.txtComment7.Width = 3.8125!
        '
        'txtSubject8
        '
        Me.txtSubject8.CanShrink = True
        Me.txtSubject8.DataField = "Subject8"
        Me.txtSubject8.Height = 0!
        Me.txtSubject8.Left = 3.563!
        Me.txtSubject8.Name = "txtSubject8"
        Me.txtSubject8.OutputFormat = resources.GetString("txtSubject8.OutputFormat")
        Me.txtSubject8.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtSubject8.Text = Nothing
        Me.txtSubject8.Top = 2.4!
        Me.txtSubject8.Width = 3.8125!
        '
        'txtComment8
        '
        Me.txtComment8.CanShrink = True
        Me.txtComment8.DataField = "Description8"
        Me.txtComment8.Height = 0!
        Me.txtComment8.Left = 3.563!
        Me.txtComment8.Name = "txtComment8"
        Me.txtComment8.OutputFormat = resources.GetString("txtComment8.OutputFormat")
        Me.txtComment8.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtComment8.Text = Nothing
        Me.txtComment8.Top = 2.41!
        Me.txtComment8.Width = 3.8125!
        '
        'TextBox46
        '
        Me.TextBox46.CanGrow = False
        Me.TextBox46.DataField = "ProjectTypeName"
        Me.TextBox46.Height = 0.18!
        Me.TextBox46.Left = 1.312!
        Me.TextBox46.Name = "TextBox46"
        Me.TextBox46.OutputFormat = resources.GetString("TextBox46.OutputFormat")
        Me.TextBox46.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.TextBox46.Text = Nothing
        Me.TextBox46.Top = 1.199!
        Me.TextBox46.Width = 2.125!
        '
        'TextBox47
        '
        Me.TextBox47.Height = 0.18!
        Me.TextBox47.Left = 0.041!
        Me.TextBox47.Name = "TextBox47"
        Me.TextBox47.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox47.Text = "Project Type"
        Me.TextBox47.Top = 1.199!
        Me.TextBox47.Width = 1.208!
        '
        'txtSubject9
        '
        Me.txtSubject9.CanShrink = True
        Me.txtSubject9.DataField = "Subject9"
        Me.txtSubject9.Height = 0!
        Me.txtSubject9.Left = 3.563!
        Me.txtSubject9.Name = "txtSubject9"
        Me.txtSubject9.OutputFormat = resources.GetString("txtSubject9.OutputFormat")
        Me.txtSubject9.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtSubject9.Text = Nothing
        Me.txtSubject9.Top = 2.42!
        Me.txtSubject9.Width = 3.8125!
        '
        'txtComment9
        '
        Me.txtComment9.CanShrink = True
        Me.txtComment9.DataField = "Description9"
        Me.txtComment9.Height = 0!
        Me.txtComment9.Left = 3.563!
        Me.txtComment9.Name = "txtComment9"
        Me.txtComment9.OutputFormat = resources.GetString("txtComment9.OutputFormat")
        Me.txtComment9.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtComment9.Text = Nothing
        Me.txtComment9.Top = 2.43!
        Me.txtComment9.Width = 3.8125!
        '
        'txtSubject10
        '
        Me.txtSubject10.CanShrink = True
        Me.txtSubject10.DataField = "Subject10"
        Me.txtSubject10.Height = 0!
        Me.txtSubject10.Left = 3.563!
        Me.txtSubject10.Name = "txtSubject10"
        Me.txtSubject10.OutputFormat = resources.GetString("txtSubject10.OutputFormat")
        Me.txtSubject10.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtSubject10.Text = Nothing
        Me.txtSubject10.Top = 2.44!
        Me.txtSubject10.Width = 3.8125!
        '
        'txtSubject11
        '
        Me.txtSubject11.CanShrink = True
        Me.txtSubject11.DataField = "Subject11"
        Me.txtSubject11.Height = 0!
        Me.txtSubject11.Left = 3.563!
        Me.txtSubject11.Name = "txtSubject11"
        Me.txtSubject11.OutputFormat = resources.GetString("txtSubject11.OutputFormat")
        Me.txtSubject11.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtSubject11.Text = Nothing
        Me.txtSubject11.Top = 2.46!
        Me.txtSubject11.Width = 3.8125!
        '
        'txtSubject12
        '
        Me.txtSubject12.CanShrink = True
        Me.txtSubject12.DataField = "Subject12"
        Me.txtSubject12.Height = 0!
        Me.txtSubject12.Left = 3.563!
        Me.txtSubject12.Name = "txtSubject12"
        Me.txtSubject12.OutputFormat = resources.GetString("txtSubject12.OutputFormat")
        Me.txtSubject12.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtSubject12.Text = Nothing
        Me.txtSubject12.Top = 2.48!
        Me.txtSubject12.Width = 3.8125!
        '
        'txtComment10
        '
        Me.txtComment10.CanShrink = True
        Me.txtComment10.DataField = "Description10"
        Me.txtComment10.Height = 0!
        Me.txtComment10.Left = 3.563!
        Me.txtComment10.Name = "txtComment10"
        Me.txtComment10.OutputFormat = resources.GetString("txtComment10.OutputFormat")
        Me.txtComment10.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtComment10.Text = Nothing
        Me.txtComment10.Top = 2.45!
        Me.txtComment10.Width = 3.8125!
        '
        'txtComment11
        '
        Me.txtComment11.CanShrink = True
        Me.txtComment11.DataField = "Description11"
        Me.txtComment11.Height = 0!
        Me.txtComment11.Left = 3.563!
        Me.txtComment11.Name = "txtComment11"
        Me.txtComment11.OutputFormat = resources.GetString("txtComment11.OutputFormat")
        Me.txtComment11.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtComment11.Text = Nothing
        Me.txtComment11.Top = 2.47!
        Me.txtComment11.Width = 3.8125!
        '
        'txtComment12
        '
        Me.txtComment12.CanShrink = True
        Me.txtComment12.DataField = "Description12"
        Me.txtComment12.Height = 0!
        Me.txtComment12.Left = 3.563!
        Me.txtComment12.Name = "txtComment12"
        Me.txtComment12.OutputFormat = resources.GetString("txtComment12.OutputFormat")
        Me.txtComment12.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtComment12.Text = Nothing
        Me.txtComment12.Top = 2.49!
        Me.txtComment12.Width = 3.8125!
        '
        'txtCreativeBrief
        '
        Me.txtCreativeBrief.Height = 0.1875!
        Me.txtCreativeBrief.Left = 3.563!
        Me.txtCreativeBrief.Name = "txtCreativeBrief"
        Me.txtCreativeBrief.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold; text-" &
    "align: left; vertical-align: middle; ddo-char-set: 1"
        Me.txtCreativeBrief.Text = "Creative Brief"
        Me.txtCreativeBrief.Top = 2.052!
        Me.txtCreativeBrief.Width = 3.8125!
        '
        'TextBox1
        '
        Me.TextBox1.Height = 0.18!
        Me.TextBox1.Left = 3.573!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox1.Text = "Cell"
        Me.TextBox1.Top = 0.832!
        Me.TextBox1.Width = 0.6875!
        '
        'TextBox2
        '
        Me.TextBox2.CanGrow = False
        Me.TextBox2.DataField = "Cell"
        Me.TextBox2.Height = 0.18!
        Me.TextBox2.Left = 4.302!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        Me.TextBox2.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.839!
        Me.TextBox2.Width = 3.083333!
        '
        'TextBox3
        '
        Me.TextBox3.CanShrink = True
        Me.TextBox3.Height = 0.18!
        Me.TextBox3.Left = 0.042!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "font-size: 7pt; font-weight: bold; vertical-align: middle"
        Me.TextBox3.Text = "Campaign Name"
        Me.TextBox3.Top = 1.379!
        Me.TextBox3.Width = 1.21!
        '
        'TextBox4
        '
        Me.TextBox4.CanGrow = False
        Me.TextBox4.CanShrink = True
        Me.TextBox4.DataField = "CampaignName"
        Me.TextBox4.Height = 0.18!
        Me.TextBox4.Left = 1.312!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "font-size: 7pt; vertical-align: middle; white-space: nowrap; ddo-font-vertical: " &
    "none; ddo-wrap-mode: nowrap"
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 1.379!
        Me.TextBox4.Width = 2.13!
        '
        'TextBox5
        '
        Me.TextBox5.Height = 0.1875!
        Me.TextBox5.Left = 0.031!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold; text-" &
    "align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox5.Text = "Key People"
        Me.TextBox5.Top = 2.052!
        Me.TextBox5.Visible = False
        Me.TextBox5.Width = 3.447917!
        '
        'KeyPeopleLabel1
        '
        Me.KeyPeopleLabel1.CanShrink = True
        Me.KeyPeopleLabel1.Height = 0!
        Me.KeyPeopleLabel1.Left = 0.031!
        Me.KeyPeopleLabel1.Name = "KeyPeopleLabel1"
        Me.KeyPeopleLabel1.Style = "font-size: 7pt; font-weight: bold; vertical-align: middle"
        Me.KeyPeopleLabel1.Text = Nothing
        Me.KeyPeopleLabel1.Top = 2.26!
        Me.KeyPeopleLabel1.Visible = False
        Me.KeyPeopleLabel1.Width = 1.21!
        '
        'KeyPeopleLabel2
        '
        Me.KeyPeopleLabel2.CanShrink = True
        Me.KeyPeopleLabel2.Height = 0!
        Me.KeyPeopleLabel2.Left = 0.031!
        Me.KeyPeopleLabel2.Name = "KeyPeopleLabel2"
        Me.KeyPeopleLabel2.Style = "font-size: 7pt; font-weight: bold; vertical-align: middle"
        Me.KeyPeopleLabel2.Text = Nothing
        Me.KeyPeopleLabel2.Top = 2.27!
        Me.KeyPeopleLabel2.Visible = False
        Me.KeyPeopleLabel2.Width = 1.21!
        '
        'KeyPeopleLabel3
        '
        Me.KeyPeopleLabel3.CanShrink = True
        Me.KeyPeopleLabel3.Height = 0!
        Me.KeyPeopleLabel3.Left = 0.031!
        Me.KeyPeopleLabel3.Name = "KeyPeopleLabel3"
        Me.KeyPeopleLabel3.Style = "font-size: 7pt; font-weight: bold; vertical-align: middle"
        Me.KeyPeopleLabel3.Text = Nothing
        Me.KeyPeopleLabel3.Top = 2.28!
        Me.KeyPeopleLabel3.Visible = False
        Me.KeyPeopleLabel3.Width = 1.21!
        '
        'KeyPeopleLabel4
        '
        Me.KeyPeopleLabel4.CanShrink = True
        Me.KeyPeopleLabel4.Height = 0!
        Me.KeyPeopleLabel4.Left = 0.031!
        Me.KeyPeopleLabel4.Name = "KeyPeopleLabel4"
        Me.KeyPeopleLabel4.Style = "font-size: 7pt; font-weight: bold; vertical-align: middle"
        Me.KeyPeopleLabel4.Text = Nothing
        Me.KeyPeopleLabel4.Top = 2.29!
        Me.KeyPeopleLabel4.Visible = False
        Me.KeyPeopleLabel4.Width = 1.21!
        '
        'KeyPeopleLabel5
        '
        Me.KeyPeopleLabel5.CanShrink = True
        Me.KeyPeopleLabel5.Height = 0!
        Me.KeyPeopleLabel5.Left = 0.031!
        Me.KeyPeopleLabel5.Name = "KeyPeopleLabel5"
        Me.KeyPeopleLabel5.Style = "font-size: 7pt; font-weight: bold; vertical-align: middle"
        Me.KeyPeopleLabel5.Text = Nothing
        Me.KeyPeopleLabel5.Top = 2.3!
        Me.KeyPeopleLabel5.Visible = False
        Me.KeyPeopleLabel5.Width = 1.21!
        '
        'KeyPeopleLabel6
        '
        Me.KeyPeopleLabel6.CanShrink = True
        Me.KeyPeopleLabel6.Height = 0!
        Me.KeyPeopleLabel6.Left = 0.031!
        Me.KeyPeopleLabel6.Name = "KeyPeopleLabel6"
        Me.KeyPeopleLabel6.Style = "font-size: 7pt; font-weight: bold; vertical-align: middle"
        Me.KeyPeopleLabel6.Text = Nothing
        Me.KeyPeopleLabel6.Top = 2.31!
        Me.KeyPeopleLabel6.Visible = False
        Me.KeyPeopleLabel6.Width = 1.21!
        '
        'KeyPeople1Name
        '
        Me.KeyPeople1Name.CanShrink = True
        Me.KeyPeople1Name.DataField = "KeyPeople1Name"
        Me.KeyPeople1Name.Height = 0!
        Me.KeyPeople1Name.Left = 1.312!
        Me.KeyPeople1Name.Name = "KeyPeople1Name"
        Me.KeyPeople1Name.Style = "font-size: 7pt; vertical-align: middle; ddo-font-vertical: none"
        Me.KeyPeople1Name.Text = Nothing
        Me.KeyPeople1Name.Top = 2.26!
        Me.KeyPeople1Name.Visible = False
        Me.KeyPeople1Name.Width = 2.13!
        '
        'KeyPeople2Name
        '
        Me.KeyPeople2Name.CanShrink = True
        Me.KeyPeople2Name.DataField = "KeyPeople2Name"
        Me.KeyPeople2Name.Height = 0!
        Me.KeyPeople2Name.Left = 1.312!
        Me.KeyPeople2Name.Name = "KeyPeople2Name"
        Me.KeyPeople2Name.Style = "font-size: 7pt; vertical-align: middle; ddo-font-vertical: none"
        Me.KeyPeople2Name.Text = Nothing
        Me.KeyPeople2Name.Top = 2.27!
        Me.KeyPeople2Name.Visible = False
        Me.KeyPeople2Name.Width = 2.13!
        '
        'KeyPeople3Name
        '
        Me.KeyPeople3Name.CanShrink = True
        Me.KeyPeople3Name.DataField = "KeyPeople3Name"
        Me.KeyPeople3Name.Height = 0!
        Me.KeyPeople3Name.Left = 1.312!
        Me.KeyPeople3Name.Name = "KeyPeople3Name"
        Me.KeyPeople3Name.Style = "font-size: 7pt; vertical-align: middle; ddo-font-vertical: none"
        Me.KeyPeople3Name.Text = Nothing
        Me.KeyPeople3Name.Top = 2.28!
        Me.KeyPeople3Name.Visible = False
        Me.KeyPeople3Name.Width = 2.13!
        '
        'KeyPeople4Name
        '
        Me.KeyPeople4Name.CanShrink = True
        Me.KeyPeople4Name.DataField = "KeyPeople4Name"
        Me.KeyPeople4Name.Height = 0!
        Me.KeyPeople4Name.Left = 1.312!
        Me.KeyPeople4Name.Name = "KeyPeople4Name"
        Me.KeyPeople4Name.Style = "font-size: 7pt; vertical-align: middle; ddo-font-vertical: none"
        Me.KeyPeople4Name.Text = Nothing
        Me.KeyPeople4Name.Top = 2.29!
        Me.KeyPeople4Name.Visible = False
        Me.KeyPeople4Name.Width = 2.13!
        '
        'KeyPeople5Name
        '
        Me.KeyPeople5Name.CanShrink = True
        Me.KeyPeople5Name.DataField = "KeyPeople5Name"
        Me.KeyPeople5Name.Height = 0!
        Me.KeyPeople5Name.Left = 1.312!
        Me.KeyPeople5Name.Name = "KeyPeople5Name"
        Me.KeyPeople5Name.Style = "font-size: 7pt; vertical-align: middle; ddo-font-vertical: none"
        Me.KeyPeople5Name.Text = Nothing
        Me.KeyPeople5Name.Top = 2.3!
        Me.KeyPeople5Name.Visible = False
        Me.KeyPeople5Name.Width = 2.13!
        '
        'KeyPeople6Name
        '
        Me.KeyPeople6Name.CanShrink = True
        Me.KeyPeople6Name.DataField = "KeyPeople6Name"
        Me.KeyPeople6Name.Height = 0!
        Me.KeyPeople6Name.Left = 1.307!
        Me.KeyPeople6Name.Name = "KeyPeople6Name"
        Me.KeyPeople6Name.Style = "font-size: 7pt; vertical-align: middle; ddo-font-vertical: none"
        Me.KeyPeople6Name.Text = Nothing
        Me.KeyPeople6Name.Top = 2.31!
        Me.KeyPeople6Name.Visible = False
        Me.KeyPeople6Name.Width = 2.13!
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
        Me.txtCompanyName.Style = "font-size: 12pt; font-weight: bold; ddo-char-set: 1"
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
        Me.GroupFooter1.Height = 0.3229166!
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
        Me.srSpec.Top = 0.172!
        Me.srSpec.Width = 7.427083!
        '
        'rptJobJacket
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" &
            "d; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight" &
            ": bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" &
            "d; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComment1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Percentage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field52, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Q33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Q34, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Q35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox34, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox40, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStatusNotes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Q11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblProject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox45, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComment2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComment3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComment4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComment5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComment6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComment7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComment8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox46, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox47, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComment9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComment10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComment11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComment12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCreativeBrief, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KeyPeopleLabel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KeyPeopleLabel2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KeyPeopleLabel3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KeyPeopleLabel4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KeyPeopleLabel5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KeyPeopleLabel6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KeyPeople1Name, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KeyPeople2Name, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KeyPeople3Name, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KeyPeople4Name, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KeyPeople5Name, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KeyPeople6Name, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Public txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtComment1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Percentage As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSubject1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Total As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field52 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox26 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox27 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox28 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox29 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox30 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox31 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Q33 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Q34 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Q35 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox32 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox33 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox34 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox35 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox36 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox40 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtStatusNotes As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox44 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Q11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblProject As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private CFSubReport As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private TextBox45 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSubject2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtComment2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSubject3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtComment3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSubject4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtComment4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSubject5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtComment5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSubject6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtComment6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSubject7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtComment7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSubject8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtComment8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox46 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox47 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSubject9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtComment9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSubject10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSubject11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSubject12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtComment10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtComment11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtComment12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCreativeBrief As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
