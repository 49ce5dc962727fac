' Builds a landscape ActiveReports section report of work-in-progress postings. The report is laid
' out as five sections in this order: page header, group header, detail, group footer and page
' footer. The constructor first clears the control fields and runs InitializeComponent, which
' creates every control, binds it to a data field and places it. It then passes heading
' translations to loadLanguage. When the report starts, ReportStart sets the localized title
' through setLayout.
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
''' <summary>
''' Landscape work-in-progress posting report with one group per TransactionKey, a detail row per
''' posting and a page header of column headings.
''' </summary>
Public Class rptWIPPost
  Inherits ActiveReportBase
  ''' <summary>
  ''' Holds nine bordered heading boxes sized to line up with the detail columns below them. For
  ''' example, the Date heading and TextBox8 both sit at Left 0 with width 0.796875. The rightmost
  ''' heading ends at 8.875 + 1.09375 = 9.96875 inches, which stays inside PrintWidth 9.979167. That
  ''' in turn fits the 11 - 0.5 - 0.5 = 10 inches left across the landscape page.
  ''' </summary>
  Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
  ''' <summary>
  ''' Groups break whenever TransactionKey changes, so rows must arrive sorted by it or one
  ''' transaction splits into several groups.
  ''' </summary>
  Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
  ''' <summary>
  ''' Holds one row of nine boxes, each 0.171875 inches tall, in a 0.1979167-inch section. They show
  ''' date, type, name, description, project, task, quantity, unit cost and amount for each posting.
  ''' </summary>
  Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
  ''' <summary>
  ''' Holds only the subtotal box TextBox21, drawn with a top border under the amount column.
  ''' </summary>
  Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
  ''' <summary>
  ''' Has height 0, so it adds no space to a page.
  ''' </summary>
  Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
  ''' <summary>
  ''' TextBox36 through TextBox44 are the column headings tagged "heading". They are the only
  ''' entries in the loadLanguage table that carry translated text.
  ''' </summary>
  Private TextBox36 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox37 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox38 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox39 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox40 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox41 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox42 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox43 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox44 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' Holds the bold AccountNumber shown after the "Acct:" label on the first group-header row.
  ''' </summary>
  Private TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private AccountName As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private AccountName1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
  ''' <summary>
  ''' Holds the Debit and Credit values stacked at the right of the group header at Top 0 and
  ''' 0.1875. Their number formats come from the resource file.
  ''' </summary>
  Private Debit1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private Credit1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
  ''' <summary>
  ''' Holds SrcTransactionDate, centered, with its OutputFormat read from the resource file.
  ''' </summary>
  Private TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' Holds SrcQuantity, right-aligned under the Quantity heading.
  ''' </summary>
  Private TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' Running sum of SrcAmount that restarts at each group, so each row shows the total so far;
  ''' amounts 100 then 50 print 100 then 150.
  ''' </summary>
  Private TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' Holds SrcAmount under the Total heading, with SummaryRunning set to Group scope.
  ''' </summary>
  Private TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' Holds SrcDescription under the Description heading.
  ''' </summary>
  Private TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' Despite its name, this box is bound to ProjectNumber and sits under the Project heading.
  ''' </summary>
  Private SrcDescription1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' Despite its name, this box is bound to TaskID and sits under the Task heading.
  ''' </summary>
  Private ProjectNumber1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' Group footer total of SrcAmount; its SummaryGroup is the literal name "GroupHeader1", so
  ''' renaming that section breaks the link.
  ''' </summary>
  Private TextBox21 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' The group header forms three rows at Top 0, 0.1875 and 0.375. Those rows pair Acct with GL
  ''' Company, Client with Class, and Office with Dept, each label right-aligned just before its
  ''' bound value.
  ''' </summary>
  Private txtGLCompany As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private lblGLCompany As GrapeCity.ActiveReports.SectionReportModel.Label
  Private txtClass As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private lblClass As GrapeCity.ActiveReports.SectionReportModel.Label
  Private txtOffice As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private lblOffice As GrapeCity.ActiveReports.SectionReportModel.Label
  Private txtDept As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private lblDept As GrapeCity.ActiveReports.SectionReportModel.Label
  ''' <summary>
  ''' The "Client:" label and its value box TextBox, which is bound to CompanyName.
  ''' </summary>
  Private Label As GrapeCity.ActiveReports.SectionReportModel.Label
  Private TextBox As GrapeCity.ActiveReports.SectionReportModel.TextBox

  Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptWIPPost))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.SrcDescription1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ProjectNumber1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.TextBox36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox37 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox41 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox42 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox43 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox44 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.AccountName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGLCompany = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Debit1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Credit1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblGLCompany = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TextBox = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblClass = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtClass = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblOffice = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtOffice = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblDept = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDept = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.TextBox21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.TextBox8,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox10,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox11,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox12,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox13,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox14,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox17,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.SrcDescription1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.ProjectNumber1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox36,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox37,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox38,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox39,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox40,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox41,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox42,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox43,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox44,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox9,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.AccountName,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtGLCompany,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Debit1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Credit1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblGLCompany,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label7,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblClass,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtClass,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblOffice,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtOffice,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblDept,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtDept,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TextBox21,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me,System.ComponentModel.ISupportInitialize).BeginInit
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox8, Me.TextBox10, Me.TextBox11, Me.TextBox12, Me.TextBox13, Me.TextBox14, Me.TextBox17, Me.SrcDescription1, Me.ProjectNumber1})
        Me.Detail.Height = 0.1979167!
        Me.Detail.Name = "Detail"
        '
        'TextBox8
        '
        Me.TextBox8.DataField = "SrcTransactionDate"
        Me.TextBox8.Height = 0.171875!
        Me.TextBox8.Left = 0!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.OutputFormat = resources.GetString("TextBox8.OutputFormat")
        Me.TextBox8.Style = "text-align: center"
        Me.TextBox8.Tag = "detail"
        Me.TextBox8.Text = Nothing
        Me.TextBox8.Top = 0!
        Me.TextBox8.Width = 0.796875!
        '
        'TextBox10
        '
        Me.TextBox10.DataField = "SrcTransactionType"
        Me.TextBox10.Height = 0.171875!
        Me.TextBox10.Left = 0.8125!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "text-align: center"
        Me.TextBox10.Tag = "detail"
        Me.TextBox10.Text = Nothing
        Me.TextBox10.Top = 0!
        Me.TextBox10.Width = 1.09375!
        '
        'TextBox11
        '
        Me.TextBox11.DataField = "SrcName"
        Me.TextBox11.Height = 0.171875!
        Me.TextBox11.Left = 1.875!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Tag = "detail"
        Me.TextBox11.Text = Nothing
        Me.TextBox11.Top = 0!
        Me.TextBox11.Width = 1.797!
        '
        'TextBox12
        '
        Me.TextBox12.DataField = "SrcQuantity"
        Me.TextBox12.Height = 0.171875!
        Me.TextBox12.Left = 7.125!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.OutputFormat = resources.GetString("TextBox12.OutputFormat")
        Me.TextBox12.Style = "text-align: right"
        Me.TextBox12.Tag = "detail"
        Me.TextBox12.Text = Nothing
        Me.TextBox12.Top = 0!
        Me.TextBox12.Width = 0.859375!
        '
        'TextBox13
        '
        Me.TextBox13.DataField = "SrcUnitCost"
        Me.TextBox13.Height = 0.171875!
        Me.TextBox13.Left = 7.9375!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.OutputFormat = resources.GetString("TextBox13.OutputFormat")
        Me.TextBox13.Style = "text-align: right"
        Me.TextBox13.Tag = "detail"
        Me.TextBox13.Text = Nothing
        Me.TextBox13.Top = 0!
        Me.TextBox13.Width = 0.890625!
        '
        'TextBox14
        '
        Me.TextBox14.DataField = "SrcAmount"
        Me.TextBox14.Height = 0.171875!
        Me.TextBox14.Left = 8.828125!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.OutputFormat = resources.GetString("TextBox14.OutputFormat")
        Me.TextBox14.Style = "text-align: right"
        Me.TextBox14.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox14.Tag = "detail"
        Me.TextBox14.Text = Nothing
        Me.TextBox14.Top = 0!
        Me.TextBox14.Width = 1.09375!
        '
        'TextBox17
        '
        Me.TextBox17.DataField = "SrcDescription"
        Me.TextBox17.Height = 0.171875!
        Me.TextBox17.Left = 3.8125!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.Tag = "detail"
        Me.TextBox17.Text = Nothing
        Me.TextBox17.Top = 0!
        Me.TextBox17.Width = 1.3125!
        '
        'SrcDescription1
        '
        Me.SrcDescription1.DataField = "ProjectNumber"
        Me.SrcDescription1.Height = 0.171875!
        Me.SrcDescription1.Left = 5.125!
        Me.SrcDescription1.Name = "SrcDescription1"
        Me.SrcDescription1.Tag = "detail"
        Me.SrcDescription1.Text = Nothing
        Me.SrcDescription1.Top = 0!
        Me.SrcDescription1.Width = 1.0!
        '
        'ProjectNumber1
        '
        Me.ProjectNumber1.DataField = "TaskID"
        Me.ProjectNumber1.Height = 0.171875!
        Me.ProjectNumber1.Left = 6.1875!
        Me.ProjectNumber1.Name = "ProjectNumber1"
        Me.ProjectNumber1.Tag = "detail"
        Me.ProjectNumber1.Text = Nothing
        Me.ProjectNumber1.Top = 0!
        Me.ProjectNumber1.Width = 0.875!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox36, Me.TextBox37, Me.TextBox38, Me.TextBox39, Me.TextBox40, Me.TextBox41, Me.TextBox42, Me.TextBox43, Me.TextBox44})
        Me.PageHeader.Height = 0.6666667!
        Me.PageHeader.Name = "PageHeader"
        '
        'TextBox36
        '
        Me.TextBox36.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox36.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox36.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox36.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox36.Height = 0.171875!
        Me.TextBox36.Left = 0!
        Me.TextBox36.Name = "TextBox36"
        Me.TextBox36.Style = "background-color: White; text-align: center"
        Me.TextBox36.Tag = "heading"
        Me.TextBox36.Text = "Date"
        Me.TextBox36.Top = 0!
        Me.TextBox36.Width = 0.796875!
        '
        'TextBox37
        '
        Me.TextBox37.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox37.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox37.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox37.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox37.Height = 0.171875!
        Me.TextBox37.Left = 0.8125!
        Me.TextBox37.Name = "TextBox37"
        Me.TextBox37.Style = "background-color: White; text-align: center"
        Me.TextBox37.Tag = "heading"
        Me.TextBox37.Text = "Trans Type"
        Me.TextBox37.Top = 0!
        Me.TextBox37.Width = 1.09375!
        '
        'TextBox38
        '
        Me.TextBox38.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox38.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox38.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox38.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox38.Height = 0.171875!
        Me.TextBox38.Left = 1.9375!
        Me.TextBox38.Name = "TextBox38"
        Me.TextBox38.Style = "background-color: White; text-align: center"
        Me.TextBox38.Tag = "heading"
        Me.TextBox38.Text = "Name"
        Me.TextBox38.Top = 0!
        Me.TextBox38.Width = 1.796875!
        '
        'TextBox39
        '
        Me.TextBox39.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox39.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox39.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox39.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox39.Height = 0.171875!
        Me.TextBox39.Left = 3.75!
        Me.TextBox39.Name = "TextBox39"
        Me.TextBox39.Style = "background-color: White; text-align: center"
        Me.TextBox39.Tag = "heading"
        Me.TextBox39.Text = "Description"
        Me.TextBox39.Top = 0!
        Me.TextBox39.Width = 1.375!
        '
        'TextBox40
        '
        Me.TextBox40.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox40.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox40.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox40.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox40.Height = 0.171875!
        Me.TextBox40.Left = 5.0625!
        Me.TextBox40.Name = "TextBox40"
        Me.TextBox40.Style = "background-color: White; text-align: center"
        Me.TextBox40.Tag = "heading"
        Me.TextBox40.Text = "Project"
        Me.TextBox40.Top = 0!
        Me.TextBox40.Width = 1.0!
        '
        'TextBox41
        '
        Me.TextBox41.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox41.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox41.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox41.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox41.Height = 0.171875!
        Me.TextBox41.Left = 6.0625!
        Me.TextBox41.Name = "TextBox41"
        Me.TextBox41.Style = "background-color: White; text-align: center"
        Me.TextBox41.Tag = "heading"
        Me.TextBox41.Text = "Task"
        Me.TextBox41.Top = 0!
        Me.TextBox41.Width = 1.02!
        '
        'TextBox42
        '
        Me.TextBox42.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox42.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox42.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox42.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox42.Height = 0.171875!
        Me.TextBox42.Left = 7.125!
        Me.TextBox42.Name = "TextBox42"
        Me.TextBox42.Style = "background-color: White; text-align: center"
        Me.TextBox42.Tag = "heading"
        Me.TextBox42.Text = "Quantity"
        Me.TextBox42.Top = 0!
        Me.TextBox42.Width = 0.859375!
        '
        'TextBox43
        '
        Me.TextBox43.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox43.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox43.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox43.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox43.Height = 0.171875!
        Me.TextBox43.Left = 7.9375!
        Me.TextBox43.Name = "TextBox43"
        Me.TextBox43.Style = "background-color: White; text-align: center"
        Me.TextBox43.Tag = "heading"
        Me.TextBox43.Text = "Unit Amount"
        Me.TextBox43.Top = 0!
        Me.TextBox43.Width = 0.890625!
        '
        'TextBox44
        '
        Me.TextBox44.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Height = 0.171875!
        Me.TextBox44.Left = 8.875!
        Me.TextBox44.Name = "TextBox44"
        Me.TextBox44.Style = "background-color: White; text-align: center"
        Me.TextBox44.Tag = "heading"
        Me.TextBox44.Text = "Total"
        Me.TextBox44.Top = 0!
        Me.TextBox44.Width = 1.09375!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox9, Me.AccountName, Me.txtGLCompany, Me.Label4, Me.Debit1, Me.Label5, Me.Credit1, Me.lblGLCompany, Me.Label7, Me.Label, Me.TextBox, Me.lblClass, Me.txtClass, Me.lblOffice, Me.txtOffice, Me.lblDept, Me.txtDept})
        Me.GroupHeader1.DataField = "TransactionKey"
        Me.GroupHeader1.Height = 0.7388889!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'TextBox9
        '
        Me.TextBox9.DataField = "AccountNumber"
        Me.TextBox9.Height = 0.2!
        Me.TextBox9.Left = 0.625!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Style = "font-weight: bold"
        Me.TextBox9.Text = Nothing
        Me.TextBox9.Top = 0!
        Me.TextBox9.Width = 1.0625!
        '
        'AccountName
        '
        Me.AccountName.DataField = "AccountName"
        Me.AccountName.Height = 0.2!
        Me.AccountName.Left = 1.6875!
        Me.AccountName.Name = "AccountName"
        Me.AccountName.Style = "font-weight: bold"
        Me.AccountName.Text = Nothing
        Me.AccountName.Top = 0!
        Me.AccountName.Width = 3.3125!
        '
        'txtGLCompany
        '
        Me.txtGLCompany.DataField = "GLCompanyName"
        Me.txtGLCompany.Height = 0.2!
        Me.txtGLCompany.Left = 6.0625!
        Me.txtGLCompany.Name = "txtGLCompany"
        Me.txtGLCompany.Style = "font-weight: bold"
        Me.txtGLCompany.Text = Nothing
        Me.txtGLCompany.Top = 0!
        Me.txtGLCompany.Width = 2.4685!
        '
        'Label4
        '
        Me.Label4.Height = 0.2!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 8.531!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.Label4.Text = "Debit:"
        Me.Label4.Top = 0!
        Me.Label4.Width = 0.5939999!
        '
        'Debit1
        '
        Me.Debit1.DataField = "Debit"
        Me.Debit1.Height = 0.2!
        Me.Debit1.Left = 9.125!
        Me.Debit1.Name = "Debit1"
        Me.Debit1.OutputFormat = resources.GetString("Debit1.OutputFormat")
        Me.Debit1.Style = "font-weight: bold; text-align: left"
        Me.Debit1.Text = Nothing
        Me.Debit1.Top = 0!
        Me.Debit1.Width = 0.8125!
        '
        'Label5
        '
        Me.Label5.Height = 0.2!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 8.531!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.Label5.Text = "Credit:"
        Me.Label5.Top = 0.1875!
        Me.Label5.Width = 0.5939999!
        '
        'Credit1
        '
        Me.Credit1.DataField = "Credit"
        Me.Credit1.Height = 0.2!
        Me.Credit1.Left = 9.125!
        Me.Credit1.Name = "Credit1"
        Me.Credit1.OutputFormat = resources.GetString("Credit1.OutputFormat")
        Me.Credit1.Style = "font-weight: bold; text-align: left"
        Me.Credit1.Text = Nothing
        Me.Credit1.Top = 0.1875!
        Me.Credit1.Width = 0.8125!
        '
        'lblGLCompany
        '
        Me.lblGLCompany.Height = 0.2!
        Me.lblGLCompany.HyperLink = Nothing
        Me.lblGLCompany.Left = 5.0!
        Me.lblGLCompany.Name = "lblGLCompany"
        Me.lblGLCompany.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; white-space: nowrap"
        Me.lblGLCompany.Text = "GL Company:"
        Me.lblGLCompany.Top = 0!
        Me.lblGLCompany.Width = 0.9375!
        '
        'Label7
        '
        Me.Label7.Height = 0.2!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 0.0625!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.Label7.Text = "Acct:"
        Me.Label7.Top = 0!
        Me.Label7.Width = 0.5625!
        '
        'Label
        '
        Me.Label.Height = 0.2!
        Me.Label.HyperLink = Nothing
        Me.Label.Left = 0.0625!
        Me.Label.Name = "Label"
        Me.Label.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.Label.Text = "Client:"
        Me.Label.Top = 0.1875!
        Me.Label.Width = 0.5625!
        '
        'TextBox
        '
        Me.TextBox.DataField = "CompanyName"
        Me.TextBox.Height = 0.2!
        Me.TextBox.Left = 0.625!
        Me.TextBox.Name = "TextBox"
        Me.TextBox.Style = "font-weight: bold"
        Me.TextBox.Text = Nothing
        Me.TextBox.Top = 0.1875!
        Me.TextBox.Width = 4.375!
        '
        'lblClass
        '
        Me.lblClass.Height = 0.2!
        Me.lblClass.HyperLink = Nothing
        Me.lblClass.Left = 5.1875!
        Me.lblClass.Name = "lblClass"
        Me.lblClass.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.lblClass.Text = "Class:"
        Me.lblClass.Top = 0.1875!
        Me.lblClass.Width = 0.75!
        '
        'txtClass
        '
        Me.txtClass.DataField = "ClassName"
        Me.txtClass.Height = 0.2!
        Me.txtClass.Left = 6.0625!
        Me.txtClass.Name = "txtClass"
        Me.txtClass.Style = "font-weight: bold"
        Me.txtClass.Text = Nothing
        Me.txtClass.Top = 0.1875!
        Me.txtClass.Width = 2.4685!
        '
        'lblOffice
        '
        Me.lblOffice.Height = 0.2!
        Me.lblOffice.HyperLink = Nothing
        Me.lblOffice.Left = 0.0625!
        Me.lblOffice.Name = "lblOffice"
        Me.lblOffice.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.lblOffice.Text = "Office:"
        Me.lblOffice.Top = 0.375!
        Me.lblOffice.Width = 0.5625!
        '
        'txtOffice
        '
        Me.txtOffice.DataField = "OfficeName"
        Me.txtOffice.Height = 0.2!
        Me.txtOffice.Left = 0.625!
        Me.txtOffice.Name = "txtOffice"
        Me.txtOffice.Style = "font-weight: bold"
        Me.txtOffice.Text = Nothing
        Me.txtOffice.Top = 0.375!
        Me.txtOffice.Width = 4.375!
        '
        'lblDept
        '
        Me.lblDept.Height = 0.2!
        Me.lblDept.HyperLink = Nothing
        Me.lblDept.Left = 5.1875!
        Me.lblDept.Name = "lblDept"
        Me.lblDept.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.lblDept.Text = "Dept:"
        Me.lblDept.Top = 0.375!
        Me.lblDept.Width = 0.75!
        '
        'txtDept
        '
        Me.txtDept.DataField = "DepartmentName"
        Me.txtDept.Height = 0.2!
        Me.txtDept.Left = 6.0625!
        Me.txtDept.Name = "txtDept"
        Me.txtDept.Style = "font-weight: bold"
        Me.txtDept.Text = Nothing
        Me.txtDept.Top = 0.375!
        Me.txtDept.Width = 2.4685!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox21})
        Me.GroupFooter1.Height = 0.2291667!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'TextBox21
        '
        Me.TextBox21.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox21.DataField = "SrcAmount"
        Me.TextBox21.Height = 0.2!
        Me.TextBox21.Left = 8.9375!
        Me.TextBox21.Name = "TextBox21"
        Me.TextBox21.OutputFormat = resources.GetString("TextBox21.OutputFormat")
        Me.TextBox21.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.TextBox21.SummaryGroup = "GroupHeader1"
        Me.TextBox21.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox21.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox21.Text = Nothing
        Me.TextBox21.Top = 0!
        Me.TextBox21.Width = 1.0!
        '
        'rptWIPPost
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.979167!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f"& _ 
                    "ont-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol"& _ 
                    "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f"& _ 
                    "ont-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.TextBox8,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox10,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox11,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox12,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox13,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox14,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox17,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.SrcDescription1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.ProjectNumber1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox36,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox37,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox38,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox39,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox40,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox41,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox42,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox43,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox44,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox9,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.AccountName,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtGLCompany,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label4,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Debit1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label5,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Credit1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblGLCompany,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label7,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblClass,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtClass,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblOffice,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtOffice,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblDept,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtDept,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TextBox21,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me,System.ComponentModel.ISupportInitialize).EndInit

  End Sub

  ''' <summary>
  ''' Fields are reset to Nothing here and only created inside InitializeComponent. The loadLanguage
  ''' call then follows that method.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    Me.PageHeader = Nothing
    Me.Detail = Nothing
    Me.GroupFooter1 = Nothing
    Me.PageFooter = Nothing
    Me.TextBox36 = Nothing
    Me.TextBox37 = Nothing
    Me.TextBox38 = Nothing
    Me.TextBox39 = Nothing
    Me.TextBox40 = Nothing
    Me.TextBox41 = Nothing
    Me.TextBox42 = Nothing
    Me.TextBox43 = Nothing
    Me.TextBox44 = Nothing
    Me.TextBox9 = Nothing
    Me.AccountName = Nothing
    Me.AccountName1 = Nothing
    Me.Label4 = Nothing
    Me.Debit1 = Nothing
    Me.Label5 = Nothing
    Me.Credit1 = Nothing
    Me.Label6 = Nothing
    Me.Label7 = Nothing
    Me.TextBox8 = Nothing
    Me.TextBox10 = Nothing
    Me.TextBox11 = Nothing
    Me.TextBox12 = Nothing
    Me.TextBox13 = Nothing
    Me.TextBox14 = Nothing
    Me.TextBox17 = Nothing
    Me.SrcDescription1 = Nothing
    Me.ProjectNumber1 = Nothing
    Me.TextBox21 = Nothing
    Me.txtGLCompany = Nothing
    Me.lblGLCompany = Nothing
    Me.txtClass = Nothing
    Me.lblClass = Nothing
    Me.txtOffice = Nothing
    Me.lblOffice = Nothing
    Me.txtDept = Nothing
    Me.lblDept = Nothing
    Me.Label = Nothing
    Me.TextBox = Nothing
    Me.InitializeComponent()
    ' Keys here are control Names from InitializeComponent, so a renamed control needs its key
    ' renamed too; only the headings carry translations.
    Me.loadLanguage("{'Credit1':{},'Debit1':{},'TextBox8':{},'ProjectNumber1':{},'TextBox':{},'txtOffice':{},'TextBox14':{},'TextBox39':{'FR':'Description','stringKey':34860,'text':'Description','ES':'Descripción','DE':'Beschreibung'},'TextBox17':{},'TextBox10':{},'TextBox11':{},'TextBox12':{},'TextBox21':{},'AccountName1':{},'TextBox36':{'FR':'Date','stringKey':34862,'text':'Date','ES':'Fecha','DE':'Datum'},'AccountName':{},'TextBox38':{'FR':'Nom','stringKey':34863,'text':'Name','ES':'Nombre','DE':'Namen'},'txtDept':{},'TextBox42':{'FR':'Quantité','stringKey':34859,'text':'Quantity','ES':'Cantidad','DE':'Menge'},'S_36106':{'text':'Work in Progress Posting','DE':'\'Work in Progress\'-Buchung','stringKey':36106,'ES':'Trabajo en la contabilización en curso','FR':'Affichage des travaux en cours'},'TextBox37':{'FR':'Trans Type','stringKey':34861,'text':'Trans Type','ES':'Tipo Trans','DE':'Trans-Typ'},'TextBox13':{},'SrcDescription1':{},'TextBox44':{'FR':'Total','stringKey':34864,'text':'Total','ES':'Total','DE':'gesamt'},'TextBox40':{'FR':'Projet','stringKey':34865,'text':'Project','ES':'Proyecto','DE':'Projekt'},'TextBox41':{'FR':'Tâche','stringKey':34866,'text':'Task','ES':'Tarea','DE':'Aufgabe'},'TextBox9':{},'TextBox43':{'FR':'Montant de l’unité','stringKey':34867,'text':'Unit Amount','ES':'Importe de la unidad','DE':'Einheitsbetrag'},'txtGLCompany':{},'txtClass':{}}")
  End Sub

  ''' <summary>
  ''' Runs when the report begins. The title string stays in the "|key|default|" form that localize
  ''' reads.
  ''' </summary>
  Private Sub rptWIPPost_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
    ' The title uses string key 36106, the same key as the S_36106 entry passed to loadLanguage;
    ' the text between the pipes is the default wording.
    setLayout(Me, localize("|36106|Work in Progress Posting|"), 1, "", 1, Nothing, "")
  End Sub
End Class
End Namespace
