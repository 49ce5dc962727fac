' Renders one detail band per spec row: a bold subject, the description with HTML stripped, and a
' nested custom-field subreport under them. FetchData stores the row's CustomFieldKey in
' mlCustomFieldKey and can force a page break. Detail_Format then uses that key to load field data
' from a stored procedure and lay out the nested report. printFormat picks a side-by-side or a
' stacked caption/value layout.
Namespace Reports.StandardReports
Public Class rptSpecSheetSub
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    ''' <summary>
    ''' Set for each record in FetchData and read in Detail_Format; a value of zero or less hides
    ''' the subreport.
    ''' </summary>
    Private mlCustomFieldKey As Long
    Public specPageBreak As Boolean = False
    ''' <summary>
    ''' True puts caption and value on one 0.188-inch line; False stacks the caption above the value
    ''' in a 0.371-inch band.
    ''' </summary>
    Public printFormat As Boolean = True
    Private u As New GALTEVIO.Framework.Utilities
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Private Field1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Protected CFSubReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    Public Sub New()
        MyBase.New()

        'This call is required by the ActiveReport Designer.
        InitializeComponent()
        loadLanguage("{'Field1':{},'txtDescription':{}}")
    End Sub

    'NOTE: The following procedure is required by the ActiveReport Designer
    'It can be modified using the ActiveReport Designer.
    Private Sub InitializeComponent()
        Dim DataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptSpecSheetSub))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Field1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.CFSubReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.Field1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field1, Me.CFSubReport, Me.txtDescription})
        Me.Detail.Height = 0.8319445!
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
        Me.Field1.DataField = "Subject"
        Me.Field1.Height = 0.078125!
        Me.Field1.Left = 0!
        Me.Field1.Name = "Field1"
        Me.Field1.Style = "font-weight: bold; font-size: 8pt; "
        Me.Field1.Text = Nothing
        Me.Field1.Top = 0.234375!
        Me.Field1.Width = 7.3125!
        '
        'CFSubReport
        '
        Me.CFSubReport.Border.BottomColor = System.Drawing.Color.Black
        Me.CFSubReport.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFSubReport.Border.LeftColor = System.Drawing.Color.Black
        Me.CFSubReport.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFSubReport.Border.RightColor = System.Drawing.Color.Black
        Me.CFSubReport.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFSubReport.Border.TopColor = System.Drawing.Color.Black
        Me.CFSubReport.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFSubReport.CloseBorder = False
        Me.CFSubReport.Height = 0.1770834!
        Me.CFSubReport.Left = 0!
        Me.CFSubReport.Name = "CFSubReport"
        Me.CFSubReport.Report = Nothing
        Me.CFSubReport.Top = 0.5625!
        Me.CFSubReport.Width = 7.4375!
        '
        'txtDescription
        '
        Me.txtDescription.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.CanShrink = True
        Me.txtDescription.DataField = "Description"
        Me.txtDescription.Height = 0.109375!
        Me.txtDescription.Left = 0!
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Style = "font-size: 8pt; "
        Me.txtDescription.Text = Nothing
        Me.txtDescription.Top = 0.3645833!
        Me.txtDescription.Width = 7.296875!
        '
        'rptSpecSheetSub
        '
        Me.MasterReport = False
        DataSource1.ConnectionString = ""
        DataSource1.SQL = ""
        Me.DataSource = DataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.458333!
        Me.Sections.Add(Me.Detail)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" &
            "ont-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bo" &
            "ld; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" &
            "ont-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.Field1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim dao As New GALTEVIO.Framework.DAL
        Dim cfDV As DataView
        Dim cf As New rptFormDetailCF
        ' A null key is turned into 0 in FetchData, so rows without a key hide the subreport.
        If mlCustomFieldKey > 0 Then
            dao.AddParameter("@ObjectFieldSetKey", mlCustomFieldKey, 0, 0)
            dao.AddParameter("@PrintMode", 1, 0, 0)
            cfDV = dao.ExecuteDataView("spCF_GetFieldData")
            cf.DataSource = cfDV
            CFSubReport.Report = cf
            CFSubReport.Visible = True
            If printFormat Then
                cf.Detail.Height = 0.188
                cf.txtCaption.ForeColor = Color.Black
                cf.txtCaption.Top = 0
                cf.txtCaption.Width = 1.5
                cf.txtFieldValue.Top = 0
                ' The value starts at 1.5, just where the 1.5-wide caption ends.
                cf.txtFieldValue.Left = 1.5
            Else
                cf.Detail.Height = 0.371
                cf.txtCaption.ForeColor = Color.DimGray
                cf.txtCaption.Top = 0
                cf.txtCaption.Width = 7
                cf.txtCaption.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                cf.txtFieldValue.ForeColor = Color.Black
                ' The value sits at 0.156, below the wrapped caption and within the 0.371 band.
                cf.txtFieldValue.Top = 0.156
                cf.txtFieldValue.Left = 0
            End If
        Else
            CFSubReport.Visible = False
        End If

        'fix for corrupt document causing crash.
        Dim strDescription As String
        ' Description passes through OverrideBlank with an empty-string fallback before StripHTML,
        ' and the result replaces the bound text.
        strDescription = u.OverrideBlank(Fields("Description").Value, "")
        txtDescription.Text = u.StripHTML(strDescription, False, False)
    End Sub

    Private Sub rptSpecSheetSub_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData
        mlCustomFieldKey = u.OverrideNull(Fields("CustomFieldKey").Value, 0L)
        ' Nothing resets NewPage, so once it is set it stays Before for every later record.
        If specPageBreak = True Then Detail.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.Before
    End Sub

    Private Sub rptSpecSheetSub_DataInitialize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DataInitialize

    End Sub

End Class
End Namespace
