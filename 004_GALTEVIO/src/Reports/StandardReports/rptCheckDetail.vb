' Builds a subreport that lists the invoices one payment covers, in up to six columns whose data
' field and width the caller sets through public fields before the run. The designer lays out six
' pairs of a heading label and a text box, all hidden, with the heading row grouped on PaymentKey.
' At ReportStart every style rule takes the parent report's font, and the heading row is shown or
' hidden. Each slot with a name and a positive width is then packed left to right, taking its
' heading from FieldLabel and its format and alignment from DetOutputFormat. The print width then
' shrinks to the sum of the widths in use.
Imports GrapeCity.ActiveReports.Extensibility
Imports GrapeCity.ActiveReports.Document.Section
Imports GALTEVIO.Rpt


Namespace Reports.StandardReports

   ''' <summary>
   ''' Check subreport that lists the invoices a payment covers. Up to six columns are chosen at run
   ''' time by data field name and width.
   ''' </summary>
   Public Class rptCheckDetail
      Inherits Framework.ActiveReportBase

      ''' <summary>
      ''' Passed through DBBool at ReportStart to decide whether the group header with the column
      ''' headings is shown.
      ''' </summary>
      Public miShowHeader As Integer

      ''' <summary>
      ''' Each name must be a data column name, because it becomes the DataField and selects the
      ''' heading and format. Names and widths 7 and 8 are not read below.
      ''' </summary>
      Public msColName1 As String
      ''' <summary>
      ''' Width in report units (inches, the unit the designer positions use). It is narrowed to
      ''' Single for the controls but summed as Double for the running left edge and print width.
      ''' </summary>
      Public mdColWidth1 As Double
      Public msColName2 As String
      Public mdColWidth2 As Double
      Public msColName3 As String
      Public mdColWidth3 As Double
      Public msColName4 As String
      Public mdColWidth4 As Double
      Public msColName5 As String
      Public mdColWidth5 As Double
      Public msColName6 As String
      Public mdColWidth6 As Double
      Public msColName7 As String
      Public mdColWidth7 As Double
      Public msColName8 As String
      Public mdColWidth8 As Double

      Public Sub New()
         MyBase.New()
         InitializeComponent()
         loadLanguage("{'Field3':{},'field':{},'Field4':{},'Field1':{},'Field5':{},'Field2':{},'Field6':{}}")
      End Sub

#Region "Active Report Designer generated code"
      Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
      Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
      Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
      Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
      ''' <summary>
      ''' Labels and text boxes pair by number: LabelN heads FieldN and shares its Left and Width.
      ''' Slot N is always LabelN with FieldN, whatever column it ends up showing.
      ''' </summary>
      Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
      Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
      Private Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
      Private Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
      Private Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
      Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
      ''' <summary>
      ''' The designer DataField, format and position here are only defaults. ReportStart replaces
      ''' them for each slot in use and leaves unused slots hidden.
      ''' </summary>
      Private Field1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
      Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
      Private Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
      Private Field4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
      Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
      Private Field6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
      Private Sub InitializeComponent()
         Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
         Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptCheckDetail))
         Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
         Me.Field1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
         Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
         Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
         Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
         Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
         Me.Field6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
         Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
         Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
         Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
         Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
         Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
         Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
         Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
         Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
         CType(Me.Field1, System.ComponentModel.ISupportInitialize).BeginInit()
         CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
         CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
         CType(Me.Field4, System.ComponentModel.ISupportInitialize).BeginInit()
         CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
         CType(Me.Field6, System.ComponentModel.ISupportInitialize).BeginInit()
         CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
         CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
         CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
         CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
         CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
         CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
         CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
         '
         'Detail
         '
         Me.Detail.CanGrow = False
         Me.Detail.ColumnSpacing = 0!
         Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field1, Me.Field2, Me.Field3, Me.Field4, Me.Field5, Me.Field6})
         Me.Detail.Height = 0.1451389!
         Me.Detail.Name = "Detail"
         '
         'Field1
         '
         Me.Field1.CanGrow = False
         Me.Field1.ClassName = "Check"
         Me.Field1.DataField = "InvoiceDate"
         Me.Field1.Height = 0.15625!
         Me.Field1.Left = 0.46875!
         Me.Field1.Name = "Field1"
         Me.Field1.OutputFormat = resources.GetString("Field1.OutputFormat")
         Me.Field1.Style = "text-align: right; white-space: nowrap"
         Me.Field1.Text = Nothing
         Me.Field1.Top = 0.0!
         Me.Field1.Visible = False
         Me.Field1.Width = 0.84375!
         '
         'Field2
         '
         Me.Field2.CanGrow = False
         Me.Field2.ClassName = "Check"
         Me.Field2.DataField = "Reference"
         Me.Field2.Height = 0.15625!
         Me.Field2.Left = 1.3125!
         Me.Field2.Name = "Field2"
         Me.Field2.OutputFormat = resources.GetString("Field2.OutputFormat")
         Me.Field2.Style = "white-space: nowrap"
         Me.Field2.Text = Nothing
         Me.Field2.Top = 0.0!
         Me.Field2.Visible = False
         Me.Field2.Width = 1.9375!
         '
         'Field3
         '
         Me.Field3.CanGrow = False
         Me.Field3.ClassName = "Check"
         Me.Field3.DataField = "VoucherTotal"
         Me.Field3.Height = 0.15625!
         Me.Field3.Left = 3.25!
         Me.Field3.Name = "Field3"
         Me.Field3.OutputFormat = resources.GetString("Field3.OutputFormat")
         Me.Field3.Style = "text-align: right; white-space: nowrap"
         Me.Field3.Text = Nothing
         Me.Field3.Top = 0.0!
         Me.Field3.Visible = False
         Me.Field3.Width = 1.25!
         '
         'Field4
         '
         Me.Field4.CanGrow = False
         Me.Field4.ClassName = "Check"
         Me.Field4.DataField = "VoucherAmountOpen"
         Me.Field4.Height = 0.15625!
         Me.Field4.Left = 4.5!
         Me.Field4.Name = "Field4"
         Me.Field4.OutputFormat = resources.GetString("Field4.OutputFormat")
         Me.Field4.Style = "text-align: right; white-space: nowrap"
         Me.Field4.Text = Nothing
         Me.Field4.Top = 0.0!
         Me.Field4.Visible = False
         Me.Field4.Width = 1.25!
         '
         'Field5
         '
         Me.Field5.CanGrow = False
         Me.Field5.ClassName = "Check"
         Me.Field5.DataField = "DiscAmount"
         Me.Field5.Height = 0.15625!
         Me.Field5.Left = 5.75!
         Me.Field5.Name = "Field5"
         Me.Field5.OutputFormat = resources.GetString("Field5.OutputFormat")
         Me.Field5.Style = "text-align: right; white-space: nowrap"
         Me.Field5.Text = Nothing
         Me.Field5.Top = 0.0!
         Me.Field5.Visible = False
         Me.Field5.Width = 0.75!
         '
         'Field6
         '
         Me.Field6.CanGrow = False
         Me.Field6.ClassName = "Check"
         Me.Field6.DataField = "Amount"
         Me.Field6.Height = 0.15625!
         Me.Field6.Left = 6.5!
         Me.Field6.Name = "Field6"
         Me.Field6.OutputFormat = resources.GetString("Field6.OutputFormat")
         Me.Field6.Style = "text-align: right; white-space: nowrap"
         Me.Field6.Text = Nothing
         Me.Field6.Top = 0.0!
         Me.Field6.Visible = False
         Me.Field6.Width = 1.25!
         '
         'GroupHeader1
         '
         Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.Label2, Me.Label3, Me.Label4, Me.Label5, Me.Label6})
         Me.GroupHeader1.DataField = "PaymentKey"
         Me.GroupHeader1.Height = 0.2388889!
         Me.GroupHeader1.Name = "GroupHeader1"
         '
         'Label1
         '
         Me.Label1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label1.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label1.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label1.ClassName = "Check"
         Me.Label1.Height = 0.1875!
         Me.Label1.HyperLink = Nothing
         Me.Label1.Left = 0.46875!
         Me.Label1.Name = "Label1"
         Me.Label1.Style = "text-align: center"
         Me.Label1.Text = "Date"
         Me.Label1.Top = 0.03125!
         Me.Label1.Visible = False
         Me.Label1.Width = 0.84375!
         '
         'Label2
         '
         Me.Label2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label2.ClassName = "Check"
         Me.Label2.Height = 0.1875!
         Me.Label2.HyperLink = Nothing
         Me.Label2.Left = 1.3125!
         Me.Label2.Name = "Label2"
         Me.Label2.Style = "text-align: center"
         Me.Label2.Text = "Reference"
         Me.Label2.Top = 0.03125!
         Me.Label2.Visible = False
         Me.Label2.Width = 1.9375!
         '
         'Label3
         '
         Me.Label3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label3.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label3.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label3.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label3.ClassName = "Check"
         Me.Label3.Height = 0.1875!
         Me.Label3.HyperLink = Nothing
         Me.Label3.Left = 3.25!
         Me.Label3.Name = "Label3"
         Me.Label3.Style = "text-align: center"
         Me.Label3.Text = "Original Amt."
         Me.Label3.Top = 0.03125!
         Me.Label3.Visible = False
         Me.Label3.Width = 1.25!
         '
         'Label4
         '
         Me.Label4.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label4.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label4.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label4.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label4.ClassName = "Check"
         Me.Label4.Height = 0.1875!
         Me.Label4.HyperLink = Nothing
         Me.Label4.Left = 4.5!
         Me.Label4.Name = "Label4"
         Me.Label4.Style = "text-align: center"
         Me.Label4.Text = "Balance Due"
         Me.Label4.Top = 0.03125!
         Me.Label4.Visible = False
         Me.Label4.Width = 1.25!
         '
         'Label5
         '
         Me.Label5.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label5.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label5.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label5.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label5.ClassName = "Check"
         Me.Label5.Height = 0.1875!
         Me.Label5.HyperLink = Nothing
         Me.Label5.Left = 5.75!
         Me.Label5.Name = "Label5"
         Me.Label5.Style = "text-align: center"
         Me.Label5.Text = "Discount"
         Me.Label5.Top = 0.03125!
         Me.Label5.Visible = False
         Me.Label5.Width = 0.75!
         '
         'Label6
         '
         Me.Label6.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label6.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label6.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label6.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.Label6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
         Me.Label6.ClassName = "Check"
         Me.Label6.Height = 0.1875!
         Me.Label6.HyperLink = Nothing
         Me.Label6.Left = 6.5!
         Me.Label6.Name = "Label6"
         Me.Label6.Style = "text-align: center"
         Me.Label6.Text = "Payment"
         Me.Label6.Top = 0.03125!
         Me.Label6.Visible = False
         Me.Label6.Width = 1.25!
         '
         'GroupFooter1
         '
         Me.GroupFooter1.Height = 0.0!
         Me.GroupFooter1.Name = "GroupFooter1"
         '
         'rptCheckDetail
         '
         Me.MasterReport = False
         OleDBDataSource1.ConnectionString = ""
         OleDBDataSource1.SQL = ""
         Me.DataSource = OleDBDataSource1
         Me.PageSettings.Margins.Bottom = CType(0.0!, Single)
         Me.PageSettings.Margins.Left = CType(0.0!, Single)
         Me.PageSettings.Margins.Right = CType(0.0!, Single)
         Me.PageSettings.Margins.Top = CType(0.0!, Single)
         Me.PageSettings.PaperHeight = 11.0!
         Me.PageSettings.PaperWidth = 8.5!
         Me.PrintWidth = 8.510417!
         Me.Sections.Add(Me.GroupHeader1)
         Me.Sections.Add(Me.Detail)
         Me.Sections.Add(Me.GroupFooter1)
         Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
         Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" & _
         "nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
         Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold" & _
         "; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
         Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" & _
         "nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
         Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
         Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: inherit; font-variant: inherit; font-weight: i" & _
         "nherit; font-size: 9pt; font-size-adjust: inherit; font-stretch: inherit; vertic" & _
         "al-align: middle", "Check", "Normal"))
         CType(Me.Field1, System.ComponentModel.ISupportInitialize).EndInit()
         CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
         CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
         CType(Me.Field4, System.ComponentModel.ISupportInitialize).EndInit()
         CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
         CType(Me.Field6, System.ComponentModel.ISupportInitialize).EndInit()
         CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
         CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
         CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
         CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
         CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
         CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
         CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
      End Sub
#End Region

      ''' <summary>
      ''' The public fields must be set before the report runs, since the whole layout is built
      ''' here.
      ''' </summary>
      Private Sub rptCheckDetail_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
         ' Running right edge of the columns placed so far. It is the Left of the next visible
         ' column and ends as the report's print width.
         Dim dWidth As Double = 0.0
         Dim i As Short

         ' Every style rule, headings included, takes the font name and size of the parent's first
         ' rule. This therefore needs a parent report with at least one style.
         For i = 0 To Me.StyleSheet.Count - 1
            Me.StyleSheet(i).FontName = Me.ParentReport.StyleSheet(0).FontName
            Me.StyleSheet(i).FontSize = Me.ParentReport.StyleSheet(0).FontSize
         Next

         ' The heading row belongs to the group on PaymentKey, so when shown it repeats for each
         ' payment.
         Me.GroupHeader1.Visible = DBBool(miShowHeader)

         ' And evaluates both sides, so every name must be non-Nothing even when its width is
         ' zero. A column with an empty name, or a width of zero or less, stays hidden as set in
         ' the designer and takes no space.
         If msColName1.Length > 0 And mdColWidth1 > 0 Then
            With Me.Label1
               ' Columns are packed from the left with no gaps. Widths 0.85, skipped, 1.25 give
               ' lefts 0 and 0.85.
               .Left = dWidth
               ' The heading comes from the column name, so designer texts such as "Original Amt."
               ' never print for a used slot.
               .Text = FieldLabel(msColName1)
               .Visible = True
               .Width = CType(mdColWidth1, Single)
            End With

            With Me.Field1
               ' Any slot can show any column. For example, msColName1 = "Amount" puts the payment
               ' amount first, whatever the designer default for Field1 was.
               .DataField = msColName1
               .Left = dWidth
               .Visible = True
               .Width = CType(mdColWidth1, Single)
               ' This call may also change the field's alignment.
               .OutputFormat = DetOutputFormat(msColName1, Field1)
            End With
            ' Only a placed column advances the edge, so hidden slots leave no gap between visible
            ' ones.
            dWidth = dWidth + mdColWidth1
         End If

         ' Slot 2 repeats slot 1's steps with its own fields. Slots are tested in order 1 to 6, so
         ' that order is the left-to-right order on the page.
         If msColName2.Length > 0 And mdColWidth2 > 0 Then
            With Me.Label2
               .Left = dWidth
               .Text = FieldLabel(msColName2)
               .Visible = True
               .Width = CType(mdColWidth2, Single)
            End With

            With Me.Field2
               .DataField = msColName2
               .Left = dWidth
               .Visible = True
               .Width = CType(mdColWidth2, Single)
               .OutputFormat = DetOutputFormat(msColName2, Field2)
            End With
            dWidth = dWidth + mdColWidth2
         End If

         ' Slot 3, placed after whatever width slots 1 and 2 used.
         If msColName3.Length > 0 And mdColWidth3 > 0 Then
            With Me.Label3
               .Left = dWidth
               .Text = FieldLabel(msColName3)
               .Visible = True
               .Width = CType(mdColWidth3, Single)
            End With

            With Me.Field3
               .DataField = msColName3
               .Left = dWidth
               .Visible = True
               .Width = CType(mdColWidth3, Single)
               .OutputFormat = DetOutputFormat(msColName3, Field3)
            End With
            dWidth = dWidth + mdColWidth3
         End If

         ' Slot 4, same rules as the slots before it.
         If msColName4.Length > 0 And mdColWidth4 > 0 Then
            With Me.Label4
               .Left = dWidth
               .Text = FieldLabel(msColName4)
               .Visible = True
               .Width = CType(mdColWidth4, Single)
            End With

            With Me.Field4
               .DataField = msColName4
               .Left = dWidth
               .Visible = True
               .Width = CType(mdColWidth4, Single)
               .OutputFormat = DetOutputFormat(msColName4, Field4)
            End With
            dWidth = dWidth + mdColWidth4
         End If

         ' Slot 5, same rules as the slots before it.
         If msColName5.Length > 0 And mdColWidth5 > 0 Then
            With Me.Label5
               .Left = dWidth
               .Text = FieldLabel(msColName5)
               .Visible = True
               .Width = CType(mdColWidth5, Single)
            End With

            With Me.Field5
               .DataField = msColName5
               .Left = dWidth
               .Visible = True
               .Width = CType(mdColWidth5, Single)
               .OutputFormat = DetOutputFormat(msColName5, Field5)
            End With
            dWidth = dWidth + mdColWidth5
         End If

         ' Slot 6 is the last one placed, so a layout can never show more than six columns.
         If msColName6.Length > 0 And mdColWidth6 > 0 Then
            With Me.Label6
               .Left = dWidth
               .Text = FieldLabel(msColName6)
               .Visible = True
               .Width = CType(mdColWidth6, Single)
            End With

            With Me.Field6
               .DataField = msColName6
               .Left = dWidth
               .Visible = True
               .Width = CType(mdColWidth6, Single)
               .OutputFormat = DetOutputFormat(msColName6, Field6)
            End With
            dWidth = dWidth + mdColWidth6
         End If

         ' Shrinks the report to the columns in use: 0.85 + 1.25 gives 2.1 inches, and no columns
         ' gives zero.
         Me.PrintWidth = CType(dWidth, Single)

      End Sub
      ''' <summary>
      ''' Date and text columns are switched to left alignment, while numeric ones keep the
      ''' designer's right alignment. "d" is the short date and "n" a number with group separators.
      ''' Unknown names get no format and keep their alignment.
      ''' </summary>
      Private Function DetOutputFormat(ByVal FldName As String, ByRef field As GrapeCity.ActiveReports.SectionReportModel.TextBox) As String


         ' Picks the format by exact column name and, as a side effect, sets alignment on the text
         ' box passed in. The caller passes the same control it is laying out, so the change lands
         ' on the report's field.
         Select Case FldName
            Case "InvoiceDate"
               ' Setting Alignment overrides the right alignment in the designer's Style string.
               field.Alignment = TextAlignment.Left
               Return "d"
            Case "Reference"
               field.Alignment = TextAlignment.Left
               ' An empty result is still assigned to OutputFormat, so it replaces the designer's
               ' stored format rather than leaving it.
               Return ""
            Case "VoucherTotal"
               Return "n"
            Case "VoucherAmountOpen"
               Return "n"
            Case "DiscAmount"
               Return "n"
            Case "Amount"
               Return "n"
            ' No designer slot defaults to this column, but a caller can choose it by name for any
            ' slot.
            Case "InvoiceDescription"
               field.Alignment = TextAlignment.Left
               Return ""
            ' Any other name also clears the designer format, because the caller assigns this
            ' result unconditionally.
            Case Else
               Return ""
         End Select
      End Function
      ''' <summary>
      ''' Unknown names get an empty heading.
      ''' </summary>
      Private Function FieldLabel(ByVal sName As String) As String

         ' Knows the same seven names as DetOutputFormat. A new column needs a case in both
         ' functions, or it gets a blank heading and no format.
         Select Case sName
            Case "InvoiceDate"
               Return "Invoice Date"
            Case "Reference"
               Return "Reference"
            Case "VoucherTotal"
               Return "Invoice Original Amt"
            Case "VoucherAmountOpen"
               Return "Invoice Open Amount"
            Case "DiscAmount"
               Return "Discount"
            Case "Amount"
               Return "Amount Paid"
            Case "InvoiceDescription"
               Return "Invoice Description"
            ' The heading label is still made visible with its borders, so an unknown column shows
            ' an empty bordered box above its data.
            Case Else
               Return ""
         End Select

      End Function

   End Class
End Namespace
