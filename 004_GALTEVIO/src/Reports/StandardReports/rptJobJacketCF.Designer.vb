Imports GALTEVIO.Framework

Namespace Reports.StandardReports
	''' <summary>
	''' Summary description for rptJobJacketCF.
	''' </summary>
	Public Class rptJobJacketCF
		Inherits GrapeCity.ActiveReports.SectionReport
		Dim u As New Utilities
		Dim arb As New GALTEVIO.Reports.Framework.ActiveReportBase

#Region "Component Designer generated code"
		'NOTE: The following procedure is required by the ActiveReports Designer
		'It can be modified using the ActiveReports Designer.

		Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        Private Field1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private WithEvents rtfFieldValue As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
        Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

		Public Sub New()
			InitializeComponent()
		End Sub

		'NOTE: The following procedure is required by the ActiveReports Designer
		'It can be modified using the ActiveReports Designer.
		Private Sub InitializeComponent()
			Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptJobJacketCF))
			Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
			Me.Field1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
			Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
			Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
			Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
			Me.rtfFieldValue = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox()
			CType(Me.Field1,System.ComponentModel.ISupportInitialize).BeginInit
			CType(Me.Field2,System.ComponentModel.ISupportInitialize).BeginInit
			CType(Me,System.ComponentModel.ISupportInitialize).BeginInit
			'
			'Detail
			'
			Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field1, Me.Field2, Me.rtfFieldValue})
			Me.Detail.Height = 0.1812501!
			Me.Detail.Name = "Detail"
			'
			'Field1
			'
			Me.Field1.DataField = "Caption"
			Me.Field1.Height = 0.15625!
			Me.Field1.Left = 0!
			Me.Field1.Name = "Field1"
			Me.Field1.Style = "font-size: 7pt; font-weight: bold; ddo-char-set: 1"
			Me.Field1.Text = Nothing
			Me.Field1.Top = 0!
			Me.Field1.Width = 1.99!
			'
			'Field2
			'
			Me.Field2.DataField = "FieldValue"
			Me.Field2.Height = 0.15625!
			Me.Field2.Left = 1.99!
			Me.Field2.Name = "Field2"
			Me.Field2.Style = "font-size: 7pt; ddo-char-set: 1"
			Me.Field2.Text = Nothing
			Me.Field2.Top = 0!
			Me.Field2.Width = 5.396!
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
			'rtfFieldValue
			'
			Me.rtfFieldValue.AutoReplaceFields = true
			Me.rtfFieldValue.DataField = "FieldValue"
			Me.rtfFieldValue.Font = New System.Drawing.Font("Arial", 10!)
			Me.rtfFieldValue.Height = 0.156!
			Me.rtfFieldValue.Left = 1.99!
			Me.rtfFieldValue.Name = "rtfFieldValue"
			Me.rtfFieldValue.RTF = resources.GetString("rtfFieldValue.RTF")
			Me.rtfFieldValue.Top = 0!
			Me.rtfFieldValue.Visible = false
			Me.rtfFieldValue.Width = 5.396!
			'
			'rptJobJacketCF
			'
			Me.MasterReport = false
			Me.PageSettings.PaperHeight = 11!
			Me.PageSettings.PaperWidth = 8.5!
			Me.PrintWidth = 7.489583!
			Me.Sections.Add(Me.PageHeader)
			Me.Sections.Add(Me.Detail)
			Me.Sections.Add(Me.PageFooter)
			Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
			Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f"& _ 
				"ont-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
			Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol"& _ 
				"d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
			Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f"& _ 
				"ont-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
			CType(Me.Field1,System.ComponentModel.ISupportInitialize).EndInit
			CType(Me.Field2,System.ComponentModel.ISupportInitialize).EndInit
			CType(Me,System.ComponentModel.ISupportInitialize).EndInit

		End Sub

#End Region

		Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
			Me.rtfFieldValue.Visible = false
			Me.Field2.Visible = true

            If Me.Fields("DisplayType").Value = 8 Then
				Me.Detail.BackColor = System.Drawing.Color.LightGray
				Me.Field1.Width = 7
				Me.Field2.Visible = false
			Else
				Me.Detail.BackColor = System.Drawing.Color.White
				Me.Field1.Width = 1.5
                If u.OverrideNull(Me.Fields("FieldValue").Value).Length > 0 Then
                    Me.Field2.Text = arb.formatCF(CInt(Me.Fields("DisplayType").Value), Me.Fields("FieldValue").Value, u.OverrideBlank(Me.Fields("DecimalPlaces").Value, 0, ""))
                Else
                    Me.Field2.Text = ""
                End If
        End If
		End Sub
	End Class
End Namespace
