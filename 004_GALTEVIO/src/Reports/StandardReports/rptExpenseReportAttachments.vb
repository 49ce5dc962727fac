' Fills one page per data row with a zoomed picture: the Detail section forces a page break before
' each row, and its Format handler loads the image named by the row's FileLocation from under the
' AttachmentRoot setting. The OLE DB source's connection string and SQL are left empty here.
Imports System.IO
Imports System.Drawing
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section

Namespace Reports.StandardReports
Partial Public Class rptExpenseReportAttachments
    Inherits ActiveReportBase

    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Language Layer
        Me.loadLanguage("{}")

    End Sub

    Private Sub InitializeComponent()
        Dim oleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptExpenseReportAttachments))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Picture1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Picture1})
        Me.Detail.Height = 3.34375!
        Me.Detail.Name = "Detail"
        Me.Detail.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.Before
        '
        'Picture1
        '
        Me.Picture1.DataField = "FileLocation"
        Me.Picture1.Height = 5.75!
        Me.Picture1.ImageData = Nothing
        Me.Picture1.Left = 0!
        Me.Picture1.Name = "Picture1"
        Me.Picture1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
        Me.Picture1.Top = 0!
        Me.Picture1.Width = 9.958!
        '
        'rptExpenseReportAttachments
        '
        Me.MasterReport = False
        oleDBDataSource1.ConnectionString = ""
        oleDBDataSource1.SQL = ""
        Me.DataSource = oleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.510834!
        Me.Sections.Add(Me.Detail)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Address", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Header", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryLine", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryDesc", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailLine", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailDesc", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailsHeader", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Details", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("vertical-align: bottom; font-size: 14pt; font-weight: bold", "Label", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Footer", "Normal"))
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents Picture1 As GrapeCity.ActiveReports.SectionReportModel.Picture

    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        Dim bytes() As Byte
        Dim rootPath As String = Path.GetFullPath(m.GetAppSetting("AttachmentRoot") & "\")
        ' The trailing separator stops the prefix test below from matching a sibling folder whose
        ' name starts with the root's name.
        If Not rootPath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            rootPath &= Path.DirectorySeparatorChar
        End If
        ' GetFullPath collapses relative segments, so with root C:\Att and FileLocation "..\x.png"
        ' this becomes C:\x.png and fails the prefix test below.
        Dim filePath As String = Path.GetFullPath(m.GetAppSetting("AttachmentRoot") & "\" & Fields("FileLocation").Value)
        ' Locations that resolve outside the attachment root, such as through "..", show no image
        ' and are never read.
        If Not filePath.StartsWith(rootPath, StringComparison.OrdinalIgnoreCase) Then
            Picture1.Image = Nothing
            Return
        End If
        ' A missing or unreadable file throws here.
        bytes = System.IO.File.ReadAllBytes(filePath)
        ' Image.FromStream needs this stream open while the image is in use.
        Dim memio As MemoryStream = New MemoryStream(bytes)
        ' Non-image bytes make FromStream throw.
        Picture1.Image = Image.FromStream(memio)
    End Sub
End Class
End Namespace
