' Serves one review round of a deliverable. A GET request either redirects the visitor (to the
' Platinum site, the default page or a guest login) or sets renderUI so the page renders the
' review screen. A POST request runs initRequest(True), dispatches on the form field "m" to one
' handler, then always calls sendResponse. The handlers save a comment with its markup and return
' storage upload parameters, record an approve or reject decision, email invitations, or load the
' round's comments, markup, pages, files and attachments. The key fields are filled only on GET;
' the POST handlers read their keys from parms into locals of the same names.
Imports GALTEVIO.Modules
Imports System.Xml
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common
Imports GALTEVIO.Framework.Data
Imports System.Web
Imports System.Web.UI
Imports com.TheSilentGroup.Fluorine

Namespace Global.GALTEVIO
''' <summary>
''' Page class for the review screen; all handlers write their results into oResponse or data, which
''' sendResponse returns after the POST dispatch.
''' </summary>
Public Class RoundReview
    Inherits GALTEVIO.Framework.MobilePage

    Public renderUI As Boolean = False 'Trigger Javascript load calls with this flag

    ''' <summary>
    ''' Round key from the query string, set only during GET; 0 when the value is blank.
    ''' </summary>
    Public mlReviewRoundKey As Long
    Public mlDeliverableKey As Long
    ''' <summary>
    ''' Decrypted value of the encrypted "QS" query string parameter, set only during GET.
    ''' </summary>
    Public msQS As String
    Public isInvite As Int16

#Region " Page Load "

    Private qsHash As New Hashtable

    ''' <summary>
    ''' Splits work by HTTP method. POST is an asynchronous call from the review screen, while GET
    ''' decides whether the screen may render at all. Each Response.Redirect(url) ends the response,
    ''' so no code after a redirect runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Request.HttpMethod.ToUpper = "POST" Then
            Call initRequest(True)

            ' An unrecognised or missing "m" value matches no case, so the response is sent with
            ' only what initRequest prepared.
            Select Case Request.Form("m")
                Case "editRound"
                    Call editRound()
                Case "sendInvite"
                    Call sendInvite()
                Case "saveComment"
                    Call saveComment()
                Case "submitDecision"
                    Call submitDecision()
                Case "editStatus"
                    Call editStatus()
                Case "loadReview"
                    Call loadReview()
            End Select

            sendResponse()

        Else

            readAuthentication()

            ' A blank key becomes 0. The branches below treat 0 as "no round" or "no deliverable".
            mlReviewRoundKey = u.OverrideBlank(QS("reviewRoundKey"), 0, "")
            mlDeliverableKey = u.OverrideBlank(QS("deliverableKey"), 0, "")
            msQS = u.Decrypt(u.OverrideBlank(Request.QueryString("QS")), True, False)

            d.RemoveParameters()
            ' ISNULL makes a missing Platinum value read as 0. If no round row comes back at all,
            ' the visitor is sent to default.aspx before the row is read.
            Dim drPlatinum As DataRow = d.ExecuteDataRow(CommandType.Text, "Select ISNULL(Platinum, 0) as Platinum from tReviewRound (nolock) Where ReviewRoundKey = " & mlReviewRoundKey)
            If d.Populated = False Then
                Response.Redirect("default.aspx")
            End If

            'REDIRECT IF IN PLATINUM
            If drPlatinum("Platinum") = 1 Then
                Dim strReturnURL As String = ""
                ' A userKey of -1 is turned into 0 before an auth token is built from it for the
                ' Platinum link.
                If userKey = -1 Then
                    userKey = 0
                End If

                ' The Platinum path comes from the PlatinumPath app setting, falling back to
                ' "../platinum". The round key goes in k and the encrypted token in a, so round 42
                ' yields a URL ending
                ' "default.aspx?aid=projects.deliverables.rounds.review&k=42&a=" followed by the
                ' token.
                Response.Redirect(u.EndsWith(u.OverrideBlank(u.GetAppSetting("PlatinumPath"), "../platinum"), "/") & "default.aspx?aid=projects.deliverables.rounds.review&k=" & mlReviewRoundKey & "&a=" & u.getEncryptedAuthToken(userKey, companyKey, 5, ""))
            Else

                ' A visitor without a positive userKey who still supplied a round or deliverable
                ' key gets that round's login rules from sptReviewRoundGetLogin.
                If userKey <= 0 AndAlso (mlReviewRoundKey > 0 Or mlDeliverableKey > 0) Then
                    d.RemoveParameters()
                    d.AddParameter("@ReviewDeliverableKey", u.DBValue(mlDeliverableKey, 0))
                    d.AddParameter("@ReviewRoundKey", u.DBValue(mlReviewRoundKey, 0))
                    Dim drLogin As DataRow = d.ExecuteDataRow("sptReviewRoundGetLogin")
                    ' A negative return value from the procedure sends the visitor to
                    ' default.aspx.
                    If d.ReturnValue < 0 Then
                        Response.Redirect("default.aspx")
                    End If
                    ' A round with no ApprovalStepKey (null or 0) cannot be reviewed here, so the
                    ' keys are passed on to default.aspx instead.
                    If u.OverrideNull(drLogin("ApprovalStepKey"), 0) = 0 Then
                        Response.Redirect(u.BuildLink("default.aspx", "deliverableKey=" & mlDeliverableKey & "&roundKey=" & mlReviewRoundKey, False))
                    End If

                    ' userKey is at most 0 here, so the else branch below runs only for a negative
                    ' userKey. There, LoginRequired = 0 adds ShowGuestLogin=1 to the redirect and
                    ' any other value omits it.
                    If userKey = 0 Then
                        'anonymous user
                        renderUI = True
                    Else
                        'authenticated user
                        'don't want to override security login required setting here
                        If u.OverrideNull(drLogin("LoginRequired"), 0) = 0 Then
                            Response.Redirect(u.BuildLink("default.aspx", "ShowGuestLogin=1&deliverableKey=" & mlDeliverableKey & "&roundKey=" & mlReviewRoundKey, False))
                        Else
                            Response.Redirect(u.BuildLink("default.aspx", "deliverableKey=" & mlDeliverableKey & "&roundKey=" & mlReviewRoundKey, False))
                        End If
                    End If
                ElseIf userKey <= 0 Then
                    ' No keys and no logged-in user leaves nothing to review.
                    Response.Redirect("default.aspx")
                Else
                    ' assume authenticated user and respect login required setting
                    renderUI = True
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Saves or updates one comment and its markup shapes, logs the event, and may notify watchers.
    ''' It then returns the upload parameters the client needs to send the comment's attachments to
    ''' the company's configured storage.
    ''' </summary>
    Private Sub saveComment()
        Dim oWebDAVServerOptions As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey)
        ' hasFiles is treated as true when blank. The request is refused with ErrorCode 10 only
        ' when all four conditions hold: files are coming, the storage is WebDAV or Box, the page
        ' is served over https, and the server URL starts with "http:".
        If u.OverrideBlank(parms("hasFiles"), True) And _
            (oWebDAVServerOptions.type = GALTEVIO.Framework.WebDAV.ServerType.webDAV Or oWebDAVServerOptions.type = GALTEVIO.Framework.WebDAV.ServerType.box) And _
            HttpContext.Current.Request.Url.Scheme = "https" And _
            u.OverrideBlank(oWebDAVServerOptions.serverURL).StartsWith("http:") Then

            oResponse("data")("ErrorCode") = 10
            oResponse("data")("ErrorString") = "In order to upload an attachment, your WebDAV server security must match the site.  If the site is https your WebDAV server must be https as well."
            Return
        End If

        ' comment holds the comment's fields; markup is an array of shape objects passed one by
        ' one to InsertMarkup.
        Dim Comment As ASObject = parms("comment")
        Dim Markup As Array = parms("markup")

        d.RemoveParameters()
        d.AddParameter("@ReviewCommentKey", SqlDbType.Int, 16, u.DBValue(Comment("ReviewCommentKey")))
        d.AddParameter("@ReviewRoundKey", SqlDbType.VarChar, 100, u.DBValue(Comment("ReviewRoundKey")))
        d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(Comment("ApprovalStepKey")))
        d.AddParameter("@ParentCommentKey", SqlDbType.Int, 16, u.DBValue(Comment("ParentCommentKey")))
        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
        d.AddParameter("@Page", SqlDbType.Int, 16, u.DBValue(Comment("Page")))
        d.AddParameter("@UserName", SqlDbType.VarChar, 250, u.DBValue(Comment("UserName")))
        d.AddParameter("@Comment", SqlDbType.VarChar, 5000, u.DBValue(Comment("Comment")))
        d.AddParameter("@Position", SqlDbType.Int, 16, u.DBValue(Comment("Position")))
        d.ExecNonQuery("sptReviewCommentUpdate")

        ' The procedure's return value is used as the key of the saved comment. Markup rows,
        ' notifications and the attachment folder all hang off this key.
        Dim iReviewCommentKey As Long = d.ReturnValue
        Dim iNotifyParentCommentKey As Long = 0

        ' Markup, logging and notification run only when the update raised no errors. A failed
        ' save adds "Error" and returns before ErrorCode 0 and UploadParams are set.
        If d.ErrorCount = 0 Then
            For Each eMarkup As Object In Markup
                InsertMarkup(eMarkup, iReviewCommentKey)
            Next

            ' A negative ParentCommentKey marks a new top-level comment, so the notification
            ' thread is the comment itself. For example, a new comment saved as 57 notifies on
            ' thread 57, while a reply to comment 12 notifies on thread 12.
            If Comment("ParentCommentKey") < 0 Then
                iNotifyParentCommentKey = iReviewCommentKey
            Else
                iNotifyParentCommentKey = CLng(Comment("ParentCommentKey"))
            End If

            Dim asp As New ApprovalProcessV2
            ' The subject and the round row are both read from the round key stored in the
            ' comment. The row supplies the deliverable, project and round name for the event log.
            Dim sSubject As String = GALTEVIO.Modules.ArtReview.Round.getSubject(CLng(Comment("ReviewRoundKey")), "comment", asp)
            Dim dr As DataRow = GALTEVIO.Modules.ArtReview.Round.getReviewRound(CLng(Comment("ReviewRoundKey")))

            ' The session object s is loaded for the current user if it has no user yet, because
            ' the notification below receives s.
            If s.UserKey = 0 And userKey > 0 Then
                s.Load("user", userKey)
            End If
            f.LogEvent(companyKey, userKey, "Deliverable", u.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Comment Added", u.OverrideBlank(dr("ProjectKey"), 0, ""), "Round " & dr("RoundName") & " had this comment added " & Comment("Comment"), u.OverrideBlank(dr("ProjectNumber"), ""))


            ' Watchers are emailed about every comment only when the company preference
            ' SendAllComments is 1.
            If u.OverrideBlank(f.GetPreference(companyKey, "SendAllComments"), 0, "") = 1 Then
                asp.LoadNotifyUsers(CLng(Comment("ReviewRoundKey")), "tReviewRound")
                asp.NotifyNotifyUsers("tReviewRound", _
                    CLng(Comment("ReviewRoundKey")), _
                    "comment", _
                    s, "", sSubject, False, 0, CInt(Comment("Page")), CInt(iNotifyParentCommentKey))

            End If
        Else
            oResponse.Add("Error", "The comment could not be saved")
            Return
        End If
        oResponse("data")("ErrorCode") = 0

        ' Describes where and how the client should upload this comment's attachments. The entity
        ' name and key tie each uploaded file back to the comment row.
        Dim oWebDAVUploadParams As ASObject = New ASObject
        oWebDAVUploadParams("Entity") = "tReviewComment"
        oWebDAVUploadParams("EntityKeyName") = "ReviewCommentKey"
        oWebDAVUploadParams("EntityKey") = iReviewCommentKey
        oWebDAVUploadParams("CompanyKey") = companyKey
        oWebDAVUploadParams("UserKey") = userKey
        oWebDAVUploadParams("webdavType") = oWebDAVServerOptions.type
        oWebDAVUploadParams("webdavFolder") = "attachments"

        Select Case oWebDAVServerOptions.type
            Case GALTEVIO.Framework.WebDAV.ServerType.webDAV, GALTEVIO.Framework.WebDAV.ServerType.box
                oWebDAVUploadParams("webdavServer") = u.EndsWith(oWebDAVServerOptions.serverURL, "/")
                ' The WebDAV credential is the string "0|" plus the company key, encrypted.
                oWebDAVUploadParams("webdavAuthentication") = u.Encrypt("0|" & companyKey, True, False)

            ' Here the hasFiles default is False, unlike the check at the top. A folder named
            ' after the comment is created inside the "attachments" container, and the Box upload
            ' endpoint and a Bearer access token are returned for a direct client upload.
            Case GALTEVIO.Framework.WebDAV.ServerType.fileBrowser
                If u.OverrideBlank(parms("hasFiles"), False) Then

                    Dim oFileBrowser As New GALTEVIO.Modules.FileBrowser()
                    Dim oRemoteObject As New Framework.RemoteObjectRequest(companyKey, userKey)
                    With oRemoteObject
                        .clearParams()
                        .addParam("webDAVServerOptions", oWebDAVServerOptions.optionsString)
                        .addParam("path", "attachments")
                    End With
                    Dim oContainer As ASObject = oFileBrowser.getFolder(oRemoteObject)
                    Dim sFolder As String = GALTEVIO.Framework.WebDAV.getAttachmentFolder("tReviewComment", iReviewCommentKey)
                    With oRemoteObject
                        .clearParams()
                        .addParam("webDAVServerOptions", oWebDAVServerOptions.optionsString)
                        .addParam("folderID", u.OverrideBlank(oContainer("folderID")))
                        .addParam("folderName", sFolder)
                    End With
                    oContainer = oFileBrowser.newFolder(oRemoteObject)
                    oWebDAVUploadParams("boxFolderID") = u.OverrideBlank(oContainer("resp"))
                    oWebDAVUploadParams("attachmentFolder") = sFolder
                    oWebDAVUploadParams("boxURL") = "https://upload.box.com/api/2.0/files/content"
                    Dim oBoxWebDav As New GALTEVIO.Framework.BoxWebDav(s.UserKey, s.CompanyKey, HttpContext.Current.Server, oWebDAVServerOptions)
                    oWebDAVUploadParams("boxAccessToken") = "Bearer " & oBoxWebDav.getCurrentAccessCode("")

                End If

            ' The upload key is "attachments/" followed by the comment's folder. The policy and
            ' signature are computed for that key so the client can post straight to the bucket.
            Case GALTEVIO.Framework.WebDAV.ServerType.amazon
                Dim sFolder As String = GALTEVIO.Framework.WebDAV.getAttachmentFolder("tReviewComment", iReviewCommentKey)
                Dim oWebDAV As New GALTEVIO.Framework.AmazonWebDAV(s.UserKey, s.CompanyKey, Server, oWebDAVServerOptions)
                oWebDAVUploadParams("amazonAccessKey") = oWebDAV.accessKey
                oWebDAVUploadParams("amazonURL") = "https://" & oWebDAV.URL & "/" & oWebDAV.bucketName
                oWebDAVUploadParams("amazonKey") = "attachments/" & sFolder
                oWebDAVUploadParams("attachmentFolder") = sFolder
                Dim oPolicy As AmazonPolicy = oWebDAV.calcAmazonPolicy(oWebDAVUploadParams("amazonKey"))
                oWebDAVUploadParams("amazonPolicy") = oPolicy.policy
                oWebDAVUploadParams("amazonSignature") = oPolicy.signature


            ' Storage type values of 100 and above take this branch. The bucket name is derived
            ' from the type itself, and the object key is the configured path prefix, then
            ' "attachments", then the comment's folder.
            Case Is >= 100

                Dim sFolder As String = GALTEVIO.Framework.WebDAV.getAttachmentFolder("tReviewComment", iReviewCommentKey)
                Dim oWebDAV As GALTEVIO.Framework.DORLEMEXAmazonWebDAV = New GALTEVIO.Framework.DORLEMEXAmazonWebDAV(s.UserKey, s.CompanyKey, Server, oWebDAVServerOptions)
                Dim sBucket As String = Framework.DORLEMEXAmazonWebDAV.getDORLEMEXBucketName(oWebDAVServerOptions.type)
                oWebDAVUploadParams("amazonURL") = "https://" & sBucket & "." & oWebDAV.URL
                oWebDAVUploadParams("amazonAccessKey") = oWebDAV.accessKey
                oWebDAVUploadParams("amazonPathPrefix") = u.EndsWith(oWebDAV.pathPrefix, "/")
                oWebDAVUploadParams("amazonKey") = u.EndsWith(oWebDAV.pathPrefix, "/") & u.EndsWith("attachments", "/") & sFolder
                oWebDAVUploadParams("attachmentFolder") = sFolder
                Dim oPolicy As AmazonPolicy = oWebDAV.calcAmazonPolicy(oWebDAVUploadParams("amazonKey"))
                oWebDAVUploadParams("amazonPolicy") = oPolicy.policy
                oWebDAVUploadParams("amazonSignature") = oPolicy.signature

            ' Any other storage type gets the same server and credential fields as plain WebDAV.
            Case Else
                oWebDAVUploadParams("webdavServer") = u.EndsWith(oWebDAVServerOptions.serverURL, "/")
                oWebDAVUploadParams("webdavAuthentication") = u.Encrypt("0|" & companyKey, True, False)

        End Select
        oResponse("data")("UploadParams") = oWebDAVUploadParams

        oResponse.Add("info", "TIME TO SAVE")

    End Sub

    ''' <summary>
    ''' Inserts one markup shape for a comment through sptReviewCommentMarkupInsert, storing two
    ''' corner points (X0,Y0 and X1,Y1) with line width and styles. It is called only after the
    ''' comment itself saved without errors.
    ''' </summary>
    Private Sub InsertMarkup(ByVal item As ASObject, ByVal ReviewCommentKey As Long)
        d.RemoveParameters()
        d.AddParameter("@ReviewCommentKey", ReviewCommentKey)
        d.AddParameter("@Name", u.DBValue(item("Name")))
        d.AddParameter("@Type", u.DBValue(item("Type")))
        d.AddParameter("@X0", u.DBValue(item("X0")))
        d.AddParameter("@Y0", u.DBValue(item("Y0")))
        d.AddParameter("@X1", u.DBValue(item("X1")))
        d.AddParameter("@Y1", u.DBValue(item("Y1")))
        d.AddParameter("@LineWidth", u.DBValue(item("LineWidth")))
        d.AddParameter("@StrokeStyle", u.DBValue(item("StrokeStyle")))
        d.AddParameter("@FillStyle", u.DBValue(item("FillStyle")))
        d.AddParameter("@Style", u.DBValue(item("Style")))
        d.ExecNonQuery("sptReviewCommentMarkupInsert")
    End Sub

    ''' <summary>
    ''' Records the reviewer's decision on a round by delegating to the Round module. Its result
    ''' replaces the whole oResponse. An Action other than the three listed leaves the response
    ''' holding just ErrorCode 0.
    ''' </summary>
    Private Sub submitDecision()
        oResponse("data")("ErrorCode") = 0

        Dim sAction As String = parms("Action")
        Dim round As New GALTEVIO.Modules.ArtReview.Round()

        ro.addParam("ReviewRoundKey", parms("ReviewRoundKey"))

        Select Case sAction
            Case "Approve"
                oResponse = round.approveRound(ro)
            Case "Reject"
                oResponse = round.rejectRound(ro)
            ' Approve with changes uses the same approval call, with WithChanges set to 1 on the
            ' request.
            Case "ApproveWithChanges"
                ro.addParam("WithChanges", 1)
                oResponse = round.approveRound(ro)
        End Select
    End Sub

    ''' <summary>
    ''' Acknowledges the request only; nothing is saved.
    ''' </summary>
    Private Sub editRound()
        oResponse("data")("ErrorCode") = 0
        oResponse.Add("info", "TIME TO EDIT STATUS")
    End Sub

    ''' <summary>
    ''' Emails an invitation to review a round to every address in invitees. The body is fetched
    ''' from an email template page whose query string carries the company, user, round and an
    ''' expiry time. The sender's free-text message is then substituted into it.
    ''' </summary>
    Private Sub sendInvite()
        oResponse("data")("ErrorCode") = 0

        ' These locals shadow the page fields of the same names, which are not set on POST.
        Dim mlReviewRoundKey As Long = u.OverrideBlank(parms("ReviewRoundKey"), 0)
        Dim mlReviewDeliverableKey As Long = u.OverrideBlank(parms("ReviewDeliverableKey"), 0)
        Dim msMessage As String = parms("message")
        Dim msSubject As String = u.OverrideBlank(parms("subject"), "Deliverable Review")
        Dim arrInvitees As Array = parms("invitees")
        Dim email As String = "reviews"
        Dim msEmail As String = "review_invite_others.aspx"

        Dim expiresDate As Date
        Dim strExpiresDate As String
        Dim strLink As String
        Dim strQS As String

        ' The invitation expires five days after it is sent. The time is written with the server's
        ' default date format.
        expiresDate = Date.Now
        expiresDate = expiresDate.AddDays(5)
        strExpiresDate = expiresDate.ToString
        strLink = ""

        If userKey > 0 Then
            s.Load("user", userKey)
        End If

        strQS = "CompanyKey=" & s.CompanyKey & "&UserKey=" & s.UserKey & _
            "&ReviewRoundKey=" & mlReviewRoundKey & "&RoundKeys=" & mlReviewRoundKey & _
            "&MessageType=invite" & _
            "&ExpiresTime=" & strExpiresDate

        ' An empty invitee list sends nothing, and the template page is not requested.
        If arrInvitees.Length > 0 Then
            Dim oSMTP As New SMTP(s)
            ' When InstallLocation is DEVELOPMENT the template is fetched from localhost.
            ' Otherwise the PublicSiteAddress setting plus "platinum/emails/" is used.
            If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
                strLink = u.BuildLink("http://localhost/wjapp/emails/" & msEmail, strQS, False)
            Else
                strLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum/emails/" & msEmail, strQS, False)
            End If

            ' Mail is sent only if the template body was fetched.
            If oSMTP.GetBodyFromURL(strLink) Then

                With oSMTP
                    .Subject = msSubject
                    ' The sender is the user's own email address, falling back to the system
                    ' address.
                    .From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))

                    .ReplaceText("[MESSAGE]", u.OverrideBlank(msMessage))

                    ' Every invitee is added as a recipient of the same message, so SendMail runs
                    ' once for the whole list.
                    For Each invitee In arrInvitees
                        .AddTo(u.OverrideNull(invitee))
                    Next
                End With

                oSMTP.SendMail()

            End If
        End If
    End Sub
    ''' <summary>
    ''' Acknowledges the request only; no status is changed.
    ''' </summary>
    Private Sub editStatus()
        oResponse("data")("ErrorCode") = 0
        oResponse.Add("info", "TIME TO EDIT STATUS")
    End Sub

    ''' <summary>
    ''' Loads everything the review screen shows from sptReviewCommentGet. Table 0 is the round, 1
    ''' comments, 2 markup, 3 files, 4 attachments, 5 rounds and 6 deliverables. Tables 3 and 4 get
    ''' a Src URL per row before they are added.
    ''' </summary>
    Private Sub loadReview()

        Dim mlReviewDeliverableKey As Long = u.OverrideBlank(parms("ReviewDeliverableKey"), 0)
        Dim mlReviewRoundKey As Long = u.OverrideBlank(parms("ReviewRoundKey"), 0)

        oResponse("data")("ErrorCode") = 0

        d.AddParameter("@ReviewDeliverableKey", u.DBValue(mlReviewDeliverableKey, 0))
        d.AddParameter("@ReviewRoundKey", u.DBValue(mlReviewRoundKey, 0))
        d.AddParameter("@UserKey", userKey)

        Dim ds As DataSet = d.ExecuteDataset("sptReviewCommentGet")
        'assumes everything retrieved for anonymous uses rather than only ready round

        If d.Populated Then
            If d.ErrorCount = 0 Then

                If userKey > 0 Then
                    s.Load("user", userKey)
                End If

                ' The round's office selects which storage options apply, so file URLs point at
                ' that office's storage.
                Dim iRoundOfficeKey As Long = u.OverrideNull(ds.Tables(0).Rows(0)("OfficeKey"), 0)
                Dim oWebDAVServerOptions As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, iRoundOfficeKey)

                ' The keys are taken back from the round row, so the URLs below use the stored
                ' keys even when the request sent only one of them.
                mlReviewDeliverableKey = CLng(ds.Tables(0).Rows(0)("ReviewDeliverableKey"))
                mlReviewRoundKey = CLng(ds.Tables(0).Rows(0)("ReviewRoundKey"))
                ' Anonymous reviewers are always reported with ClientLogin = True.
                If userKey > 0 Then
                    oResponse.Add("ClientLogin", s.ClientVendorLogin)
                Else
                    oResponse.Add("ClientLogin", True)
                End If


                oResponse.Add("userName", u.OverrideBlank(s.UserName.Trim, f.GetUserName(userKey)))

                addTable(ds.Tables(0), "round")
                addTable(ds.Tables(1), "comments")
                addTable(ds.Tables(2), "markup")
                addTable(ds.Tables(5), "rounds")
                addTable(ds.Tables(6), "deliverables")

                'generate URLs to files for any publicly viewable files for authenticated users
                Dim oWebDAV As New GALTEVIO.Framework.WebDAV(userKey, companyKey, Server, oResponse, oWebDAVServerOptions.optionsString)

                Dim x As New GALTEVIO.Framework.Converters.WJsonSerializer()
                Dim oMetadata As ASObject
                Dim sMetadata As String = ""
                Dim arrPages As New ArrayList()

                If ds.Tables(0).Rows.Count > 0 Then
                    Dim dr As DataRow = ds.Tables(0).Rows(0)
                    If Not dr Is Nothing Then
                        Dim sFiles As String = u.OverrideNull(dr("Files"))
                        ' Files is a pipe-separated list, and empty entries are skipped without
                        ' using up a page number. For example, "a.jpg||b.jpg" gives page 1 as
                        ' "1.a.jpg" and page 2 as "2.b.jpg".
                        Dim arrFiles As String() = sFiles.Split("|")
                        Dim iPage As Integer = 1
                        sMetadata = u.OverrideNull(dr("Metadata"))

                        ' Blank metadata starts as an empty object. The URL builder receives this
                        ' object for every page and file, and it is saved back afterwards.
                        If sMetadata.Length > 0 Then
                            oMetadata = x.DeserializeObject(sMetadata)
                        Else
                            oMetadata = New ASObject
                        End If

                        For Each File As String In arrFiles
                            If File.Length > 0 Then
                                Dim oPage As New ASObject()
                                oPage("ReviewRoundKey") = mlReviewRoundKey
                                oPage("Page") = iPage
                                oPage("Src") = oWebDAV.getReviewRoundFileURL(mlReviewDeliverableKey, mlReviewRoundKey, iPage.ToString & "." & File, False, True, oMetadata)
                                arrPages.Add(oPage)
                                iPage = iPage + 1
                            End If
                        Next
                    End If
                End If
                data("pages") = arrPages.ToArray()

                For Each dr As DataRow In ds.Tables(3).Rows
                    dr.BeginEdit()
                    ' A row with IsURL = 1 already holds a full address in FilePath. Any other row
                    ' gets a storage URL built from FilePath.
                    dr("Src") = IIf(u.OverrideNull(dr("IsURL"), 0) = 1, u.OverrideNull(dr("FilePath")), oWebDAV.getReviewRoundFileURL(mlReviewDeliverableKey, mlReviewRoundKey, u.OverrideNull(dr("FilePath")), True, True, oMetadata))
                    ' On Amazon storage, double quotes in the URL are replaced with %22.
                    If oWebDAVServerOptions.isAmazon Or oWebDAVServerOptions.isDORLEMEXAmazon Then
                        dr("Src") = dr("Src").Replace("""", "%22")
                    End If

                    dr.EndEdit()
                Next
                addTable(ds.Tables(3), "files")

                'UPDATE XML CONTENT METADATA WITH COMMENTS FROM EXISTING CONTENT
                If Not oMetadata Is Nothing Then
                    ' Dates are written in a fixed year-month-day T hour:minute:second format, and
                    ' single quotes are doubled inside the SQL literal.
                    sMetadata = x.SerializeASObject(oMetadata, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, "UPDATE tReviewRound SET Metadata = '" & sMetadata.Replace("'", "''") & "' WHERE ReviewRoundKey = " & CStr(mlReviewRoundKey), True)
                End If

                Dim sFileID As String
                Dim aFiles As Array
                Dim oAmazon As GALTEVIO.Framework.AmazonWebDAV = Nothing
                ' On Amazon storage an attachment without a FileID is looked up by its path, and
                ' the first match's ID is written back to tAttachment so later loads skip the
                ' lookup. A failed write is ignored. One storage object is created on first need
                ' and reused for the remaining rows.
                For Each dr As DataRow In ds.Tables(4).Rows
                    dr.BeginEdit()
                    If oWebDAVServerOptions.isAmazon Or oWebDAVServerOptions.isDORLEMEXAmazon Then
                        sFileID = u.OverrideNull(dr("FileID"))
                        If sFileID.Length = 0 Then
                            If oAmazon Is Nothing Then
                                If oWebDAVServerOptions.isDORLEMEXAmazon Then
                                    oAmazon = New GALTEVIO.Framework.DORLEMEXAmazonWebDAV(userKey, companyKey, Server, oWebDAVServerOptions)
                                Else
                                    oAmazon = New GALTEVIO.Framework.AmazonWebDAV(userKey, companyKey, Server, oWebDAVServerOptions)
                                End If
                            End If
                            aFiles = oAmazon.getAttachments(u.OverrideNull(dr("Path")))
                            If aFiles.Length > 0 Then
                                sFileID = u.OverrideBlank(aFiles(0)("ID"))
                            End If
                            If sFileID.Length > 0 Then
                                'Save back to attachment
                                Try
                                    d.RemoveParameters()
                                    d.ExecNonQuery(CommandType.Text, "UPDATE tAttachment SET FileID = '" & sFileID.Replace("'", "''") & "' WHERE AttachmentKey = " & CStr(u.OverrideNull(dr("AttachmentKey"), 0)), True)
                                Catch ex As Exception

                                End Try
                            End If
                        End If

                        ' On Amazon storage the Src sent to the client is the FileID itself, with
                        ' double quotes replaced by %22.
                        dr("Src") = sFileID.Replace("""", "%22")
                    Else
                        dr("Src") = oWebDAV.getAttachmentURL(u.OverrideNull(dr("Path")), u.OverrideNull(dr("FileName")), u.OverrideNull(dr("FileID")))
                    End If
                    dr.EndEdit()
                Next
                addTable(ds.Tables(4), "attachments")

            End If
        Else
            ' No rows means the round was not found. The error code lets the client tell a
            ' logged-in user (8) from an anonymous one (7).
            oResponse.Add("Error", "This item was not found")
            If userKey > 0 Then
                oResponse("data")("ErrorCode") = 8
            Else
                oResponse("data")("ErrorCode") = 7
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the first array element contains at least one "=". An empty array
    ''' returns False.
    ''' </summary>
    Private Function authenticateQS(ByVal params As Array) As Boolean
        If params.Length > 0 Then
            If params(0).split("=").length > 1 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

#End Region

End Class


End Namespace
