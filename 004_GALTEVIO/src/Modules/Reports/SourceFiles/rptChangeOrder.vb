' Lays out a printed change order with ActiveReports, grouping rows twice on ChangeOrderKey. The
' outer group breaks pages and numbers them per order. The inner group repeats a heading block on
' each page: logo area, project, number, date, approver, subject and description. Each detail row
' prints subject, hours and amount, with a description line beneath it. The inner footer totals
' hours and amount above the signature lines.
Imports GrapeCity.ActiveReports

Namespace Modules.Reports.SourceFiles
''' <summary>
''' Summary description for rptChangeOrder.
''' </summary>
Public Class rptChangeOrder
    Inherits GrapeCity.ActiveReports.SectionReport
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    ''' <summary>
    ''' These are the white-on-black column headings in COHeader. Their left edges and widths match
    ''' the detail columns: Description with Field17, Hours with Field18 and Amount with Field10.
    ''' Moving one heading means moving its column too.
    ''' </summary>
    Private lblHeadBlank As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing, Label7 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing, Label22 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing, Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' Public, and the designer leaves it with no image.
    ''' </summary>
    Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture = Nothing
    ''' <summary>
    ''' Fixed 18pt title, right-aligned at 5.1875 to 7.40625. Image1 ends at 4.4375, so the two do
    ''' not overlap.
    ''' </summary>
    Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Binds CODescription and prints below the subject line. It can shrink when the text is short
    ''' or empty.
    ''' </summary>
    Private txtSpecialInstructions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Binds COSubject, not delivery data. It prints at 1.84375, above the description at 2.0625.
    ''' </summary>
    Private txtDeliveryInstructions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field31 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label30 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Field32 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label31 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' Shows each row's TotalEstimate. txtInvoiceTotal subtotals that column per order, so rows of
    ''' 100 and 250 print 350.
    ''' </summary>
    Private Field10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Prints Description on a second line at 0.21875, under the row's subject, hours and amount.
    ''' Shrinking here and in Detail lets a row with no description take less height.
    ''' </summary>
    Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field18 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label10 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtInvoiceTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Rule at 0.125 spanning 5.34375 to 7.4375, over the hours and amount totals.
    ''' </summary>
    Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    ''' <summary>
    ''' Subtotals Hours per COHeader group in the same way txtInvoiceTotal does, so rows of 2 and
    ''' 3.5 hours print 5.5.
    ''' </summary>
    Private Field30 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label32 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label33 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' Line2 (0.84375 to 4.46875) and Line3 (4.9375 to 6.40625) are the blanks beside "Approved
    ''' By:" and "Date:".
    ''' </summary>
    Private Line2 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private Line3 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    ''' <summary>
    ''' Field28 runs its page count within the group, so it shows the current page. Field29 has no
    ''' running setting, so it shows the group's total pages.
    ''' </summary>
    Private Field28 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field29 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label28 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label29 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' The designer data source has an empty connection string and SQL, so data must be supplied
    ''' before the report runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        '
        ' Required for ActiveReports Designer support
        '
        InitializeComponent()
    End Sub


#Region "ActiveReports Designer generated code"
    ''' <summary>
    ''' Both headers have zero height, so every visible heading comes from the group sections.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' Groups on ChangeOrderKey with zero height. Its footer numbers pages per order and starts a
    ''' new page after each one. Rows must arrive sorted by ChangeOrderKey, because a group breaks
    ''' whenever the key changes.
    ''' </summary>
    Private WithEvents CONumberHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' Groups on the same key and repeats on every page of an order. COFooter subtotals run over
    ''' this group.
    ''' </summary>
    Private WithEvents COHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' One record per row; 0.3958 high to fit two text lines.
    ''' </summary>
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    ''' <summary>
    ''' Kept together at 1.3125 high, so the totals and the signature block never split across a
    ''' page break.
    ''' </summary>
    Private WithEvents COFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    ''' <summary>
    ''' Page fields here count within CONumberHeader, so "Page 2 Of 3" restarts for each change
    ''' order.
    ''' </summary>
    Private WithEvents CONumberFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    ''' <summary>
    ''' Like the headers, both footers are zero height; page numbering lives in CONumberFooter
    ''' instead.
    ''' </summary>
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptChangeOrder))
        Dim ds1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Field10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.CONumberHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.CONumberFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Field28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label28 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label29 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.COHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.lblHeadBlank = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label22 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSpecialInstructions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDeliveryInstructions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label30 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label31 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.COFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtInvoiceTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Field30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label32 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label33 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblHeadBlank, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDeliveryInstructions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInvoiceTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field10, Me.txtComments, Me.Field17, Me.Field18})
        Me.Detail.Height = 0.3958333!
        Me.Detail.Name = "Detail"
        '
        'Field10
        '
        Me.Field10.Border.BottomColor = System.Drawing.Color.Black
        Me.Field10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field10.Border.LeftColor = System.Drawing.Color.Black
        Me.Field10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field10.Border.RightColor = System.Drawing.Color.Black
        Me.Field10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field10.Border.TopColor = System.Drawing.Color.Black
        Me.Field10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field10.DataField = "TotalEstimate"
        Me.Field10.Height = 0.15625!
        Me.Field10.Left = 6.1875!
        Me.Field10.Name = "Field10"
        Me.Field10.OutputFormat = resources.GetString("Field10.OutputFormat")
        Me.Field10.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field10.Text = Nothing
        Me.Field10.Top = 0.03125!
        Me.Field10.Width = 1.25!
        '
        'txtComments
        '
        Me.txtComments.Border.BottomColor = System.Drawing.Color.Black
        Me.txtComments.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.Border.LeftColor = System.Drawing.Color.Black
        Me.txtComments.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.Border.RightColor = System.Drawing.Color.Black
        Me.txtComments.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.Border.TopColor = System.Drawing.Color.Black
        Me.txtComments.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.CanShrink = True
        Me.txtComments.DataField = "Description"
        Me.txtComments.Height = 0.15625!
        Me.txtComments.Left = 0.25!
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtComments.Text = Nothing
        Me.txtComments.Top = 0.21875!
        Me.txtComments.Width = 7.125!
        '
        'Field17
        '
        Me.Field17.Border.BottomColor = System.Drawing.Color.Black
        Me.Field17.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field17.Border.LeftColor = System.Drawing.Color.Black
        Me.Field17.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field17.Border.RightColor = System.Drawing.Color.Black
        Me.Field17.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field17.Border.TopColor = System.Drawing.Color.Black
        Me.Field17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field17.DataField = "Subject"
        Me.Field17.Height = 0.15625!
        Me.Field17.Left = 0.0625!
        Me.Field17.Name = "Field17"
        Me.Field17.OutputFormat = resources.GetString("Field17.OutputFormat")
        Me.Field17.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.Field17.Text = Nothing
        Me.Field17.Top = 0.03125!
        Me.Field17.Width = 5.3125!
        '
        'Field18
        '
        Me.Field18.Border.BottomColor = System.Drawing.Color.Black
        Me.Field18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field18.Border.LeftColor = System.Drawing.Color.Black
        Me.Field18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field18.Border.RightColor = System.Drawing.Color.Black
        Me.Field18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field18.Border.TopColor = System.Drawing.Color.Black
        Me.Field18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field18.DataField = "Hours"
        Me.Field18.Height = 0.15625!
        Me.Field18.Left = 5.40625!
        Me.Field18.Name = "Field18"
        Me.Field18.OutputFormat = resources.GetString("Field18.OutputFormat")
        Me.Field18.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field18.Text = Nothing
        Me.Field18.Top = 0.03125!
        Me.Field18.Width = 0.75!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.0!
        Me.ReportFooter.KeepTogether = True
        Me.ReportFooter.Name = "ReportFooter"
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
        'CONumberHeader
        '
        Me.CONumberHeader.DataField = "ChangeOrderKey"
        Me.CONumberHeader.Height = 0.0!
        Me.CONumberHeader.Name = "CONumberHeader"
        '
        'CONumberFooter
        '
        Me.CONumberFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field28, Me.Field29, Me.Label28, Me.Label29})
        Me.CONumberFooter.Height = 0.21875!
        Me.CONumberFooter.Name = "CONumberFooter"
        Me.CONumberFooter.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        Me.CONumberFooter.PrintAtBottom = True
        '
        'Field28
        '
        Me.Field28.Border.BottomColor = System.Drawing.Color.Black
        Me.Field28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field28.Border.LeftColor = System.Drawing.Color.Black
        Me.Field28.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field28.Border.RightColor = System.Drawing.Color.Black
        Me.Field28.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field28.Border.TopColor = System.Drawing.Color.Black
        Me.Field28.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field28.Height = 0.125!
        Me.Field28.Left = 0.46875!
        Me.Field28.Name = "Field28"
        Me.Field28.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field28.SummaryGroup = "CONumberHeader"
        Me.Field28.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Field28.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.Field28.Text = "#"
        Me.Field28.Top = 0.03125!
        Me.Field28.Width = 0.6875!
        '
        'Field29
        '
        Me.Field29.Border.BottomColor = System.Drawing.Color.Black
        Me.Field29.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field29.Border.LeftColor = System.Drawing.Color.Black
        Me.Field29.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field29.Border.RightColor = System.Drawing.Color.Black
        Me.Field29.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field29.Border.TopColor = System.Drawing.Color.Black
        Me.Field29.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field29.Height = 0.125!
        Me.Field29.Left = 1.46875!
        Me.Field29.Name = "Field29"
        Me.Field29.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Field29.SummaryGroup = "CONumberHeader"
        Me.Field29.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.Field29.Text = "m"
        Me.Field29.Top = 0.03125!
        Me.Field29.Width = 0.9375!
        '
        'Label28
        '
        Me.Label28.Border.BottomColor = System.Drawing.Color.Black
        Me.Label28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label28.Border.LeftColor = System.Drawing.Color.Black
        Me.Label28.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label28.Border.RightColor = System.Drawing.Color.Black
        Me.Label28.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label28.Border.TopColor = System.Drawing.Color.Black
        Me.Label28.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label28.Height = 0.125!
        Me.Label28.HyperLink = Nothing
        Me.Label28.Left = 0.03125!
        Me.Label28.Name = "Label28"
        Me.Label28.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Label28.Text = "Page:"
        Me.Label28.Top = 0.03125!
        Me.Label28.Width = 0.375!
        '
        'Label29
        '
        Me.Label29.Border.BottomColor = System.Drawing.Color.Black
        Me.Label29.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label29.Border.LeftColor = System.Drawing.Color.Black
        Me.Label29.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label29.Border.RightColor = System.Drawing.Color.Black
        Me.Label29.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label29.Border.TopColor = System.Drawing.Color.Black
        Me.Label29.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label29.Height = 0.125!
        Me.Label29.HyperLink = Nothing
        Me.Label29.Left = 1.21875!
        Me.Label29.Name = "Label29"
        Me.Label29.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Label29.Text = "Of"
        Me.Label29.Top = 0.03125!
        Me.Label29.Width = 0.1875!
        '
        'COHeader
        '
        Me.COHeader.CanShrink = True
        Me.COHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblHeadBlank, Me.Label7, Me.Label22, Me.Field2, Me.Field3, Me.Label1, Me.Label2, Me.Image1, Me.lblTopLabel, Me.txtSpecialInstructions, Me.txtDeliveryInstructions, Me.Field31, Me.Label30, Me.Field32, Me.Label31})
        Me.COHeader.DataField = "ChangeOrderKey"
        Me.COHeader.Height = 2.520139!
        Me.COHeader.KeepTogether = True
        Me.COHeader.Name = "COHeader"
        Me.COHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'lblHeadBlank
        '
        Me.lblHeadBlank.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblHeadBlank.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblHeadBlank.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblHeadBlank.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblHeadBlank.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Height = 0.15625!
        Me.lblHeadBlank.HyperLink = Nothing
        Me.lblHeadBlank.Left = 0.0625!
        Me.lblHeadBlank.Name = "lblHeadBlank"
        Me.lblHeadBlank.Style = "color: rgb(255,255,255); ddo-char-set: 1; background-color: rgb(0,0,0); font-size:" &
    " 8pt; "
        Me.lblHeadBlank.Text = " Description"
        Me.lblHeadBlank.Top = 2.3125!
        Me.lblHeadBlank.Width = 5.3125!
        '
        'Label7
        '
        Me.Label7.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Height = 0.15625!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 6.1875!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "color: rgb(255,255,255); ddo-char-set: 1; text-align: center; background-color: r" &
    "gb(0,0,0); font-size: 8pt; "
        Me.Label7.Text = " Amount"
        Me.Label7.Top = 2.3125!
        Me.Label7.Width = 1.28125!
        '
        'Label22
        '
        Me.Label22.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label22.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label22.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label22.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Height = 0.15625!
        Me.Label22.HyperLink = Nothing
        Me.Label22.Left = 5.40625!
        Me.Label22.Name = "Label22"
        Me.Label22.Style = "color: rgb(255,255,255); ddo-char-set: 1; text-align: center; background-color: r" &
    "gb(0,0,0); font-size: 8pt; "
        Me.Label22.Text = "Hours"
        Me.Label22.Top = 2.3125!
        Me.Label22.Width = 0.75!
        '
        'Field2
        '
        Me.Field2.Border.BottomColor = System.Drawing.Color.Black
        Me.Field2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field2.Border.LeftColor = System.Drawing.Color.Black
        Me.Field2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field2.Border.RightColor = System.Drawing.Color.Black
        Me.Field2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field2.Border.TopColor = System.Drawing.Color.Black
        Me.Field2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field2.DataField = "ChangeOrderNumber"
        Me.Field2.Height = 0.1875!
        Me.Field2.Left = 0.96875!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.Field2.Text = Nothing
        Me.Field2.Top = 1.09375!
        Me.Field2.Width = 1.46875!
        '
        'Field3
        '
        Me.Field3.Border.BottomColor = System.Drawing.Color.Black
        Me.Field3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field3.Border.LeftColor = System.Drawing.Color.Black
        Me.Field3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field3.Border.RightColor = System.Drawing.Color.Black
        Me.Field3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field3.Border.TopColor = System.Drawing.Color.Black
        Me.Field3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field3.DataField = "ChangeOrderDate"
        Me.Field3.Height = 0.1875!
        Me.Field3.Left = 0.96875!
        Me.Field3.Name = "Field3"
        Me.Field3.OutputFormat = resources.GetString("Field3.OutputFormat")
        Me.Field3.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Field3.Text = Nothing
        Me.Field3.Top = 1.28125!
        Me.Field3.Width = 1.46875!
        '
        'Label1
        '
        Me.Label1.Border.BottomColor = System.Drawing.Color.Black
        Me.Label1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.LeftColor = System.Drawing.Color.Black
        Me.Label1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.RightColor = System.Drawing.Color.Black
        Me.Label1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.TopColor = System.Drawing.Color.Black
        Me.Label1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Height = 0.1875!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 0.0!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
        Me.Label1.Text = "CO Number"
        Me.Label1.Top = 1.09375!
        Me.Label1.Width = 0.9375!
        '
        'Label2
        '
        Me.Label2.Border.BottomColor = System.Drawing.Color.Black
        Me.Label2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.LeftColor = System.Drawing.Color.Black
        Me.Label2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.RightColor = System.Drawing.Color.Black
        Me.Label2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.TopColor = System.Drawing.Color.Black
        Me.Label2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 0.0!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.Label2.Text = "Date"
        Me.Label2.Top = 1.28125!
        Me.Label2.Width = 0.9375!
        '
        'Image1
        '
        Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Image1.Border.BottomColor = System.Drawing.Color.Black
        Me.Image1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Image1.Border.LeftColor = System.Drawing.Color.Black
        Me.Image1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Image1.Border.RightColor = System.Drawing.Color.Black
        Me.Image1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Image1.Border.TopColor = System.Drawing.Color.Black
        Me.Image1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Image1.Height = 0.875!
        Me.Image1.HyperLink = Nothing
        Me.Image1.Image = Nothing
        Me.Image1.ImageData = Nothing
        Me.Image1.Left = 0.0!
        Me.Image1.LineColor = System.Drawing.Color.Black
        Me.Image1.LineWeight = 1.0!
        Me.Image1.Name = "Image1"
        Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
        Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
        Me.Image1.Top = 0.0!
        Me.Image1.Width = 4.4375!
        '
        'lblTopLabel
        '
        Me.lblTopLabel.Border.BottomColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Border.LeftColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Border.RightColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Border.TopColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Height = 0.3125!
        Me.lblTopLabel.Left = 5.1875!
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; background-color: rgb(255" &
    ",255,255); font-size: 18pt; "
        Me.lblTopLabel.Text = "Change Order"
        Me.lblTopLabel.Top = 0.03125!
        Me.lblTopLabel.Width = 2.21875!
        '
        'txtSpecialInstructions
        '
        Me.txtSpecialInstructions.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSpecialInstructions.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSpecialInstructions.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSpecialInstructions.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSpecialInstructions.Border.RightColor = System.Drawing.Color.Black
        Me.txtSpecialInstructions.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSpecialInstructions.Border.TopColor = System.Drawing.Color.Black
        Me.txtSpecialInstructions.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSpecialInstructions.CanShrink = True
        Me.txtSpecialInstructions.DataField = "CODescription"
        Me.txtSpecialInstructions.Height = 0.1875!
        Me.txtSpecialInstructions.Left = 0.03125!
        Me.txtSpecialInstructions.Name = "txtSpecialInstructions"
        Me.txtSpecialInstructions.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtSpecialInstructions.Text = Nothing
        Me.txtSpecialInstructions.Top = 2.0625!
        Me.txtSpecialInstructions.Width = 7.40625!
        '
        'txtDeliveryInstructions
        '
        Me.txtDeliveryInstructions.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDeliveryInstructions.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDeliveryInstructions.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDeliveryInstructions.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDeliveryInstructions.Border.RightColor = System.Drawing.Color.Black
        Me.txtDeliveryInstructions.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDeliveryInstructions.Border.TopColor = System.Drawing.Color.Black
        Me.txtDeliveryInstructions.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDeliveryInstructions.CanShrink = True
        Me.txtDeliveryInstructions.DataField = "COSubject"
        Me.txtDeliveryInstructions.Height = 0.1875!
        Me.txtDeliveryInstructions.Left = 0.03125!
        Me.txtDeliveryInstructions.Name = "txtDeliveryInstructions"
        Me.txtDeliveryInstructions.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtDeliveryInstructions.Text = Nothing
        Me.txtDeliveryInstructions.Top = 1.84375!
        Me.txtDeliveryInstructions.Width = 7.375!
        '
        'Field31
        '
        Me.Field31.Border.BottomColor = System.Drawing.Color.Black
        Me.Field31.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field31.Border.LeftColor = System.Drawing.Color.Black
        Me.Field31.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field31.Border.RightColor = System.Drawing.Color.Black
        Me.Field31.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field31.Border.TopColor = System.Drawing.Color.Black
        Me.Field31.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field31.DataField = "ProjectName"
        Me.Field31.Height = 0.1875!
        Me.Field31.Left = 0.96875!
        Me.Field31.Name = "Field31"
        Me.Field31.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.Field31.Text = Nothing
        Me.Field31.Top = 0.90625!
        Me.Field31.Width = 6.28125!
        '
        'Label30
        '
        Me.Label30.Border.BottomColor = System.Drawing.Color.Black
        Me.Label30.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label30.Border.LeftColor = System.Drawing.Color.Black
        Me.Label30.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label30.Border.RightColor = System.Drawing.Color.Black
        Me.Label30.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label30.Border.TopColor = System.Drawing.Color.Black
        Me.Label30.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label30.Height = 0.1875!
        Me.Label30.HyperLink = Nothing
        Me.Label30.Left = 0.0!
        Me.Label30.Name = "Label30"
        Me.Label30.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
        Me.Label30.Text = "Project"
        Me.Label30.Top = 0.90625!
        Me.Label30.Width = 0.9375!
        '
        'Field32
        '
        Me.Field32.Border.BottomColor = System.Drawing.Color.Black
        Me.Field32.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field32.Border.LeftColor = System.Drawing.Color.Black
        Me.Field32.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field32.Border.RightColor = System.Drawing.Color.Black
        Me.Field32.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field32.Border.TopColor = System.Drawing.Color.Black
        Me.Field32.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field32.DataField = "Approver"
        Me.Field32.Height = 0.1875!
        Me.Field32.Left = 0.96875!
        Me.Field32.Name = "Field32"
        Me.Field32.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Field32.Text = Nothing
        Me.Field32.Top = 1.46875!
        Me.Field32.Width = 6.28125!
        '
        'Label31
        '
        Me.Label31.Border.BottomColor = System.Drawing.Color.Black
        Me.Label31.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label31.Border.LeftColor = System.Drawing.Color.Black
        Me.Label31.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label31.Border.RightColor = System.Drawing.Color.Black
        Me.Label31.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label31.Border.TopColor = System.Drawing.Color.Black
        Me.Label31.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label31.Height = 0.1875!
        Me.Label31.HyperLink = Nothing
        Me.Label31.Left = 0.0!
        Me.Label31.Name = "Label31"
        Me.Label31.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.Label31.Text = "Approver"
        Me.Label31.Top = 1.46875!
        Me.Label31.Width = 0.9375!
        '
        'COFooter
        '
        Me.COFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label10, Me.txtInvoiceTotal, Me.Line1, Me.Field30, Me.Label32, Me.Label33, Me.Line2, Me.Line3})
        Me.COFooter.Height = 1.3125!
        Me.COFooter.KeepTogether = True
        Me.COFooter.Name = "COFooter"
        '
        'Label10
        '
        Me.Label10.Border.BottomColor = System.Drawing.Color.Black
        Me.Label10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label10.Border.LeftColor = System.Drawing.Color.Black
        Me.Label10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label10.Border.RightColor = System.Drawing.Color.Black
        Me.Label10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label10.Border.TopColor = System.Drawing.Color.Black
        Me.Label10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label10.Height = 0.1875!
        Me.Label10.HyperLink = Nothing
        Me.Label10.Left = 3.875!
        Me.Label10.Name = "Label10"
        Me.Label10.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Label10.Text = "Change Order Total"
        Me.Label10.Top = 0.15625!
        Me.Label10.Width = 1.375!
        '
        'txtInvoiceTotal
        '
        Me.txtInvoiceTotal.Border.BottomColor = System.Drawing.Color.Black
        Me.txtInvoiceTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoiceTotal.Border.LeftColor = System.Drawing.Color.Black
        Me.txtInvoiceTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoiceTotal.Border.RightColor = System.Drawing.Color.Black
        Me.txtInvoiceTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoiceTotal.Border.TopColor = System.Drawing.Color.Black
        Me.txtInvoiceTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoiceTotal.DataField = "TotalEstimate"
        Me.txtInvoiceTotal.Height = 0.1875!
        Me.txtInvoiceTotal.Left = 6.21875!
        Me.txtInvoiceTotal.Name = "txtInvoiceTotal"
        Me.txtInvoiceTotal.OutputFormat = resources.GetString("txtInvoiceTotal.OutputFormat")
        Me.txtInvoiceTotal.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtInvoiceTotal.SummaryGroup = "COHeader"
        Me.txtInvoiceTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtInvoiceTotal.Text = Nothing
        Me.txtInvoiceTotal.Top = 0.15625!
        Me.txtInvoiceTotal.Width = 1.21875!
        '
        'Line1
        '
        Me.Line1.Border.BottomColor = System.Drawing.Color.Black
        Me.Line1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.LeftColor = System.Drawing.Color.Black
        Me.Line1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.RightColor = System.Drawing.Color.Black
        Me.Line1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.TopColor = System.Drawing.Color.Black
        Me.Line1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Height = 0.0!
        Me.Line1.Left = 5.34375!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.125!
        Me.Line1.Width = 2.09375!
        Me.Line1.X1 = 5.34375!
        Me.Line1.X2 = 7.4375!
        Me.Line1.Y1 = 0.125!
        Me.Line1.Y2 = 0.125!
        '
        'Field30
        '
        Me.Field30.Border.BottomColor = System.Drawing.Color.Black
        Me.Field30.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field30.Border.LeftColor = System.Drawing.Color.Black
        Me.Field30.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field30.Border.RightColor = System.Drawing.Color.Black
        Me.Field30.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field30.Border.TopColor = System.Drawing.Color.Black
        Me.Field30.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field30.DataField = "Hours"
        Me.Field30.Height = 0.1875!
        Me.Field30.Left = 5.34375!
        Me.Field30.Name = "Field30"
        Me.Field30.OutputFormat = resources.GetString("Field30.OutputFormat")
        Me.Field30.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field30.SummaryGroup = "COHeader"
        Me.Field30.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field30.Text = Nothing
        Me.Field30.Top = 0.15625!
        Me.Field30.Width = 0.84375!
        '
        'Label32
        '
        Me.Label32.Border.BottomColor = System.Drawing.Color.Black
        Me.Label32.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label32.Border.LeftColor = System.Drawing.Color.Black
        Me.Label32.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label32.Border.RightColor = System.Drawing.Color.Black
        Me.Label32.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label32.Border.TopColor = System.Drawing.Color.Black
        Me.Label32.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label32.Height = 0.1875!
        Me.Label32.HyperLink = Nothing
        Me.Label32.Left = 0.0625!
        Me.Label32.Name = "Label32"
        Me.Label32.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.Label32.Text = "Approved By:"
        Me.Label32.Top = 1.03125!
        Me.Label32.Width = 0.75!
        '
        'Label33
        '
        Me.Label33.Border.BottomColor = System.Drawing.Color.Black
        Me.Label33.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label33.Border.LeftColor = System.Drawing.Color.Black
        Me.Label33.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label33.Border.RightColor = System.Drawing.Color.Black
        Me.Label33.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label33.Border.TopColor = System.Drawing.Color.Black
        Me.Label33.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label33.Height = 0.1875!
        Me.Label33.HyperLink = Nothing
        Me.Label33.Left = 4.53125!
        Me.Label33.Name = "Label33"
        Me.Label33.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.Label33.Text = "Date:"
        Me.Label33.Top = 1.0!
        Me.Label33.Width = 0.40625!
        '
        'Line2
        '
        Me.Line2.Border.BottomColor = System.Drawing.Color.Black
        Me.Line2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line2.Border.LeftColor = System.Drawing.Color.Black
        Me.Line2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line2.Border.RightColor = System.Drawing.Color.Black
        Me.Line2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line2.Border.TopColor = System.Drawing.Color.Black
        Me.Line2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line2.Height = 0.0!
        Me.Line2.Left = 0.84375!
        Me.Line2.LineWeight = 1.0!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 1.21875!
        Me.Line2.Width = 3.625!
        Me.Line2.X1 = 0.84375!
        Me.Line2.X2 = 4.46875!
        Me.Line2.Y1 = 1.21875!
        Me.Line2.Y2 = 1.21875!
        '
        'Line3
        '
        Me.Line3.Border.BottomColor = System.Drawing.Color.Black
        Me.Line3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line3.Border.LeftColor = System.Drawing.Color.Black
        Me.Line3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line3.Border.RightColor = System.Drawing.Color.Black
        Me.Line3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line3.Border.TopColor = System.Drawing.Color.Black
        Me.Line3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line3.Height = 0.0!
        Me.Line3.Left = 4.9375!
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 1.21875!
        Me.Line3.Width = 1.46875!
        Me.Line3.X1 = 4.9375!
        Me.Line3.X2 = 6.40625!
        Me.Line3.Y1 = 1.21875!
        Me.Line3.Y2 = 1.21875!
        '
        'rptChangeOrder
        '
        Me.MasterReport = False
        ds1.ConnectionString = ""
        ds1.SQL = ""
        Me.DataSource = ds1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.46875!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.CONumberHeader)
        Me.Sections.Add(Me.COHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.COFooter)
        Me.Sections.Add(Me.CONumberFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: b" &
            "old; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight:" &
            " bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: b" &
            "old; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblHeadBlank, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDeliveryInstructions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInvoiceTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    ''' <summary>
    ''' ActiveReports raises ReportStart once, before it reads any row or formats any section.
    ''' </summary>
    Private Sub rptChangeOrder_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart

    End Sub
End Class
End Namespace
