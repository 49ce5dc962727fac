' Prints one detail row per record, showing the record's file name and description, and for a
' supported image file found under sPath, loads that image and fits it to the page. ReportStart
' prepares the folder path once. For each record, FetchData stores the current file name in
' sImageName, and Detail_Format then uses it to decide row visibility, image height and size mode.
' The img field carries the loaded picture from one Format call to the next, so each new image
' disposes the previous one and ReportEnd disposes the last.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document


Namespace Reports.StandardReports
    ''' <summary>
    ''' Detail band per attached file; sPath must be set to the job's folder before the report runs.
    ''' </summary>
    Public Class rptJobJacketImages
        Inherits GrapeCity.ActiveReports.SectionReport
#Region "Variables"
        ''' <summary>
        ''' Written by FetchData and read by Detail_Format for the same record.
        ''' </summary>
        Dim sImageName As String
        ''' <summary>
        ''' Kept as a field so the bitmap outlives Format and can be disposed when it is replaced or
        ''' when the report ends.
        ''' </summary>
        Dim img As System.Drawing.Image
        Dim u As New GALTEVIO.Framework.Utilities
#End Region
#Region "Public Properties"
        Public sPath As String
#End Region
        Public Sub New()
            '
            ' Required for Windows Form Design Support
            '
            InitializeComponent()
        End Sub

#Region "Designer Code"
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Private ctlImage As GrapeCity.ActiveReports.SectionReportModel.Picture
        Private TextBox41 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private Field33 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox44 As GrapeCity.ActiveReports.SectionReportModel.TextBox

        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptJobJacketImages))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.ctlImage = New GrapeCity.ActiveReports.SectionReportModel.Picture()
            Me.TextBox41 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox44 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
            CType(Me.ctlImage, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox41, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field33, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.ColumnSpacing = 0!
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.ctlImage, Me.TextBox41, Me.Field33, Me.TextBox44})
            Me.Detail.Height = 9.613889!
            Me.Detail.KeepTogether = True
            Me.Detail.Name = "Detail"
            '
            'ctlImage
            '
            Me.ctlImage.Border.BottomColor = System.Drawing.Color.Black
            Me.ctlImage.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.ctlImage.Border.LeftColor = System.Drawing.Color.Black
            Me.ctlImage.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.ctlImage.Border.RightColor = System.Drawing.Color.Black
            Me.ctlImage.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.ctlImage.Border.TopColor = System.Drawing.Color.Black
            Me.ctlImage.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.ctlImage.Height = 8.989583!
            Me.ctlImage.Image = Nothing
            Me.ctlImage.ImageData = Nothing
            Me.ctlImage.Left = 0.1666667!
            Me.ctlImage.LineColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
            Me.ctlImage.LineWeight = 0!
            Me.ctlImage.Name = "ctlImage"
            Me.ctlImage.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.Center
            Me.ctlImage.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
            Me.ctlImage.Top = 0.5729167!
            Me.ctlImage.Width = 6.885417!
            '
            'TextBox41
            '
            Me.TextBox41.Border.BottomColor = System.Drawing.Color.Black
            Me.TextBox41.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.TextBox41.Border.LeftColor = System.Drawing.Color.Black
            Me.TextBox41.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.TextBox41.Border.RightColor = System.Drawing.Color.Black
            Me.TextBox41.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.TextBox41.Border.TopColor = System.Drawing.Color.Black
            Me.TextBox41.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.TextBox41.DataField = "FileName"
            Me.TextBox41.Height = 0.15625!
            Me.TextBox41.Left = 0.02083317!
            Me.TextBox41.Name = "TextBox41"
            Me.TextBox41.OutputFormat = resources.GetString("TextBox41.OutputFormat")
            Me.TextBox41.Style = "color: Black; ddo-char-set: 1; text-align: left; font-weight: normal; font-size: " &
    "7pt; vertical-align: middle; "
            Me.TextBox41.Text = Nothing
            Me.TextBox41.Top = 0.2291667!
            Me.TextBox41.Width = 7.1875!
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
            Me.Field33.CanShrink = True
            Me.Field33.DataField = "Description"
            Me.Field33.Height = 0.1354167!
            Me.Field33.Left = 0.02083317!
            Me.Field33.Name = "Field33"
            Me.Field33.OutputFormat = resources.GetString("Field33.OutputFormat")
            Me.Field33.Style = "color: Black; ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt" &
    "; vertical-align: middle; "
            Me.Field33.Text = Nothing
            Me.Field33.Top = 0.3854168!
            Me.Field33.Width = 7.1875!
            '
            'TextBox44
            '
            Me.TextBox44.Border.BottomColor = System.Drawing.Color.Black
            Me.TextBox44.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.TextBox44.Border.LeftColor = System.Drawing.Color.Black
            Me.TextBox44.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.TextBox44.Border.RightColor = System.Drawing.Color.Black
            Me.TextBox44.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.TextBox44.Border.TopColor = System.Drawing.Color.Black
            Me.TextBox44.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.TextBox44.Height = 0.1875!
            Me.TextBox44.Left = 0!
            Me.TextBox44.Name = "TextBox44"
            Me.TextBox44.Style = "color: White; ddo-char-set: 1; text-align: left; font-weight: bold; background-co" &
    "lor: Black; font-size: 8pt; vertical-align: middle; "
            Me.TextBox44.Text = "  Files"
            Me.TextBox44.Top = 0!
            Me.TextBox44.Width = 7.4375!
            '
            'PageHeader
            '
            Me.PageHeader.Height = 0!
            Me.PageHeader.Name = "PageHeader"
            '
            'PageFooter
            '
            Me.PageFooter.Height = 0!
            Me.PageFooter.Name = "PageFooter"
            '
            'rptJobJacketImages
            '
            Me.MasterReport = False
            Me.PageSettings.PaperHeight = 11.0!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 7.458333!
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.PageFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: b" &
            "old; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight" &
            ": bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: b" &
            "old; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
            CType(Me.ctlImage, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox41, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field33, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

#End Region

        Private Sub rptJobJacketImages_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
            ' File names are appended directly to sPath below, so it needs a trailing backslash.
            sPath = u.EndsWith(sPath, "\")
        End Sub

        ''' <summary>
        ''' Runs once per record, after FetchData, and resets height and visibility on every path
        ''' because the same controls are reused for every row.
        ''' </summary>
        Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
            ' An empty file name still prints the row's text fields, but the picture collapses to
            ' zero height.
            If Len(sImageName) > 0 Then
                Dim sExtension As String
                sExtension = UCase(u.FileExtension(sImageName))
                ' Extension is upper-cased first, so "jpg" and "JPG" both match.
                Select Case sExtension
                    Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
                        If u.FileExists(sPath & sImageName) Then
                            ' Restores the height a previous record may have set to 0, since
                            ' controls are reused across rows.
                            ctlImage.Height = 8.989583!
                            ' Image.FromFile keeps its source file open until the image is
                            ' disposed, so the previous image is released before the next one
                            ' loads.
                            If img IsNot Nothing Then img.Dispose()
                            img = System.Drawing.Image.FromFile(sPath & sImageName)
                            ctlImage.Image = img
                            ' Pixels / DPI gives inches, e.g. 2400 px at 300 dpi = 8 in, over 7,
                            ' so Zoom shrinks it; smaller images print unscaled with Clip.
                            If ctlImage.Image.Width / ctlImage.Image.HorizontalResolution > 7 Then
                                ctlImage.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
                            Else
                                ' An image can pass the width test and still be too tall. For
                                ' example, 1500 x 3000 px at 300 dpi is 5 x 10 in, which exceeds 9
                                ' in and so zooms.
                                If ctlImage.Image.Height / ctlImage.Image.VerticalResolution > 9 Then
                                    ctlImage.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
                                Else
                                    ' Clip prints the image at its natural size rather than
                                    ' scaling it.
                                    ctlImage.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Clip
                                End If
                            End If
                            Detail.Visible = True
                            ctlImage.Visible = True
                        Else
                            ' Hides the whole row, file name and description included.
                            Detail.Visible = False
                            ctlImage.Visible = False
                            ctlImage.Height = 0
                        End If
                    ' Extensions not in the list, such as PDF, hide the row exactly as a missing
                    ' image file does.
                    Case Else
                        Detail.Visible = False
                        ctlImage.Visible = False
                        ctlImage.Height = 0
                End Select
            Else
                Detail.Visible = True
                ctlImage.Height = 0
                ctlImage.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' Only the most recently loaded image is still alive here, because earlier ones were
        ''' disposed as each replacement loaded.
        ''' </summary>
        Private Sub rptJobJacketImages_ReportEnd(sender As Object, e As EventArgs) Handles MyBase.ReportEnd
            If img IsNot Nothing Then
                img.Dispose()
                img = Nothing
            End If
        End Sub

        Private Sub rptJobJacketImages_FetchData(sender As Object, eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles MyBase.FetchData
            ' FetchData runs before Detail.Format for each record, so this holds the current row's
            ' file name.
            sImageName = Me.Fields("FileName").Value
        End Sub
    End Class

End Namespace
