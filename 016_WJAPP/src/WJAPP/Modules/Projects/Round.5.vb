' Server-side request handlers for review rounds: copying and deleting approval steps, recording
' the files attached to a round, reordering those files, and deleting a whole round. Each public
' handler starts with initRequest, reads its inputs from parms and ends with setResponse, which
' carries whatever was put into data and any codes added by appendError. All database work goes
' through the shared db object, and its parameter list is cleared with RemoveParameters before
' every stored procedure call, because parameters would otherwise carry over from the previous
' call. updateFile can also make one PDF thumbnail per request, saved either on the deliverable
' itself or as an attachment. deleteData reads the round before deleting it, so its fields stay
' available for folder cleanup and event logging.
Imports System.Data.SqlClient
Imports System.Web
Imports System.IO
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Math

Namespace WJAPP.Modules.Projects
Partial Public Class Round
    Inherits GALTEVIO.Framework.TransactionEntryBase

#Region " Methods "


    ''' <summary>
    ''' Duplicates an approval step under a new key, then copies the step's assigned users and
    ''' notify users to it, returning the new key to the client as newApprovalStepKey.
    ''' </summary>
    Public Function copyStep(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' The key from the request, with blank turned into 0, is used later to read the original
        ' step's user lists.
        Dim approvalStepKey As Integer = OverrideBlank(parms("ApprovalStepKey"), 0, "")

        'Get row to copy
        db.RemoveParameters()
        db.AddParameter("@ApprovalStepKey", parms("ApprovalStepKey"))
        ' The source step's row supplies every copied value in the insert below.
        Dim dr As DataRow = db.ExecuteDataRow("sptApprovalStepGet")

        'Insert new record
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
        ' The entity is always set to "tReviewRound", while EntityKey is taken from the source
        ' row.
        db.AddParameter("@Entity", SqlDbType.VarChar, 50, "tReviewRound")
        db.AddParameter("@EntityKey", SqlDbType.Int, 16, OverrideBlank(dr("EntityKey"), 0, ""))
        ' The subject gets a suffix so the copy can be told apart, e.g. "Legal review" becomes
        ' "Legal review - copy".
        db.AddParameter("@Subject", OverrideBlank(dr("Subject")) + " - copy")
        ' Action is reset to 0 instead of being copied from the source row.
        db.AddParameter("@Action", SqlDbType.SmallInt, 16, 0)
        db.AddParameter("@Instructions", OverrideBlank(dr("Instructions")))
        db.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, OverrideBlank(dr("EnableRouting"), 0, ""))
        db.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, OverrideBlank(dr("AllApprove"), 0, ""))
        db.AddParameter("@DaysToApprove", SqlDbType.Int, 16, OverrideBlank(dr("DaysToApprove"), 0, ""))
        db.AddParameter("@Internal", SqlDbType.Int, 16, OverrideBlank(dr("Internal"), 0, ""))
        db.AddParameter("@Pause", SqlDbType.TinyInt, 16, OverrideBlank(dr("Pause"), 0, ""))
        db.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, OverrideBlank(dr("LoginRequired"), 0, ""))
        db.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, OverrideBlank(dr("SendReminder"), 0, ""))
        db.AddParameter("@DueDate", SqlDbType.DateTime, DBValue(dr("DueDate")))
        db.AddParameter("@ReminderType", SqlDbType.TinyInt, OverrideBlank(dr("ReminderType"), 0, ""))
        db.AddParameter("@ReminderInterval", SqlDbType.Int, OverrideBlank(dr("ReminderInterval"), 0, ""))
        db.AddParameter("@TimeZoneIndex", SqlDbType.Int, OverrideBlank(dr("TimeZoneIndex"), 0, ""))
        db.AddParameter("@AlwaysContinueToNext", SqlDbType.TinyInt, 16, OverrideBlank(dr("AlwaysContinueToNext"), 0, ""))
        ' The insert procedure writes the new step's identity into this output parameter, which is
        ' read after the call.
        db.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
        db.ExecNonQuery("sptApprovalStepInsert")

        ' Only a return value of -1 is reported, as error "-1". Other negative values add no
        ' error, and processing continues either way.
        If db.ReturnValue < 0 Then
            Select Case db.ReturnValue
                Case -1 : appendError("-1", "row")
            End Select
        End If

        ' If the identity comes back blank it becomes 0, and the user copies below would then be
        ' inserted under key 0.
        Dim newApprovalStepKey As Integer = OverrideBlank(db.GetParameterValue("@oIdentity"), 0, "")

        'Get Assigned Users
        db.RemoveParameters()
        db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, approvalStepKey)
        Dim dvAssignedUsers As DataView = db.ExecuteDataView("sptApprovalStepUserGetList")

        ' Each assigned user is added to the new step with the same user key and display order,
        ' but ActiveUser is reset to 0.
        For Each drvAssignedUser As DataRowView In dvAssignedUsers
            'Insert Assigned Users
            db.RemoveParameters()
            db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, newApprovalStepKey)
            db.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(drvAssignedUser("AssignedUserKey")))
            db.AddParameter("@DisplayOrder", SqlDbType.Int, 16, DBValue(drvAssignedUser("DisplayOrder")))
            db.AddParameter("@ActiveUser", SqlDbType.Int, 16, 0)
            db.ExecNonQuery("sptApprovalStepUserInsert")

            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    ' A failed user insert is reported as "-4" and the loop goes on with the next
                    ' user.
                    Case -1 : appendError("-4", "row")
                End Select
            End If
        Next

        'Get Assigned Users notify
        db.RemoveParameters()
        db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, approvalStepKey)
        Dim dvAssignedUsersNotify As DataView = db.ExecuteDataView("sptApprovalStepNotifyUserGetList")

        ' Notify users are copied in a separate pass. Only their user key is carried over.
        For Each drvAssignedUserNotify As DataRowView In dvAssignedUsersNotify
            'Insert Assigned Users notify
            db.RemoveParameters()
            db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, newApprovalStepKey)
            db.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(drvAssignedUserNotify("AssignedUserKey")))
            db.ExecNonQuery("sptApprovalStepNotifyInsert")

            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    ' Uses the same "-4" code as the assigned-user insert, so the response does
                    ' not show which of the two copies failed.
                    Case -1 : appendError("-4", "row")
                End Select
            End If
        Next

        data("newApprovalStepKey") = newApprovalStepKey

        Return setResponse()
    End Function
    ''' <summary>
    ''' Deletes a review round step. Return value -3 is reported as "-6" and -2 as "-5". Any other
    ''' value adds no error.
    ''' </summary>
    Public Function deleteStep(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        db.RemoveParameters()
        db.AddParameter("@ApprovalStepKey", OverrideBlank(parms("ApprovalStepKey"), 0, ""))
        db.ExecNonQuery("sptReviewRoundStepDelete")

        Select Case db.ReturnValue
            Case -3 : appendError("-6", "row")
            Case -2 : appendError("-5", "row")
        End Select

        Return setResponse()
    End Function
    ''' <summary>
    ''' Records each file in parms("files") against the review round. On the way, it may create a
    ''' single thumbnail from a freshly modified PDF, depending on the user's dashboard setting and
    ''' the storage mode.
    ''' </summary>
    Public Function updateFile(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim fileName As String = ""
        Dim folderPath As String = ""
        Dim isURL As Boolean

        'Get WebDAV settings
        Dim projectRow As DataRow = f.GetProjectRow(parms("projectKey"))
        Dim officeKey As Long
        ' If the project row is not found, officeKey stays 0 when the WebDAV options are looked
        ' up.
        If projectRow IsNot Nothing Then officeKey = OverrideNull(projectRow("OfficeKey"), 0)
        Dim options As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, officeKey)
        Dim webdav As New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, parms("projectKey"), options.optionsString)
        WebDAVUtils.initWebdav(companyKey, userKey, data)

        'Get Linked file
        db.RemoveParameters()
        db.AddParameter("@AssociatedEntity", "tReviewDeliverable")
        db.AddParameter("@EntityKey", parms("reviewDeliverableKey"))
        ' These are the attachments already linked to the deliverable. On the non-Amazon path, a
        ' thumbnail is created only when this list is empty.
        Dim dt As DataTable = db.ExecuteDataTable("sptAttachmentGetEntityList")

        ' Once a thumbnail has been made, this flag is set and later files in the same request
        ' skip the thumbnail work.
        Dim bolCreatedThumbnail As Boolean = False

        For Each fileObject As ASObject In parms("files")
            folderPath = OverrideBlank(fileObject("path"))
            ' The folder path is passed through EndsWith with "/" before it is joined to the file
            ' name when the round file row is saved.
            If folderPath.Length > 0 Then folderPath = EndsWith(folderPath, "/")
            fileName = OverrideBlank(fileObject("name"))
            isURL = OverrideBlank(fileObject("isURL"), 0, "")
            If Not isURL And Not bolCreatedThumbnail Then
                ' A nonzero existingFile keeps the name exactly as given, so no safe-name
                ' conversion can rename a file that already exists.
                If OverrideBlank(parms("existingFile"), 0, "") = 0 Then 'prevent a rename
                    fileName = WebDAV.safeFileName(fileName, f.GetWebDAVServerOptions(companyKey))
                End If
                Dim appSession As New AppSession(userKey)

                appSession.getSettings(userKey, "deliverablesDash")
                ' The per-user "deliverablesDash" setting showSampleImage must equal 1 for any
                ' thumbnail to be attempted. A blank value counts as 0.
                Dim showSampleImageVal As Long = OverrideBlank(appSession.data("showSampleImage"), 0, "")

                If showSampleImageVal = 1 Then
                    '(1 Check if we should do amazon or create the image some other way
                    If options.isAmazon Then
                        Dim savedImageURL As String = ""
                        db.RemoveParameters()
                        db.AddParameter("@ReviewDeliverableKey", parms("reviewDeliverableKey"))
                        Dim drSavedImageURL As DataRow = db.ExecuteDataRow("sptReviewDeliverableGet")
                        If drSavedImageURL IsNot Nothing Then
                            ' A non-empty ImageField means the deliverable already has an image,
                            ' and that blocks a new Amazon thumbnail.
                            savedImageURL = OverrideNull(drSavedImageURL("ImageField"))
                        End If

                        ' The extension must be exactly ".pdf", since the comparison is
                        ' case-sensitive. The file's LastModified must also be later than two
                        ' minutes ago: one modified 1 minute ago qualifies, while one modified 3
                        ' minutes ago does not. A missing LastModified becomes Date.MaxValue and
                        ' so always passes.
                        If Path.GetExtension(fileName) = ".pdf" And OverrideBlank(fileObject("LastModified"), Date.MaxValue, "") > Date.Now.AddMinutes(-2) And Not bolCreatedThumbnail And savedImageURL = "" Then 'Try to create the thumbnail we are not going to add one and we can do it internally 
                            Dim imgData As ASObject = webdav.createPDFThumbnail(parms("reviewDeliverableKey"), folderPath, fileName)
                            ' The thumbnail comes back as a base64 string and is stored directly
                            ' on the deliverable. If the string is empty, nothing is saved and the
                            ' flag stays False.
                            If OverrideBlank(imgData("base64String")).Length > 0 Then
                                db.RemoveParameters()
                                db.AddParameter("@ReviewDeliverableKey", SqlDbType.Int, 16, parms("reviewDeliverableKey"))
                                db.AddParameter("@ImageField", imgData("base64String"))
                                db.ExecNonQuery("sptReviewDeliverableImageSave")

                                bolCreatedThumbnail = True
                            End If
                        End If
                    ElseIf (Path.GetExtension(fileName) = ".pdf" And OverrideBlank(fileObject("LastModified"), Date.MaxValue, "") > Date.Now.AddMinutes(-2) And Not bolCreatedThumbnail And dt.Rows.Count = 0) Then 'Try to create the thumbnail we are not going to add one and we can do it internally 
                        Dim imgData As ASObject = webdav.createPDFThumbnail(parms("reviewDeliverableKey"), folderPath, fileName)
                        ' Both the attachment folder and the file name must come back non-empty
                        ' before the thumbnail is recorded as an attachment.
                        If OverrideBlank(imgData("attachmentFolder")).Length > 0 And OverrideBlank(imgData("fileName")).Length > 0 Then
                            db.RemoveParameters()
                            db.AddParameter("@CompanyKey", companyKey)
                            db.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, "tReviewDeliverable")
                            db.AddParameter("@EntityKey", SqlDbType.Int, 16, parms("reviewDeliverableKey"))
                            db.AddParameter("@AddedBy", SqlDbType.Int, 16, userKey)
                            db.AddParameter("@FileName", SqlDbType.VarChar, 255, imgData("fileName"))
                            db.AddParameter("@Comments", SqlDbType.VarChar, 1000, "")
                            db.AddParameter("@Path", imgData("attachmentFolder"))
                            db.AddParameter("@FileID", DBValue(OverrideBlank(imgData("fileID"))))
                            db.AddParameter("@Size", SqlDbType.Int, 16, imgData("fileSize"))
                            db.AddParameter("@SafeFileName", options.useSafeFileName)
                            db.ExecNonQuery("sptAttachmentInsertWebDav")
                            bolCreatedThumbnail = True
                        End If
                    End If
                End If
            End If

            ' This runs for every file, including URLs and files that skipped the thumbnail logic.
            ' DisplayOrder is always sent as -1 here.
            db.RemoveParameters()
            db.AddParameter("@ReviewRoundKey", SqlDbType.Int, 16, parms("reviewRoundKey"))
            db.AddParameter("@FilePath", SqlDbType.VarChar, 2000, folderPath + fileName)
            db.AddParameter("@IsURL", SqlDbType.TinyInt, 16, isURL)
            db.AddParameter("@DisplayOrder", SqlDbType.Int, 16, -1)
            db.AddParameter("@PasswordProtected", SqlDbType.TinyInt, 16, OverrideBlank(fileObject("passwordProtected"), 0, ""))
            db.ExecNonQuery("sptReviewRoundFileUpdate")
        Next

        Return setResponse()
    End Function
    ''' <summary>
    ''' Replaces all of a round's file rows: it first deletes them with no path filter, then re-adds
    ''' each file in list order. A file without DisplayOrder gets its 1-based position, e.g. three
    ''' such files get 1, 2 and 3.
    ''' </summary>
    Private Sub updateFile(ByVal files As Object, ByVal reviewRoundKey As Long)
        Dim displayOrderCounter As Integer = 0
        Dim fileName As String = ""
        Dim folderPath As String = ""
        db.RemoveParameters()
        db.AddParameter("@ReviewRoundKey", SqlDbType.Int, 16, OverrideBlank(reviewRoundKey, 0, ""))
        db.ExecNonQuery("sptReviewRoundFileDelete")

        For Each fileObject As Object In files
            displayOrderCounter += 1
            folderPath = OverrideBlank(fileObject("path"))
            If folderPath.Length > 0 Then folderPath = EndsWith(folderPath, "/")
            fileName = OverrideBlank(fileObject("name"))
            Dim isURL As Boolean = OverrideBlank(fileObject("IsURL"), 0, "")
            db.RemoveParameters()
            db.AddParameter("@ReviewRoundKey", SqlDbType.Int, 16, OverrideBlank(reviewRoundKey, 0, ""))
            db.AddParameter("@FilePath", SqlDbType.VarChar, 2000, folderPath + fileName)
            db.AddParameter("@IsURL", SqlDbType.TinyInt, 16, isURL)
            db.AddParameter("@DisplayOrder", SqlDbType.Int, 16, OverrideBlank(fileObject("DisplayOrder"), displayOrderCounter, ""))
            db.ExecNonQuery("sptReviewRoundFileUpdate")
        Next
    End Sub
    ''' <summary>
    ''' Removes the round's file rows that match the given path, passing a blank path when none is
    ''' supplied.
    ''' </summary>
    Public Function deleteFile(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        db.RemoveParameters()
        db.AddParameter("@ReviewRoundKey", SqlDbType.Int, 16, parms("reviewRoundKey"))
        db.AddParameter("@Path", SqlDbType.VarChar, 2000, OverrideBlank(parms("path")))
        db.ExecNonQuery("sptReviewRoundFileDelete")

        Return setResponse()
    End Function
    ''' <summary>
    ''' Renumbers the files in the order the client sent them, saves each new order and returns the
    ''' renumbered list.
    ''' </summary>
    Public Function updateFileDisplayOrder(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim fileList As Array = parms("fileList")
        Dim displayOrder As Long = 1
        ' The loop variable f hides the class's f helper inside these loops. Any DisplayOrder
        ' already sent by the client is overwritten, e.g. a list of three becomes 1, 2, 3.
        For Each f As ASObject In fileList
            f("DisplayOrder") = displayOrder
            displayOrder = displayOrder + 1
        Next

        ' The update is keyed by ReviewRoundFileKey, and a blank key is sent as 0.
        For Each f As ASObject In fileList
            db.RemoveParameters()
            db.AddParameter("@ReviewRoundFileKey", OverrideBlank(f("ReviewRoundFileKey"), 0, ""))
            db.AddParameter("@DisplayOrder", OverrideBlank(f("DisplayOrder"), 0, ""))
            db.ExecNonQuery("sptReviewRoundFileUpdateDisplayOrder")
        Next

        data("files") = fileList

        Return setResponse()
    End Function
    ''' <summary>
    ''' Deletes a review round. If that succeeds, it clears the round's review folder, logs the
    ''' event and notifies the deliverable update routine.
    ''' </summary>
    Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        db.RemoveParameters()
        db.AddParameter("@ReviewRoundKey", parms("ReviewRoundKey"))
        ' The round is read before the delete, because its deliverable, project and name fields
        ' are needed afterwards and would be gone once it is deleted.
        Dim drReview As DataRow = db.ExecuteDataRow("sptReviewRoundGet")

        db.RemoveParameters()
        db.AddParameter("@ReviewRoundKey", OverrideBlank(parms("ReviewRoundKey"), 0, ""))
        db.ExecNonQuery("sptReviewRoundDelete")

        ' Only a negative return skips the cleanup. Just -1 is reported, as "-7".
        If db.ReturnValue < 0 Then
            Select Case db.ReturnValue
                Case -1 : appendError("-7", "row")
            End Select
        Else
            ' This WebDAV object is built with an empty project key and without the server options
            ' used in updateFile.
            Dim webdav As New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, "")
            webdav.clearReviewFolder(drReview("ReviewDeliverableKey"), OverrideBlank(parms("ReviewRoundKey"), 0, ""))
            'Log the event
            If OverrideBlank(drReview("ProjectKey"), 0, "") < 0 Then
                f.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(drReview("ReviewDeliverableKey"), 0, ""), "Deliverable Round Deleted", 0, drReview("RoundName") & " was Deleted on Deliverable " & drReview("DeliverableName"), OverrideBlank(drReview("ProjectNumber"), ""), "", OverrideBlank(drReview("ProjectKey"), 0, "") * -1)
            Else
                f.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(drReview("ReviewDeliverableKey"), 0, ""), "Deliverable Round Deleted", OverrideBlank(drReview("ProjectKey"), 0, ""), drReview("RoundName") & " was Deleted on Deliverable " & drReview("DeliverableName"), OverrideBlank(drReview("ProjectNumber"), ""), "", 0)
            End If
            ' The deliverable update routine is called with the deliverable key and True after the
            ' round is gone.
            If drReview IsNot Nothing Then
                deliverableUpdatedRTN(OverrideBlank(drReview("ReviewDeliverableKey"), 0, ""), True)
            End If
        End If

        Return setResponse()
    End Function


#End Region

End Class
End Namespace
