' Turns an encrypted query string into the data for a review-round status email. The query string
' is decrypted into qsHash, Page_Load copies its values into fields and picks the status text from
' the message type, and GetData loads the matching rounds into dv. The remaining Public methods
' each take one of those rows and fill protected fields: the review link, file URLs, due date,
' comments, the reviewer tables and the user's action text. All queries go through the shared
' object d, so each method clears its parameters first, and any query error is written to
' msErrors.
Imports com.TheSilentGroup.Fluorine
Imports System.Collections
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common
Imports Newtonsoft.Json

Namespace WJAPP.Emails
Partial Public Class ReviewApprove
	Inherits WJAPP.Framework.MobilePage

    Protected mlRequestKey, mlCompanyKey As Long
    Protected msRequestID, msSubject, msMessageType As String
    Private rStep As DataRowView
    Private arrDeliverables As Array
    Protected allPages As ASObject
    Protected mlApprovalStepKey, mlUserKey As Long
    Protected userName As String = ""
    Protected msEditLink As String = ""
    Protected msMessage, msCancelMessage As String
    Protected mbCancel As Boolean = False
    Protected dr As DataRowView
    Protected comments, reviewers As DataView
    Protected approves, rejects, nodecision As DataTable

    ''' <summary>
    ''' Holds the name/value pairs decrypted by authenticateQS. GetData reads RoundKeys and UserKey
    ''' directly from it.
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
    ''' Cleared for the approve and reject message types and left True for every other type.
    ''' </summary>
    Protected displaySetion As Boolean = True
    Protected expiresTime As String

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Nothing is loaded when the decrypted query string is malformed, so every field keeps its
		' initial value.
		If Me.authenticateQS() Then
            mlUserKey = u.OverrideBlank(QS("UserKey"), 0)
            mlCompanyKey = u.OverrideBlank(QS("CompanyKey"), 0)
            mlRequestKey = u.OverrideBlank(QS("ReviewRoundKey"), 0)
            mbCancel = u.OverrideBlank(QS("Cancel"), False)
            msMessageType = u.OverrideBlank(QS("MessageType"))
            ' Empty entries are dropped, so "12||" gives one element. Below, the array is used to
            ' test whether any round key was passed.
            arrDeliverables = u.OverrideBlank(qsHash.Item("RoundKeys")).Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
            mlApprovalStepKey = u.OverrideBlank(QS("ApprovalStepKey"), 0)
            moveStatus = u.OverrideBlank(QS("MoveStatus"), False)
            commentPage = u.OverrideBlank(QS("Page"), 0)
            notifyUserKey = u.OverrideBlank(QS("NotifyUserKey"), 0)
            ' When no expiry is given, the fallback is the current server time plus five days, as
            ' text. GenerateURL passes this value into the auth token.
            expiresTime = u.OverrideBlank(QS("ExpiresTime"), DateTime.Now.AddDays(5).ToString)

            ' GetData is skipped when the user key, the company key or the round keys are missing,
            ' and dv is then never filled.
            If mlUserKey = 0 Or mlCompanyKey = 0 Or arrDeliverables.Length = 0 Then
                Return
            End If

            ' A message type not listed here leaves msMessage and msRoundStatus unset, but GetData
            ' still runs.
            Select Case msMessageType
                Case "approve"
                    displaySetion = False
                    msRoundStatus = "(APPROVED)"
                    userName = bi.GetUserName(mlUserKey)
                    msMessage = userName & " approved the step."
                    ' With the approve type, a MoveStatus of 6 adds a second paragraph to the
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

            Me.GetData()
        End If
	End Sub

    ''' <summary>
    ''' Splits the decrypted text on "&amp;" and each pair on "=". Any pair without "=" fails the
    ''' whole check. A repeated key makes Hashtable.Add throw. For "a=b=c", only "b" is stored for
    ''' "a".
    ''' </summary>
    Private Function authenticateQS() As Boolean
        Dim arrVars As Array
        arrVars = u.Decrypt(Request.QueryString.Item("QS")).Split("&")

        If arrVars.Length > 0 Then
            For i As Int32 = 0 To arrVars.Length - 1 Step 1
                If arrVars(i).split("=").length > 1 Then
                    qsHash.Add(arrVars(i).split("=")(0), arrVars(i).split("=")(1))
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
        Dim sAuth As String = ""
        ' An auth token is added only when the row's LoginRequired is 0 or blank, so the recipient
        ' can open the link without logging in until expiresTime. The token is appended after the
        ' encrypted part, not inside it.
        If u.OverrideBlank(dr("LoginRequired"), 0) = 0 Then
            sAuth = "&a=" & u.getEncryptedAuthToken(u.OverrideBlank(notifyUserKey, 0), u.OverrideBlank(dr("CompanyKey"), 0), u.OverrideBlank(expiresTime), "")
        End If
        Dim sQS = u.Encrypt("aid=projects.deliverables.rounds.review&k=" & dr("ReviewRoundKey")) & sAuth

        ' The comparison uses ToUpper, so it ignores case. Any other install location builds the
        ' link from the PublicSiteAddress setting.
        If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
            msEditLink = "http://localhost/WJAPP?QS=" & sQS
        Else
            msEditLink = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum/default.aspx?QS=" & sQS
        End If
    End Sub

    Public Sub GenerateFileURLs(ByVal dr As DataRowView)
        d.RemoveParameters()
        d.AddParameter("@reviewRoundKey", u.OverrideNull(dr("ReviewRoundKey"), 0).ToString)
        ' Each file row of the round becomes one page. It replaces allPages on every call.
        Dim arrFiles As Array = u.getArrayFromDataTable(d.ExecuteDataTable(CommandType.Text, "SELECT * FROM tReviewRoundFile (nolock) WHERE ReviewRoundKey = @reviewRoundKey"))
        Dim lOfficeKey = u.OverrideNull(dr("OfficeKey"), 0)

        Dim oWebDAVOptions As WebDAVServerOptions = bi.GetWebDAVServerOptions(mlCompanyKey, lOfficeKey)
        Dim oDav As New WebDAV(mlUserKey, mlCompanyKey, Server, Nothing, oWebDAVOptions.optionsString)

        Dim sFiles As String = u.OverrideNull(dr("Files"))
        Dim i As Integer = 1
        allPages = New ASObject

        ' Pages are keyed from 1 in query order. Rows with IsURL = 1 keep their stored path, and
        ' the others get a WebDAV URL built from the deliverable, round and file path.
        For Each item As ASObject In arrFiles
            If item("IsURL") = 1 Then
                allPages.add(i, item("FilePath"))
            Else
                allPages.add(i, oDav.getReviewRoundFileURL(dr("ReviewDeliverableKey"), dr("ReviewRoundKey"), item("FilePath")))
            End If
            i += 1
        Next
    End Sub

    ''' <summary>
    ''' Uses the step user's due date, converted with the row's TimeZoneIndex, in "f" format (long
    ''' date, short time). A blank date gives an empty string.
    ''' </summary>
    Public Sub GetDueDate(ByVal dr As DataRowView)
        If u.OverrideBlank(dr("StepUserDueDate")).Length > 0 Then
            Dim d As DateTime = u.ToLocalTime(dr("StepUserDueDate"), dr("TimeZoneIndex"))
            dueDate = d.ToString("f")
        Else
            dueDate = ""
        End If
    End Sub
    ''' <summary>
    ''' Delegates to ApprovalProcessV2 with the entity name fixed to "tReviewRound".
    ''' </summary>
    Public Function GetApprovalStepKey(ByVal value As Long) As Long
        Dim oAppProc As New ApprovalProcessV2
        Return oAppProc.GetApprovalStepKey(value, "tReviewRound")
    End Function

    Private Sub GetData()

        Dim arrKeys As Array = qsHash("RoundKeys").Split(",")
        ' Keeps the connection open across the calls below, because the #reviewRoundKeys temp
        ' table lives only as long as that session. It is reset to True at the end.
        d.AutoCloseConnection = False
        Dim sSQL As String

        sSQL = "CREATE TABLE #reviewRoundKeys (ReviewRoundKey int NULL)"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sSQL)

        ' One parameterized INSERT per key. Here the keys are split on ",", not on "|" as in
        ' Page_Load.
        For Each pKey In arrKeys
            d.RemoveParameters()
            d.AddParameter("@rrKey", u.OverrideBlank(pKey, 0))
            sSQL = " INSERT #reviewRoundKeys (ReviewRoundKey) VALUES (@rrKey)"
            d.ExecNonQuery(CommandType.Text, sSQL)
        Next
        d.RemoveParameters()
        d.AddParameter("@assignedUserKey", qsHash("UserKey"))

        ' Returns one row per round, per approval step of that round, for the assigned user. When
        ' no project matches, the campaign columns are used instead. The campaign key is the
        ' negated project key, so ProjectKey -12 matches CampaignKey 12. The time zone falls back
        ' to 35.
        sSQL = "  SELECT d.*, ISNULL(p.ProjectNumber, cp.CampaignID) as ProjectNumber, ISNULL(p.ProjectName, cp.CampaignName) as ProjectName, s.Instructions, r.ReviewRoundKey, su.AssignedUserKey, " &
        " s.LoginRequired, r.RoundName, r.Files, p.OfficeKey, s.EnableRouting, s.DueDate As StepDueDate, su.DueDate As StepUserDueDate , ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex, s.ApprovalStepKey "

        sSQL &= " FROM tReviewDeliverable d (NOLOCK) " &
                " INNER JOIN tReviewRound r (NOLOCK) ON r.ReviewDeliverableKey = d.ReviewDeliverableKey " &
                " INNER JOIN tApprovalStep s(NOLOCK) on s.EntityKey = r.ReviewRoundKey " &
                " INNER JOIN tApprovalStepUser su (NOLOCK) on su.ApprovalStepKey = s.ApprovalStepKey " &
                " LEFT OUTER JOIN tUser u (NOLOCK) on su.AssignedUserKey = u.UserKey " &
                " LEFT OUTER JOIN tProject p (NOLOCK) on p.ProjectKey = d.ProjectKey " &
                " LEFT OUTER JOIN tCampaign cp (NOLOCK) on cp.CampaignKey = d.ProjectKey * -1 " &
                " INNER JOIN #reviewRoundKeys ON r.ReviewRoundKey = #reviewRoundKeys.ReviewRoundKey"
        ' These conditions extend the ON clause of the temp-table join. The user filter uses the
        ' raw UserKey value from qsHash.
        sSQL &= " AND s.Entity = 'tReviewRound'"
        sSQL &= " AND su.AssignedUserKey = @assignedUserKey"

        dv = d.ExecuteDataView(CommandType.Text, sSQL)

        If Not d.Populated Then
            msErrors = d.ErrorsHTML()
        Else
            ' More than one row marks the email as a bundle covering several rounds.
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
        ' Reads the second result set of the procedure, not the first.
        comments = ds.Tables(1).DefaultView

        If Not d.Populated Then
            msErrors = d.ErrorsHTML()
        End If
    End Sub

    Public Sub GetReviewers(ByVal dr As DataRowView)
        d.RemoveParameters()
        d.AddParameter("ReviewRoundKey", dr("ReviewRoundKey"))
        Dim ds As DataSet = d.ExecuteDataset("sptReviewRoundGetReviewers")
        reviewers = ds.Tables(0).DefaultView
        ' Each filter is applied and then copied out with ToTable, so changing RowFilter again
        ' leaves the earlier tables intact. Afterwards, reviewers stays filtered to Action IS
        ' NULL.
        If mlApprovalStepKey > 0 Then
            reviewers.RowFilter = "ApprovalStepKey = " & mlApprovalStepKey & " And Action = 1"
            approves = reviewers.ToTable.Copy
            reviewers.RowFilter = "ApprovalStepKey = " & mlApprovalStepKey & " And Action = 2"
            rejects = reviewers.ToTable.Copy
            reviewers.RowFilter = "ApprovalStepKey = " & mlApprovalStepKey & " And Action IS NULL"
            nodecision = reviewers.ToTable.Copy
        End If

        If Not d.Populated Then
            msErrors = d.ErrorsHTML()
        End If
    End Sub

    Public Sub GetUserAction(ByVal dr As DataRowView)
        ' The description is filled only when both the step key and the user key are positive and
        ' the procedure returns a row. Every other path sets it to an empty string.
        If mlApprovalStepKey > 0 Then
            If mlUserKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
                d.AddParameter("@UserKey", mlUserKey)
                d.AddParameter("@IgnoreActiveState", 1)
                ' IgnoreActiveState 1 is passed, so the lookup is not limited by the procedure's
                ' active-state handling.
                Dim dr2 As DataRow = d.ExecuteDataRow("sptApprovalStepUserGet")
                If d.Populated Then
                    userActionDescription = dr2("ActionDescription")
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
