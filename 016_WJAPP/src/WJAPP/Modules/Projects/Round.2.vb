' Serves review-round screens for both signed-in users and guests. loadReview runs one stored
' procedure whose result sets hold the round, comments, markup, files, attachments, likes, email
' list and rounds. It turns file and attachment paths into links through the configured WebDAV
' storage, and writes round metadata and found attachment IDs back to the database. getBoxPDF and
' getAmazonDoc look up a single round file by key and have a Box or Amazon storage handler fetch
' it to the server. Each method begins with initRequest and ends with setResponse, sharing the
' inherited parms, data, response and database helper d, whose parameters are cleared before every
' new command.
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Projects
    Partial Public Class Round
        Inherits GALTEVIO.Framework.TransactionEntryBase

#Region "READ"

        ''' <summary>
        ''' Builds the review page payload in data. A guest (userKey not above zero) borrows the
        ''' round owner's rights for time zones and settings.
        ''' </summary>
        Public Function loadReview(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As Object
            If Not initRequest(request, True, True) Then Return response
            ' Package setup and WebDAV init run only on the first load; calls made once "loaded"
            ' is set skip them.
            If Not loaded("loaded") Then
                packageSetup(data, "", "adminUserSettings,approveeditcomment", "UseToDoOnDeliverables,UseStatusOnDeliverables,SendAllComments,RestrictClientEmailed,UseStatusOnToDo,UseAdvanceCommentsOnDeliverables", "review|followUpTask", "")
                GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
            End If
            Dim guestLogin As Boolean = False
            ' Blank or missing keys become 0. The stored procedure resolves the real keys, which
            ' are read back from its first row below.
            Dim reviewDeliverableKey As Long = u.OverrideBlank(parms("ReviewDeliverableKey"), 0, "")
            Dim reviewRoundKey As Long = u.OverrideBlank(parms("ReviewRoundKey"), 0, "")
            ' Access to the round is checked before any review data is read; a refusal returns the
            ' access-denied response at once.
            If Not checkAccess("tReviewRound", reviewRoundKey, "", True, True, False, "") Then Return setResponseAccessDenied()
            d.RemoveParameters(False)
            d.AddParameter("@ReviewDeliverableKey", u.DBValue(reviewDeliverableKey, 0), 0, 0)
            d.AddParameter("@ReviewRoundKey", u.DBValue(reviewRoundKey, 0), 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            ' The company preference decides whether clients may see internal comments; a blank
            ' preference is passed as 0.
            d.AddParameter("@AllowClientToViewAllComments", u.OverrideBlank(f.GetPreference(companyKey, "ClientSeeInternalComments"), 0, ""), 0, 0)
            Dim ds As DataSet = d.ExecuteDataset("sptReviewCommentGet")
            ' Everything below needs a populated result with no errors; otherwise only the
            ' activity status list is returned.
            If d.Populated Then
                If d.ErrorCount = 0 Then
                    Dim dr As DataRow = ds.Tables(0).Rows(0)
                    reviewDeliverableKey = dr("ReviewDeliverableKey")
                    reviewRoundKey = dr("ReviewRoundKey")
                    Dim projectKey As Long = dr("ProjectKey")
                    Dim officeKey As Long = u.OverrideNull(dr("OfficeKey"), 0)
                    ' Storage options depend on the round's office, and a null office is treated
                    ' as 0.
                    Dim options As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, officeKey)
                    GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
                    data.Add("webdavServer", u.EndsWith(options.serverURL, "/"))
                    data.Add("webdavReviewFolder", "reviews/" & u.EndsWith(dr("ReviewDeliverableKey"), "/") & u.EndsWith(dr("ReviewRoundKey"), "/"))
                    data.Add("webdavAttachmentFolder", "attachments/")
                    ' The WebDAV token is the encrypted text "0|" followed by the company key.
                    data.Add("webdavAuthentication", u.Encrypt("0|" & companyKey, True, False, False))
                    If options.alternateDownloadPath.Length > 0 Then data.Add("alternateDownloadPath", options.alternateDownloadPath)
                    If userKey <= 0 Then guestLogin = True
                    data.Add("ClientLogin", userKey <= 0)
                    data.Add("userName", f.GetUserName(userKey))
                    Dim ownerKey As Long = userKey
                    ' Guests have no user key, so the round's OwnerKey stands in for rights and
                    ' session settings.
                    If ownerKey = 0 Then ownerKey = u.OverrideNull(dr("OwnerKey"), 0)
                    Dim userRights As Rights = New Rights(ownerKey, True)
                    ' Only for a guest's first load, the owner's UseAdvancedTools review setting
                    ' is copied into the init session data sent to the client.
                    If guestLogin And Not loaded("loaded") Then
                        Dim session As New AppSession(ownerKey)
                        session.getSettings(ownerKey, "review")
                        data("init")("session")("review")("UseAdvancedTools") = session.data("UseAdvancedTools")
                    End If
                    ' Due, sent and comment dates are shifted to the acting user's time zone
                    ' before the tables are handed to the client.
                    u.TableToLocalTime(ds.Tables(0), "DateDue,DateSent", userRights.TimeZoneIndex, 0, Nothing)
                    addTable(ds.Tables(0), "round", "")
                    u.TableToLocalTime(ds.Tables(1), "DateAdded", userRights.TimeZoneIndex, 0, Nothing)
                    Dim comments As Array = getArrayFromDataTable(ds.Tables(1), False)
                    Dim topLevelID As Integer = 0
                    Dim subLevelID As Integer = 0
                    ' Numbers comments in row order. A comment whose parent key equals its own key
                    ' is top level and gets the next whole number; any other gets "top.sub" under
                    ' the latest top-level one. For keys 7 (parent 7), 9 (parent 7), 10 (parent 7)
                    ' and 11 (parent 11), the IDs are 1, 1.1, 1.2 and 2. A reply before any
                    ' top-level comment gets "0.0".
                    For Each comment As com.TheSilentGroup.Fluorine.ASObject In comments
                        Dim cid As Long = u.OverrideBlank(comment("ReviewCommentKey"), 0, "")
                        Dim pid As Long = u.OverrideBlank(comment("ParentCommentKey"), 0, "")
                        If pid <> cid Then
                            comment("CommentID") = topLevelID.ToString & "." & subLevelID.ToString
                            subLevelID += 1
                        Else
                            topLevelID += 1
                            comment("CommentID") = topLevelID.ToString
                            subLevelID = 1
                        End If
                    Next
                    data("comments") = comments
                    data("guestLogin") = guestLogin
                    ' Result-set positions are fixed: 2 is markup, 9 rounds, 7 likes and 8 the
                    ' email list. Sets 3 and 4 (files and attachments) are reworked below before
                    ' being added.
                    addTable(ds.Tables(2), "markup", "")
                    addTable(ds.Tables(9), "rounds", "")
                    addTable(ds.Tables(7), "likes", "")
                    addTable(ds.Tables(8), "emailList", "")

                    ' A single WebDAV helper for the round's project builds every non-Amazon file
                    ' and attachment link below.
                    Dim webdav As New GALTEVIO.Framework.WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, Nothing, projectKey, options.optionsString, 0)
                    Dim serializer As New GALTEVIO.Framework.Converters.WJsonSerializer()
                    Dim metadata As com.TheSilentGroup.Fluorine.ASObject = Nothing
                    Dim metadataString As String = ""

                    Dim arrPages As New ArrayList
                    If ds.Tables(0).Rows.Count > 0 Then
                        Dim drCLI As DataRow = ds.Tables(0).Rows(0)
                        If drCLI IsNot Nothing Then
                            Dim files As String = u.OverrideNull(drCLI("Files"))
                            Dim fileArray() As String = files.Split("|")
                            Dim pageCount As Integer = 1
                            ' Round metadata is deserialized from its JSON-like text, or starts as
                            ' an empty object. The same object is passed to every file URL call
                            ' and then saved back.
                            metadataString = u.OverrideNull(drCLI("Metadata"))
                            If metadataString.Length > 0 Then
                                metadata = serializer.DeserializeObject(metadataString)
                            Else
                                metadata = New com.TheSilentGroup.Fluorine.ASObject
                            End If
                        End If
                    End If

                    data("pages") = arrPages.ToArray()

                    ' The added IsAmazon column is set only on stored files under Amazon options
                    ' and stays null on all other rows.
                    ds.Tables(3).Columns.Add("IsAmazon", Type.GetType("System.Boolean"))
                    For Each drFile As DataRow In ds.Tables(3).Rows
                        drFile.BeginEdit()
                        ' Rows flagged IsURL = 1 already hold an external link in FilePath; other
                        ' rows get a storage URL for this deliverable and round.
                        If u.OverrideNull(drFile("IsURL"), 0) = 1 Then
                            drFile("Src") = u.OverrideNull(drFile("FilePath"))
                        Else
                            drFile("Src") = webdav.getReviewRoundFileURL(reviewDeliverableKey, reviewRoundKey, u.OverrideNull(drFile("FilePath")), True, True, metadata)
                            If options.isAmazon Or options.isDORLEMEXAmazon Then
                                drFile("IsAmazon") = True
                                ' Double quotes in Amazon links are percent-encoded as %22.
                                drFile("Src") = u.OverrideBlank(drFile("Src")).Replace("""", "%22")
                            End If
                        End If
                        drFile.EndEdit()
                    Next
                    addTable(ds.Tables(3), "files", "")

                    ' When a round row existed, metadata is reserialized with a fixed ISO-style
                    ' date pattern and written back to tReviewRound on every load.
                    If metadata IsNot Nothing Then
                        metadataString = serializer.SerializeASObject(metadata, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
                        d.RemoveParameters(False)
                        d.AddParameter("@Metadata", metadataString, 0, 0)
                        d.ExecNonQuery(CommandType.Text, "UPDATE tReviewRound SET Metadata = @Metadata WHERE ReviewRoundKey = " & reviewRoundKey.ToString, True)
                    End If

                    ' The Amazon handler is created lazily, at most once per call, and only when
                    ' an attachment has no stored FileID.
                    Dim handler As AmazonWebDAV = Nothing
                    For Each drAttach As DataRow In ds.Tables(4).Rows
                        drAttach.BeginEdit()
                        If options.isAmazon Or options.isDORLEMEXAmazon Then
                            Dim id As String = u.OverrideNull(drAttach("FileID"))
                            If id.Length = 0 Then
                                If handler Is Nothing Then
                                    handler = AmazonWebDAV.getAmazonWD(userKey, companyKey, System.Web.HttpContext.Current.Server, options, Nothing)
                                End If
                                ' The attachment is looked up by path, and the first match's ID is
                                ' taken. Storing it in tAttachment lets later loads skip this
                                ' lookup.
                                Dim attachments As Array = handler.getAttachments(u.OverrideNull(drAttach("Path")))
                                If attachments.Length > 0 Then
                                    id = u.OverrideBlank(attachments(0)("ID"))
                                End If
                                If id.Length > 0 Then
                                    ' A failed update is ignored; the found ID is still used as
                                    ' the attachment's Src.
                                    Try
                                        d.RemoveParameters(False)
                                        d.AddParameter("@FileID", id, 0, 0)
                                        d.ExecNonQuery(CommandType.Text, "UPDATE tAttachment SET FileID = @FileID WHERE AttachmentKey = " & u.OverrideNull(drAttach("AttachmentKey"), 0).ToString, True)
                                    Catch ex As Exception
                                    End Try

                                End If
                            End If
                            ' Under Amazon storage Src holds the file ID rather than a URL, and
                            ' stays empty when no ID was found.
                            drAttach("Src") = id.Replace("""", "%22")
                        Else
                            drAttach("Src") = webdav.getAttachmentURL(u.OverrideNull(drAttach("Path")), u.OverrideNull(drAttach("FileName")), u.OverrideNull(drAttach("FileID")))
                        End If
                        drAttach.EndEdit()
                    Next
                    addTable(ds.Tables(4), "attachments", "")
                End If
            End If

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@Entity", "ToDo", 0, 0)
            addTable(d.ExecuteDataTable(CommandType.StoredProcedure, "sptActivityStatusGetList"), "activityStatus", "")

            Return setResponse()
        End Function

#End Region

#Region "Onsight Publish"

        ''' <summary>
        ''' Looks up one round file and has the Box handler, built with the file's office storage
        ''' options, download it to this server. response("url") gets the result. If the file row is
        ''' missing, only the echoed key is returned.
        ''' </summary>
        Public Function getBoxPDF(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim reviewRoundFileKey As Long = u.OverrideBlank(parms("ReviewRoundFileKey"), 0, "")
            ' The requested key is echoed so the client can match the response to its request.
            response("ReviewRoundFileKey") = reviewRoundFileKey

            d.RemoveParameters(False)
            d.AddParameter("@ReviewRoundFileKey", reviewRoundFileKey, 0, 0)
            Dim result As com.TheSilentGroup.Fluorine.ASObject = getASObjectFromDataRow(d.ExecuteDataRow("sptReviewRoundFileGetByKey"), False)
            If result IsNot Nothing Then
                Dim box As New BoxWebDav(userKey, companyKey, System.Web.HttpContext.Current.Server, f.GetWebDAVServerOptions(companyKey, u.OverrideNull(result("OfficeKey"), 0)), Nothing)
                response("url") = box.downloadFileToOurServer(u.OverrideBlank(result("ReviewDeliverableKey"), 0, ""), u.OverrideBlank(result("ReviewRoundKey"), 0, ""), u.OverrideBlank(result("FilePath")), True)
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Same lookup as getBoxPDF, but the Amazon handler fetches the file. When no file row is
        ''' found, officeKey stays 0 and no download is attempted.
        ''' </summary>
        Public Function getAmazonDoc(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim reviewRoundFileKey As Long = u.OverrideBlank(parms("ReviewRoundFileKey"), 0, "")
            response("ReviewRoundFileKey") = reviewRoundFileKey

            d.RemoveParameters(False)
            d.AddParameter("@ReviewRoundFileKey", reviewRoundFileKey, 0, 0)
            Dim result As com.TheSilentGroup.Fluorine.ASObject = getASObjectFromDataRow(d.ExecuteDataRow("sptReviewRoundFileGetByKey"), False)
            Dim officeKey As Long = 0
            If result IsNot Nothing Then officeKey = u.OverrideNull(result("OfficeKey"), 0)
            Dim options As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, officeKey)
            If result IsNot Nothing Then
                ' With the DORLEMEX option set, the handler returned by getAmazonWD is held as
                ' DORLEMEXAmazonWebDAV. Otherwise it is held as the plain AmazonWebDAV type. Both
                ' branches pass the same deliverable, round and path arguments.
                If options.isDORLEMEXAmazon Then
                    Dim box As DORLEMEXAmazonWebDAV = AmazonWebDAV.getAmazonWD(userKey, companyKey, System.Web.HttpContext.Current.Server, options, Nothing)
                    response("url") = box.downloadFileToOurServer(u.OverrideBlank(result("ReviewDeliverableKey"), 0, ""), u.OverrideBlank(result("ReviewRoundKey"), 0, ""), u.OverrideBlank(result("FilePath")), True)
                Else
                    Dim box As AmazonWebDAV = AmazonWebDAV.getAmazonWD(userKey, companyKey, System.Web.HttpContext.Current.Server, options, Nothing)
                    response("url") = box.downloadFileToOurServer(u.OverrideBlank(result("ReviewDeliverableKey"), 0, ""), u.OverrideBlank(result("ReviewRoundKey"), 0, ""), u.OverrideBlank(result("FilePath")), True)
                End If
            End If

            Return setResponse()
        End Function

#End Region

    End Class
End Namespace
