' Loads review-round data for a per-comment email from an encrypted query string, in the same
' shape as the approve email. The query string is decrypted into qsHash, and Page_Load copies its
' values into fields, including a parent comment key. GetData loads the requested rounds into dv
' without filtering by assigned user. GenerateFileURLs builds one ASObject per round file.
' GetComments then takes one of those objects and narrows the comment view to that file's
' ReviewRoundFileKey. Each method clears the parameters of the shared object d before querying,
' and errors go to msErrors.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common
Namespace WJAPP.Emails
Partial Public Class ReviewEachCommentPlat
	Inherits WJAPP.Framework.MobilePage

    Protected mlRequestKey, mlCompanyKey As Long
    Protected msRequestID, msSubject, msMessageType As String
    Private rStep As DataRowView
    Private arrDeliverables As Array
    ''' <summary>
    ''' Filled by GenerateFileURLs. Each entry is an ASObject with PageNum, ReviewRoundFileKey and
    ''' FilePath.
    ''' </summary>
    Protected allPages As ArrayList
    Protected mlApprovalStepKey, mlUserKey As Long
    Protected mlParentCommentKey As Long
    Protected msEditLink As String = ""
    Protected msMessage, msCancelMessage As String
    Protected mbCancel As Boolean = False
    Protected dr As DataRowView
    Protected comments As DataView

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
    Protected expiresTime As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.authenticateQS() Then
            mlUserKey = u.OverrideBlank(QS("UserKey"), 0)
            mlCompanyKey = u.OverrideBlank(QS("CompanyKey"), 0)
            mlRequestKey = u.OverrideBlank(QS("ReviewRoundKey"), 0)
            mbCancel = u.OverrideBlank(QS("Cancel"), False)
            msMessageType = u.OverrideBlank(QS("MessageType"))
            arrDeliverables = u.OverrideBlank(qsHash.Item("RoundKeys")).Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
            mlApprovalStepKey = u.OverrideBlank(QS("ApprovalStepKey"), 0)
            moveStatus = u.OverrideBlank(QS("MoveStatus"), False)
            commentPage = u.OverrideBlank(QS("Page"), 0)
            notifyUserKey = u.OverrideBlank(QS("NotifyUserKey"), 0)
            mlParentCommentKey = u.OverrideBlank(QS("ParentCommentKey"), 0)
            expiresTime = u.OverrideBlank(QS("ExpiresTime"), DateTime.Now.AddDays(5).ToString)

            ' If any required key is missing, the method returns before msMessage is set or
            ' GetData runs.
            If mlUserKey = 0 Or mlCompanyKey = 0 Or arrDeliverables.Length = 0 Then
                Return
            End If
            msMessage = "[MESSAGE]"

            Me.GetData()
        End If
    End Sub
 
    Private Function authenticateQS() As Boolean
        Dim arrVars As Array
        arrVars = u.Decrypt(Request.QueryString.Item("QS")).Split("&")

        If arrVars.Length > 0 Then
            For i As Int32 = 0 To arrVars.Length - 1 Step 1
                If arrVars(i).split("=").length > 1 Then
                    ' A pair without "=" fails the whole check, and a repeated key throws from
                    ' Hashtable.Add.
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
        If u.OverrideBlank(dr("LoginRequired"), 0) = 0 Then
            ' Same as the approve page, except that notifyUserKey is passed in as it is.
            sAuth = "&a=" & u.getEncryptedAuthToken(notifyUserKey, u.OverrideBlank(dr("CompanyKey"), 0), u.OverrideBlank(expiresTime), "")
        End If
        Dim sQS = u.Encrypt("aid=projects.deliverables.rounds.review&k=" & dr("ReviewRoundKey")) & sAuth

        If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
            msEditLink = "http://localhost/WJAPP?QS=" & sQS
        Else
            msEditLink = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum/default.aspx?QS=" & sQS
        End If
    End Sub

    Public Sub GenerateFileURLs(ByVal dr As DataRowView)

        Dim lOfficeKey = u.OverrideNull(dr("OfficeKey"), 0)
        Dim oWebDAVOptions As WebDAVServerOptions = bi.GetWebDAVServerOptions(mlCompanyKey, lOfficeKey)

        Dim oDav As New WebDAV(mlUserKey, mlCompanyKey, Server, Nothing, oWebDAVOptions.optionsString)

        Dim sFiles As String = u.OverrideNull(dr("Files"))
        Dim arrPages As Array = sFiles.Split("|")
        Dim i As Integer = 1
        ' Rebuilt on each call, so only the last row's files remain.
        allPages = New ArrayList
        d.RemoveParameters()
		d.AddParameter("@ReviewRoundKey", dr("ReviewRoundKey"))
		' File rows come from sptReviewRoundFileGet, and pages are numbered from 1 in the order
		' they are returned.
		Dim dt As DataTable = d.ExecuteDataTable("sptReviewRoundFileGet")

		For Each drRRFile As DataRow In dt.Rows
            Dim page As New ASObject
            page("PageNum") = i
            page("ReviewRoundFileKey") = drRRFile("ReviewRoundFileKey")
            ' Links to stored URLs are used as they are. Other files get a WebDAV URL, with two
            ' extra True arguments.
            If drRRFile("IsURL") = 1 Then
                page("FilePath") = drRRFile("FilePath")
            Else
                page("FilePath") = oDav.getReviewRoundFileURL(dr("ReviewDeliverableKey"), dr("ReviewRoundKey"), drRRFile("FilePath"), True, True)
            End If
            allPages.Add(page)
            i += 1
        Next
    End Sub

    Public Sub GetDueDate(ByVal dr As DataRowView)
        ' Uses the step's due date, not a per-user date, and the time zone index from the
        ' deliverable owner.
        If u.OverrideBlank(dr("StepDueDate")).Length > 0 Then
            Dim d As DateTime = u.ToLocalTime(dr("StepDueDate"), dr("TimeZoneIndex"))
            dueDate = d.ToString("f")
        Else
            dueDate = ""
        End If
    End Sub
    Public Function GetApprovalStepKey(ByVal value As Long) As Long
        Dim oAppProc As New ApprovalProcessV2
        Return oAppProc.GetApprovalStepKey(value, "tReviewRound")
    End Function

    Private Sub GetData()

        Dim arrKeys As Array = qsHash("RoundKeys").Split(",")
        ' The temp table exists only in this session, so the connection is kept open until the
        ' SELECT has run.
        d.AutoCloseConnection = False
        Dim sSQL As String

        sSQL = "CREATE TABLE #reviewRoundKeys (ReviewRoundKey int NULL)"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sSQL)

        For Each pKey In arrKeys
            d.RemoveParameters()
            d.AddParameter("@rrKey", u.OverrideBlank(pKey, 0))
            sSQL = " INSERT #reviewRoundKeys (ReviewRoundKey) VALUES (@rrKey)"
            d.ExecNonQuery(CommandType.Text, sSQL)
        Next
        d.RemoveParameters()
        ' Unlike the approve page, this takes the parsed mlUserKey. The query uses it only to fill
        ' the AssignedUserKey column.
        d.AddParameter("@assignedUserKey", mlUserKey)

        ' One row is returned per matching round. The time zone comes from the deliverable owner, with 35
        ' as the fallback. AssignedUserKey repeats the parameter so GetComments can read it from
        ' the row. Project columns stay null when no project matches.
        sSQL = " SELECT d.*, p.ProjectNumber, p.ProjectName, s.Instructions, r.ReviewRoundKey, s.LoginRequired, r.RoundName, r.Files, " &
        " p.OfficeKey, s.EnableRouting, s.DueDate As StepDueDate, ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex, AssignedUserKey = @assignedUserKey" &
                " FROM tReviewDeliverable d (NOLOCK)  " &
                " INNER JOIN tReviewRound r (NOLOCK) ON r.ReviewDeliverableKey = d.ReviewDeliverableKey  " &
                " INNER JOIN tApprovalStep s(NOLOCK) on s.EntityKey = r.ReviewRoundKey  " &
                " LEFT OUTER JOIN tUser u (NOLOCK) on d.OwnerKey = u.UserKey  " &
                " LEFT OUTER JOIN tProject p (NOLOCK) on p.ProjectKey = d.ProjectKey  " &
                " INNER JOIN #reviewRoundKeys ON r.ReviewRoundKey = #reviewRoundKeys.ReviewRoundKey" & vbCrLf &
                " AND s.Entity = 'tReviewRound' "
        ' Without a join to the step users, a round with several approval steps returns one row
        ' per step.
        dv = d.ExecuteDataView(CommandType.Text, sSQL)

        If Not d.Populated Then
            msErrors = d.ErrorsHTML()
        Else
            ' Several rows set sendBundleEmail.
            If dv.Table.Rows.Count > 1 Then
                sendBundleEmail = True
            End If
        End If
        d.AutoCloseConnection = True

    End Sub
    Public Sub GetComments(ByVal dr As DataRowView, ByVal page As ASObject)

        d.RemoveParameters()
        d.AddParameter("ReviewDeliverableKey", dr("ReviewDeliverableKey"))
        d.AddParameter("ReviewRoundKey", dr("ReviewRoundKey"))
        d.AddParameter("UserKey", dr("AssignedUserKey"))
        Dim ds As DataSet = d.ExecuteDataset("sptReviewCommentGet")
        comments = ds.Tables(1).DefaultView
        ' Narrows the second result set to the page's file. Comments on other files of the round
        ' are hidden from this view.
        comments.RowFilter = "ReviewRoundFileKey = " & page("ReviewRoundFileKey")

        If Not d.Populated Then
            msErrors = d.ErrorsHTML()
        End If

    End Sub

End Class
End Namespace
