' Handles a WebDAV PROPPATCH whose body carries commands rather than real property updates: each
' child of the set/prop element is read by its element name and answered with a text payload
' written to the response with status 500. ProcessRequest routes the commands: it clears review
' folders, builds deliverable review files, lists attachments, reports folder sizes, or runs a
' full-text search. Deliverables go through createReviewFiles, which numbers output files after
' those already in the review folder and hands off to convertPDF or convertWebsite.
' createFileString builds the reply format. The reviewErrors field carries failures from the
' converters back to ProcessRequest. Every path ends in the base ProcessRequest, after process has
' been set to True when there is no item or an exception occurred.
Imports System.IO
Imports System.Xml
Imports System.Drawing
Imports ITHit.WebDAV.Server
Imports ITHit.WebDAV.Logger
Imports System.Data.OleDb
Imports System.Drawing.Imaging
Imports com.TheSilentGroup.Fluorine


Public Class ProppatchHandler
  Inherits DORLEMEXMethodHandler


  ''' <summary>
  ''' Set by convertPDF and by the copy step of createReviewFiles when they fail. Reset at the start
  ''' of each Deliverable command so an earlier failure is not reported again. ProcessRequest reads
  ''' it to add the "ReviewErrors||" prefix.
  ''' </summary>
  Private reviewErrors As Boolean = False


  Public Sub New()
  End Sub


  Public Overrides Sub ProcessRequest(ByVal request As Request, ByVal response As IResponse, ByVal item As IHierarchyItem)
    initRequest()
    ' With no target item the body is never parsed, and only the process flag is set before the
    ' base handler runs.
    If item Is Nothing Then
      process = True
    Else
      Try
        Dim xmlDoc As New XmlDocument()
        xmlDoc.LoadXml((New StreamReader(request.InputStream)).ReadToEnd())
        Dim xmlNsmgr As New XmlNamespaceManager(xmlDoc.NameTable)
        xmlNsmgr.AddNamespace("d", "DAV:")
        xmlNsmgr.AddNamespace("dorlemex", "dorlemex")
        ' If any of propertyupdate, set or prop is missing, SelectSingleNode returns Nothing and
        ' the chained call throws. The outer Catch then logs it and sets process to True.
        Dim xnProp As XmlNode = xmlDoc.SelectSingleNode("d:propertyupdate", xmlNsmgr).SelectSingleNode("d:set", xmlNsmgr).SelectSingleNode("d:prop", xmlNsmgr)
        ' Children are handled in document order, so one request can carry several commands and
        ' each may write its own payload to the same response.
        For Each x As Xml.XmlNode In xnProp.ChildNodes
          ' Matching uses the node's qualified Name, so a command element written with a prefix
          ' such as dorlemex:Search would fall through every Case.
          Select Case x.Name
            Case "ClearDeliverable"
              Dim iMode As String = x.InnerText
              If u.OverrideBlank(iMode).Length > 0 Then
                Dim iParams As String = u.Decrypt(iMode, True)
                Dim params() As String = iParams.Split("|")
                ' Exactly two fields are required here. For example, if u.Decrypt returns "42|0",
                ' projectID is 42 and logNumber is 0, and the whole folder for project 42 is
                ' deleted rather than a single log folder.
                If params.Length = 2 Then
                  Dim projectID As Long = u.OverrideBlank(params(0), CType(0, Long), "")
                  Dim logNumber As Long = u.OverrideBlank(params(1), CType(0, Long), "")
                  If projectID > 0 Then
                    Dim filefolder As String
                    If logNumber > 0 Then
                      filefolder = u.EndsWith(reviewFilePath(Me.DORLEMEX.companyKey), "\") & projectID.ToString() & "\" & logNumber.ToString()
                    Else
                      filefolder = u.EndsWith(reviewFilePath(Me.DORLEMEX.companyKey), "\") & projectID.ToString()
                    End If
                    If u.FolderExists(filefolder) Then
                      ' The delete is recursive, so every log subfolder and its review files go
                      ' with the folder.
                      IO.Directory.Delete(filefolder, True)
                    End If
                  End If
                End If
              End If
            Case "Deliverable"
              'reset flag
              reviewErrors = False
              Me.writeMessage("Processing Deliverable", LogLevel.Debug)
              Dim deliverableFileString As String = ""
              Dim iMode As String = x.InnerText
              If u.OverrideBlank(iMode).Length > 0 Then
                Dim iParams As String = u.Decrypt(iMode, True)
                Dim params() As String = u.Decrypt(iMode, True).Split("|")
                Dim sourceFilename As String = "X"
                ' Field layout is projectID|logNumber, optionally followed by
                ' sourceFilename|generateImages. With exactly three fields the third is ignored
                ' and sourceFilename stays "X", which selects the local-file branch.
                If params.Length >= 2 Then
                  Dim projectID As Long = u.OverrideBlank(params(0), CType(0, Long), "")
                  Dim logNumber As Long = u.OverrideBlank(params(1), CType(0, Long), "")
                  Dim bGenerateImages As Boolean = True

                  If params.Length >= 4 Then
                    bGenerateImages = u.OverrideBlank(params(3), True, "")
                    sourceFilename = params(2)
                  End If
                  ' Both ids must be positive. If they are not, deliverableFileString stays empty
                  ' and the reply below is "DeliverableFileString=" with nothing after it.
                  If projectID > 0 And logNumber > 0 Then
                    Dim filefolder As String = u.EndsWith(reviewFilePath(Me.DORLEMEX.companyKey), "\") & projectID.ToString() & "\" & logNumber.ToString()
                    '---get source file path
                    If u.FolderExists(filefolder, True) Then
                      ' Treating "X" like the two-field form lets a client ask for the local
                      ' resource while still passing the image flag in the fourth field.
                      If params.Length = 2 Or sourceFilename = "X" Then
                        '---first check scrubbed 
                        Dim scrubFilePath As String = u.EndsWith(filefolder, "\") & "source"
                        If u.FolderExists(scrubFilePath, True) Then
                          ' A collection or other non-resource item cannot be copied, so it is
                          ' handed to the base handler through the process flag and produces no
                          ' deliverable reply.
                          If Not TypeOf item Is IResource Then
                            process = True
                          Else
                            Dim fileItem As Resource = CType(item, Resource)
                            If fileItem Is Nothing Then
                              Me.writeMessage("fileItem is nothing", LogLevel.Debug)
                            End If

                            ' The stored file is located under DAVFilePath using the item's path
                            ' with its subfolder prefix removed, so the copy reads the server's
                            ' stored copy of the resource.
                            Dim copyFilePath As String = u.EndsWith(DAVFilePath(Me.DORLEMEX), "\") & Common.removeSubFolderPath(Me.DORLEMEX, fileItem.Path, "/")
                            Me.writeMessage("Check if file exists. copyFilePath = " + copyFilePath, LogLevel.Debug)
                            Try
                              If IO.File.Exists(copyFilePath) Then
                                Me.writeMessage("The file does exist. copyFilePath = " + copyFilePath, LogLevel.Debug)
                                '---create declared directory ////
                                Dim filePath As String = u.EndsWith(scrubFilePath, "\") & Me.DORLEMEX.sec.getProjectPath(fileItem.Name).Replace("/", "\")
                                Try
                                  ' Folder creation failure is only logged, and the copy below
                                  ' still runs. If the copy then throws, the outer Catch at 120
                                  ' logs it and no review files are made.
                                  u.FolderExists(filePath, True)
                                Catch ex As Exception
                                  writeMessage("Error creating folder: " + filePath, LogLevel.Debug)
                                End Try

                                Dim sourceFilePath As String = u.EndsWith(scrubFilePath, "\") & Me.DORLEMEX.sec.getProjectPath("").Replace("/", "\")
                                Me.writeMessage("About to copy the file. copyFilePath = " + copyFilePath + ". sourceFilePath = " + sourceFilePath, LogLevel.Debug)
                                ' The copy overwrites any earlier source copy, so re-sending the
                                ' same deliverable replaces it.
                                IO.File.Copy(copyFilePath, sourceFilePath, True)
                                Me.writeMessage("Copy file complete", LogLevel.Debug)
                                If bGenerateImages Then
                                  deliverableFileString = createReviewFiles(filefolder, sourceFilePath, False)
                                Else
                                  ' With images turned off, the reply still reports one file, with
                                  ' type "XX", for example "XX]] FileCount=1}}".
                                  deliverableFileString = createFileString(1, "XX")
                                  Me.writeMessage("generate images skipped", LogLevel.Debug)
                                End If
                                Me.writeMessage("createReviewFiles complete", LogLevel.Debug)
                              Else
                                Me.writeMessage("File does not exist: " + copyFilePath, LogLevel.Debug)
                              End If
                            Catch ex As Exception
                              Me.writeMessage("Error while checking to see if file exists: " + ex.Message, LogLevel.Debug)
                            End Try
                          End If
                        End If
                      Else
                        '---source is a url
                        Dim url As String = u.OverrideBlank(params(2))
                        If bGenerateImages Then
                          deliverableFileString = createReviewFiles(filefolder, url, True)
                        Else
                          deliverableFileString = createFileString(1, url)
                        End If
                      End If
                    End If
                  End If
                End If
              End If
              ' A reply is written only while process is still False. A non-resource item or an
              ' earlier exception in this request suppresses it.
              If Not process Then
                Dim rtnString As String = "DeliverableFileString=" & deliverableFileString
                If reviewErrors Then
                  rtnString = "ReviewErrors||" & rtnString
                End If
                response.StatusCode = 500
                ' The count passed to Write is the full reply length, prefix included.
                response.OutputStream.Write(u.ByteString(rtnString), 0, rtnString.Length)
              End If

            Case "Attachments"
              Dim iMode As String = x.InnerText
              If u.OverrideBlank(iMode).Length > 0 Then
                Dim iParams As String = u.Decrypt(iMode, True)
                Dim params() As String = iParams.Split("|")
                If params.Length >= 2 Then
                  Dim projectNumber As String = u.OverrideBlank(params(0))
                  Dim logNumber As Long = u.OverrideBlank(params(1), CType(0, Long), "")
                  Dim folderPath As String = u.EndsWith(attachmentFilePath(Me.DORLEMEX.companyKey), "\") & "attachments"
                  ' An empty project number makes the prefix empty, so the pattern becomes "*" and
                  ' every attachment folder is listed. Project "P7" with log 12 gives the pattern
                  ' "P7_12*".
                  Dim folderNamePrefix As String = CType(IIf(projectNumber.Length = 0, "", projectNumber & "_" & logNumber.ToString()), String)
                  Dim projects() As String = IO.Directory.GetDirectories(folderPath, folderNamePrefix & "*")
                  Dim rtnString As String = ""
                  For i As Integer = 0 To projects.Length - 1
                    Dim files() As String = IO.Directory.GetFiles(projects(i))
                    For j As Integer = 0 To files.Length - 1
                      Dim filepath As String = u.OverrideBlank(files(j))
                      Dim x1 As Integer = filepath.LastIndexOf("\")
                      Dim filename As String
                      ' The file name is the text after the last backslash. A path ending in a
                      ' backslash yields an empty name, but an entry is still added.
                      If x1 >= 0 And (x1 + 1) < filepath.Length Then
                        filename = filepath.Substring(x1 + 1)
                      Else
                        filename = ""
                      End If
                      If rtnString.Length > 0 Then
                        rtnString = rtnString & "*"
                      End If
                      ' Each entry is the folder name relative to the attachments folder, a pipe,
                      ' then the file name, for example "P7_12\|a.pdf" joined to the next entry by
                      ' "*".
                      rtnString = rtnString & u.OverrideBlank(projects(i)).Replace(u.EndsWith(folderPath, "\"), "") & "|" & filename
                    Next
                  Next
                  Me.writeMessage("AttachmentList rtnString: " + rtnString, LogLevel.Debug)
                  Dim rtnBytes As Byte()
                  rtnBytes = u.ByteString("AttachmentList=" & rtnString & ":")
                  response.StatusCode = 500
                  ' The extra 16 covers "AttachmentList=" (15 characters) plus the trailing colon.
                  response.OutputStream.Write(rtnBytes, 0, rtnString.Length + 16)
                End If
              End If
            Case "TotalSize"
              Dim usedFolderpath As String = DAVFilePath(Me.DORLEMEX)

              ' The reply is the size of the DAV folder and the size of the attachments folder
              ' joined by "#", for example "1024#2048".
              Dim rtnStringTemp As String = u.FolderSize(usedFolderpath).ToString() & "#"

              Dim attachmentFolderpath As String = u.EndsWith(attachmentFilePath(Me.DORLEMEX.companyKey), "\") & "attachments"
              rtnStringTemp = rtnStringTemp & u.FolderSize(attachmentFolderpath).ToString()

              Me.writeMessage("TotalSize: " + rtnStringTemp, LogLevel.Debug)
              Dim rtnBytes As Byte()
              rtnBytes = u.ByteString("TotalSize=" & rtnStringTemp & ":")
              response.StatusCode = 500
              ' The extra 11 is "TotalSize=" (10 characters) plus the colon.
              response.OutputStream.Write(rtnBytes, 0, rtnStringTemp.Length + 11)

            Case "Search"
              Dim iMode As String = x.InnerText
              If u.OverrideBlank(iMode).Length > 0 Then
                Dim iParams As String = u.Decrypt(iMode, True)
                ' Search fields are split on "~", not "|", so a pipe inside the search text does
                ' not break the fields. The layout is searchText~searchAllProjects.
                Dim params() As String = iParams.Split("~")
                If params.Length >= 2 Then
                  Dim searchText As String = u.OverrideBlank(params(0))
                  Dim searchAllProjects As Boolean = u.OverrideBlank(params(1), False, "")
                  ' The current item's path, minus its subfolder prefix, scopes the search when
                  ' all projects are not requested. A Nothing item cannot reach here because of
                  ' the check at 25.
                  Dim arr As Array = search(searchText, searchAllProjects, Common.removeSubFolderPath(Me.DORLEMEX, item.Path, "/"))
                  Dim rtnString As String = ""
                  For i As Integer = 0 To arr.Length - 1
                    If rtnString.Length > 0 Then
                      rtnString = rtnString & "*"
                    End If
                    ' Each hit becomes path|fileName|ticks|size, with hits joined by "*".
                    ' dateModified may be missing from a result when the date could not be read in
                    ' search.
                    rtnString = rtnString & u.OverrideBlank(arr(i)("path")) & "|" & _
                                u.OverrideBlank(arr(i)("fileName")) & "|" & _
                                u.OverrideBlank(arr(i)("dateModified"), CType(0, Long), "").ToString() & "|" & _
                                u.OverrideBlank(arr(i)("fileSize"), CType(0, Long), "").ToString()
                  Next
                  Me.writeMessage("Search rtnString: " + rtnString, LogLevel.Debug)
                  Dim rtnBytes As Byte()
                  rtnBytes = u.ByteString("SearchList=" & rtnString & ":")
                  response.StatusCode = 500
                  ' The extra 12 is "SearchList=" (11 characters) plus the colon.
                  response.OutputStream.Write(rtnBytes, 0, rtnString.Length + 12)
                End If
              End If
          End Select
        Next
      Catch ex As Exception
        Me.writeMessage("ProppatchHandler error: " + ex.Message, LogLevel.Debug)
        process = True
      End Try
    End If
    MyBase.ProcessRequest(request, response, item)
  End Sub


  ''' <summary>
  ''' Builds an Indexing Service query against the configured catalog and returns one ASObject per
  ''' hit, or an empty array on any failure.
  ''' </summary>
  Private Function search(ByVal searchText As String, ByVal searchAllProjects As Boolean, ByVal projectFolderPath As String) As Array
    Dim sqlString As String = "SELECT Path, FileName, Write, Size FROM "
    Dim indexingServer As String = u.GetAppSetting("IndexingServer")
    If indexingServer.Length > 0 Then
      ' A configured server name becomes a prefix on the catalog. With IndexingServer "srv" and no
      ' catalog setting, the source becomes "srv.CMDAFILES..", and with no server it is
      ' "CMDAFILES..".
      indexingServer &= "."
    End If
    Dim indexingCatalog As String = u.GetAppSetting("IndexingCatalog")
    If indexingCatalog.Length = 0 Then
      indexingCatalog = "CMDAFILES"
    End If
    sqlString &= indexingServer & indexingCatalog & ".."
    Dim indexingPath As String = u.EndsWith(u.GetAppSetting("IndexingPath"), "\")
    If u.OverrideBlank(u.GetAppSetting("UseCompanyKey"), False, "") Then
      ' When UseCompanyKey is set, each company is searched only under its own key subfolder of
      ' the index path.
      indexingPath &= u.EndsWith(Me.DORLEMEX.companyKey.ToString(), "\")
    End If
    If searchAllProjects Then
      ' All-projects mode searches both the active folder and the archive folder below the index
      ' path. Otherwise the search covers only the given project folder, with forward slashes
      ' turned into backslashes.
      sqlString &= "SCOPE('DEEP TRAVERSAL OF """ + indexingPath + Common.ACTIVE_FOLDER + """', 'DEEP TRAVERSAL OF """ + indexingPath + "archive""')"
    Else
      sqlString &= "SCOPE('DEEP TRAVERSAL OF """ + indexingPath + u.DBSafe(projectFolderPath.Replace("/", "\")) + """')"
    End If
    ' A row matches on free-text content, on a file name containing the text, or on a word that
    ' starts with the text through the "*" prefix term. The text is run through u.DBSafe before
    ' going into each of the three clauses.
    sqlString &= " WHERE (FREETEXT('" + u.DBSafe(searchText) + "')" + _
      " OR FileName LIKE '%" + u.DBSafe(searchText) + "%'" + _
      " OR CONTAINS('""" + u.DBSafe(searchText) + "*""')" + _
      ")"
    Me.writeMessage("Search SQL Query: " + sqlString, LogLevel.Debug)
    Try
      ' Without the Indexing Service (or OleDb) the connection fails and the search answers an empty list.
      Dim sqlCon As New OleDbConnection("Provider=MSIDXS.1")
      Dim sqlCmd As New OleDbCommand(sqlString, sqlCon)
      sqlCon.Open()
      Dim sqlDR As OleDbDataReader = sqlCmd.ExecuteReader()
      Dim resultList As New ArrayList()
      While sqlDR.Read()
        If sqlDR.FieldCount >= 2 Then
          Dim result As New ASObject()

          ' Paths are lowercased and the lowercased index root is removed, so returned paths are
          ' relative to the index root.
          result("path") = u.OverrideBlank(sqlDR(0)).ToLower().Replace(indexingPath.ToLower(), "")
          result("fileName") = u.OverrideBlank(sqlDR(1))
          Try
            ' A non-date Write value throws on the cast and is skipped, leaving dateModified unset
            ' for that row.
            result("dateModified") = CType(sqlDR(2), DateTime).Ticks()
          Catch ex As Exception
          End Try
          ' Only FieldCount of at least 2 is checked before reading column 3. With the four-column
          ' SELECT above this always holds, and an exception here drops every row and returns an
          ' empty array.
          result("fileSize") = sqlDR(3)
          resultList.Add(result)
        End If
      End While
      Me.writeMessage("Search result count: " & resultList.Count, LogLevel.Debug)
      Return resultList.ToArray()
    Catch ex As Exception
      Me.writeMessage("Error in search: " + ex.Message, LogLevel.Debug)
    End Try
    Return (New ArrayList()).ToArray()
  End Function


  ''' <summary>
  ''' Copys the file to the review folder and creates a file string to pass back to the client. Then, if a pdf, creates image(s)
  ''' </summary>
  ''' <param name="reviewPath">The path to be used in the file string.</param>
  ''' <param name="sourceFilePath">The path to use to create review files from.</param>
  ''' <param name="isURL">Flag to determine whether the source file is a local one or a url to a remote file. Setting this to false will execute the rest of the method unnecessarily.</param>
  Private Function createReviewFiles(ByVal reviewPath As String, ByVal sourceFilePath As String, ByVal isURL As Boolean) As String
    Try
      'rest this flag in case we're being called subsequent to an earlier call to this method
      reviewErrors = False
      Me.writeMessage("Calling Directory.GetFiles on " + reviewPath, LogLevel.Debug)
      ' Only files are counted, not subfolders such as "source", so numbering continues after the
      ' existing review files. With four files present the next output is 5.
      Dim files() As String = IO.Directory.GetFiles(reviewPath)
      Me.writeMessage("File count = " & files.Length, LogLevel.Debug)
      Dim nextFileNumber As Integer = files.Length + 1
      Dim fileCount As Integer = 0

      '---website
      If isURL Then
        ' URL mode reports "png" files using convertWebsite's count, so a failed capture gives the
        ' string "]] FileCount=-1}}".
        fileCount = convertWebsite(reviewPath, sourceFilePath, nextFileNumber)
        Return createFileString(fileCount, "png")
      End If
      Me.writeMessage("Source file is not a URL", LogLevel.Debug)


      '---source file path does not contain a url, maybe its a local file
      Dim periodx As Integer = sourceFilePath.LastIndexOf(".")
      ' A path with no period, or one ending in a period, skips both branches and returns "".
      If periodx >= 0 And (periodx + 1) < sourceFilePath.Length Then
        Dim extension As String = sourceFilePath.Substring(periodx + 1)
        Me.writeMessage("Source file extension: " + extension, LogLevel.Debug)
        Select Case extension.ToUpper()
          Case "PDF"
            Me.writeMessage("About to convert PDF. ReviewPath = " + reviewPath + ". SourceFilePath = " + sourceFilePath + ". NextFileNumber = " & nextFileNumber, LogLevel.Debug)
            ' convertPDF returns -1 on failure and sets reviewErrors, so the reply is "]]
            ' FileCount=-1}}" with the "ReviewErrors||" prefix added by the caller.
            fileCount = convertPDF(reviewPath, sourceFilePath, nextFileNumber)
            Me.writeMessage("Convert PDF complete. PageCount = " + fileCount.ToString(), LogLevel.Debug)
            Return createFileString(fileCount, "png")

          Case Else
            Try
              Me.writeMessage("Starting file copy. SourcePath = " + sourceFilePath + " Dest = " + u.EndsWith(reviewPath, "\") & nextFileNumber & "." & extension, LogLevel.Debug)
              ' Without an overwrite flag, Copy throws if the numbered target already exists. That
              ' error is caught, reviewErrors is set, and the string below still reports one file.
              IO.File.Copy(sourceFilePath, u.EndsWith(reviewPath, "\") & nextFileNumber & "." & extension)
              Me.writeMessage("File copy complete.", LogLevel.Debug)
            Catch ex As Exception
              reviewErrors = True
              Me.writeMessage(ex.Message, LogLevel.Debug)
            End Try
            Return createFileString(1, extension.ToLower())
        End Select
      End If
    Catch ex As Exception
      Me.writeMessage("Error creating review files: " + ex.Message, LogLevel.Debug)
    End Try
    Return ""
  End Function

  ''' <summary>
  ''' Repeats fileType once per file, joined by "|", then adds the count marker. For example,
  ''' createFileString(3, "png") gives "png|png|png]] FileCount=3}}". A count of 0 or -1 leaves only
  ''' the marker.
  ''' </summary>
  Private Function createFileString(ByVal fileCount As Integer, ByVal fileType As String) As String
    Dim fileString As String = ""
    For x As Integer = 1 To fileCount
      '---this value is in a known position and is read by the class
      If fileString.Length > 0 Then
        fileString = fileString + "|" + fileType
      Else
        fileString = fileString + fileType
      End If
    Next
    '---this value is used in a regex and is not read by the class
    fileString = fileString + "]] FileCount=" + fileCount.ToString() + "}}"
    Return fileString
  End Function

  ''' <summary>
  ''' Renders each PDF page to a numbered PNG, starting at nextFileNumber, and returns the number of
  ''' pages written, or -1 if anything throws. Pages 5, 6 and 7 become 5.png, 6.png and 7.png, and
  ''' the method returns 3.
  ''' </summary>
  Private Function convertPDF(ByVal reviewPath As String, ByVal sourceFilePath As String, ByVal nextFileNumber As Integer) As Integer
    Dim rtnInt As Integer = -1
    Dim pdfConverter As Aspose.Pdf.Facades.PdfConverter = Nothing

    Try
      Dim licenseList As New Aspose.Pdf.License()
      ' The license is applied before the converter is created and bound, so conversion runs under
      ' it.
      licenseList.SetLicense("Aspose.Pdf.lic")
      pdfConverter = New Aspose.Pdf.Facades.PdfConverter
      pdfConverter.BindPdf(sourceFilePath)
      pdfConverter.DoConvert()
      Dim x As Integer = nextFileNumber
      While pdfConverter.HasNextImage()
        pdfConverter.GetNextImage(u.EndsWith(reviewPath, "\") + x.ToString() + ".png", ImageFormat.Png)
        x += 1
      End While
      ' On an exception rtnInt stays -1 even if some pages were already saved. Those PNGs remain
      ' in the review folder and will shift the numbering of later calls.
      rtnInt = x - nextFileNumber
    Catch ex As Exception
      Me.writeMessage("Error converting PDF: " + ex.Message, LogLevel.Debug)
      reviewErrors = True
    Finally
      ' Closing in Finally releases the bound PDF whether or not conversion succeeded, so the
      ' copied source file is not left held open.
      If pdfConverter IsNot Nothing Then
        pdfConverter.Close()
      End If
      pdfConverter = Nothing
    End Try

    Return rtnInt
  End Function

  ''' <summary>
  ''' Re-saves a single image file as nextFileNumber.png and returns 1, or -1 if loading or saving
  ''' fails. Errors are swallowed without setting reviewErrors.
  ''' </summary>
  Private Function convertImage(ByVal reviewPath As String, ByVal sourceFilePath As String, ByVal nextFileNumber As Integer) As Integer
    Dim rtnInt As Integer = -1
    Dim img As Image = Nothing
    Try
      img = Image.FromFile(sourceFilePath)
      img.Save(u.EndsWith(reviewPath, "\") & nextFileNumber.ToString() & ".png", ImageFormat.Png)
      rtnInt = 1
    Catch ex As Exception
    Finally
      If img IsNot Nothing Then
        img.Dispose()
      End If
      img = Nothing
    End Try
    Return rtnInt
  End Function

  Private Function convertWebsite(ByVal reviewPath As String, ByVal url As String, ByVal nextFileNumber As Integer) As Integer
    Dim rtnInt As Integer = -1
    Dim targetUri As Uri = Nothing
    ' Only absolute http or https addresses are captured. Anything else, including an empty value,
    ' is logged and returns -1 without calling the capture service.
    If Not Uri.TryCreate(u.OverrideBlank(url), UriKind.Absolute, targetUri) OrElse _
       (targetUri.Scheme <> Uri.UriSchemeHttp AndAlso targetUri.Scheme <> Uri.UriSchemeHttps) Then
      Me.writeMessage("Website address is not an http or https URL: " & url, LogLevel.Debug)
      Return rtnInt
    End If
    Try
      Dim service As New WebsitesScreenshot.WebsitesScreenshot("YOUR_WEBSITESSCREENSHOT_LICENSE_KEY")
      With service
        Dim result = .CaptureWebpage(targetUri.AbsoluteUri)
        ' Only a Captured result writes nextFileNumber.png and returns 1. Any other result is
        ' logged as its numeric code and the method returns -1.
        If result = WebsitesScreenshot.WebsitesScreenshot.Result.Captured Then
          .SaveImage(u.EndsWith(reviewPath, "\") & nextFileNumber.ToString() & ".png")
          rtnInt = 1
        Else
          Me.writeMessage("Result not Captured: " & CInt(result), LogLevel.Debug)
        End If
      End With
      ' Dispose runs only on the success path. An exception thrown inside the With block jumps to
      ' the Catch before this line.
      service.Dispose()
    Catch ex As Exception
      Me.writeMessage("Error in convertWebsite: " + ex.Message, LogLevel.Debug)
    End Try

    Return rtnInt
  End Function

End Class
