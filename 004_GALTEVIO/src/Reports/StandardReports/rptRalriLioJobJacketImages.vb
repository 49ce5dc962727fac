' Shows one image file per report record, loading it from the folder in sPath. ReportStart
' normalizes sPath once, FetchData stores each record's "FileName" in sImageName, and
' Detail_Format then shows, hides or collapses the detail section and picks how the picture is
' sized. The loaded Image stays in img so the next record or ReportEnd can dispose it.
Imports System.Drawing
Imports GrapeCity.ActiveReports
Imports System.IO
Imports GALTEVIO.Framework

Namespace Reports.StandardReports
Public Class rptRalriLioJobJacketImages
    ''' <summary>
    ''' Set by FetchData for each record and read by the following Detail_Format.
    ''' </summary>
    Private sImageName As String
    Private img As Image

    Private u As GALTEVIO.Framework.Utilities = New GALTEVIO.Framework.Utilities()  'create an instance to Utilities Object
    Public sPath As String

    Private Sub rptJobJacketImages_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
        sPath = u.EndsWith(sPath, "\")
    End Sub

    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format

        ' An empty name keeps the section visible but collapses the image, while a missing file or
        ' unlisted extension hides the whole section.
        If Len(sImageName) > 0 Then      ' do we have a filename

            ' if the file exists display them, if not hide 

            ' can file be read?
            Select Case UCase(u.FileExtension(sImageName))
                Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
                    If u.FileExists(sPath & sImageName) Then

                        ' Restores the height that the hiding branches set to 0 for an earlier
                        ' record.
                        ctlImage.Height = 8.989583!
                        If img IsNot Nothing Then img.Dispose()
                        img = Image.FromFile(sPath & sImageName)
                        ctlImage.Image = img
                        ' Pixels divided by DPI gives inches: 2400 px at 300 dpi is 8 in, over 7,
                        ' so Zoom; 1800 px at 300 dpi is 6 in and falls through to the height
                        ' test.
                        If (ctlImage.Image.Width / ctlImage.Image.HorizontalResolution) > 7 Then     ' calc width 
                            ctlImage.SizeMode = SectionReportModel.SizeModes.Zoom

                        Else
                            If (ctlImage.Image.Height / ctlImage.Image.VerticalResolution) > 9 Then  ' calc height
                                ctlImage.SizeMode = SectionReportModel.SizeModes.Zoom
                            Else
                                ctlImage.SizeMode = SectionReportModel.SizeModes.Clip
                            End If
                        End If

                        Detail.Visible = True
                        ctlImage.Visible = True
                    Else
                        Detail.Visible = False
                        ctlImage.Visible = False
                        ctlImage.Height = 0
                    End If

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

    Private Sub rptRalriLioJobJacketImages_ReportEnd(sender As Object, e As EventArgs) Handles MyBase.ReportEnd
        If img IsNot Nothing Then
            img.Dispose()
            img = Nothing
        End If
    End Sub

    Private Sub rptJobJacketImages_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles MyBase.FetchData
        sImageName = Me.Fields("FileName").Value
    End Sub


End Class
End Namespace
