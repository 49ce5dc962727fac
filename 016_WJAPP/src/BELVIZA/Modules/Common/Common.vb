' Handles remote requests for user avatars, client company logos, report emails, support feedback,
' read marks and password updates. Every public method first calls initRequest and returns the
' prepared response when it fails; on success it reads values from parms, checks access, and
' finishes with setResponse or response, so errors added through appendError reach the caller. The
' image methods resolve an uploaded file under the report_files folder, scale it into a thumbnail
' in LogosFolder, and for company logos record the new name in tCompany.CustomLogo. The email
' methods attach files and then write log events.
Imports System.Drawing
Imports System.Web
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Common
	Partial Public Class Common
        Inherits RemoteObjectHandler

#Region "System"

#Region "User Avatar"

        ''' <summary>
        ''' Builds a thumbnail for a user or company from a file the client has already uploaded
        ''' under report_files, replacing any older thumbnail with the same name.
        ''' </summary>
        Public Function makeAvatar(ByVal request As ASObject) As ASObject

            ' The second and third arguments are the same as in every other method here, so all
            ' these requests share one initRequest setup.
            If initRequest(request, True, False) Then
                ' 12.02.2020 as we have uncovered a form of directory traversal
                ' let's validate
                Dim path As String = CStr(parms("path"))
                ' Defaults to "User" when blank; the value becomes part of the output file name,
                ' so only the two values accepted below can ever reach it.
                Dim type As String = OverrideBlank(parms("type"), "User")
                Dim fileName As String = OverrideBlank(parms("fileName"))
                Dim uploadPath As String = HttpContext.Current.Server.MapPath("~/report_files")
                Dim resourcePath As String = LogosFolder()

                ' Falls back to the caller's own key when the client sends none; the local shadows
                ' the field, so Me.userKey is used below to tell the caller apart from the target.
                Dim userKey As Long = OverrideBlank(parms("userKey"), Me.userKey, "")

                ' Any other value is refused outright, so the type can only ever produce file
                ' names like "avatarUser42.jpg" or "company42.jpg".
                If type <> "User" AndAlso type <> "Company" Then
                    Return setResponseAccessDenied()
                End If

                ' For a company the key is a company key and editing account info must be allowed;
                ' for a user, changing one's own avatar needs no check, while changing another
                ' user's needs adminemployee rights.
                If type = "Company" AndAlso checkAccess("tCompany", userKey, "cm_editacctinfo", True, False, False, "") = False Then Return setResponseAccessDenied()
                If type = "User" AndAlso userKey <> Me.userKey AndAlso checkAccess("tUser", userKey, "adminemployee", True, False, False, "") = False Then Return setResponseAccessDenied()

                ' 12.02.2020 also traversing out of the root upload file structure means an attacker has found a way to break out of the application-level assets directory and is possibly trying to do a weird filename payload
                Dim uploadPathSafe As String = ResolveUnderRoot(uploadPath, OverrideBlank(path))
                ' The resolved folder must be strictly longer than the root after trailing
                ' backslashes are trimmed, so the root itself is refused and any empty result from
                ' ResolveUnderRoot fails too, since length 0 is never greater. A blank file name
                ' also gives "-3".
                If uploadPathSafe.TrimEnd("\"c).Length <= IO.Path.GetFullPath(uploadPath).TrimEnd("\"c).Length OrElse fileName.Length = 0 Then
                    appendError("-3", "row", "", "")
                    Return setResponse()
                End If

                ' Only the last segment of the client's name is kept, for example "..\x\logo.png"
                ' becomes "logo.png" inside the checked folder.
                Dim fileFullPath As String = EndsWith(uploadPathSafe, "\") & New IO.FileInfo(fileName).Name ' prevents directory and file traversal

                ' storing images on filesystem instead of in database (for scalability)
                Try
                    ' load image
                    If IO.File.Exists(fileFullPath) Then
                        ' The source image stays open until the thumbnail is saved, because
                        ' DrawImage reads from it.
                        Using originalImage As New Bitmap(fileFullPath)

                        ' Company logos start from the source size and are clamped below; user
                        ' avatars are always forced to 50 by 50 whatever the source's aspect
                        ' ratio.
                        Dim thumbnailWidth As Integer = IIf(type = "Company", originalImage.Width, 50)
                        Dim thumbnailHeight As Integer = IIf(type = "Company", originalImage.Height, 50)

                        ' limit thumbnail dimensions (225, 170)
                        If type = "Company" Then
                            ' The output name depends only on the type and key and never on the
                            ' uploaded name, so each company or user has exactly one thumbnail
                            ' file.
                            fileName = type.ToLower & userKey.ToString & ".jpg"

                            ' The ratio is taken before any clamping, so both clamps keep the
                            ' original proportions.
                            Dim ratio As Double = thumbnailWidth / thumbnailHeight

                            ' Worked example for 900x600: the ratio is 1.5, so the width becomes
                            ' 225 and the height 225 / 1.5 = 150. Because 150 is at most 170, the
                            ' second clamp does nothing and the result is 225x150.
                            If thumbnailWidth > 225 Then
                                thumbnailWidth = 225
                                thumbnailHeight = thumbnailWidth / ratio
                            End If
                            ' Worked example for 300x600: the ratio is 0.5. The first clamp gives
                            ' 225x450, then this one gives height 170 and width 85, so 85x170. The
                            ' Double results are rounded when stored into the Integer variables.
                            If thumbnailHeight > 170 Then
                                thumbnailHeight = 170
                                thumbnailWidth = thumbnailHeight * ratio
                            End If
                        Else
                            ' User avatars always get a ".jpg" name, which matches the JPEG format
                            ' used in the save below.
                            fileName = "avatar" & type & userKey.ToString & ".jpg"
                        End If

                        ' create thumbnail
                        Using thumb As New Bitmap(thumbnailWidth, thumbnailHeight)
                        ' The Graphics object is disposed before the thumbnail is saved, so all
                        ' drawing has finished by the time the bitmap is written.
                        Using g As Graphics = Graphics.FromImage(thumb)
                        ' The target rectangle is one pixel larger than the bitmap on each axis,
                        ' so the scaled image reaches the right and bottom edges of the thumbnail.
                        g.DrawImage(originalImage, 0, 0, thumb.Width + 1, thumb.Height + 1)
                        End Using

                        ' The old file with the same name is removed first so the save that
                        ' follows writes a fresh file at that path.
                        If IO.File.Exists(EndsWith(resourcePath, "\") & fileName) Then
                            IO.File.Delete(EndsWith(resourcePath, "\") & fileName)
                        End If

                        'save thumbnail
                        thumb.Save(EndsWith(resourcePath, "\") & fileName, Imaging.ImageFormat.Jpeg)

                        ' clean
                        originalImage.Dispose()
                        thumb.Dispose()
                        End Using
                        End Using

                        ' Only company logos are recorded in the database; a user avatar exists
                        ' only as its file in LogosFolder.
                        If type = "Company" Then
                            db.RemoveParameters(False)
                            db.AddParameter("@CustomLogo", fileName, 0, 0)
                            db.AddParameter("@ClientKey", userKey, 0, 0)
                            db.AddParameter("@CompanyKey", companyKey, 0, 0)
                            ' The OwnerCompanyKey filter limits the update to companies owned by
                            ' the caller's company; for any other key no row changes and no error
                            ' is raised.
                            db.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET CustomLogo = @CustomLogo WHERE CompanyKey = @ClientKey AND OwnerCompanyKey = @CompanyKey", True)
                        End If
                    End If
                Catch ex As Exception
                    ' Any failure, such as a file that is not a readable image or a denied write,
                    ' is reported only as "-2", and the exception details are dropped.
                    appendError("-2", "row", "", "")
                End Try

                ' When the uploaded file does not exist, nothing is written and the response
                ' carries no error.
                Return setResponse()
            Else
                Return response
            End If

        End Function

        ''' <summary>
        ''' Deletes a user's avatar thumbnail, using the same "avatar" + type + key + ".jpg" name
        ''' that makeAvatar writes for users.
        ''' </summary>
        Public Function removeAvatar(ByVal request As ASObject) As ASObject

            If initRequest(request, True, False) Then
                Dim resourcePath As String = LogosFolder()
                ' The type defaults to "User", and the check below refuses every other value, so
                ' company logos can only be removed through removeClientLogo.
                Dim type As String = OverrideBlank(parms("type"), "User")
                Dim userKey As Long = OverrideBlank(parms("userKey"), Me.userKey, "")

                If type <> "User" Then
                    Return setResponseAccessDenied()
                End If
                ' As in makeAvatar, removing one's own avatar needs no check, while removing
                ' someone else's needs adminemployee rights on that user.
                If userKey <> Me.userKey AndAlso checkAccess("tUser", userKey, "adminemployee", True, False, False, "") = False Then Return setResponseAccessDenied()

                ' storing images on filesystem instead of in database (for scalability)
                Try
                    ' delete avatar
                    If IO.File.Exists(EndsWith(resourcePath, "\") & "avatar" & type & userKey & ".jpg") Then
                        ' An avatar file that is already missing is not an error; only a failed
                        ' delete reports "-5".
                        IO.File.Delete(EndsWith(resourcePath, "\") & "avatar" & type & userKey & ".jpg")
                    End If
                Catch ex As Exception
                    appendError("-5", "row", "", "")
                End Try

                Return setResponse()
            Else
                Return response
            End If

        End Function

#End Region

#Region "Company Logo"

        ''' <summary>
        ''' Builds a company logo thumbnail that keeps the uploaded image's format, saves it in
        ''' LogosFolder and records its file name on the client company row.
        ''' </summary>
        Public Function makeClientLogo(ByVal request As ASObject) As ASObject

            If initRequest(request, True, False) Then
                ' 04.11.2022 as we have uncovered a form of directory traversal
                ' let's validate
                Dim path As String = CStr(parms("path"))
                Dim fileName As String = OverrideBlank(parms("fileName"))
                Dim uploadPath As String = HttpContext.Current.Server.MapPath("~/report_files")
                Dim resourcePath As String = LogosFolder()
                ' A missing clientKey becomes 0, and the check below refuses 0 and negative keys
                ' before checkAccess is called.
                Dim clientKey As Long = OverrideBlank(parms("clientKey"), CLng(0), "")

                If clientKey <= 0 OrElse checkAccess("tCompany", clientKey, "cm_editacctinfo", True, False, False, "") = False Then Return setResponseAccessDenied()

                ' 04.11.2022 also traversing out of the root upload file structure means an attacker has found a way to break out of the application-level assets directory and is possibly trying to do a weird filename payload
                Dim uploadPathSafe As String = ResolveUnderRoot(uploadPath, OverrideBlank(path))
                ' This applies the same strict length rule as makeAvatar: a folder that resolves
                ' to the root itself, an empty resolution, or a blank file name all return "-3".
                If uploadPathSafe.TrimEnd("\"c).Length <= IO.Path.GetFullPath(uploadPath).TrimEnd("\"c).Length OrElse fileName.Length = 0 Then
                    appendError("-3", "row", "", "")
                    Return setResponse()
                End If

                Dim fileFullPath As String = EndsWith(uploadPathSafe, "\") & New IO.FileInfo(fileName).Name ' prevents directory and file traversal

                ' storing images on filesystem instead of in database (for scalability)
                Try
                    ' load image
                    If IO.File.Exists(fileFullPath) Then
                        ' Extension includes the dot and keeps the client's case, for example
                        ' ".PNG" stays ".PNG".
                        Dim type As String = New IO.FileInfo(fileName).Extension

                        Dim imgFormat As Imaging.ImageFormat

                        ' The extension is matched without regard to case, and it both chooses the
                        ' save format and becomes part of the stored name.
                        Select Case type.ToLower()
                            Case ".jpg", ".jpeg"
                                imgFormat = Imaging.ImageFormat.Jpeg
                            Case ".bmp"
                                imgFormat = Imaging.ImageFormat.Bmp
                            Case ".gif"
                                imgFormat = Imaging.ImageFormat.Gif
                            Case ".tif", ".tiff"
                                imgFormat = Imaging.ImageFormat.Tiff
                            Case ".png"
                                imgFormat = Imaging.ImageFormat.Png
                            Case Else
                                ' An unsupported extension returns "-4" before the file is opened,
                                ' so no image is decoded for it.
                                appendError("-4", "row", "", "")
                                Return setResponse()
                        End Select

                        Using originalImage As New Bitmap(fileFullPath)

                        Dim originalWidth As Integer = originalImage.Width
                        Dim originalHeight As Integer = originalImage.Height

                        Dim thumbnailWidth As Integer = originalWidth
                        Dim thumbnailHeight As Integer = originalHeight

                        ' The name keeps the extension as sent, so uploading "Logo.PNG" for client
                        ' 7 produces "company7.PNG" and saves it as PNG.
                        fileName = "company" & clientKey.ToString & type

                        ' limit thumbnail dimensions (225, 170)
                        Dim ratio As Double = thumbnailWidth / thumbnailHeight

                        ' This is the same clamp to 225 by 170 as in makeAvatar. For example,
                        ' 1000x200 has ratio 5, becomes 225x45, and the height clamp is then
                        ' skipped.
                        If thumbnailWidth > 225 Then
                            thumbnailWidth = 225
                            thumbnailHeight = thumbnailWidth / ratio
                        End If
                        If thumbnailHeight > 170 Then
                            thumbnailHeight = 170
                            thumbnailWidth = thumbnailHeight * ratio
                        End If

                        ' create thumbnail
                        Using thumb As New Bitmap(thumbnailWidth, thumbnailHeight)
                        Using g As Graphics = Graphics.FromImage(thumb)
                        g.DrawImage(originalImage, 0, 0, thumb.Width + 1, thumb.Height + 1)
                        End Using

                        ' Only a file with exactly this name is replaced, so an earlier logo saved
                        ' under another extension is not touched here.
                        If IO.File.Exists(EndsWith(resourcePath, "\") & fileName) Then
                            IO.File.Delete(EndsWith(resourcePath, "\") & fileName)
                        End If

                        ' 12.10.2020 keep the original image format (don't convert jpg to png as they are sometimes smaller but have comparable quality)
                        ' save thumbnail
                        thumb.Save(EndsWith(resourcePath, "\") & fileName, imgFormat)

                        ' clean
                        originalImage.Dispose()
                        thumb.Dispose()
                        End Using
                        End Using

                        ' The update runs only after the thumbnail has been saved. If anything
                        ' above throws, control goes to the Catch, the database is left unchanged,
                        ' and "-2" is reported.
                        db.RemoveParameters(False)
                        db.AddParameter("@CustomLogo", fileName, 0, 0)
                        db.AddParameter("@ClientKey", clientKey, 0, 0)
                        db.AddParameter("@CompanyKey", companyKey, 0, 0)
                        ' OwnerCompanyKey = @CompanyKey ties the change to the caller's own
                        ' company, just as the access check does.
                        db.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET CustomLogo = @CustomLogo WHERE CompanyKey = @ClientKey AND OwnerCompanyKey = @CompanyKey", True)
                    Else
                        ' Unlike makeAvatar, a missing uploaded file is reported here as "-3".
                        appendError("-3", "row", "", "")
                    End If
                Catch ex As Exception
                    appendError("-2", "row", "", "")
                End Try

                Return setResponse()
            Else
                Return response
            End If

        End Function

        ''' <summary>
        ''' Deletes the client's logo files and then clears CustomLogo on that client's row.
        ''' </summary>
        Public Function removeClientLogo(ByVal request As ASObject) As ASObject

            If initRequest(request, True, False) Then
                Dim clientKey As Long = OverrideBlank(parms("clientKey"), CLng(0), "")

                ' This uses the same key and access rule as makeClientLogo, so a blank or
                ' non-positive key is denied.
                If clientKey <= 0 OrElse checkAccess("tCompany", clientKey, "cm_editacctinfo", True, False, False, "") = False Then Return setResponseAccessDenied()

                ' storing images on filesystem instead of in database (for scalability)
                Try
                    ' delete logo files
                    DeleteLogoFiles("company" & clientKey)

                    ' The database is cleared only after DeleteLogoFiles returns; if that call
                    ' throws, the column keeps its old value and "-5" is reported.
                    db.RemoveParameters(False)
                    db.AddParameter("@ClientKey", clientKey, 0, 0)
                    db.AddParameter("@CompanyKey", companyKey, 0, 0)
                    db.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET CustomLogo = NULL WHERE CompanyKey = @ClientKey AND OwnerCompanyKey = @CompanyKey", True)
                Catch ex As Exception
                    appendError("-5", "row", "", "")
                End Try

                Return setResponse()
            Else
                Return response
            End If

        End Function

        ''' <summary>
        ''' Emails a report file that belongs to the caller, and for invoice or estimate reports
        ''' logs one event for each record listed in sourceData.
        ''' </summary>
        Public Function sendEmail(ByVal request As ASObject) As ASObject

            If initRequest(request, True, False) Then
                Dim email As ASObject = parms("email")
                Dim fileName As String = parms("fileName")
                Dim reportName As String = OverrideBlank(parms("reportName"))
                Dim projectKey As Long = 0
                Dim invoiceKey As Long = 0
                Dim invoiceNumber As String = ""
                Dim estimateNumber As String = ""

                Dim toEmail As String = Trim(OverrideBlank(email("To")))
                Dim ccEmail As String = Trim(OverrideBlank(email("CC")))
                Dim bccEmail As String = Trim(OverrideBlank(email("BCC")))
                Dim subject As String = Trim(OverrideBlank(email("Subject")))
                Dim body As String = Trim(OverrideBlank(email("Message")))

                ' An empty result means the name could not be resolved to one of the caller's
                ' report files, and the request stops with "-6" before any address is checked.
                Dim filePath As String = resolveOwnReportFile(fileName)

                If filePath.Length = 0 Then
                    appendError("-6", "row", "", "")
                    Return setResponse()
                Else
                    Dim extraFields As New ASObject

                    ' Errors already recorded earlier in the request, or the address check below,
                    ' stop the send, and the response then carries those errors.
                    If Not errorsExist Then
                        ' Only the To list is validated; the CC and BCC values are passed to the
                        ' message as given.
                        ValidateMultipleEMail(toEmail, "|0|The email address specified is not valid|")

                        If ErrorCount = 0 Then
                            ' EmailV2 is built with the caller's company and user keys, and the
                            ' message body is passed to it through extraFields.
                            Dim e As New EmailV2(companyKey, userKey)
                            Try
                                With e
                                    extraFields("body") = body

                                    ' Nothing is sent unless processEmailPage returns a positive
                                    ' value; a zero or negative result skips sending and logging
                                    ' without adding any error.
                                    If .processEmailPage(EmailV2.EmailType.GENERIC, 0, Nothing, False, extraFields) > 0 Then
                                        ' With sendIndividual off, the message goes out as one
                                        ' mail to all of its recipients.
                                        .sendIndividual = False

                                        .addTo(toEmail, "")
                                        .addCc(ccEmail, "")
                                        .addBcc(bccEmail, "")
                                        .subject = subject
                                        ' The sender address and display name fall back to the
                                        ' caller's own when the client leaves them blank.
                                        .from = OverrideBlank(email("FromEmail"), userEmail)
                                        .fromName = OverrideBlank(email("FromEmailName"), userName)
                                        .addAttachment(filePath)
                                        .sendMail("", "", 0, "", 0, True, True)

                                        ' Log Client Invoice Email
                                        If email("reportType") = "Invoice" Then
                                            ' Each row in sourceData is logged as its own event,
                                            ' so a report covering three invoices writes three log
                                            ' entries against the same recipient list.
                                            If parms("sourceData").length > 0 Then
                                                For i As Integer = 0 To parms("sourceData").length - 1
                                                    projectKey = parms("sourceData")(i)("ProjectKey")
                                                    ' The invoice number is taken from InvoiceNumber,
                                                    ' then from Invoice_Number, and is blank when
                                                    ' neither field has a value.
                                                    If OverrideBlank(parms("sourceData")(i)("InvoiceNumber")).Length > 0 Then
                                                        invoiceNumber = parms("sourceData")(i)("InvoiceNumber").Trim
                                                    ElseIf OverrideBlank(parms("sourceData")(i)("Invoice_Number")).Length > 0 Then
                                                        invoiceNumber = parms("sourceData")(i)("Invoice_Number").Trim
                                                    Else
                                                        invoiceNumber = ""
                                                    End If

                                                    invoiceKey = parms("sourceData")(i)("InvoiceKey")

                                                    LogEvent(userKey, "Client Invoice", invoiceKey, "Email Sent", projectKey, "Invoice " & invoiceNumber & " was emailed by " & userName & " to " & toEmail, "", "", 0)
                                                Next
                                            End If
                                        End If

                                        ' For estimates only the first sourceData row is logged,
                                        ' and its EstimateKey is stored in the same variable that
                                        ' invoice rows use.
                                        If email("reportType") = "Estimate" Then
                                            If parms("sourceData").length > 0 Then
                                                invoiceKey = parms("sourceData")(0)("EstimateKey")
                                                projectKey = parms("sourceData")(0)("ProjectKey")
                                                estimateNumber = parms("sourceData")(0)("EstimateFullName")

                                                LogEvent(userKey, "Estimate", invoiceKey, "Email Sent", projectKey, "Estimate " & estimateNumber & " was emailed by " & userName & " to " & toEmail, "", "", 0)
                                            End If
                                        End If
                                    End If
                                End With
                            Catch ex As Exception
                                ' The raw exception message is returned as the error text, unlike
                                ' the numeric codes used elsewhere in this class.
                                appendError(ex.Message, "row", "", "")
                            End Try
                        End If
                    End If

                    Return setResponse()
                End If
            Else
                Return response
            End If

        End Function

#End Region

#Region "Help"

        ''' <summary>
        ''' Sends a support request email that contains the caller's details and comments, with
        ''' optional file attachments.
        ''' </summary>
        Public Function feedback(ByVal request As ASObject) As ASObject


            If initRequest(request, True, False) Then
                Try
                    ' Everything from here to the send is inside one Try, so a missing user row or
                    ' a missing Files list shows up only as "-4".
                    Dim s As New SMTP(companyKey)

                    Dim queryRow As DataRow = GetUserRow(userKey)

                    Dim fullName As String = OverrideBlank(queryRow("FirstName")) & " " & OverrideBlank(queryRow("LastName"))

                    Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), CLng(0), "")

                    ' A null Files value makes files.Length throw below, which is caught and
                    ' reported as "-4".
                    Dim files As Array = parms("Files")

                    Dim projectName As String = ""

                    If projectKey > 0 Then
                        projectName = GetProjectName(projectKey)
                    End If

                    ' used to email error messages as well.
                    Dim body As String = "<html><body>" & "<div>" & "company: " & GetCompanyName(companyKey) & "</div>" & "<div>" & "user: " & GetUserName(userKey) & "</div>" & "<div>" & "email: " & queryRow("Email") & "</div>" & "<div>" & "phone: " & queryRow("Phone1") & "</div>" & "<br/>" & "<p>" & parms("comments") & "</p>" & "</body></html>"

                    With s
                        ' The InstallLocation setting, compared without case, picks the
                        ' recipients: the qa and development installs go to test addresses, and
                        ' every other value goes to support.
                        If GetAppSetting("InstallLocation").ToLower() = "qa" Then
                            .AddMultipleTo("qa.tester@staff.example,dev.tester@staff.example")
                        ElseIf GetAppSetting("InstallLocation").ToLower() = "development" Then
                            .AddMultipleTo("dev.tester@staff.example")
                        Else
                            .AddMultipleTo("support@helpdesk.example")
                        End If

                        .Subject = "Evrebex Support Request " & projectName
                        .SetHTMLBody(body)
                        ' A blank user email falls back to a fixed system sender, so the message
                        ' always has a From address.
                        .From = OverrideBlank(queryRow("Email"), "system@helpdesk.example")
                        .FromName = OverrideBlank(queryRow("FirstName")) & " " & OverrideBlank(queryRow("LastName"))

                        If files.Length > 0 Then
                            Dim imagePath As String

                            ' The shared CommonFilePath folder is used only when it is set and
                            ' SaveReportsLocal is 0; otherwise attachments come from the local
                            ' report_files folder.
                            If Len(GetAppSetting("CommonFilePath")) > 0 AndAlso OverrideBlank(GetAppSetting("SaveReportsLocal"), CLng(0), "") = 0 Then
                                imagePath = EndsWith(GetAppSetting("CommonFilePath"), "\") & "report_files"
                            Else
                                imagePath = MapPath("~/report_files")
                            End If

                            For Each path As ASObject In files
                                Dim filePath As String = OverrideBlank(path("Path"))

                                If filePath.Length > 0 Then
                                    ' A backslash is appended so that the folder and the file name
                                    ' join correctly, for example "sub" and "a.png" become
                                    ' "sub\a.png".
                                    filePath = EndsWith(filePath, "\")
                                End If

                                Dim realPath As String = ResolveUnderRoot(imagePath, filePath & OverrideBlank(path("FileName")))

                                ' Entries that resolve to an empty path are skipped quietly, so
                                ' the mail still goes out with the remaining attachments.
                                If realPath.Length > 0 Then
                                    .AddAttachment(realPath)
                                End If
                            Next
                        End If

                        .SendMail("", "", 0, False, 0, True, True)
                    End With
                Catch ex As Exception
                    appendError("-4", "row", "", "")
                End Try

                Return setResponse()
            Else
                Return response
            End If

        End Function

#End Region

#End Region

#Region "Other"

#Region "Read Mark"
        ''' <summary>
        ''' Mark records as read in tTimestampRead table
        ''' </summary>
        ''' <param name="request">Array of data to mark as read</param>
        Public Function markEverythingRead(ByVal request As ASObject) As ASObject
            ' This method has no Try, so a failure in the stored procedure is not turned into an
            ' error code here.
            If Not initRequest(request, True, False) Then Return response

            db.RemoveParameters(False)
            db.AddParameter("@UserKey", userKey, 0, 0)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)

            ' sptReadMarkAllRead receives only the user and company keys, so the request
            ' parameters do not affect which records are marked.
            db.ExecNonQuery("sptReadMarkAllRead")

            Return setResponse()
        End Function
#End Region

        ''' <summary>
        ''' Routes a user update either to updateBrainUser or to updateUser, depending on the
        ''' AdminSite setting.
        ''' </summary>
        Public Function update(ByVal request As ASObject) As ASObject

            If initRequest(request, True, False) Then
                ' needed for 2 user setups (admin and client)
                If GetAppSetting("AdminSite") = "1" Then
                    ' Whatever the helper returns is ignored; its errors reach the client only
                    ' because they are added to the shared response.
                    Me.updateBrainUser(parms("user"))
                Else
                    Me.updateUser(parms("user"))
                End If

                ' Both branches return response instead of setResponse, so this method returns
                ' whatever response the helper has filled.
                Return response
            Else
                Return response
            End If

        End Function

        ' ************************************************************************************************
        ' updateBrainUser
        '
        ' Purpose:  	This function is used to update the password for a user in brain.
        '
        ' Date:		12/20/2010
        ' ************************************************************************************************
        ' copied and modified updateUser in contacts.
        Private Function updateBrainUser(ByVal user As Object)
            ' Receives the error text from ValidatePasswordFormat when the new password is
            ' rejected.
            Dim msg As String = ""
            ' Both a null and an empty NewPassword become "", so either one means no change.
            Dim newPassword As String = OverrideBlank(user("NewPassword"), "")

            ' Need to skip the update request if the NewPassword isn't set...
            '  ( newPassword = Nothing ) is True when "null" is sent back by client
            '  ( newPassword = "" ) is True when the value is empty as a string
            If (newPassword = "") Then Return response

            ' A negative result rejects the password, sends msg back as the error, and leaves the
            ' stored password untouched.
            If f.ValidatePasswordFormat(newPassword, user("UserID").ToString().Trim(), userKey, msg) < 0 Then
                appendError(msg, "row", "", "")
                Return response
            End If

            db.RemoveParameters(False)

            db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
            ' The new password is passed through Encrypt before it reaches the procedure, so the
            ' plain value is never sent as a parameter.
            db.AddParameter("@NewPassword", SqlDbType.VarChar, 500, Encrypt(newPassword, True, False, False), 0, 0)

            db.ExecNonQuery("sptUserUpdatePassword")

            ' A negative return value from sptUserUpdatePassword is reported with a generic
            ' message, while any other value counts as success.
            If db.ReturnValue < 0 Then
                appendError("The password update failed", "row", "", "")
            End If

            Return response
        End Function

#End Region

	End Class
End Namespace
