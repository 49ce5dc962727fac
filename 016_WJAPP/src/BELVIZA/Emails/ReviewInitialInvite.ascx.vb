' Gathers the data for a review-round invitation email sent to one assigned user. Page_Load first
' decrypts the QS parameter into qsHash with authenticateQS. Only if that succeeds does it read
' the keys, the expiry and the skip flags. GetData then loads into dv one row per approval-step
' assignment of that user across the listed review rounds, and marks the email as a bundle when
' more than one row comes back. The public per-row methods each take one of those rows and
' overwrite shared fields (msEditLink, allPages, dueDate, comments, reviewers and the decision
' tables), so each result holds only for the last row passed in.
Imports FCL = com.TheSilentGroup.Fluorine

Namespace WJAPP.Emails
Public Class ReviewInitialInvite
    Inherits WJAPP.Framework.MobilePage
    Protected mlRequestKey As Long
    Protected mlCompanyKey As Long
    Protected msRequestID As String
    Protected msSubject As String
    Protected msMessageType As String
    Private rStep As DataRowView
    Private arrDeliverables As Array
    Protected allPages As FCL.ASObject
    Protected mlApprovalStepKey As Long
    Protected mlUserKey As Long
    Protected msEditLink As String = ""
    Protected msMessage As String
    Protected msCancelMessage As String
    Protected mbCancel As Boolean = False
    Protected dr As DataRowView
    Protected comments As DataView
    Protected reviewers As DataView
    Protected approves As DataTable
    Protected rejects As DataTable
    Protected nodecision As DataTable
    ''' <summary>
    ''' Filled by authenticateQS with one entry per decrypted name=value pair; Hashtable.Add throws
    ''' if the same name appears twice.
    ''' </summary>
    Private qsHash As New Hashtable
    Protected msRoundStatus As String = ""
    Protected moveStatus As Long = 0
    Protected warningMessage As String = ""
    Protected commentPage As Integer = 0
    Protected iteration As Integer = 0
    ''' <summary>
    ''' Any non-zero value stops GenerateURL from adding a sign-in token to the link.
    ''' </summary>
    Protected skipped As Integer = 0
    Protected sendBundleEmail As Boolean = False
    Protected notifyUserKey As Long
    Protected msErrors As String
    Protected dueDate As String
    ''' <summary>
    ''' Passed to the auth token in GenerateURL; when the query string has no ExpiresTime it
    ''' defaults to five days from now, stored as a string.
    ''' </summary>
    Protected expiresTime As String

    ''' <summary>
    ''' When authenticateQS returns False, nothing below runs and every field keeps its declared
    ''' default.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If authenticateQS() Then
            mlUserKey = u.OverrideBlank(QS("UserKey"), 0)
            mlCompanyKey = u.OverrideBlank(QS("CompanyKey"), 0)
            mlRequestKey = u.OverrideBlank(QS("ReviewRoundKey"), 0)
            mbCancel = u.OverrideBlank(QS("Cancel"), False)
            msMessageType = u.OverrideBlank(QS("MessageType"))
            ' RemoveEmptyEntries means an empty RoundKeys value gives a zero-length array, which
            ' the guard below treats as nothing to send.
            arrDeliverables = u.OverrideBlank(qsHash("RoundKeys")).Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
            mlApprovalStepKey = u.OverrideBlank(QS("ApprovalStepKey"), 0)
            moveStatus = u.OverrideBlank(QS("MoveStatus"), False)
            commentPage = u.OverrideBlank(QS("Page"), 0)
            notifyUserKey = u.OverrideBlank(QS("NotifyUserKey"), 0)
            expiresTime = u.OverrideBlank(QS("ExpiresTime"), Date.Now.AddDays(5).ToString)
            skipped = u.OverrideBlank(QS("Skipped"), 0)

            If mlUserKey = 0 Or mlCompanyKey = 0 Or arrDeliverables.Length = 0 Then Return
            msMessage = "[MESSAGE]"
            GetData()
        End If
    End Sub
    ''' <summary>
    ''' Decrypts the QS value, splits it on "&amp;" and then each piece on "=";
    ''' "RoundKeys=5,6&amp;Skipped=1" gives two entries. A piece with no "=" makes it return False,
    ''' but the pairs added before it stay in qsHash.
    ''' </summary>
    Private Function authenticateQS() As Boolean
        Dim params As Array = u.Decrypt(Request.QueryString("QS"), True).Split("&")
        If (params.Length > 0) Then
            For index = 0 To params.Length - 1
                If (params(index).split("=").length > 1) Then
                    qsHash.Add(params(index).split("=")(0), params(index).split("=")(1))
                Else
                    Return False
                End If
            Next
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Builds msEditLink in one of three forms: a development localhost link with an encrypted
    ''' aid/k pair; a plain platinum link when the company has an SSOURLPrefix; or otherwise an
    ''' EncryptQS value carrying the round and step keys. Each final URL goes through bi.insertUrl
    ''' with the company key, the assigned user and the company's default email expiration days.
    ''' </summary>
    Public Sub GenerateURL(ByVal dr As DataRowView)
        Dim sAuthToken As String = ""

        ' A token is added only when the step does not require login and skipped is 0; otherwise
        ' sAuthToken stays "" and the link carries no credentials.
        If u.OverrideBlank(dr("LoginRequired"), 0) = 0 And skipped = 0 Then
            sAuthToken = "&a=" & u.getEncryptedAuthToken(u.OverrideBlank(dr("AssignedUserKey"), 0), u.OverrideBlank(dr("CompanyKey"), 0), u.OverrideBlank(expiresTime, ""))
        End If

        Dim drSettings As DataRow = bi.GetPreferenceRow(u.OverrideBlank(dr("CompanyKey"), 0))
        If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
            ' In this branch the token is appended after encryption, while in the last branch it
            ' is encrypted together with the keys.
            Dim sEnc As String = u.Encrypt("aid=projects.deliverables.rounds.review&k=" & dr("ReviewRoundKey"), True) & sAuthToken
            msEditLink = bi.insertUrl(u.OverrideBlank(dr("CompanyKey"), 0), u.OverrideBlank(dr("AssignedUserKey"), 0), "http://localhost/WJAPP?QS=" & sEnc, bi.getCompanyEmailExpirationDaysDefault(u.OverrideBlank(dr("CompanyKey"), 0)))
        Else
            Dim sEnc As String = ""
            If Not u.OverrideNull(drSettings("SSOURLPrefix")).Length = 0 Then
                sEnc = "platinum?aid=projects.deliverables.rounds.review&k=" & dr("ReviewRoundKey") & sAuthToken
                msEditLink = bi.insertUrl(u.OverrideBlank(dr("CompanyKey"), 0), u.OverrideBlank(dr("AssignedUserKey"), 0), u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & sEnc, bi.getCompanyEmailExpirationDaysDefault(u.OverrideBlank(dr("CompanyKey"), 0)))
            Else
                ' The step key is looked up again for this round on every call, rather than taken
                ' from the row's ApprovalStepKey column.
                sEnc = u.EncryptQS("reviewRoundKey=" & dr("ReviewRoundKey") & "&stepKey=" & GetApprovalStepKey(dr("ReviewRoundKey")) & sAuthToken)
                msEditLink = bi.insertUrl(u.OverrideBlank(dr("CompanyKey"), 0), u.OverrideBlank(dr("AssignedUserKey"), 0), u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum/default.aspx?QS=" & sEnc, bi.getCompanyEmailExpirationDaysDefault(u.OverrideBlank(dr("CompanyKey"), 0)))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replaces allPages with the files of the row's round, numbered from 1 in query order. Entries
    ''' marked IsURL keep their stored path; the others are resolved through WebDAV using the
    ''' deliverable and round keys and the office's server options.
    ''' </summary>
    Public Sub GenerateFileURLs(ByVal dr As DataRowView)
        d.RemoveParameters()
        d.AddParameter("@reviewRoundKey", u.OverrideNull(dr("ReviewRoundKey"), 0).ToString)
        Dim arrFiles As Array = u.getArrayFromDataTable(d.ExecuteDataTable(CommandType.Text, "SELECT * FROM tReviewRoundFile (nolock) WHERE ReviewRoundKey = @reviewRoundKey"))
        Dim officeKey As Long = u.OverrideNull(dr("OfficeKey"), 0)
        Dim DAVServerOptions As GALTEVIO.Framework.WebDAVServerOptions
        DAVServerOptions = bi.GetWebDAVServerOptions(mlCompanyKey, officeKey)
        Dim DAV As New GALTEVIO.Framework.WebDAV(mlUserKey, mlCompanyKey, Server, , DAVServerOptions.optionsString)
        Dim files As String = u.OverrideNull(dr("Files"))
        Dim intCounter As Integer = 1

        allPages = New FCL.ASObject
        ' With three files the keys are 1, 2 and 3, whatever the mix of URL and stored files.
        For Each file As FCL.ASObject In arrFiles
            If file("IsURL") = 1 Then
                allPages.Add(intCounter, file("FilePath"))
            Else
                allPages.Add(intCounter, DAV.getReviewRoundFileURL(CLng(dr("ReviewDeliverableKey")), CLng(dr("ReviewRoundKey")), file("FilePath")))
            End If
            intCounter += 1
        Next

    End Sub
    ''' <summary>
    ''' Converts the step-user due date into the assignee's time zone (the query defaults
    ''' TimeZoneIndex to 35 when the user has none) and formats it with the "f" pattern (long date,
    ''' short time); a blank due date gives "".
    ''' </summary>
    Public Sub GetDueDate(ByVal dr As DataRowView)
        If u.OverrideBlank(dr("StepUserDueDate")).Length > 0 Then
            Dim dueD As Date = u.ToLocalTime(dr("StepUserDueDate"), dr("TimeZoneIndex"),, #12/30/1899#)
            dueDate = dueD.ToString("f")
        Else
            dueDate = ""
        End If

    End Sub
    Public Function GetApprovalStepKey(ByVal value As Long) As Long
        Dim ap As New GALTEVIO.Framework.Common.ApprovalProcessV2()
        Return ap.GetApprovalStepKey(value, "tReviewRound")
    End Function

    ''' <summary>
    ''' AutoCloseConnection is turned off so the #reviewRoundKeys temp table, which SQL Server
    ''' scopes to the connection, survives across the separate commands until the final select; it
    ''' is turned back on at the end.
    ''' </summary>
    Private Sub GetData()
        Dim arrRoundKeys As Array = qsHash("RoundKeys").Split(",")
        d.AutoCloseConnection = False
        Dim sSQL As String = "CREATE TABLE #reviewRoundKeys (ReviewRoundKey int NULL)"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sSQL)
        ' Each comma-separated key is inserted as a parameter, with 0 as the fallback for a blank
        ' entry.
        For Each RKey In arrRoundKeys
            d.RemoveParameters()
            d.AddParameter("@rrKey", u.OverrideBlank(RKey, 0))
            sSQL = " INSERT #reviewRoundKeys (ReviewRoundKey) VALUES (@rrKey)"
            d.ExecNonQuery(CommandType.Text, sSQL)
        Next
        d.RemoveParameters()
        d.AddParameter("@assignedUserKey", mlUserKey)
        ' Deliverable joins round, then the approval step for that round (Entity 'tReviewRound'),
        ' then step users limited to the current user; the user and project joins are outer joins,
        ' and the temp-table join keeps only the listed rounds. A round with several steps
        ' assigned to the same user therefore yields several rows.
        sSQL = "  SELECT d.*, p.ProjectNumber, p.ProjectName, s.Instructions, r.ReviewRoundKey, su.AssignedUserKey, " & _
                " s.LoginRequired, r.RoundName, r.Files, p.OfficeKey, s.EnableRouting, s.DueDate As StepDueDate, su.DueDate As StepUserDueDate , ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex, s.ApprovalStepKey "
        sSQL += " FROM tReviewDeliverable d (NOLOCK) "
        sSQL += " INNER JOIN tReviewRound r (NOLOCK) ON r.ReviewDeliverableKey = d.ReviewDeliverableKey "
        sSQL += " INNER JOIN tApprovalStep s(NOLOCK) on s.EntityKey = r.ReviewRoundKey "
        sSQL += " INNER JOIN tApprovalStepUser su (NOLOCK) on su.ApprovalStepKey = s.ApprovalStepKey "
        sSQL += " LEFT OUTER JOIN tUser u (NOLOCK) on su.AssignedUserKey = u.UserKey "
        sSQL += " LEFT OUTER JOIN tProject p (NOLOCK) on p.ProjectKey = d.ProjectKey "
        sSQL += " INNER JOIN #reviewRoundKeys ON r.ReviewRoundKey = #reviewRoundKeys.ReviewRoundKey"
        sSQL += " AND s.Entity = 'tReviewRound'"
        sSQL += " AND su.AssignedUserKey = @assignedUserKey"
        d.RemoveParameters()
        d.AddParameter("@assignedUserKey", mlUserKey)
        dv = d.ExecuteDataView(CommandType.Text, sSQL)
        If Not d.Populated Then
            msErrors = d.ErrorsHTML
        Else
            ' More than one row means several assignments for this user, so the email is flagged
            ' to go out as a bundle.
            If dv.Table.Rows.Count > 1 Then
                sendBundleEmail = True
            End If

        End If
        d.AutoCloseConnection = True
    End Sub
    Public Sub GetComments(ByVal dr As DataRowView)
        d.RemoveParameters()
        d.AddParameter("ReviewDeliverableKey", dr("ReviewDeliverableKey"))
        d.AddParameter("ReviewRoundKey", dr("ReviewRoundKey"))
        d.AddParameter("UserKey", dr("AssignedUserKey"))
        Dim ds As DataSet = d.ExecuteDataset("sptReviewCommentGet")
        ' The comments come from the second result set of the procedure, not the first.
        comments = ds.Tables(1).DefaultView
        If Not d.Populated Then
            msErrors = d.ErrorsHTML
        End If
    End Sub
    Public Sub GetReviewers(ByVal dr As DataRowView)
        d.RemoveParameters()
        d.AddParameter("ReviewRoundKey", dr("ReviewRoundKey"))
        ' RoutingOrder = 1 is sent only when the step has routing enabled; otherwise the procedure
        ' gets just the round key.
        If u.OverrideBlank(dr("EnableRouting"), 0) = 1 Then
            d.AddParameter("RoutingOrder", 1)
        End If

        Dim ds As DataSet = d.ExecuteDataset("sptReviewRoundGetReviewers")
        reviewers = ds.Tables(0).DefaultView
        ' Takes three snapshot copies for the current step: Action 1, Action 2 and no action yet.
        ' The last filter stays on reviewers, so the view then shows only undecided rows; when
        ' mlApprovalStepKey is 0, the three tables keep their earlier values.
        If mlApprovalStepKey > 0 Then
            reviewers.RowFilter = "ApprovalStepKey = " & mlApprovalStepKey & " And Action = 1"
            approves = reviewers.ToTable().Copy()
            reviewers.RowFilter = "ApprovalStepKey = " & mlApprovalStepKey & " And Action = 2"
            rejects = reviewers.ToTable().Copy()
            reviewers.RowFilter = "ApprovalStepKey = " & mlApprovalStepKey & " And Action IS NULL"
            nodecision = reviewers.ToTable().Copy()
        End If
        If Not d.Populated Then
            msErrors = d.ErrorsHTML
        End If
    End Sub


End Class
End Namespace
