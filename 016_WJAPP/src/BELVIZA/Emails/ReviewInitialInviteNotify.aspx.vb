' Collects the data a review-round invitation email shows, driven by an encrypted query string.
' Page_Load first has authenticateQS decrypt the QS parameter into qsHash and reject any pair
' without "=", then reads the keys and stops unless user, company and round keys are present.
' GetData puts the comma-separated round keys into a temp table on one open connection and joins
' it to deliverables, rounds, approval steps, owners and projects. When that query returns more
' than one row, sendBundleEmail is set. GenerateURL, GenerateFileURLs, GetDueDate, GetReviewers
' and GetNotifyList each take one result row and overwrite shared page fields, so the output for
' one row must be used before the next call.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework

Namespace WJAPP.Emails
Public Class ReviewInitialInviteNotify
    Inherits WJAPP.Framework.MobilePage

    Protected mlRequestKey As Long
    Protected mlCompanyKey As Long
    Protected msRequestID As String
    Protected msSubject As String
    Protected msMessageType As String
    Dim rStep As DataRowView
    ''' <summary>
    ''' Round keys from the decrypted RoundKeys value, split on "|"; only their count is checked, as
    ''' a gate in Page_Load.
    ''' </summary>
    Dim arrDeliverables As System.Array
    ''' <summary>
    ''' File links numbered from 1 by GenerateFileURLs, in the order the file query returns rows.
    ''' </summary>
    Protected allPages As com.TheSilentGroup.Fluorine.ASObject
    Protected mlApprovalStepKey As Long
    Protected mlUserKey As Long
    Protected msEditLink As String = ""
    Protected msMessage As String
    Protected msCancelMessage As String
    ''' <summary>
    ''' A Boolean initialised with 0 starts as False.
    ''' </summary>
    Protected mbCancel As Boolean = 0
    Protected dr As DataRowView
    Protected reviewers As DataView
    ''' <summary>
    ''' Reviewers of the current approval step, split by Action; these are filled only when
    ''' mlApprovalStepKey is above 0.
    ''' </summary>
    Protected approves, rejects, nodecision, notifyList As DataTable
    ''' <summary>
    ''' Name/value pairs from the decrypted QS parameter, filled by authenticateQS; RoundKeys is
    ''' read from here.
    ''' </summary>
    Private qsHash As New Hashtable()
    Protected msRoundStatus As String = ""
    Protected moveStatus As Long = 0
    Protected warningMessage As String = ""
    Protected commentPage As Integer = 0
    Protected iteration As Integer = 0
    ''' <summary>
    ''' Set by GetData when the round query returns more than one row.
    ''' </summary>
    Protected sendBundleEmail As Boolean = 0
    Protected notifyUserKey As Long
    Protected msErrors As String
    Protected dueDate As String
    Protected expiresTime As String

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Nothing is loaded unless the decrypted query string parses, so a failed parse leaves
        ' every field at its default.
        If authenticateQS() Then
            mlUserKey = u.OverrideBlank(QS("UserKey"), 0, "")
            mlCompanyKey = u.OverrideBlank(QS("CompanyKey"), 0, "")
            mlRequestKey = u.OverrideBlank(QS("ReviewRoundKey"), 0, "")
            mbCancel = u.OverrideBlank(QS("Cancel"), False, "")
            msMessageType = u.OverrideBlank(QS("MessageType"))
            arrDeliverables = u.OverrideBlank(qsHash("RoundKeys")).Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
            mlApprovalStepKey = u.OverrideBlank(QS("ApprovalStepKey"), 0, "")
            ' The False fallback stored in a Long becomes 0.
            moveStatus = u.OverrideBlank(QS("MoveStatus"), False, "")
            commentPage = u.OverrideBlank(QS("Page"), 0, "")
            notifyUserKey = u.OverrideBlank(QS("NotifyUserKey"), 0, "")
            ' The expiry falls back to five days from now, written as the server's default date
            ' string.
            expiresTime = u.OverrideBlank(QS("ExpiresTime"), System.DateTime.Now.AddDays(5).ToString)
            ' An empty RoundKeys list, or a zero user or company key, stops the page before the
            ' database is touched.
            If mlUserKey = 0 Or mlCompanyKey = 0 Or arrDeliverables.Length = 0 Then Exit Sub
            msMessage = "[MESSAGE]"
            GetData()
        End If
    End Sub
    Private Function authenticateQS() As Boolean
        ' The decrypted value is split on "&" into name=value pieces.
        Dim vqsArray As Array = u.Decrypt(Request.QueryString("QS"), True).Split("&")

        If vqsArray.Length > 0 Then
            For i As Integer = 0 To vqsArray.Length - 1
                ' Only the first two parts of each piece are kept, so a=b=c stores a as b; a
                ' repeated name makes Hashtable.Add throw.
                If vqsArray(i).split("=").length > 1 Then
                    qsHash.Add(vqsArray(i).split("=")(0), vqsArray(i).split("=")(1))
                Else
                    'if the query string doesn't split into 2 values then it's not a valid query string
                    Return False
                End If
            Next

            Return True
        Else
            Return False
        End If
    End Function

    Sub GenerateURL(ByVal dr As DataRowView)
        ' The link targets the review page for this row's round; DEVELOPMENT installs point at
        ' localhost, others at PublicSiteAddress plus platinum/default.aspx.
        Dim request As String = u.Encrypt("aid=projects.deliverables.rounds.review&k=" & dr.Item("ReviewRoundKey"), True)

        If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
            msEditLink = "http://localhost/WJAPP?QS=" & request
        Else
            Dim siteAddress As String
            siteAddress = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/")
            msEditLink = siteAddress & "platinum/default.aspx?QS=" & request
        End If
    End Sub

    Public Sub GenerateFileURLs(ByVal dr As DataRowView)

        d.RemoveParameters()
        d.AddParameter("@reviewRoundKey", u.OverrideNull(dr.Item("ReviewRoundKey"), 0).ToString)
        ' All file rows for the round are read with a parameterised text query and turned into an
        ' array of ASObject items.
        Dim tt As System.Array = u.getArrayFromDataTable(d.ExecuteDataTable(System.Data.CommandType.Text, "SELECT * FROM tReviewRoundFile (nolock) WHERE ReviewRoundKey = @reviewRoundKey"))

        Dim officeKey As Long = u.OverrideNull(dr.Item("OfficeKey"), 0)
        ' WebDAV options depend on the company and the row's office, with office 0 when OfficeKey
        ' is null.
        Dim woServerOptions As WebDAVServerOptions = bi.GetWebDAVServerOptions(mlCompanyKey, officeKey)
        Dim oDav As WebDAV = New WebDAV(mlUserKey, mlCompanyKey, Server, , woServerOptions.optionsString)

        Dim files As String = u.OverrideNull(dr.Item("Files"))
        Dim i As Integer = 1
        Me.allPages = New com.TheSilentGroup.Fluorine.ASObject

        For Each item As com.TheSilentGroup.Fluorine.ASObject In tt
            ' Entries with IsURL = 1 keep their stored path; others get a WebDAV URL for this
            ' deliverable and round. The third file lands at key 3.
            If item.Item("IsURL") = 1 Then
                allPages.Add(i, item.Item("FilePath"))
            Else
                allPages.Add(i, oDav.getReviewRoundFileURL(dr.Item("ReviewDeliverableKey"), dr.Item("ReviewRoundKey"), item.Item("FilePath"), True, False))
            End If
            i = i + 1
        Next
    End Sub


    Public Sub GetDueDate(ByVal dr As DataRowView)
        ' A blank StepDueDate gives an empty dueDate. Otherwise the date is shifted by the owner's
        ' time-zone index (35 when the owner has none, from GetData's query) and formatted with
        ' the "f" pattern.
        If u.OverrideBlank(dr("StepDueDate")).Length > 0 Then
            Dim dueDateTime As DateTime = u.ToLocalTime(CDate(dr.Item("StepDueDate")), CInt(dr.Item("TimeZoneIndex")))
            Me.dueDate = dueDateTime.ToString("f")
        Else
            Me.dueDate = ""
        End If
    End Sub

    Public Function GetApprovalStepKey(ByVal value As Long) As Long
        Dim ap As New GALTEVIO.Framework.Common.ApprovalProcessV2
        ' The step is looked up for the given key with the entity name tReviewRound.
        Return ap.GetApprovalStepKey(value, "tReviewRound")
    End Function

    Private Sub GetData()
        Dim reviewRoundArray As System.Array
        ' Each comma-separated piece becomes one temp-table row, with 0 passed to u.OverrideBlank
        ' as the fallback for blank pieces.
        reviewRoundArray = qsHash("RoundKeys").Split(",")

        ' A # temp table exists only on the connection that created it, so the connection must
        ' stay open from CREATE TABLE through the SELECT; auto-close is turned back on at the end.
        d.AutoCloseConnection = False

        Dim sql As String = "CREATE TABLE #reviewRoundKeys (ReviewRoundKey int NULL)"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        For Each key In reviewRoundArray
            d.RemoveParameters()
            d.AddParameter("@rrKey", u.OverrideBlank(key, 0, ""))
            sql = " INSERT #reviewRoundKeys (ReviewRoundKey) VALUES (@rrKey)"
            d.ExecNonQuery(CommandType.Text, sql)
        Next

        d.RemoveParameters()
        d.AddParameter("@assignedUserKey", mlUserKey)
        sql = " SELECT d.*, p.ProjectNumber, p.ProjectName, s.Instructions, r.ReviewRoundKey, s.LoginRequired, r.RoundName, r.Files, "
        ' AssignedUserKey is returned as a column holding the parameter value, and an owner with
        ' no time zone gets 35.
        sql &= " p.OfficeKey, s.EnableRouting, s.DueDate As StepDueDate, ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex, s.ApprovalStepKey, AssignedUserKey = @assignedUserKey"
        sql &= " FROM tReviewDeliverable d (NOLOCK)  "
        sql &= " INNER JOIN tReviewRound r (NOLOCK) ON r.ReviewDeliverableKey = d.ReviewDeliverableKey  "
        sql &= " INNER JOIN tApprovalStep s(NOLOCK) on s.EntityKey = r.ReviewRoundKey  "
        sql &= " LEFT OUTER JOIN tUser u (NOLOCK) on d.OwnerKey = u.UserKey  "
        sql &= " LEFT OUTER JOIN tProject p (NOLOCK) on p.ProjectKey = d.ProjectKey  "
        ' The temp-table join limits rows to the requested rounds, and the Entity condition keeps
        ' only steps that belong to review rounds; a round with several such steps yields several
        ' rows.
        sql &= " INNER JOIN #reviewRoundKeys ON r.ReviewRoundKey = #reviewRoundKeys.ReviewRoundKey"
        sql &= " AND s.Entity = 'tReviewRound' "
        d.RemoveParameters()
        d.AddParameter("@assignedUserKey", mlUserKey)
        dv = d.ExecuteDataView(CommandType.Text, sql)

        If Not d.Populated Then
            Me.msErrors = d.ErrorsHTML
        Else
            ' More than one row, whether from several rounds or from several steps, switches to
            ' the bundle email.
            If dv.Table.Rows.Count > 1 Then
                'this means we have a bundle, send a different notification for bundled deliverables
                sendBundleEmail = 1
            End If
        End If

        d.AutoCloseConnection = True
    End Sub

    Public Sub GetReviewers(ByVal dr As DataRowView)
        d.RemoveParameters()
        d.AddParameter("ReviewRoundKey", dr.Item("ReviewRoundKey"))

        Dim ds As DataSet
        ds = d.ExecuteDataset("sptReviewRoundGetReviewers")

        reviewers = ds.Tables(0).DefaultView
        ' One view is filtered three times, copying the Action 1, 2 and null rows into approves,
        ' rejects and nodecision; the view keeps the last, null-action filter.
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

    Public Sub GetNotifyList(ByVal dr As DataRowView)
        d.RemoveParameters()
        d.AddParameter("ReviewRoundKey", dr.Item("ReviewRoundKey"))
        d.AddParameter("ApprovalStepKey", dr.Item("ApprovalStepKey"))

        ' The recipient list is fetched for this row's round and its approval step.
        notifyList = d.ExecuteDataTable("sptReviewRoundGetStepNofityList")

        If Not d.Populated Then
            msErrors = d.ErrorsHTML
        End If
    End Sub
End Class
End Namespace
