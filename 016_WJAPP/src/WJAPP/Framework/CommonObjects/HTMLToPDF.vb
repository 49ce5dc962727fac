' Turns a named report into a PDF file on disk. run maps the report name to a server page and
' builds a URL whose encrypted QS value carries the key and a serialized io object, followed by
' langID and an auth token. renderHTMLToPDF has the Winnovative converter fetch that URL and
' writes the bytes into a per-user, time-stamped folder under report_files. gridPrint first stores
' its parameters through sptGridPrintInsert, then calls run on a fresh instance with the returned
' key. serverAddress is set by run and later read by the footer, so rendering only works after run
' has set it.
Imports System.Drawing
Imports System.IO
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Converters
Imports Winnovative

Namespace WJAPP.Framework.CommonObjects

    Public Class HTMLToPDF
        Inherits RemoteObjectHandler

        ''' <summary>
        ''' Starting value for all four PDFOptions margins, which is what a request without
        ''' printOptions gets.
        ''' </summary>
        Private Const DEFAULT_MARGIN As Single = 25.0F
        Private jsonSer As New WJsonSerializer()
        ''' <summary>
        ''' Base URL of the report pages. The footer element also uses it to resolve its relative
        ''' stylesheet link.
        ''' </summary>
        Private serverAddress As String = ""

        ''' <summary>
        ''' Lower-casing only the lookup key makes the report match case-insensitive, while the file
        ''' name keeps the caller's casing. An unknown name leaves page empty, so nothing is
        ''' rendered and the response has neither fileName nor data.
        ''' </summary>
        Public Function run(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim reportName As String = u.OverrideBlank(parms("reportName"))
            Dim reportKey As String = reportName.ToLower()
            Dim options As New PDFOptions(CType(parms("printOptions"), ASObject))
            serverAddress = u.AppUrl() & "/htmlToPDFReports/"
            Dim page As String = ""

            ' Some names share a page; for example "diary" and "projectsetup" render
            ' conversation.aspx and job_jacket.aspx.
            Select Case reportKey
                Case "gridprint"
                    page = "gridprint.aspx"
                Case "conversation", "diary"
                    page = "conversation.aspx"
                Case "activity"
                    page = "activity.aspx"
                Case "specsheet", "projectspecsheet"
                    page = "spec_sheet.aspx"
                Case "projectrequest"
                    page = "project_request.aspx"
                Case "jobjacket", "projectsetup"
                    page = "job_jacket.aspx"
                Case "apaging"
                    page = "ap_aging.aspx"
                Case "fingj"
                    page = "fin_GJ.aspx"
            End Select

            If page.Length > 0 Then
                ' Only the k and io pair is encrypted into QS. langID (with "EN" as the fallback
                ' argument) and the auth token are appended outside it.
                Dim url As String = serverAddress & page & "?QS=" & u.Encrypt("k=" & CStr(u.OverrideBlank(parms("key"), 0L, "")) & "&io=" & u.OverrideBlank(jsonSer.SerializeASObject(CType(parms("io"), ASObject), "yyyy'-'MM'-'dd'T'HH':'mm':'ss")), True, False, False) & "&langID=" & u.OverrideBlank(parms("langID"), "EN") & "&a=" & u.getEncryptedAuthToken(userKey, companyKey, 5L, "", "session")
                Try
                    ' The client receives the whole report URL, encrypted once more, alongside the
                    ' PDF path.
                    data("data") = u.Encrypt(url, True, False, False)
                    ' Spaces in io.filePrefix become underscores. For example, prefix "Job 12"
                    ' with reportName "jobJacket" gives "Job_12-jobJacket".
                    Dim filePrefix As String = If(parms("io") IsNot Nothing, u.OverrideBlank(parms("io")("filePrefix")).Replace(" ", "_"), "")
                    Dim fileName As String = If(filePrefix.Length > 0, filePrefix & "-" & reportName, reportName)
                    response("fileName") = renderHTMLToPDF(url, fileName, options)
                Catch ex As Exception
                    MyBase.appendError("Error running report", "row", "", "")
                    response("renderPDFError") = ex.Message
                End Try
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Grid printing writes the request to the database first, so the report page can later
        ''' find its parameters by the returned key.
        ''' </summary>
        Public Function gridPrint(ByVal request As ASObject) As ASObject
            Dim printOptions As ASObject
            Dim orientation As PdfPageOrientation
            Dim columns As Array
            Dim totalWidth As Double
            Dim gridPrintKey As Long

            If Not initRequest(request, True, False) Then Return response

            printOptions = New ASObject()
            orientation = PdfPageOrientation.Portrait
            columns = CType(parms("columns"), Array)
            ' Widths are summed to choose the orientation. For example, columns of 50, 40 and 35
            ' total 125, which exceeds 120 and selects landscape.
            For Each column As ASObject In columns
                totalWidth += u.OverrideBlank(column("actualWidth"), 0.0, "", 2)
            Next
            If totalWidth > 120 Then orientation = PdfPageOrientation.Landscape
            printOptions("pageOrientation") = orientation

            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            ' All of parms, including the column list, is stored as JSON under @ReportParms.
            d.AddParameter("@ReportParms", jsonSer.SerializeASObject(parms, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), 0, 0)
            d.ExecNonQuery("sptGridPrintInsert")
            gridPrintKey = d.ReturnValue

            ' A return value of zero or less skips rendering, and the response then carries no
            ' fileName.
            If gridPrintKey > 0 Then
                ' A separate instance runs its own request cycle. Only fileName and data are
                ' copied back, so a renderPDFError from it does not reach this response.
                Dim pdf As New HTMLToPDF()
                Dim printRequest As New RemoteObjectRequest(companyKey, userKey)
                printRequest.addParam("reportName", "gridPrint")
                printRequest.addParam("key", gridPrintKey)
                printRequest.addParam("printOptions", printOptions)
                Dim result As ASObject = pdf.run(printRequest)
                response("fileName") = result("fileName")
                response("data") = result("data")
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the PDF path relative to report_files, in the form folderName\reportName.pdf,
        ''' for the client to fetch.
        ''' </summary>
        Private Function renderHTMLToPDF(ByVal url As String, ByVal reportName As String, ByVal options As PDFOptions) As String
            Dim converter As New HtmlToPdfConverter()
            converter.LicenseKey = "YOUR_LICENSE_KEY"
            ' A zero delay makes the converter capture the page as soon as it has loaded, without
            ' waiting extra time for scripts.
            converter.ConversionDelay = 0

            With converter.PdfDocumentOptions
                .PdfPageSize = PdfPageSize.Letter
                .PdfPageOrientation = options.pageOrientation
                .LeftMargin = options.leftMargin
                .RightMargin = options.rightMargin
                .TopMargin = options.topMargin
                .BottomMargin = options.bottomMargin
                ' Table header rows repeat at the top of every page a long table spans.
                .TableHeaderRepeatEnabled = True
                If options.showStandardFooter Then setupStandardFooter(converter)
            End With

            Dim pdfBytes As Byte() = Nothing
            pdfBytes = converter.ConvertUrl(url)

            reportName = toFileName(reportName)

            ' Combines userKey with the current month, day, year, hour, minute and second,
            ' unpadded, so each render usually gets its own folder.
            Dim folderName As String = CStr(userKey) & "_" & CStr(Now.Month) & CStr(Now.Day) & CStr(Now.Year) & CStr(Now.Hour) & CStr(Now.Minute) & CStr(Now.Second)
            Dim folderPath As String = u.EndsWith(HttpContext.Current.Server.MapPath("report_files"), "\") & folderName
            u.FolderExists(folderPath, True)
            File.WriteAllBytes(u.EndsWith(folderPath, "\") & reportName & ".pdf", pdfBytes)

            Return u.EndsWith(folderName, "\") & reportName & ".pdf"
        End Function

        ''' <summary>
        ''' Replaces every character the platform disallows in file names with an underscore; for
        ''' example "A/P Aging" becomes "A_P Aging".
        ''' </summary>
        Private Function toFileName(ByVal name As String) As String
            For Each c As Char In Path.GetInvalidFileNameChars()
                name = name.Replace(c, "_"c)
            Next
            Return name
        End Function

        ''' <summary>
        ''' Builds a three-column footer: page number, print time in the user's culture, and user
        ''' name. &amp;p; and &amp;P; are the converter's placeholders for the current page and
        ''' total pages.
        ''' </summary>
        Private Sub setupStandardFooter(ByVal converter As HtmlToPdfConverter)
            With converter
                .PdfDocumentOptions.ShowFooter = True
                .PdfDocumentOptions.BottomSpacing = 10
                .PdfFooterOptions.FooterHeight = 30

                Dim footerHtml As String = "<link rel=""stylesheet"" href=""../core/theme/htmlToPDF.css""><div class=""pad-t-s""><div style=""float:left;width: 33.333%""><span>Page </span><span>&p;</span><span> of </span><span>&P;</span></div><div style=""float:left;width: 33.333%"">Printed On: " & u.FormatDateTime(Now, MyBase.culture) & "</div><div style=""float:left;width: 33.333%"">By: " & MyBase.userName & "</div></div>"
                Dim footerElement As New HtmlToPdfVariableElement(footerHtml, serverAddress)
                footerElement.FitHeight = True
                .PdfFooterOptions.AddElement(footerElement)

                ' PdfPageSize holds portrait dimensions, so landscape uses the height as its
                ' width. For Letter (612 x 792 points) with 25-point margins, the line is 562 wide
                ' in portrait and 742 in landscape.
                Dim lineWidth As Single = CSng(IIf(.PdfDocumentOptions.PdfPageOrientation = PdfPageOrientation.Portrait, .PdfDocumentOptions.PdfPageSize.Width - .PdfDocumentOptions.LeftMargin - .PdfDocumentOptions.RightMargin, .PdfDocumentOptions.PdfPageSize.Height - .PdfDocumentOptions.LeftMargin - .PdfDocumentOptions.RightMargin))
                Dim footerLine As New LineElement(0, 0, lineWidth, 0)
                footerLine.ForeColor = Color.Black
                .PdfFooterOptions.AddElement(footerLine)
            End With
        End Sub

        ''' <summary>
        ''' Converts the client's printOptions object into converter settings. The field
        ''' initializers are the defaults used when no object is sent.
        ''' </summary>
        Private Class PDFOptions
            Public showStandardFooter As Boolean = True
            Public leftMargin As Single = DEFAULT_MARGIN
            Public topMargin As Single = DEFAULT_MARGIN
            Public rightMargin As Single = DEFAULT_MARGIN
            Public bottomMargin As Single = DEFAULT_MARGIN
            Public pageOrientation As PdfPageOrientation = PdfPageOrientation.Portrait
            Private u As New Utilities()

            Public Sub New(ByVal parmOptions As ASObject)
                If parmOptions Is Nothing Then Return

                showStandardFooter = u.OverrideBlank(parmOptions("showStandardFooter"), True, "")
                ' A positive "margin" applies to all four sides. Otherwise each side is read
                ' separately, with 25.0 passed as the fallback argument.
                If parmOptions("margin") > 0 Then
                    leftMargin = CSng(parmOptions("margin"))
                    topMargin = CSng(parmOptions("margin"))
                    rightMargin = CSng(parmOptions("margin"))
                    bottomMargin = CSng(parmOptions("margin"))
                Else
                    leftMargin = CSng(u.OverrideBlank(parmOptions("leftMargin"), 25.0, "", 2))
                    topMargin = CSng(u.OverrideBlank(parmOptions("topMargin"), 25.0, "", 2))
                    rightMargin = CSng(u.OverrideBlank(parmOptions("rightMargin"), 25.0, "", 2))
                    bottomMargin = CSng(u.OverrideBlank(parmOptions("bottomMargin"), 25.0, "", 2))
                End If
                ' The orientation value is cast straight to the enum. gridPrint supplies it as a
                ' PdfPageOrientation value.
                pageOrientation = CType(u.OverrideBlank(parmOptions("pageOrientation"), 0L, ""), PdfPageOrientation)
            End Sub
        End Class

    End Class

End Namespace
