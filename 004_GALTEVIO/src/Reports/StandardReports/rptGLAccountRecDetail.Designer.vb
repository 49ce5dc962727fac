Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Extensibility.Export
Imports System.ComponentModel
Imports System.Drawing
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
  Partial Public Class rptGLAccountRecDetail
    Inherits ActiveReportBase
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Private Field36 As TextBox = Nothing
    Private Field38 As TextBox = Nothing
    Private Field39 As TextBox = Nothing
    Private Field40 As TextBox = Nothing
    Private Field66 As TextBox = Nothing
    Public txtHeader As TextBox = Nothing
    Private TaskID As TextBox = Nothing
    Private Field20 As TextBox = Nothing
    Private Field26 As TextBox = Nothing
    Private Field33 As TextBox = Nothing
    Private Field67 As TextBox = Nothing
    Public chkSelected As CheckBox = Nothing
    Private TextBox1 As TextBox = Nothing
    Public Sub New()
      MyBase.New()
      'This call is required by the Visual Basic.NET Windows Form Designer.
      InitializeComponent()
      loadLanguage("{'Field36':{'FR':'Type','stringKey':34133,'text':'Type','ES':'Tipo','DE':'Typ'},'Field40':{'FR':'Montant','stringKey':34137,'text':'Amount','ES':'Cantidad','DE':'Menge'},'Field33':{},'Field67':{},'Field66':{'FR':'Référence','stringKey':34134,'text':'Reference','ES':'Referencia','DE':'Verweis'},'TextBox1':{},'txtHeader':{'stringKey':34133,'text':'Type'},'Field39':{'FR':'Mémo','stringKey':34135,'text':'Memo','ES':'memorándum','DE':'Memo'},'Field38':{'FR':'Date','stringKey':34136,'text':'Date','ES':'Fecha','DE':'Datum'},'Field26':{},'TaskID':{},'Field20':{}}")
    End Sub
    Private Sub InitializeComponent()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptGLAccountRecDetail))
      Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
      Me.TaskID = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      Me.Field26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      Me.Field33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      Me.Field67 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      Me.chkSelected = New GrapeCity.ActiveReports.SectionReportModel.CheckBox
      Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
      Me.Field36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      Me.Field39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      Me.Field40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      Me.Field66 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      Me.txtHeader = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
      Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      CType(Me.TaskID, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.Field26, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.Field33, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.Field67, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.chkSelected, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.Field36, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.Field39, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.Field40, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.Field66, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.txtHeader, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
      '
      'Detail
      '
      Me.Detail.ColumnSpacing = 0!
      Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TaskID, Me.Field20, Me.Field26, Me.Field33, Me.Field67, Me.chkSelected})
      Me.Detail.Height = 0.1666667!
      Me.Detail.Name = "Detail"
      '
      'TaskID
      '
      Me.TaskID.Border.BottomColor = System.Drawing.Color.Black
      Me.TaskID.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.TaskID.Border.LeftColor = System.Drawing.Color.Black
      Me.TaskID.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.TaskID.Border.RightColor = System.Drawing.Color.Black
      Me.TaskID.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.TaskID.Border.TopColor = System.Drawing.Color.Black
      Me.TaskID.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.TaskID.DataField = "TransactionDate"
      Me.TaskID.Height = 0.15625!
      Me.TaskID.Left = 2.25!
      Me.TaskID.Name = "TaskID"
      Me.TaskID.OutputFormat = resources.GetString("TaskID.OutputFormat")
      Me.TaskID.Style = "ddo-char-set: 1; text-align: center; font-size: 8pt; "
      Me.TaskID.Text = Nothing
      Me.TaskID.Top = 0!
      Me.TaskID.Width = 0.9375!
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
      Me.Field20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.Field20.DataField = "Amount"
      Me.Field20.Height = 0.15625!
      Me.Field20.Left = 6.234375!
      Me.Field20.Name = "Field20"
      Me.Field20.OutputFormat = resources.GetString("Field20.OutputFormat")
      Me.Field20.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
      Me.Field20.Text = Nothing
      Me.Field20.Top = 0!
      Me.Field20.Width = 1.140625!
      '
      'Field26
      '
      Me.Field26.Border.BottomColor = System.Drawing.Color.Black
      Me.Field26.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.Field26.Border.LeftColor = System.Drawing.Color.Black
      Me.Field26.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.Field26.Border.RightColor = System.Drawing.Color.Black
      Me.Field26.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.Field26.Border.TopColor = System.Drawing.Color.Black
      Me.Field26.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.Field26.DataField = "Entity"
      Me.Field26.Height = 0.15625!
      Me.Field26.Left = 0.1875!
      Me.Field26.Name = "Field26"
      Me.Field26.Style = "ddo-char-set: 1; text-align: center; font-size: 8pt; "
      Me.Field26.Text = Nothing
      Me.Field26.Top = 0!
      Me.Field26.Width = 0.90625!
      '
      'Field33
      '
      Me.Field33.Border.BottomColor = System.Drawing.Color.Black
      Me.Field33.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.Field33.Border.LeftColor = System.Drawing.Color.Black
      Me.Field33.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.Field33.Border.RightColor = System.Drawing.Color.Black
      Me.Field33.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.Field33.Border.TopColor = System.Drawing.Color.Black
      Me.Field33.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.Field33.DataField = "Memo"
      Me.Field33.Height = 0.15625!
      Me.Field33.Left = 3.171875!
      Me.Field33.Name = "Field33"
      Me.Field33.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
      Me.Field33.Text = Nothing
      Me.Field33.Top = 0!
      Me.Field33.Width = 3.0625!
      '
      'Field67
      '
      Me.Field67.Border.BottomColor = System.Drawing.Color.Black
      Me.Field67.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.Field67.Border.LeftColor = System.Drawing.Color.Black
      Me.Field67.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.Field67.Border.RightColor = System.Drawing.Color.Black
      Me.Field67.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.Field67.Border.TopColor = System.Drawing.Color.Black
      Me.Field67.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.Field67.DataField = "Reference"
      Me.Field67.Height = 0.15625!
      Me.Field67.Left = 1.09375!
      Me.Field67.Name = "Field67"
      Me.Field67.Style = "ddo-char-set: 1; text-align: center; font-size: 8pt; "
      Me.Field67.Text = Nothing
      Me.Field67.Top = 0!
      Me.Field67.Width = 1.15625!
      '
      'chkSelected
      '
      Me.chkSelected.Border.BottomColor = System.Drawing.Color.Black
      Me.chkSelected.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.chkSelected.Border.LeftColor = System.Drawing.Color.Black
      Me.chkSelected.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.chkSelected.Border.RightColor = System.Drawing.Color.Black
      Me.chkSelected.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.chkSelected.Border.TopColor = System.Drawing.Color.Black
      Me.chkSelected.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.chkSelected.DataField = "SaveCleared"
      Me.chkSelected.Height = 0.15625!
      Me.chkSelected.Left = 0!
      Me.chkSelected.Name = "chkSelected"
      Me.chkSelected.Style = ""
      Me.chkSelected.Text = ""
      Me.chkSelected.Top = 0!
      Me.chkSelected.Width = 0.15625!
      '
      'ReportHeader
      '
      Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field36, Me.Field38, Me.Field39, Me.Field40, Me.Field66, Me.txtHeader})
      Me.ReportHeader.Height = 0.4270833!
      Me.ReportHeader.Name = "ReportHeader"
      '
      'Field36
      '
      Me.Field36.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field36.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field36.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field36.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field36.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field36.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field36.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field36.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field36.Height = 0.15625!
      Me.Field36.Left = 0!
      Me.Field36.Name = "Field36"
      Me.Field36.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
    "7pt; vertical-align: middle; "
      Me.Field36.Text = "Type"
      Me.Field36.Top = 0.234375!
      Me.Field36.Width = 1.09375!
      '
      'Field38
      '
      Me.Field38.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field38.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field38.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field38.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field38.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field38.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field38.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field38.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field38.Height = 0.15625!
      Me.Field38.Left = 2.25!
      Me.Field38.Name = "Field38"
      Me.Field38.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
    "7pt; vertical-align: middle; "
      Me.Field38.Text = "Date"
      Me.Field38.Top = 0.234375!
      Me.Field38.Width = 0.921875!
      '
      'Field39
      '
      Me.Field39.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field39.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field39.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field39.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field39.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field39.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field39.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field39.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field39.Height = 0.15625!
      Me.Field39.Left = 3.171875!
      Me.Field39.Name = "Field39"
      Me.Field39.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
    "7pt; vertical-align: middle; "
      Me.Field39.Text = "Memo"
      Me.Field39.Top = 0.234375!
      Me.Field39.Width = 3.0625!
      '
      'Field40
      '
      Me.Field40.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field40.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field40.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field40.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field40.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field40.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field40.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field40.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field40.Height = 0.15625!
      Me.Field40.Left = 6.234375!
      Me.Field40.Name = "Field40"
      Me.Field40.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
    "7pt; vertical-align: middle; "
      Me.Field40.Text = "Amount"
      Me.Field40.Top = 0.234375!
      Me.Field40.Width = 1.140625!
      '
      'Field66
      '
      Me.Field66.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field66.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field66.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field66.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field66.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field66.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field66.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.Field66.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.Field66.Height = 0.15625!
      Me.Field66.Left = 1.09375!
      Me.Field66.Name = "Field66"
      Me.Field66.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
    "7pt; vertical-align: middle; "
      Me.Field66.Text = "Reference"
      Me.Field66.Top = 0.234375!
      Me.Field66.Width = 1.15625!
      '
      'txtHeader
      '
      Me.txtHeader.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtHeader.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtHeader.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtHeader.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtHeader.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtHeader.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtHeader.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.txtHeader.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.txtHeader.Height = 0.1927084!
      Me.txtHeader.Left = 0!
      Me.txtHeader.Name = "txtHeader"
      Me.txtHeader.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; background-" & _
    "color: Gainsboro; font-size: 8pt; vertical-align: middle; "
      Me.txtHeader.Text = "Type"
      Me.txtHeader.Top = 0.04166661!
      Me.txtHeader.Width = 7.390625!
      '
      'ReportFooter
      '
      Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1})
      Me.ReportFooter.Height = 0.25!
      Me.ReportFooter.Name = "ReportFooter"
      '
      'TextBox1
      '
      Me.TextBox1.Border.BottomColor = System.Drawing.Color.Black
      Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
      Me.TextBox1.Border.LeftColor = System.Drawing.Color.Black
      Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.TextBox1.Border.RightColor = System.Drawing.Color.Black
      Me.TextBox1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
      Me.TextBox1.Border.TopColor = System.Drawing.Color.Black
      Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
      Me.TextBox1.DataField = "Amount"
      Me.TextBox1.Height = 0.203125!
      Me.TextBox1.Left = 6.234375!
      Me.TextBox1.Name = "TextBox1"
      Me.TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
      Me.TextBox1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; vertical-align: bottom; "
      Me.TextBox1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
      Me.TextBox1.Text = Nothing
      Me.TextBox1.Top = 0.015625!
      Me.TextBox1.Width = 1.140625!
      '
      'rptGLAccountRecDetail
      '
      Me.MasterReport = False
      Me.PageSettings.PaperHeight = 11.0!
      Me.PageSettings.PaperWidth = 8.5!
      Me.PrintWidth = 7.416667!
      Me.Sections.Add(Me.ReportHeader)
      Me.Sections.Add(Me.Detail)
      Me.Sections.Add(Me.ReportFooter)
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" & _
            "ze: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; fo" & _
            "nt-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
      Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" & _
            "ze: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
      CType(Me.TaskID, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.Field26, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.Field33, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.Field67, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.chkSelected, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.Field36, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.Field39, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.Field40, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.Field66, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.txtHeader, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
  End Class
End Namespace
