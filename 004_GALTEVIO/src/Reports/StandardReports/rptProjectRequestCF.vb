' Prints one detail row per record, with a caption on the left and a rich-text value on the right.
' Detail_Format runs before each row renders and restyles the same controls from the row's
' DisplayType. Static text and field-set titles become full-width bold headings with the value
' hidden. Other rows show the caption beside the formatted value.
Imports System.ComponentModel
Imports GrapeCity.ActiveReports.SectionReportModel
Namespace Reports.StandardReports
Public Class rptProjectRequestCF
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		loadLanguage("{'txtCaption':{}}")
	End Sub

#Region " ActiveReports Designer generated code "
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
	Private WithEvents rtfFieldValue As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
	Private txtCaption As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

	'NOTE: The following procedure is required by the ActiveReports Designer
	'It can be modified using the ActiveReports Designer.
	'Do not modify it using the code editor.
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptProjectRequestCF))
		Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
		Me.txtCaption = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.rtfFieldValue = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox()
		CType(Me.txtCaption, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'Detail
		'
		Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCaption, Me.rtfFieldValue})
		Me.Detail.Height = 0.2395834!
		Me.Detail.Name = "Detail"
		'
		'rtfFieldValue
		'
		Me.rtfFieldValue.AutoReplaceFields = True
		Me.rtfFieldValue.DataField = "FieldValue"
		Me.rtfFieldValue.Height = 0.182!
		Me.rtfFieldValue.Left = 2.923!
		Me.rtfFieldValue.Name = "txtFieldValue"
		Me.rtfFieldValue.RTF = resources.GetString("txtFieldValue.RTF")
		Me.rtfFieldValue.Top = 0.0!
		Me.rtfFieldValue.Width = 4.556001!
		'
		'txtCaption
		'
		Me.txtCaption.DataField = "Caption"
		Me.txtCaption.Height = 0.1822916!
		Me.txtCaption.Left = 0.0!
		Me.txtCaption.Name = "txtCaption"
		Me.txtCaption.OutputFormat = resources.GetString("txtCaption.OutputFormat")
		Me.txtCaption.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 0, 1)
		Me.txtCaption.Style = "font-size: 11pt; ddo-char-set: 1"
		Me.txtCaption.Text = Nothing
		Me.txtCaption.Top = 0.0!
		Me.txtCaption.Width = 2.8!
		'
		'rptProjectRequestCF
		'
		Me.MasterReport = False
		Me.PageSettings.PaperHeight = 11.0!
		Me.PageSettings.PaperWidth = 8.5!
		Me.PrintWidth = 7.479416!
		Me.Sections.Add(Me.Detail)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
						"-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" &
						" font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
						"-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
		CType(Me.txtCaption, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub

#End Region

	Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
		' Every branch sets style, padding, width and visibility because the controls are reused
		' for each row, so a heading row's settings would otherwise carry into the next field row.
		If Fields("DisplayType").Value = GALTEVIO.DisplayType.StaticText Then
			' Heading
			txtCaption.Style = "font-size: 11pt; font-weight: bold"
			txtCaption.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 0, 1)
			txtCaption.Width = 7
			rtfFieldValue.Visible = False
		ElseIf Fields("DisplayType").Value = GALTEVIO.DisplayType.FieldSetTitle Then
			' Heading
			txtCaption.Style = "font-size: 14pt; font-weight: bold"
			txtCaption.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 0, 4)
			txtCaption.Width = 7
			rtfFieldValue.Visible = False
		Else
			txtCaption.Style = "font-size: 11pt"
			txtCaption.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 0, 0)
			txtCaption.Width = 2.807
			rtfFieldValue.Visible = True
			If m.OverrideNull(Fields("FieldValue").Value).Length > 0 Then
				rtfFieldValue.Text = formatCF(Fields("DisplayType").Value, Fields("FieldValue").Value, m.OverrideBlank(Fields("DecimalPlaces").Value, 0, ""))
			Else
				' Cleared explicitly so an empty value shows no text left over from an earlier
				' row.
				rtfFieldValue.Text = ""
			End If
		End If

	End Sub

End Class
End Namespace
