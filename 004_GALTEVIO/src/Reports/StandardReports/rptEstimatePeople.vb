' Builds a subreport that prints one row per record with a name, hours, rate and amount, and a
' footer with grand totals of hours and amount over every row. The constructor lays out all
' controls through InitializeComponent and then loads the language table. The caller sets the
' public flags and the border-style number before the report runs, because ReportStart reads them
' once. ReportStart then copies the parent report's fonts, shows or hides the optional columns,
' and shifts the hours column when the rate column is hidden. It also copies one header border
' style to all three labels. Detail_Format then fills the rate cell for each row.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
    ''' <summary>
    ''' A subreport listing people with hours, rate and amount, with grand totals for hours and
    ''' amount.
    ''' </summary>
    Public Class rptEstimatePeople
        Inherits ActiveReportBase

        Public mlTaskLevel As Short = 0
        ''' <summary>
        ''' The default of 3 gives boxed column headers.
        ''' </summary>
        Public miHeaderBorderStyle As Short = 3

        ''' <summary>
        ''' Both optional columns start hidden until the caller turns them on.
        ''' </summary>
        Public mbShowQuantity As Boolean = False
        Public mbShowRate As Boolean = False
        ''' <summary>
        ''' When True, ReportStart passes the whole report to removeCurrencyFormats as its final
        ''' step, after the columns have been shown, hidden and moved; it defaults to False.
        ''' </summary>
        Public mbRemoveCurrencyFormats As Boolean

        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing

        ''' <summary>
        ''' The keys of the language table are names of controls that InitializeComponent creates,
        ''' and txtTaskTitle is the only entry with translated text.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            '==================================================================
            ' This call is required by the Active Reports Designer
            '==================================================================
            InitializeComponent()
            '==================================================================
            ' Add any initialization after the InitializeComponent() call
            '==================================================================

            loadLanguage("{'Field20':{},'txtHoursTotal':{},'txtHours':{},'txtEstExpenses':{},'txtTaskTitle':{'FR':'Nom de la tâche','stringKey':34108,'text':'TaskName','ES':'TaskName','DE':'Taskname'},'txtRate':{}}")

        End Sub

        ''' <summary>
        ''' InitializeComponent adds the sections in this order: an empty report header, the group
        ''' header with the column labels, the detail rows, the group footer with the totals, and a
        ''' zero-height footer.
        ''' </summary>
        Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
        Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
        Private lblHours As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private lblRate As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private lblTotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtTaskTitle As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Amount column bound to TotalAmt; it and its header lblTotal stay visible whatever the
        ''' flags are.
        ''' </summary>
        Public txtEstExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtRate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Amount grand total, bound to TotalAmt with SummaryType GrandTotal and SummaryRunning
        ''' All, so it sums TotalAmt over every detail row; unlike txtHoursTotal, no flag hides it.
        ''' </summary>
        Public Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtHoursTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Sub InitializeComponent()
            Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptEstimatePeople))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.txtTaskTitle = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtEstExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
            Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
            Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
            Me.lblHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblRate = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
            Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtHoursTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            CType(Me.txtTaskTitle, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtEstExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtRate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblRate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtHoursTotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.ColumnSpacing = 0!
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTaskTitle, Me.txtEstExpenses, Me.txtRate, Me.txtHours})
            Me.Detail.Height = 0.2291667!
            Me.Detail.Name = "Detail"
            '
            'txtTaskTitle
            '
            Me.txtTaskTitle.Border.BottomColor = System.Drawing.Color.Black
            Me.txtTaskTitle.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtTaskTitle.Border.LeftColor = System.Drawing.Color.Black
            Me.txtTaskTitle.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtTaskTitle.Border.RightColor = System.Drawing.Color.Black
            Me.txtTaskTitle.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtTaskTitle.Border.TopColor = System.Drawing.Color.Black
            Me.txtTaskTitle.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtTaskTitle.CanShrink = True
            Me.txtTaskTitle.ClassName = "DetailBody"
            Me.txtTaskTitle.DataField = "UserName"
            Me.txtTaskTitle.Height = 0.203125!
            Me.txtTaskTitle.Left = 0.2552083!
            Me.txtTaskTitle.Name = "txtTaskTitle"
            Me.txtTaskTitle.Style = ""
            Me.txtTaskTitle.Text = "TaskName"
            Me.txtTaskTitle.Top = 0!
            Me.txtTaskTitle.Width = 4.322917!
            '
            'txtEstExpenses
            '
            Me.txtEstExpenses.Border.BottomColor = System.Drawing.Color.Black
            Me.txtEstExpenses.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtEstExpenses.Border.LeftColor = System.Drawing.Color.Black
            Me.txtEstExpenses.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtEstExpenses.Border.RightColor = System.Drawing.Color.Black
            Me.txtEstExpenses.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtEstExpenses.Border.TopColor = System.Drawing.Color.Black
            Me.txtEstExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtEstExpenses.CanShrink = True
            Me.txtEstExpenses.ClassName = "DetailBody"
            Me.txtEstExpenses.DataField = "TotalAmt"
            Me.txtEstExpenses.Height = 0.203125!
            Me.txtEstExpenses.Left = 6.375!
            Me.txtEstExpenses.Name = "txtEstExpenses"
            Me.txtEstExpenses.OutputFormat = resources.GetString("txtEstExpenses.OutputFormat")
            Me.txtEstExpenses.Style = "text-align: right; "
            Me.txtEstExpenses.Text = Nothing
            Me.txtEstExpenses.Top = 0!
            Me.txtEstExpenses.Width = 0.984375!
            '
            'txtRate
            '
            Me.txtRate.Border.BottomColor = System.Drawing.Color.Black
            Me.txtRate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtRate.Border.LeftColor = System.Drawing.Color.Black
            Me.txtRate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtRate.Border.RightColor = System.Drawing.Color.Black
            Me.txtRate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtRate.Border.TopColor = System.Drawing.Color.Black
            Me.txtRate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtRate.CanShrink = True
            Me.txtRate.ClassName = "DetailBody"
            Me.txtRate.DataField = "TotalAmt"
            Me.txtRate.Height = 0.203125!
            Me.txtRate.Left = 5.5!
            Me.txtRate.Name = "txtRate"
            Me.txtRate.OutputFormat = resources.GetString("txtRate.OutputFormat")
            Me.txtRate.Style = "text-align: right; "
            Me.txtRate.Text = Nothing
            Me.txtRate.Top = 0!
            Me.txtRate.Width = 0.8489583!
            '
            'txtHours
            '
            Me.txtHours.Border.BottomColor = System.Drawing.Color.Black
            Me.txtHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtHours.Border.LeftColor = System.Drawing.Color.Black
            Me.txtHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtHours.Border.RightColor = System.Drawing.Color.Black
            Me.txtHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtHours.Border.TopColor = System.Drawing.Color.Black
            Me.txtHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtHours.CanShrink = True
            Me.txtHours.ClassName = "DetailBody"
            Me.txtHours.DataField = "TotalHours"
            Me.txtHours.Height = 0.203125!
            Me.txtHours.Left = 4.625!
            Me.txtHours.Name = "txtHours"
            Me.txtHours.OutputFormat = resources.GetString("txtHours.OutputFormat")
            Me.txtHours.Style = "text-align: right; "
            Me.txtHours.Text = Nothing
            Me.txtHours.Top = 0!
            Me.txtHours.Width = 0.8489583!
            '
            'ReportHeader
            '
            Me.ReportHeader.Height = 0!
            Me.ReportHeader.Name = "ReportHeader"
            '
            'ReportFooter
            '
            Me.ReportFooter.Height = 0!
            Me.ReportFooter.Name = "ReportFooter"
            Me.ReportFooter.PrintAtBottom = True
            '
            'GroupHeader1
            '
            Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblHours, Me.lblRate, Me.lblTotal})
            Me.GroupHeader1.Height = 0.2076389!
            Me.GroupHeader1.Name = "GroupHeader1"
            '
            'lblHours
            '
            Me.lblHours.Border.BottomColor = System.Drawing.Color.Black
            Me.lblHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblHours.Border.LeftColor = System.Drawing.Color.Black
            Me.lblHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblHours.Border.RightColor = System.Drawing.Color.Black
            Me.lblHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblHours.Border.TopColor = System.Drawing.Color.Black
            Me.lblHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblHours.ClassName = "DetailHeader"
            Me.lblHours.Height = 0.1875!
            Me.lblHours.HyperLink = Nothing
            Me.lblHours.Left = 4.609375!
            Me.lblHours.Name = "lblHours"
            Me.lblHours.Style = "text-align: center; "
            Me.lblHours.Text = "Hours"
            Me.lblHours.Top = 0!
            Me.lblHours.Width = 0.84375!
            '
            'lblRate
            '
            Me.lblRate.Border.BottomColor = System.Drawing.Color.Black
            Me.lblRate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblRate.Border.LeftColor = System.Drawing.Color.Black
            Me.lblRate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblRate.Border.RightColor = System.Drawing.Color.Black
            Me.lblRate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblRate.Border.TopColor = System.Drawing.Color.Black
            Me.lblRate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblRate.ClassName = "DetailHeader"
            Me.lblRate.Height = 0.1875!
            Me.lblRate.HyperLink = Nothing
            Me.lblRate.Left = 5.494792!
            Me.lblRate.Name = "lblRate"
            Me.lblRate.Style = "text-align: center; "
            Me.lblRate.Text = "Rate"
            Me.lblRate.Top = 0!
            Me.lblRate.Width = 0.84375!
            '
            'lblTotal
            '
            Me.lblTotal.Border.BottomColor = System.Drawing.Color.Black
            Me.lblTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblTotal.Border.LeftColor = System.Drawing.Color.Black
            Me.lblTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblTotal.Border.RightColor = System.Drawing.Color.Black
            Me.lblTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblTotal.Border.TopColor = System.Drawing.Color.Black
            Me.lblTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblTotal.ClassName = "DetailHeader"
            Me.lblTotal.Height = 0.1875!
            Me.lblTotal.HyperLink = Nothing
            Me.lblTotal.Left = 6.375!
            Me.lblTotal.Name = "lblTotal"
            Me.lblTotal.Style = "text-align: center; "
            Me.lblTotal.Text = "Total"
            Me.lblTotal.Top = 0!
            Me.lblTotal.Width = 0.984375!
            '
            'GroupFooter1
            '
            Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field20, Me.txtHoursTotal})
            Me.GroupFooter1.Height = 0.2708333!
            Me.GroupFooter1.Name = "GroupFooter1"
            '
            'Field20
            '
            Me.Field20.Border.BottomColor = System.Drawing.Color.Black
            Me.Field20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field20.Border.LeftColor = System.Drawing.Color.Black
            Me.Field20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field20.Border.RightColor = System.Drawing.Color.Black
            Me.Field20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field20.Border.TopColor = System.Drawing.Color.Black
            Me.Field20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field20.ClassName = "DetailBody"
            Me.Field20.DataField = "TotalAmt"
            Me.Field20.Height = 0.203125!
            Me.Field20.Left = 6.390625!
            Me.Field20.Name = "Field20"
            Me.Field20.OutputFormat = resources.GetString("Field20.OutputFormat")
            Me.Field20.Style = "text-align: right; "
            Me.Field20.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
            Me.Field20.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.Field20.Text = Nothing
            Me.Field20.Top = 0.015625!
            Me.Field20.Width = 1.0!
            '
            'txtHoursTotal
            '
            Me.txtHoursTotal.Border.BottomColor = System.Drawing.Color.Black
            Me.txtHoursTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtHoursTotal.Border.LeftColor = System.Drawing.Color.Black
            Me.txtHoursTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtHoursTotal.Border.RightColor = System.Drawing.Color.Black
            Me.txtHoursTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtHoursTotal.Border.TopColor = System.Drawing.Color.Black
            Me.txtHoursTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtHoursTotal.ClassName = "DetailBody"
            Me.txtHoursTotal.DataField = "TotalHours"
            Me.txtHoursTotal.Height = 0.203125!
            Me.txtHoursTotal.Left = 4.625!
            Me.txtHoursTotal.Name = "txtHoursTotal"
            Me.txtHoursTotal.OutputFormat = resources.GetString("txtHoursTotal.OutputFormat")
            Me.txtHoursTotal.Style = "text-align: right; "
            Me.txtHoursTotal.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
            Me.txtHoursTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtHoursTotal.Text = Nothing
            Me.txtHoursTotal.Top = 0.015625!
            Me.txtHoursTotal.Width = 0.84375!
            '
            'rptEstimatePeople
            '
            Me.MasterReport = False
            OleDBDataSource1.ConnectionString = ""
            OleDBDataSource1.SQL = ""
            Me.DataSource = OleDBDataSource1
            Me.PageSettings.PaperHeight = 11.0!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 7.510417!
            Me.Sections.Add(Me.ReportHeader)
            Me.Sections.Add(Me.GroupHeader1)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.GroupFooter1)
            Me.Sections.Add(Me.ReportFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " &
            "font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bo" &
            "ld; font-size: 14pt; font-size-adjust: inherit; font-stretch: inher" &
            "it; ", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " &
            "font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Address", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Header", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummarySubject", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryDescription", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "TrackingSubject", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "TrackingDescription", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailHeader", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailBody", "Normal"))
            CType(Me.txtTaskTitle, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtEstExpenses, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtRate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblRate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtHoursTotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

        ''' <summary>
        ''' Runs once before any row is formatted, so the flags set by the caller after this point
        ''' have no effect on layout.
        ''' </summary>
        Private Sub rptEstimatePeople_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart

            ' ReportStart reads ParentReport, so this report must run as a subreport. Both
            ' stylesheets must contain DetailHeader and DetailBody rules.
            Dim reportStyle As GrapeCity.ActiveReports.SectionReportModel.Style = StyleSheet("DetailHeader")
            Dim parentStyle As GrapeCity.ActiveReports.SectionReportModel.Style = ParentReport.StyleSheet("DetailHeader")

            ' Only font name, size, bold and italic are copied; alignment, borders and other style
            ' settings keep this report's own values.
            reportStyle.FontSize = parentStyle.FontSize
            reportStyle.FontName = parentStyle.FontName
            reportStyle.FontSize = parentStyle.FontSize
            reportStyle.FontBold = parentStyle.FontBold
            reportStyle.FontItalic = parentStyle.FontItalic

            ' DetailBody is the class of every detail text box and of both grand totals, so these
            ' lines restyle the data as well as the totals.
            reportStyle = StyleSheet("DetailBody")
            parentStyle = ParentReport.StyleSheet("DetailBody")

            reportStyle.FontSize = parentStyle.FontSize
            reportStyle.FontName = parentStyle.FontName
            reportStyle.FontSize = parentStyle.FontSize
            reportStyle.FontBold = parentStyle.FontBold
            reportStyle.FontItalic = parentStyle.FontItalic

            ' The hours grand total hides with the hours column, so a hidden column never leaves a
            ' stray total.
            lblHours.Visible = mbShowQuantity
            txtHours.Visible = mbShowQuantity
            txtHoursTotal.Visible = mbShowQuantity
            lblRate.Visible = mbShowRate
            txtRate.Visible = mbShowRate

            ' With the rate column hidden, the hours column moves into its slot (left 5.494792) so
            ' no gap is left before the total column. txtHours and txtHoursTotal read
            ' lblHours.Left after it has moved, so lblHours must be moved first.
            If mbShowRate = False Then
                ' With the designer layout, lblRate.Left is 5.494792, so the hours label moves
                ' from 4.609375 and both hours text boxes move from 4.625 to that value. Its right
                ' edge becomes 5.494792 + 0.84375 = 6.338542, just short of the amount column at
                ' 6.375. The text boxes lose their 0.015625 offset from the label.
                lblHours.Left = lblRate.Left
                txtHours.Left = lblHours.Left
                txtHoursTotal.Left = lblHours.Left
            End If

            ' lblRate serves as the border template even when it is hidden. 1 removes every
            ' border, 2 keeps only a solid bottom line, and 3 draws a full black box. Any other
            ' value leaves the designer's solid borders.
            Select Case miHeaderBorderStyle
                ' Colours are set to Transparent along with style None, so a border copied from
                ' here draws nothing even if a later step changes only the style.
                Case 1
                    With lblRate.Border
                        .TopColor = System.Drawing.Color.Transparent
                        .TopStyle = BorderLineStyle.None
                        .LeftColor = System.Drawing.Color.Transparent
                        .LeftStyle = BorderLineStyle.None
                        .RightColor = System.Drawing.Color.Transparent
                        .RightStyle = BorderLineStyle.None
                        .BottomColor = System.Drawing.Color.Transparent
                        .BottomStyle = BorderLineStyle.None
                    End With
                Case 2
                    With lblRate.Border
                        .TopColor = System.Drawing.Color.Transparent
                        .TopStyle = BorderLineStyle.None
                        .LeftColor = System.Drawing.Color.Transparent
                        .LeftStyle = BorderLineStyle.None
                        .RightColor = System.Drawing.Color.Transparent
                        .RightStyle = BorderLineStyle.None
                        .BottomColor = System.Drawing.Color.Black
                        .BottomStyle = BorderLineStyle.Solid
                    End With
                Case 3
                    With lblRate.Border
                        .TopColor = System.Drawing.Color.Black
                        .TopStyle = BorderLineStyle.Solid
                        .LeftColor = System.Drawing.Color.Black
                        .LeftStyle = BorderLineStyle.Solid
                        .RightColor = System.Drawing.Color.Black
                        .RightStyle = BorderLineStyle.Solid
                        .BottomColor = System.Drawing.Color.Black
                        .BottomStyle = BorderLineStyle.Solid
                    End With
            End Select

            ' This copy must come after the Select so that the hours and total headers match
            ' whichever style was applied to lblRate.
            With lblHours.Border
                .TopColor = lblRate.Border.TopColor
                .TopStyle = lblRate.Border.TopStyle
                .LeftColor = lblRate.Border.LeftColor
                .LeftStyle = lblRate.Border.LeftStyle
                .RightColor = lblRate.Border.RightColor
                .RightStyle = lblRate.Border.RightStyle
                .BottomColor = lblRate.Border.BottomColor
                .BottomStyle = lblRate.Border.BottomStyle
            End With

            ' lblTotal gets the same copy as lblHours; the detail and total text boxes keep their
            ' own borders, so only the three header labels follow miHeaderBorderStyle.
            With lblTotal.Border
                .TopColor = lblRate.Border.TopColor
                .TopStyle = lblRate.Border.TopStyle
                .LeftColor = lblRate.Border.LeftColor
                .LeftStyle = lblRate.Border.LeftStyle
                .RightColor = lblRate.Border.RightColor
                .RightStyle = lblRate.Border.RightStyle
                .BottomColor = lblRate.Border.BottomColor
                .BottomStyle = lblRate.Border.BottomStyle
            End With

            ' This runs last, after all visibility and layout changes have been made.
            If mbRemoveCurrencyFormats Then removeCurrencyFormats(Me)


        End Sub

        ''' <summary>
        ''' Runs once per detail row before it is rendered, with Fields holding that row's TotalAmt
        ''' and TotalHours values.
        ''' </summary>
        Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
            If txtRate.Visible Then
                ' The designer binds txtRate to TotalAmt, so without this the rate column would
                ' repeat the row amount. It is recomputed per row as amount over hours, e.g. 1200
                ' / 16 = 75. This only happens while the column is visible.
                txtRate.Value = m.SafeDiv(Fields("TotalAmt").Value, _
                    Fields("TotalHours").Value, 0.0)
            End If
        End Sub

    End Class
End Namespace
