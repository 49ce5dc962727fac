' Lays out an ActiveReports section report of expense rows showing date, description, quantity and
' amount. Rows are grouped by InvoiceLineKey, and each group ends with a subtotal of amounts. The
' sections run page header, group header, detail, group footer and page footer, and both page
' sections have zero height.
Namespace Modules.Reports.SourceFiles
''' <summary>
''' Rows must arrive sorted by InvoiceLineKey, because GroupHeader1 starts a new group whenever that
''' value changes. The OleDB source is built with an empty connection string and SQL, so the caller
''' must set DataSource before running.
''' </summary>
Public Class rptMiscExpenseDetail
    Inherits GrapeCity.ActiveReports.SectionReport

    ''' <summary>
    ''' Prints one line per record, binding ExpenseDate, ShortDescription, Quantity and
    ''' AmountBilled.
    ''' </summary>
    Private Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private Field1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    ''' <summary>
    ''' Repeats the title bar and the black column captions at the top of every group.
    ''' </summary>
    Private GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    ''' <summary>
    ''' Footer total, summed from AmountBilled through GroupHeader1's grouping.
    ''' </summary>
    Private Field6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' A rule spanning 5.875 to 7.0 inches, drawn just above the subtotal.
    ''' </summary>
    Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    Private Sub InitializeComponent()
        Dim oleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptMiscExpenseDetail))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Field1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Field6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        CType(Me.Field1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field1, Me.Field3, Me.Field4, Me.Field5})
        Me.Detail.Height = 0.1875!
        Me.Detail.Name = "Detail"
        '
        'Field1
        '
        Me.Field1.Border.BottomColor = System.Drawing.Color.Black
        Me.Field1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field1.Border.LeftColor = System.Drawing.Color.Black
        Me.Field1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field1.Border.RightColor = System.Drawing.Color.Black
        Me.Field1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field1.Border.TopColor = System.Drawing.Color.Black
        Me.Field1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field1.DataField = "ExpenseDate"
        Me.Field1.Height = 0.1875!
        Me.Field1.Left = 0.0!
        Me.Field1.Name = "Field1"
        Me.Field1.OutputFormat = resources.GetString("Field1.OutputFormat")
        Me.Field1.Style = "text-align: center; font-size: 8pt; "
        Me.Field1.Text = Nothing
        Me.Field1.Top = 0.0!
        Me.Field1.Width = 0.625!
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
        Me.Field3.DataField = "ShortDescription"
        Me.Field3.Height = 0.1875!
        Me.Field3.Left = 0.6875!
        Me.Field3.Name = "Field3"
        Me.Field3.Style = "font-size: 8pt; "
        Me.Field3.Text = Nothing
        Me.Field3.Top = 0.0!
        Me.Field3.Width = 4.625!
        '
        'Field4
        '
        Me.Field4.Border.BottomColor = System.Drawing.Color.Black
        Me.Field4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field4.Border.LeftColor = System.Drawing.Color.Black
        Me.Field4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field4.Border.RightColor = System.Drawing.Color.Black
        Me.Field4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field4.Border.TopColor = System.Drawing.Color.Black
        Me.Field4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field4.DataField = "Quantity"
        Me.Field4.Height = 0.1875!
        Me.Field4.Left = 5.4375!
        Me.Field4.Name = "Field4"
        Me.Field4.OutputFormat = resources.GetString("Field4.OutputFormat")
        Me.Field4.Style = "text-align: right; font-size: 8pt; "
        Me.Field4.Text = Nothing
        Me.Field4.Top = 0.0!
        Me.Field4.Width = 0.65625!
        '
        'Field5
        '
        Me.Field5.Border.BottomColor = System.Drawing.Color.Black
        Me.Field5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field5.Border.LeftColor = System.Drawing.Color.Black
        Me.Field5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field5.Border.RightColor = System.Drawing.Color.Black
        Me.Field5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field5.Border.TopColor = System.Drawing.Color.Black
        Me.Field5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field5.DataField = "AmountBilled"
        Me.Field5.Height = 0.1875!
        Me.Field5.Left = 6.125!
        Me.Field5.Name = "Field5"
        Me.Field5.OutputFormat = resources.GetString("Field5.OutputFormat")
        Me.Field5.Style = "text-align: right; font-size: 8pt; "
        Me.Field5.Text = Nothing
        Me.Field5.Top = 0.0!
        Me.Field5.Width = 0.875!
        '
        'PageHeader
        '
        Me.PageHeader.CanShrink = True
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.Label3, Me.Label4, Me.Label5, Me.Label6})
        Me.GroupHeader1.DataField = "InvoiceLineKey"
        Me.GroupHeader1.Height = 0.375!
        Me.GroupHeader1.Name = "GroupHeader1"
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
        Me.Label1.Height = 0.15625!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 0.0!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "color: rgb(255,255,255); text-align: center; background-color: rgb(0,0,0); font-si" &
    "ze: 8pt; "
        Me.Label1.Text = "Date"
        Me.Label1.Top = 0.1875!
        Me.Label1.Width = 0.625!
        '
        'Label3
        '
        Me.Label3.Border.BottomColor = System.Drawing.Color.Black
        Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Border.LeftColor = System.Drawing.Color.Black
        Me.Label3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Border.RightColor = System.Drawing.Color.Black
        Me.Label3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Border.TopColor = System.Drawing.Color.Black
        Me.Label3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Height = 0.15625!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 0.65625!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "color: rgb(255,255,255); background-color: rgb(0,0,0); font-size: 8pt; "
        Me.Label3.Text = "Description"
        Me.Label3.Top = 0.1875!
        Me.Label3.Width = 4.8125!
        '
        'Label4
        '
        Me.Label4.Border.BottomColor = System.Drawing.Color.Black
        Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Border.LeftColor = System.Drawing.Color.Black
        Me.Label4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Border.RightColor = System.Drawing.Color.Black
        Me.Label4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Border.TopColor = System.Drawing.Color.Black
        Me.Label4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Height = 0.15625!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 5.5!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "color: rgb(255,255,255); text-align: center; background-color: rgb(0,0,0); font-si" &
    "ze: 8pt; "
        Me.Label4.Text = "Quantity"
        Me.Label4.Top = 0.1875!
        Me.Label4.Width = 0.625!
        '
        'Label5
        '
        Me.Label5.Border.BottomColor = System.Drawing.Color.Black
        Me.Label5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Border.LeftColor = System.Drawing.Color.Black
        Me.Label5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Border.RightColor = System.Drawing.Color.Black
        Me.Label5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Border.TopColor = System.Drawing.Color.Black
        Me.Label5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Height = 0.15625!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 6.15625!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "color: rgb(255,255,255); text-align: center; background-color: rgb(0,0,0); font-si" &
    "ze: 8pt; "
        Me.Label5.Text = "Amount"
        Me.Label5.Top = 0.1875!
        Me.Label5.Width = 0.875!
        '
        'Label6
        '
        Me.Label6.Border.BottomColor = System.Drawing.Color.Black
        Me.Label6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Border.LeftColor = System.Drawing.Color.Black
        Me.Label6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Border.RightColor = System.Drawing.Color.Black
        Me.Label6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Border.TopColor = System.Drawing.Color.Black
        Me.Label6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Height = 0.15625!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 0.0!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "color: rgb(255,255,255); text-align: center; background-color: rgb(0,0,0); font-si" &
    "ze: 8pt; "
        Me.Label6.Text = "Miscellaneous Expense Detail"
        Me.Label6.Top = 0.0!
        Me.Label6.Width = 7.03125!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field6, Me.Line1})
        Me.GroupFooter1.Height = 0.2291667!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'Field6
        '
        Me.Field6.Border.BottomColor = System.Drawing.Color.Black
        Me.Field6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field6.Border.LeftColor = System.Drawing.Color.Black
        Me.Field6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field6.Border.RightColor = System.Drawing.Color.Black
        Me.Field6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field6.Border.TopColor = System.Drawing.Color.Black
        Me.Field6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field6.DataField = "AmountBilled"
        Me.Field6.Height = 0.1875!
        Me.Field6.Left = 5.90625!
        Me.Field6.Name = "Field6"
        Me.Field6.OutputFormat = resources.GetString("Field6.OutputFormat")
        Me.Field6.Style = "text-align: right; font-size: 8pt; "
        Me.Field6.SummaryGroup = "GroupHeader1"
        Me.Field6.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.None
        Me.Field6.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field6.Text = Nothing
        Me.Field6.Top = 0.0625!
        Me.Field6.Width = 1.09375!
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
        Me.Line1.Left = 5.875!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.03125!
        Me.Line1.Width = 1.125!
        Me.Line1.X1 = 5.875!
        Me.Line1.X2 = 7.0!
        Me.Line1.Y1 = 0.03125!
        Me.Line1.Y2 = 0.03125!
        '
        'rptMiscExpenseDetail
        '
        Me.MasterReport = False
        oleDBDataSource1.ConnectionString = ""
        oleDBDataSource1.SQL = ""
        Me.DataSource = oleDBDataSource1
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.083333!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
            "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.Field1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
End Namespace
