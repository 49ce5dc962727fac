' Prints one page per project request, showing its subject, its description as plain text, and a
' sub-report of its custom field values. Records are grouped on OwnerEntityKey under a hidden
' header, and both that header and the detail section start a new page. Detail_Format runs for
' each record before it prints, fills the description box and, when the record has a field set,
' loads that set's data into the sub-report.
Imports GrapeCity.ActiveReports.SectionReportModel
Namespace Reports.StandardReports
Public Class rptProjectRequestSpec
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        loadLanguage("{'TextBox7':{'FR':'D','stringKey':34599,'text':'D','ES':'D','DE':'D'},'TextBox8':{}}")
    End Sub

#Region " ActiveReports Designer generated code "

    Friend WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Friend WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    ''' <summary>
    ''' Starts with no report; Detail_Format assigns one for each record or hides the control.
    ''' </summary>
    Private srCF As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing

    'NOTE: The following procedure is required by the ActiveReports Designer. It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptProjectRequestSpec))
		Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
		Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.srCF = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
		Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'Detail
		'
		Me.Detail.CanShrink = True
		Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox7, Me.TextBox8, Me.srCF})
		Me.Detail.Height = 0.75!
		Me.Detail.Name = "Detail"
		Me.Detail.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.Before
		'
		'TextBox7
		'
		Me.TextBox7.DataField = "Subject"
		Me.TextBox7.Height = 0.2135417!
		Me.TextBox7.Left = 0.0!
		Me.TextBox7.Name = "TextBox7"
		Me.TextBox7.Style = "font-size: 12pt; font-weight: bold"
		Me.TextBox7.Text = "D"
		Me.TextBox7.Top = 0.169!
		Me.TextBox7.Width = 7.5!
		'
		'TextBox8
		'
		Me.TextBox8.CanShrink = True
		Me.TextBox8.DataField = "Description"
		Me.TextBox8.Height = 0.171875!
		Me.TextBox8.Left = 0.0!
		Me.TextBox8.Name = "TextBox8"
		Me.TextBox8.Style = "font-size: 9pt"
		Me.TextBox8.Text = Nothing
		Me.TextBox8.Top = 0.383!
		Me.TextBox8.Width = 7.5!
		'
		'srCF
		'
		Me.srCF.CloseBorder = False
		Me.srCF.Height = 0.109375!
		Me.srCF.Left = 0.0!
		Me.srCF.Name = "srCF"
		Me.srCF.Report = Nothing
		Me.srCF.Top = 0.596!
		Me.srCF.Width = 7.5!
		'
		'GroupHeader1
		'
		Me.GroupHeader1.DataField = "OwnerEntityKey"
		Me.GroupHeader1.Name = "GroupHeader1"
		Me.GroupHeader1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.Before
		Me.GroupHeader1.Visible = False
		'
		'GroupFooter1
		'
		Me.GroupFooter1.Name = "GroupFooter1"
		'
		'rptProjectRequestSpec
		'
		Me.MasterReport = False
		Me.PageSettings.PaperHeight = 11.0!
		Me.PageSettings.PaperWidth = 8.5!
		Me.PrintWidth = 7.5!
		Me.Sections.Add(Me.GroupHeader1)
		Me.Sections.Add(Me.Detail)
		Me.Sections.Add(Me.GroupFooter1)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
				   "-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" &
				   " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
				   "-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
		CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub

#End Region

	Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

		' A new sub-report is built for each request, so it gets only that request's field data.
		Dim rptCF As New rptProjectRequestCF()

		Dim objDAL As New GALTEVIO.Framework.DAL
		Dim strDescription As String

		strDescription = m.OverrideBlank(Fields("Description").Value, "")

		' The description prints as plain text, so markup is stripped first.
		TextBox8.Text = m.StripHTML(strDescription, False, False)

		Dim lngCustomFieldsKey As Long


		lngCustomFieldsKey = Fields("CustomFieldKey").Value
		' A key of zero or less means no field set. The sub-report is then hidden, because
		' srCF.Report still holds the previous request's report.
		If lngCustomFieldsKey > 0 Then

			'Custom Fields
			objDAL.RemoveParameters(False)
			objDAL.AddParameter("@ObjectFieldSetKey", lngCustomFieldsKey, 0, 0)
			objDAL.AddParameter("@PrintMode", 1, 0, 0)
			' The field set key and print mode 1 are passed to spCF_GetFieldData, and the returned
			' view becomes the sub-report's data.
			rptCF.DataSource = objDAL.ExecuteDataView("spCF_GetFieldData")
			srCF.Report = rptCF
			srCF.Visible = True
		Else
			srCF.Visible = False
		End If

		' This drops only the local reference. srCF.Report keeps the report for printing.
		rptCF = Nothing

		objDAL = Nothing

	End Sub

End Class
End Namespace
