' Turns a review-round input, either a web address or an uploaded file, into numbered review
' images stored in a round folder, working as a resumable step machine. generateReviewFile is
' called repeatedly. Each call returns a GenerateReviewResponse whose nextStep and carried paths
' tell the next call where to resume, so the caller must pass the previous response back in. Web
' pages and non-PDF files finish in one call. PDFs are downloaded, converted to PNG pages in a
' timestamped reviewTemp_ folder, then uploaded one page per call before that folder is deleted.
' Storage access goes through the IReview object given to the constructor.
Imports System.Drawing.Imaging
Imports Aspose.Pdf
Imports System.IO
Imports System.Web
Imports Aspose.Pdf.Devices

Public Class WebDAVReview
    Private u As New Utilities
    ''' <summary>
    ''' Storage backend that every step calls for folder lookup, copies, uploads, downloads and
    ''' error logging.
    ''' </summary>
    Private wd As IReview
    ''' <summary>
    ''' Values run DOWNLOAD 0, GENERATE 1, UPLOAD 2, COMPLETE 3. FINISHED is another name for 3 and
    ''' GET_FILE is 4. generateReviewFile acts only on the first three, so COMPLETE and GET_FILE
    ''' fall through to the empty response at its end.
    ''' </summary>
    Public Enum GENERATE_STEP
        DOWNLOAD
        GENERATE
        UPLOAD
        COMPLETE
        FINISHED = COMPLETE
        GET_FILE = 4
    End Enum
    Public Sub New(wd As IReview)
        Me.wd = wd
    End Sub
    ''' <summary>
    ''' Runs one step per call. With prevResponse Nothing it starts at DOWNLOAD; otherwise it
    ''' resumes at prevResponse.nextStep and reads that response's carried fields. Any exception
    ''' escaping a step is logged through wd and returned as a COMPLETE error response carrying
    ''' reviewRoundFileKey.
    ''' </summary>
    Public Function generateReviewFile(reviewDeliverableKey As Long, reviewRoundKey As Long, filePath As String, isURL As Boolean, reviewRoundFileKey As Long, prevResponse As GenerateReviewResponse, generateImages As Boolean) As GenerateReviewResponse
        Try
            Dim curStep As GENERATE_STEP = GENERATE_STEP.DOWNLOAD
            If prevResponse IsNot Nothing Then
                curStep = prevResponse.nextStep
            End If
            Select Case curStep
                Case GENERATE_STEP.DOWNLOAD
                    '1.  Setup Variables
                    'if reviewDeliverableKey>0 and reviewRoundKey>0
                    'get roundFolderID
                    'get next file name
                    'if its a URL, capture the website and send back fileString
                    If reviewDeliverableKey > 0 And reviewRoundKey > 0 Then
                        Dim roundFolder As WebDAVListItem = wd.getRoundFolder(reviewDeliverableKey, reviewRoundKey)
                        If roundFolder IsNot Nothing Then
                            ' New files are numbered after those already in the folder, so a
                            ' folder holding 3 files makes the first new image 4.png.
                            Dim nextFileNumber As Integer = roundFolder.fileCount + 1
                            If isURL Then 'Web URL
                                If generateImages Then
                                    Dim tempFolderPath As String = getTempFolderPath()
                                    u.FolderExists(tempFolderPath, True)
                                    Dim convertedPath As String
                                    convertedPath = u.EndsWith(tempFolderPath, "\") & "converted"
                                    u.FolderExists(convertedPath, True)
                                    ' convertWebsite writes at most one image and returns 1, or -1
                                    ' on failure. With -1 the loop below runs from n to n-2, so it
                                    ' does not run at all, and createFileString(-1) yields an
                                    ' empty string.
                                    Dim imageCount As Integer = convertWebsite(convertedPath, filePath, nextFileNumber)
                                    'Upload the website screencap
                                    Dim wc As New System.Net.WebClient
                                    For i = nextFileNumber To nextFileNumber + imageCount - 1
                                        Try
                                            ' Either the backend uploads the file itself, or the
                                            ' file is posted with WebClient to the backend's
                                            ' upload URL. Per-file failures are only logged, so
                                            ' the loop carries on.
                                            If wd.classPerformsUpload Then
                                                If wd.reviewFileUpload(roundFolder.id, u.EndsWith(convertedPath, "\") & i.ToString & ".png") = False Then
                                                    wd.appendReviewError("Error uploading captured website image")
                                                End If
                                            Else
                                                wc.UploadFile(wd.reviewFileUploadURL(roundFolder.id), u.EndsWith(convertedPath, "\") & i.ToString & ".png")
                                            End If
                                        Catch ex As Exception
                                            wd.appendReviewError("Error uploading captured website image")
                                        End Try
                                    Next
                                    ' Removes the whole reviewTemp_ folder that contains
                                    ' convertedPath, not just the converted subfolder.
                                    deleteTempFolder(convertedPath)
                                    Return New GenerateReviewResponse(createFileString(imageCount, "png"), GENERATE_STEP.COMPLETE, reviewRoundFileKey)
                                Else
                                    ' Without image generation the web address itself is returned
                                    ' as the file string.
                                    Return New GenerateReviewResponse(filePath, GENERATE_STEP.COMPLETE, reviewRoundFileKey)
                                End If
                            Else 'Not a URL
                                ' The file is first copied into a source folder under the round.
                                ' An empty returned id ends the run with a user-facing error.
                                Dim sourceFolderID As String = wd.createSourceFolder(roundFolder)
                                Dim sourceFileID As String = wd.copyReviewFileToSource(filePath, sourceFolderID, reviewRoundFileKey)
                                If sourceFileID.Length = 0 Then Return New GenerateReviewResponse("", "There's been a problem uploading one or more of your files.  Please try removing and re-adding your file(s) and try to send again.", 1, 0)
                                If generateImages Then
                                    If sourceFileID.Length > 0 Then
                                        Dim justFilename As String = ""
                                        ' Takes the text after the last slash: "docs/report.pdf"
                                        ' gives "report.pdf", while a path ending in a slash is
                                        ' kept whole.
                                        Dim fileLastSlashIndex As Integer = filePath.LastIndexOf("/")
                                        If fileLastSlashIndex >= 0 And fileLastSlashIndex + 1 < filePath.Length Then
                                            justFilename = filePath.Substring(fileLastSlashIndex + 1)
                                        Else
                                            justFilename = filePath
                                        End If
                                        Dim fileExt As String = ""
                                        ' The extension is the text after the last dot, so
                                        ' "a.tar.gz" gives "gz". A name without a dot gives an
                                        ' empty extension, which goes to the Case Else copy.
                                        Dim fileLastDotIndex As Integer = justFilename.LastIndexOf(".")
                                        If fileLastDotIndex >= 0 And fileLastDotIndex < justFilename.Length Then
                                            fileExt = justFilename.Substring(fileLastDotIndex + 1)
                                        End If
                                        Select Case fileExt.ToUpper
                                            Case "PDF"
                                                'Handles all types that convert to PDF automatically in WebDAV
                                                Dim tempFolderPath As String = getTempFolderPath()
                                                u.FolderExists(tempFolderPath, True)
                                                ' The downloaded PDF sits in the temp folder root
                                                ' and page images go into its converted subfolder,
                                                ' so deleteTempFolder(convertedPath) later removes
                                                ' both.
                                                Dim tempFilePath As String = u.EndsWith(tempFolderPath, "\") & System.IO.Path.GetFileName(justFilename)
                                                Dim convertedPath As String = u.EndsWith(tempFolderPath, "\") & "converted"
                                                u.FolderExists(convertedPath, True)
                                                'Download the source file
                                                Dim wc As New System.Net.WebClient
                                                Try
                                                    ' There are three download routes: the backend
                                                    ' downloads the file itself, the BoxWebDav type
                                                    ' supplies a URL plus a header, or any other backend
                                                    ' supplies a plain URL.
                                                    If wd.classPerformsDownload Then
                                                        If wd.sourceFileDownload(sourceFileID, tempFilePath) = False Then
                                                            wd.appendReviewError("Error downloading source file")
                                                        End If
                                                    Else
                                                        If wd.GetType().ToString = "GALTEVIO.Framework.BoxWebDav" Then
                                                            ' Called with True, the backend returns
                                                            ' "url|header". When both parts are present, the
                                                            ' header text is added as a whole header line before
                                                            ' downloading; otherwise only the first part is used
                                                            ' as the URL.
                                                            Dim fileInfo As String = wd.sourceFileDownloadURL(sourceFileID, True)
                                                            Dim fileInfoSplited As String() = fileInfo.Split("|"c)
                                                            If fileInfoSplited.Length = 2 Then
                                                                Dim token As String = fileInfoSplited(1).ToString()
                                                                Dim url As String = fileInfoSplited(0).ToString()
                                                                wc.Headers.Add(token)
                                                                wc.DownloadFile(url, tempFilePath)
                                                            Else
                                                                Dim url As String = fileInfoSplited(0).ToString()
                                                                wc.DownloadFile(url, tempFilePath)
                                                            End If
                                                        Else
                                                            wc.DownloadFile(wd.sourceFileDownloadURL(sourceFileID, False), tempFilePath)
                                                        End If

                                                    End If
                                                Catch ex As Exception
                                                    wd.appendReviewError("Error downloading source file")
                                                End Try
                                                ' Download errors are only logged, so success is
                                                ' judged by whether the file now exists. If it does
                                                ' not, the temp folder is removed and an error
                                                ' response is returned.
                                                If Not System.IO.File.Exists(tempFilePath) Then
                                                    deleteTempFolder(convertedPath)
                                                    Return New GenerateReviewResponse("", "Error downloading source file", 1, reviewRoundFileKey)
                                                End If
                                                ' Stops here with nextStep GENERATE, carrying the
                                                ' temp paths, first file number and round folder id
                                                ' that the next call needs. The temp folder stays in
                                                ' place.
                                                Return New GenerateReviewResponse(convertedPath, tempFilePath, nextFileNumber, roundFolder.id, GENERATE_STEP.GENERATE, reviewRoundFileKey)
                                            Case Else
                                                'Handles all other supported file types
                                                wd.copySourceFileToRound(roundFolder, sourceFileID, nextFileNumber & "." & fileExt.ToLower)
                                                Return New GenerateReviewResponse(createFileString(1, fileExt.ToLower), GENERATE_STEP.COMPLETE, reviewRoundFileKey)
                                        End Select
                                    End If
                                Else
                                    ' Without image generation the file is only copied to the
                                    ' source folder, and a single "XX" entry is returned.
                                    Return New GenerateReviewResponse(createFileString(1, "XX"), GENERATE_STEP.COMPLETE, reviewRoundFileKey)
                                End If

                            End If

                        End If
                    End If
                ' prevResponse cannot be Nothing here, since this step is only reached through its
                ' nextStep.
                Case GENERATE_STEP.GENERATE
                    Dim convertedPath As String = ""
                    Dim tempFilePath As String = ""
                    Dim nextFileNumber As Integer = 0
                    Dim roundFolderID As String = ""
                    With prevResponse
                        convertedPath = .convertedPath
                        tempFilePath = .tempFilePath
                        nextFileNumber = .nextFileNumber
                        roundFolderID = .roundFolderID
                    End With

                    ' Conversion gets a call of its own. A failed conversion yields -1 as the page
                    ' count.
                    Dim imageCount As Integer = convertPDF(convertedPath, tempFilePath, nextFileNumber)
                    ' currentUploadPage 0 tells the UPLOAD step that this is its first call.
                    Return New GenerateReviewResponse(convertedPath, nextFileNumber, roundFolderID, imageCount, 0, GENERATE_STEP.UPLOAD)
                Case GENERATE_STEP.UPLOAD
                    Dim convertedPath As String = ""
                    Dim nextFileNumber As Integer = 0
                    Dim roundFolderID As String = ""
                    Dim pageCount As Integer = 0
                    Dim currentUploadPage As Integer = 0
                    With prevResponse
                        convertedPath = .convertedPath
                        nextFileNumber = .nextFileNumber
                        roundFolderID = .roundFolderID
                        pageCount = .pageCount
                        currentUploadPage = .currentUploadPage
                    End With
                    If currentUploadPage = 0 Then
                        currentUploadPage = nextFileNumber
                    End If
                    Try

                        If wd.classPerformsUpload Then
                            ' Uploads a single page per call, so a long PDF is spread over many
                            ' requests. A False result is only logged and the run moves on to the
                            ' next page.
                            If wd.reviewFileUpload(roundFolderID, u.EndsWith(convertedPath, "\") & currentUploadPage.ToString & ".png") = False Then
                                wd.appendReviewError("Error uploading captured website image")
                            End If

                        Else
                            Dim wc As New System.Net.WebClient
                            wc.UploadFile(wd.reviewFileUploadURL(roundFolderID), u.EndsWith(convertedPath, "\") & currentUploadPage.ToString & ".png")
                        End If


                    Catch ex As Exception
                        ' An exception here ends the run: the temp folder is deleted and an empty
                        ' COMPLETE response is returned.
                        wd.appendReviewError("Error uploading converted file. " & ex.Message)
                        deleteTempFolder(convertedPath)
                        Return New GenerateReviewResponse
                    End Try
                    currentUploadPage += 1
                    ' Pages are numbered nextFileNumber to nextFileNumber + pageCount - 1. With 4
                    ' and 3, uploads go 4, 5, 6; after 6 the counter becomes 7, which is not below
                    ' 7, so the run finishes.
                    If currentUploadPage < nextFileNumber + pageCount Then
                        'There are more files to upload
                        Return New GenerateReviewResponse(convertedPath, nextFileNumber, roundFolderID, pageCount, currentUploadPage, GENERATE_STEP.UPLOAD)
                    Else
                        'We completed the upload step
                        deleteTempFolder(convertedPath)
                        ' The final result has one "png" entry per page, for example "png|png|png"
                        ' for three pages.
                        Return New GenerateReviewResponse(createFileString(pageCount, "png"), "", 1, reviewRoundFileKey)
                    End If
            End Select
        Catch ex As Exception
            wd.appendReviewError("Error generating review file. " & ex.Message)
            Return New GenerateReviewResponse("", "Error generating review file.", 1, reviewRoundFileKey)
        End Try
        ' Reached when a key is not positive, no round folder is found, or the step is COMPLETE or
        ' GET_FILE. It returns a COMPLETE response with an empty file string.
        Return New GenerateReviewResponse
    End Function
    Private Sub downloadStep()

    End Sub
    ''' <summary>
    ''' Given the converted subfolder, deletes its parent recursively, but only when the parent's
    ''' name starts with reviewTemp_, so a path outside the temp scheme is left alone. Failures are
    ''' swallowed, so cleanup does not break the response being built.
    ''' </summary>
    Private Sub deleteTempFolder(convertedPath As String)
        Try
            Dim tempFolderPath As String = System.IO.Path.GetDirectoryName(convertedPath)
            If System.IO.Path.GetFileName(tempFolderPath).StartsWith("reviewTemp_") AndAlso System.IO.Directory.Exists(tempFolderPath) Then
                System.IO.Directory.Delete(tempFolderPath, True)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Builds, without creating, a unique temp folder path under a report_files root. The root is
    ''' the CommonFilePath setting when that is set and SaveReportsLocal is blank or 0; otherwise it
    ''' is the application's mapped path. Callers create the folder with FolderExists.
    ''' </summary>
    Private Function getTempFolderPath() As String
        Dim MapPath As String = u.MapPath(".")
        'If we're in the ashx webmethod reference then we need to push the mappath up up into the root folder
        Dim webPath As String = MapPath
        If MapPath.Length >= 6 Then
            ' A mapped path ending in "review", in any case, is replaced by the folder one level
            ' up.
            If MapPath.Substring(MapPath.Length - 6).ToLower = "review" Then
                webPath = u.MapPath("../")
            End If
        End If
        ' The name is the unpadded concatenation of month, day, year, hour, minute, second and
        ' millisecond, after the reviewTemp_ prefix that deleteTempFolder checks for.
        Dim tempFolderPath As String = "reviewTemp_" & Now.Month & Now.Day & Now.Year & Now.Hour & Now.Minute & Now.Second & Now.Millisecond
        Dim reportRootPath As String = ""
        If u.GetAppSetting("CommonFilePath").Length > 0 Then
            'reports folder is directing out to the website directory in inetpub\wwwroot
            If u.OverrideBlank(u.GetAppSetting("SaveReportsLocal"), 0, "") = 0 Then
                reportRootPath = u.EndsWith(u.GetAppSetting("CommonFilePath"), "\") & "report_files"
            Else
                reportRootPath = u.EndsWith(webPath, "\") & "report_files"
            End If
        Else
            reportRootPath = u.EndsWith(webPath, "\") & "report_files"
        End If
        Return u.EndsWith(reportRootPath, "\") & tempFolderPath
    End Function
    ''' <summary>
    ''' Joins fileCount copies of fileType with "|": (3, "png") gives "png|png|png", and a count of
    ''' 0 or below gives an empty string.
    ''' </summary>
    Private Function createFileString(fileCount As Integer, fileType As String) As String
        Dim retStr As String = ""
        For i = 1 To fileCount
            If retStr.Length > 0 Then
                retStr &= "|" & fileType
            Else
                retStr &= fileType
            End If
        Next

        Return retStr
    End Function
    ''' <summary>
    ''' Renders each PDF page to PNG with Aspose.Pdf's PdfConverter, naming the pages consecutively
    ''' from nextFileNumber, and returns the number written. Starting at 4 with three pages writes
    ''' 4.png to 6.png and returns 3. Any exception is logged with its stack trace and -1 is
    ''' returned. The converter is closed in the Finally block whether or not conversion succeeded.
    ''' </summary>
    Private Function convertPDF(convertedPath As String, sourceFilePath As String, nextFileNumber As Integer) As Integer
        Dim pdfConverter As Aspose.Pdf.Facades.PdfConverter = Nothing
        Dim retImageCount As Integer = -1
        Try
            Dim myLicense As Aspose.Pdf.License = New Aspose.Pdf.License()
            ' The license file is loaded on each call, before the converter is created.
            myLicense.SetLicense("Aspose.Pdf.lic")
            pdfConverter = New Aspose.Pdf.Facades.PdfConverter()
            pdfConverter.BindPdf(sourceFilePath)
            pdfConverter.DoConvert()
            Dim i As Integer = nextFileNumber
            While pdfConverter.HasNextImage()
                pdfConverter.GetNextImage(u.EndsWith(convertedPath, "\") & i.ToString() & ".png", System.Drawing.Imaging.ImageFormat.Png)
                i += 1
            End While

            retImageCount = i - nextFileNumber

        Catch ex As Exception
            wd.appendReviewError("Error converting PDF <<EXCEPTION>> " & ex.Message & " <<STACKTRACE>> " & ex.StackTrace)

        Finally
            If pdfConverter IsNot Nothing Then
                pdfConverter.Close()
            End If

            pdfConverter = Nothing
        End Try
        Return retImageCount
    End Function
    ''' <summary>
    ''' Captures the page at url as one PNG named nextFileNumber.png in reviewPath. Returns 1 when
    ''' the capture reports Captured, and -1 when it reports anything else or throws.
    ''' </summary>
    Private Function convertWebsite(reviewPath As String, url As String, nextFileNumber As Integer) As Integer
        Dim retImageCount As Integer = -1
        Try
            Dim screenshot As New WebsitesScreenshot.WebsitesScreenshot("YOUR_WEBSITESSCREENSHOT_LICENSE_KEY")
            With screenshot
                If .CaptureWebpage(url) = WebsitesScreenshot.WebsitesScreenshot.Result.Captured Then
                    .SaveImage(u.EndsWith(reviewPath, "\") & nextFileNumber.ToString() & ".png")
                    retImageCount = 1
                End If
            End With
            screenshot.Dispose()
        Catch ex As Exception
            wd.appendReviewError("Error converting URL to an image <<EXCEPTION>> " & ex.Message & " <<STACKTRACE>> " & ex.StackTrace)

        End Try
        Return retImageCount
    End Function

End Class
''' <summary>
''' Carries both the result and the resume state between generateReviewFile calls, and converts to
''' and from ASObject for the client.
''' </summary>
Public Class GenerateReviewResponse
    Public fileString As String = ""
    Public nextStep As WebDAVReview.GENERATE_STEP
    Public convertedPath As String = ""
    Public tempFilePath As String = ""
    Public nextFileNumber As Integer = 0
    Public roundFolderID As String = ""
    Public pageCount As Integer = 0
    Public currentUploadPage As Integer = 0
    Public errorString As String = ""
    Public reviewRoundFileKey As Long = 0
    Private u As New Utilities
    ''' <summary>
    ''' Empty file string with nextStep COMPLETE, so the caller stops.
    ''' </summary>
    Public Sub New() 'used for errors
        nextStep = WebDAVReview.GENERATE_STEP.COMPLETE
    End Sub
    ''' <summary>
    ''' Final or error result: nextStep is set to COMPLETE, and a non-empty errorString marks a
    ''' failure.
    ''' </summary>
    Public Sub New(fileString As String, Optional errorString As String = "", Optional pageCount As Integer = 1, Optional reviewRoundFileKey As Long = 0)
        Me.fileString = fileString
        Me.errorString = errorString
        Me.pageCount = pageCount
        Me.nextStep = WebDAVReview.GENERATE_STEP.COMPLETE
        Me.reviewRoundFileKey = reviewRoundFileKey
    End Sub
    ''' <summary>
    ''' Result with an explicit next step, used for finished web-page and non-PDF outputs.
    ''' </summary>
    Public Sub New(fileString As String, nextStep As WebDAVReview.GENERATE_STEP, reviewRoundFileKey As Long)
        Me.fileString = fileString
        Me.nextStep = nextStep
        Me.pageCount = 1
        Me.reviewRoundFileKey = reviewRoundFileKey
    End Sub
    ''' <summary>
    ''' State handed from DOWNLOAD to GENERATE.
    ''' </summary>
    Public Sub New(convertedPath As String, tempFilePath As String, nextFileNumber As Integer, roundFolderID As String, nextStep As WebDAVReview.GENERATE_STEP, reviewRoundFileKey As Long)
        Me.convertedPath = convertedPath
        Me.tempFilePath = tempFilePath
        Me.nextFileNumber = nextFileNumber
        Me.nextStep = nextStep
        Me.roundFolderID = roundFolderID
        Me.pageCount = pageCount
        Me.currentUploadPage = currentUploadPage
        Me.reviewRoundFileKey = reviewRoundFileKey
    End Sub
    ''' <summary>
    ''' State for UPLOAD, including which page to send next; currentUploadPage 0 means start from
    ''' nextFileNumber.
    ''' </summary>
    Public Sub New(convertedPath As String, nextFileNumber As Integer, roundFolderID As String, pageCount As Integer, currentUploadPage As Integer, nextStep As WebDAVReview.GENERATE_STEP)
        Me.convertedPath = convertedPath
        Me.tempFilePath = tempFilePath
        Me.nextFileNumber = nextFileNumber
        Me.nextStep = nextStep
        Me.roundFolderID = roundFolderID
        Me.pageCount = pageCount
        Me.currentUploadPage = currentUploadPage
    End Sub
    ''' <summary>
    ''' Rebuilds state from a client ASObject. Missing numbers become 0, so an absent nextStep
    ''' restarts at DOWNLOAD.
    ''' </summary>
    Public Sub New(value As com.TheSilentGroup.Fluorine.ASObject)
        If value IsNot Nothing Then
            fileString = u.OverrideBlank(value("fileString"))
            nextStep = CInt(u.OverrideBlank(value("nextStep"), 0, ""))
            convertedPath = u.OverrideBlank(value("convertedPath"))
            tempFilePath = u.OverrideBlank(value("tempFilePath"))
            nextFileNumber = u.OverrideBlank(value("nextFileNumber"), 0, "")
            roundFolderID = u.OverrideBlank(value("roundFolderID"))
            pageCount = u.OverrideBlank(value("pageCount"), 0, "")
            currentUploadPage = u.OverrideBlank(value("currentUploadPage"), 0, "")
        End If
    End Sub
    ''' <summary>
    ''' Writes each public field into an ASObject under its own name, the keys the ASObject
    ''' constructor reads back.
    ''' </summary>
    Public Function toASObject() As com.TheSilentGroup.Fluorine.ASObject
        Dim retOb As New com.TheSilentGroup.Fluorine.ASObject

        retOb("fileString") = fileString
        retOb("nextStep") = nextStep
        retOb("convertedPath") = convertedPath
        retOb("tempFilePath") = tempFilePath
        retOb("nextFileNumber") = nextFileNumber
        retOb("roundFolderID") = roundFolderID
        retOb("pageCount") = pageCount
        retOb("currentUploadPage") = currentUploadPage
        retOb("reviewRoundFileKey") = reviewRoundFileKey
        Return retOb
    End Function
End Class
