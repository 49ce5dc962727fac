' Builds the body of an email about a review round, using the keys carried in an encrypted query
' string. Page_Load first requires authenticateQS to decode that string into qsHash. It then reads
' the keys, picks the status text for the message type, and calls GetData, which loads one row per
' requested round for the assigned user. The public per-row methods each take one of those rows
' and fill protected fields: the review link, file pages, due date, comments, reviewers and the
' user's last action. GetComments filters by a page's ReviewRoundFileKey, the kind of value
' GenerateFileURLs stores, while GetReviewers and GetUserAction depend on mlApprovalStepKey, which
' Page_Load sets.
Imports System.Data
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework.Common
Imports GALTEVIO.Framework
Imports com.TheSilentGroup

Namespace WJAPP.Emails
Partial Public Class ReviewApprovePlat
    Inherits Framework.MobilePage
    Private rStep As DataRowView
    Private arrDeliverables As Array
    Protected userName As String = ""
    Protected msEditLink As String = ""
    Protected msMessage As String
    Protected msCancelMessage As String
    Protected mbCancel As Boolean = False
    Protected dr As DataRowView
    ''' <summary>
    ''' Holds the name/value pairs decrypted from the QS parameter. GetData reads RoundKeys and
    ''' UserKey from it directly.
    ''' </summary>
    Private qsHash As New Hashtable
    Protected msRoundStatus As String = ""
    Protected moveStatus As Long = 0
    Protected warningMessage As String = ""
    Protected commentPage As Integer = 0
    Protected iteration As Integer = 0
    Protected sendBundleEmail As Boolean = False
    Protected notifyUserKey As Long
    Protected msErrors As String
    Protected dueDate As String
    Protected userActionDescription As String = ""
    ''' <summary>
    ''' Set to False only for the approve and reject message types.
    ''' </summary>
    Protected displaySetion As Boolean = True
    ''' <summary>
    ''' Expiry passed into the auth token in GenerateURL. When the query string has no ExpiresTime,
    ''' it defaults to five days after the page loads.
    ''' </summary>
    Protected expiresTime As String

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'CHECK HERE IF PAGE SHOULD LOAD BASED ON Presence of qs=
        If Not authenticateQS() Then
            ' Any malformed or undecryptable query string stops the load before any field is set
            ' or any data is read.
            Exit Sub
        End If
        mlUserKey = u.OverrideBlank(QS("UserKey", False), 0L, "")
        mlCompanyKey = u.OverrideBlank(QS("CompanyKey", False), 0L, "")
        mlRequestKey = u.OverrideBlank(QS("ReviewRoundKey", False), 0L, "")
        mbCancel = u.OverrideBlank(QS("Cancel", False), False, "")
        msMessageType = u.OverrideBlank(QS("MessageType", False))
        arrDeliverables = u.OverrideBlank(qsHash("RoundKeys")).Split("|")
        mlApprovalStepKey = u.OverrideBlank(QS("ApprovalStepKey", False), 0L, "")
        moveStatus = u.OverrideBlank(QS("MoveStatus", False), False, "")
        commentPage = u.OverrideBlank(QS("Page", False), 0L, "")
        notifyUserKey = u.OverrideBlank(QS("NotifyUserKey", False), 0L, "")
        expiresTime = u.OverrideBlank(QS("ExpiresTime", False), Date.Now.AddDays(5).ToString)
        'If Round is not supplied the deliverables information will not be generated
        If mlUserKey = 0 Or mlCompanyKey = 0 Or arrDeliverables.Length = 0 Or u.OverrideBlank(qsHash("RoundKeys")).Length = 0 Then Exit Sub
        ' Message types outside these five cases leave msMessage and msRoundStatus at their
        ' defaults, but the data is still loaded.
        Select Case msMessageType
            Case "approve"
                displaySetion = False
                msRoundStatus = "(APPROVED)"
                userName = bi.GetUserName(mlUserKey)
                msMessage = userName & " approved the step."
                ' When MoveStatus equals 6, a second paragraph is appended to the approval
                ' message.
                If moveStatus = 6 Then
                    msMessage &= "<br/><br/>This step has been marked as 'changes needed' but is still open for comments."
                End If
            Case "cancel"
                msRoundStatus = "(CANCELLED)"
                msMessage = "This round has been cancelled."
            Case "complete"
                msRoundStatus = "(COMPLETE)"
                msMessage = "This round has been completed."
            Case "newStep"
                msRoundStatus = "(STEP COMPLETE)"
                msMessage = "This step has been completed."
            Case "reject"
                displaySetion = False
                msRoundStatus = "(CHANGES NEEDED)"
                userName = bi.GetUserName(mlUserKey)
                msMessage = userName & " set this step to 'changes needed'."
        End Select

        ' This call must come after authenticateQS, because GetData reads the round keys and
        ' assigned user from qsHash rather than from the typed fields above.
        GetData()
        Exit Sub
    End Sub
    Private Function authenticateQS() As Boolean

        'determine if the querystring is properly encrypted and hasn't been changed
        Dim fullquerystring As Array = u.Decrypt(Request.QueryString("QS"), True, False).Split("&")
        If fullquerystring.Length > 0 Then
            For i As Integer = 0 To fullquerystring.Length - 1
                ' Only the text before the second "=" is kept as the value, so "k=a=b" stores "a".
                ' A piece with no "=" rejects the whole string. An empty decrypted string yields
                ' one empty piece, so it also fails.
                If fullquerystring(i).split("=").length > 1 Then
                    ' Hashtable.Add throws on a repeated key, so a name appearing twice raises an
                    ' exception instead of overwriting the first value.
                    qsHash.Add(fullquerystring(i).split("=")(0), fullquerystring(i).split("=")(1))
                Else
                    Return False
                End If
            Next
            Return True
        Else
            Return False
        End If

    End Function
    Public Sub GenerateURL(ByVal dr As DataRowView)
        Dim paramString As String = ""
        ' When the step needs no login, an auth token for notifyUserKey and the row's company is
        ' appended. It is added outside the encrypted part, as a separate "a" parameter.
        If u.OverrideBlank(dr("LoginRequired"), 0L, "") = 0 Then
            paramString = "&a=" & u.getEncryptedAuthToken(u.OverrideBlank(notifyUserKey, 0L, ""), u.OverrideBlank(dr("CompanyKey"), 0L, ""), u.OverrideBlank(expiresTime, ""), "")
        End If
        Dim query As String = u.Encrypt("aid=projects.deliverables.rounds.review&k=" & dr("ReviewRoundKey"), True, False, False) & paramString
        ' The comparison is made on the upper-cased setting, so "Development" and "development"
        ' both select the localhost link.
        If u.GetAppSetting("InstallLocation").toUpper = "DEVELOPMENT" Then
            msEditLink = "http://localhost/WJAPP?QS=" & query
        Else
            msEditLink = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum?QS=" & query

        End If
    End Sub
    Public Sub GenerateFileURLs(ByVal dr As DataRowView)
        Dim office As Long = u.OverrideNull(dr("OfficeKey"), 0L)
        Dim options As WebDAVServerOptions = bi.GetWebDAVServerOptions(mlCompanyKey, office)
        Dim webdav As New WebDav(mlUserKey, mlCompanyKey, Server, Nothing, options.optionsString)
        Dim sFiles As String = u.OverrideNull(dr.Item("Files"))
        Dim arrFiles() As String = sFiles.Split("|")
        ' Page numbers start at 1 and follow the row order returned for the round's files.
        Dim i As Integer = 1
        ' The page list is replaced on every call, so it only ever holds the files of the last row
        ' passed in.
        allPages = New System.Collections.ArrayList()
        d.RemoveParameters(False)
        d.AddParameter("@ReviewRoundKey", dr("ReviewRoundKey"), 0, 0)
        Dim fileDt As DataTable = d.ExecuteDataTable("sptReviewRoundFileGet")
        For Each fileDr As Data.DataRow In fileDt.Rows
            Dim file As New Fluorine.ASObject
            file.Item("PageNum") = i
            file.Item("ReviewRoundFileKey") = fileDr("ReviewRoundFileKey")
            ' Entries flagged IsURL keep their stored path as the link. All other files get a
            ' WebDAV URL built from the deliverable key, the round key and the file path.
            If fileDr("IsURL") = 1 Then
                file.Item("FilePath") = fileDr("FilePath")
            Else
                file.Item("FilePath") = webdav.getReviewRoundFileURL(CLng(dr("ReviewDeliverableKey")), CLng(dr("ReviewRoundKey")), CStr(fileDr("FilePath")), True, True, Nothing)
            End If
            allPages.Add(file)
            i += 1
        Next

    End Sub

    Public Sub GetDueDate(ByVal dr As DataRowView)
        If u.OverrideBlank(dr("StepUserDueDate")).length > 0 Then
            ' The due date is shifted into the assigned user's time zone and formatted as "f", a
            ' full date with short time. The query supplies time zone index 35 when the user has
            ' none.
            dueDate = u.ToLocalTime(dr("StepUserDueDate"), dr("TimeZoneIndex"), -1, #1/1/1900#, False).ToString("f")
        Else
            dueDate = ""
        End If
    End Sub

    Public Function GetApprovalStepKey(ByVal value As Long) As Long
        Dim processHelper As New ApprovalProcessV2
        ' The lookup is always made for the tReviewRound entity type.
        Return processHelper.GetApprovalStepKey(value, "tReviewRound")
    End Function

    Private Sub GetData()
        Dim arrDel As Array = u.OverrideBlank(qsHash("RoundKeys")).Split(",")
        ' The #reviewRoundKeys table exists only for its SQL Server session. Automatic closing is
        ' therefore switched off until the final SELECT has read from it, then restored at the
        ' end.
        d.AutoCloseConnection = False
        Dim sSQL As String = "CREATE TABLE #reviewRoundKeys (ReviewRoundKey int NULL)"

        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, sSQL, True)
        ' Each comma-separated round key is inserted as its own parameterised row. The SELECT
        ' joins on these rows to restrict results to the requested rounds.
        For Each key In arrDel
            d.RemoveParameters(False)
            d.AddParameter("@rrKey", u.OverrideBlank(key, 0L, ""), 0, 0)
            sSQL = " INSERT #reviewRoundKeys (ReviewRoundKey) VALUES (@rrKey)"
            d.ExecNonQuery(CommandType.Text, sSQL, True)

        Next

        d.RemoveParameters(False)
        d.AddParameter("@assignedUserKey", qsHash("UserKey"), 0, 0)
        sSQL = "  SELECT d.*, ISNULL(p.ProjectNumber, cp.CampaignID) as ProjectNumber, ISNULL(p.ProjectName, cp.CampaignName) as ProjectName, s.Instructions, r.ReviewRoundKey, su.AssignedUserKey, " _
            & " s.LoginRequired, r.RoundName, r.Files, p.OfficeKey, s.EnableRouting, s.DueDate As StepDueDate, su.DueDate As StepUserDueDate , ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex, s.ApprovalStepKey "
        sSQL &= " FROM tReviewDeliverable d (NOLOCK) "
        sSQL &= " INNER JOIN tReviewRound r (NOLOCK) ON r.ReviewDeliverableKey = d.ReviewDeliverableKey "
        sSQL &= " INNER JOIN tApprovalStep s(NOLOCK) on s.EntityKey = r.ReviewRoundKey "
        sSQL &= " INNER JOIN tApprovalStepUser su (NOLOCK) on su.ApprovalStepKey = s.ApprovalStepKey "
        sSQL &= " LEFT OUTER JOIN tUser u (NOLOCK) on su.AssignedUserKey = u.UserKey "
        sSQL &= " LEFT OUTER JOIN tProject p (NOLOCK) on p.ProjectKey = d.ProjectKey "
        ' A negative ProjectKey refers to a campaign: ProjectKey -12 matches CampaignKey 12. The
        ' ISNULLs above then take the campaign's ID and name when no project matches.
        sSQL &= " LEFT OUTER JOIN tCampaign cp (NOLOCK) on cp.CampaignKey = d.ProjectKey * -1 "
        sSQL &= " INNER JOIN #reviewRoundKeys ON r.ReviewRoundKey = #reviewRoundKeys.ReviewRoundKey"
        sSQL &= " AND s.Entity = 'tReviewRound'"
        ' Only steps of the review round entity assigned to the user named in the query string are
        ' returned, giving one row per matching round and step.
        sSQL &= " AND su.AssignedUserKey = @assignedUserKey"
        dv = d.ExecuteDataView(CommandType.Text, sSQL)
        If Not d.Populated Then
            msErrors = d.ErrorsHTML
        Else
            ' Two or more returned rows, for example two rounds in one notification, mark the
            ' email as a bundle.
            If dv.Table.Rows.Count > 1 Then sendBundleEmail = True
        End If
        d.AutoCloseConnection = True


    End Sub
    Public Sub WriteCountsToLog(ByVal dr As DataRowView, ByVal count As Short)
        ' Counts are logged only for one specific company key.
        If u.OverrideBlank(dr("CompanyKey"), 0L, "") = 92023 Then
            u.writeToLog("From WriteCountsToLog()) allPages.Count: " & u.OverrideBlank(count), "Issue408855.wjlog")
            u.writeToLog("From WriteCountsToLog()) If allPages.Count is zero then that's the probelm driving the mmising comments in the template. Here it is again: " & u.OverrideBlank(count), "Issue408855.wjlog")
        End If
    End Sub
    Public Sub GetComments(ByVal dr As DataRowView, ByVal page As Fluorine.ASObject)
        If u.OverrideBlank(dr("CompanyKey"), 0L, "") = 92023 Then
            u.writeToLog("From GetComments()) ReviewDeliverableKey: " & u.OverrideBlank(dr("ReviewDeliverableKey")), "Issue408855.wjlog")
            u.writeToLog("From GetComments()) ReviewRoundKey: " & u.OverrideBlank(dr("ReviewRoundKey")), "Issue408855.wjlog")
            u.writeToLog("From GetComments()) UserKey: " & u.OverrideBlank(dr("AssignedUserKey")), "Issue408855.wjlog")
        End If
        d.RemoveParameters(False)
        d.AddParameter("ReviewDeliverableKey", dr("ReviewDeliverableKey"), 0, 0)
        d.addParameter("ReviewRoundKey", dr("ReviewRoundKey"), 0, 0)
        d.AddParameter("UserKey", dr("AssignedUserKey"), 0, 0)
        Dim ds As DataSet = d.ExecuteDataset("sptReviewCommentGet")
        ' The comments are read from the second table of the returned set.
        comments = ds.Tables(1).DefaultView
        ' For a page whose ReviewRoundFileKey is 42, the filter becomes "ReviewRoundFileKey = 42",
        ' so the view shows only that file's comments.
        comments.RowFilter = "ReviewRoundFileKey = " & page("ReviewRoundFileKey")
        If u.OverrideBlank(dr("CompanyKey"), 0L, "") = 92023 Then
            u.writeToLog("From GetComments()) comments.RowFilter: " & u.OverrideBlank(comments.RowFilter), "Issue408855.wjlog")
            u.writeToLog("From GetComments()) comments.Count: " & u.OverrideBlank(comments.Count), "Issue408855.wjlog")
        End If
        If Not d.Populated Then
            msErrors = d.ErrorsHTML
            If companyKey = 92023 Then
                u.writeToLog("(vb GetComments()) Errors: " & u.OverrideBlank(msErrors), "Issue408855.wjlog")
            End If
        End If

    End Sub
    Public Sub GetReviewers(ByVal dr As DataRowView)
        d.RemoveParameters(False)
        d.AddParameter("ReviewRoundKey", dr("ReviewRoundKey"), 0, 0)
        Dim ds As DataSet = d.ExecuteDataset("sptReviewRoundGetReviewers")
        reviewers = ds.Tables(0).DefaultView
        If mlApprovalStepKey > 0 Then
            ' Action 1 rows become approves, Action 2 rows become rejects, and rows with no Action
            ' become nodecision. Each ToTable snapshot is taken before the filter changes, so the
            ' three tables do not share rows.
            reviewers.RowFilter = "ApprovalStepKey = " & mlApprovalStepKey & " And Action = 1"
            approves = reviewers.ToTable().Copy()
            reviewers.RowFilter = "ApprovalStepKey = " & mlApprovalStepKey & " And Action = 2"
            rejects = reviewers.ToTable.Copy()
            ' The reviewers view is left filtered to the no-decision rows of the current step.
            reviewers.RowFilter = "ApprovalStepKey = " & mlApprovalStepKey & " And Action IS NULL"
            nodecision = reviewers.ToTable.Copy()
        End If
        If Not d.Populated Then msErrors = d.ErrorsHTML
    End Sub
    Public Sub GetUserAction(dr As DataRowView)
        If mlApprovalStepKey > 0 Then
            ' get the user's latest action description
            If mlUserKey > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@ApprovalStepKey", mlApprovalStepKey, 0, 0)
                d.AddParameter("@UserKey", mlUserKey, 0, 0)
                ' IgnoreActiveState is passed as 1 so that the user's action row is requested
                ' regardless of its active state.
                d.AddParameter("@IgnoreActiveState", 1, 0, 0)
                Dim userAction As DataRow = d.ExecuteDataRow("sptApprovalStepUserGet")
                If d.Populated Then
                    ' Without a step key, without a user key, or when no row is returned, the
                    ' description falls back to an empty string.
                    userActionDescription = userAction("ActionDescription")
                Else
                    userActionDescription = ""
                End If
            Else
                userActionDescription = ""
            End If

        Else
            userActionDescription = ""
        End If

    End Sub

End Class
End Namespace
