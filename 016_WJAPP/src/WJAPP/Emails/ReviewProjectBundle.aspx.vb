' Renders a review-comment email for one or more review rounds. Page_Load decrypts the "QS" query
' value into qsHash through authenticateQS and reads the user, company and round keys. When those
' are present it calls GetData, which loads one row per matching round and approval step.
' GenerateURL, GenerateFileURLs, GetDueDate and GetComments each take one such row and fill
' protected fields (msEditLink, allPages, dueDate, comments). They rely on state set earlier by
' Page_Load, such as notifyUserKey, expiresTime, mlUserKey and mlCompanyKey.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Common
Imports System.Web
Imports GALTEVIO.Framework

Namespace WJAPP.Emails
Public Class ReviewEachComment
    Inherits WJAPP.Framework.MobilePage
    Protected mlRequestKey As Long
    Protected mlCompanyKey As Long
    Protected msRequestID As String
    Protected msSubject, msMessageType As String
    Dim rStep As DataRowView
    Private arrDeliverables As Array

    ''' <summary>
    ''' Maps a 1-based page index to a file URL; rebuilt by each GenerateFileURLs call.
    ''' </summary>
    Protected allPages As ASObject
    Protected mlApprovalStepKey As Long

    Protected mlUserKey As Long
    Protected mlParentCommentKey As Long
    Protected msEditLink As String = ""
    Protected msMessage As String
    Protected msCancelMessage As String
    Protected mbCancel As Boolean = False
    Protected dr As DataRowView
    Protected comments As DataView
    ''' <summary>
    ''' Name/value pairs from the decrypted "QS" value, filled by authenticateQS and read directly
    ''' for "RoundKeys" in Page_Load and GetData.
    ''' </summary>
    Dim qsHash As New Hashtable

    Protected msRoundStatus As String = ""
    Protected moveStatus As Long = 0
    Protected warningMessage As String = ""
    Protected commentPage As Integer = 0
    Protected iteration As Integer = 0
    ''' <summary>
    ''' Set to True only when GetData returns more than one row.
    ''' </summary>
    Protected sendBundleEmail As Boolean = False
    Protected notifyUserKey As Long
    Protected msErrors As String
    Protected dueDate As String
    Protected expiresTime As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If authenticateQS() = True Then
            mlUserKey = u.OverrideBlank(QS("UserKey", False), 0, "")
            mlCompanyKey = u.OverrideBlank(QS("CompanyKey", False), 0, "")
            mlRequestKey = u.OverrideBlank(QS("ReviewRoundKey", False), 0, "")
            mbCancel = u.OverrideBlank(QS("Cancel", False), False, "")
            msMessageType = u.OverrideBlank(QS("MessageType", False))
            arrDeliverables = u.OverrideBlank(qsHash("RoundKeys")).Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
            mlApprovalStepKey = u.OverrideBlank(QS("ApprovalStepKey", False), 0, "")
            moveStatus = u.OverrideBlank(QS("MoveStatus", False), False, "")
            commentPage = u.OverrideBlank(QS("Page", False), 0, "")
            notifyUserKey = u.OverrideBlank(QS("NotifyUserKey", False), 0, "")
            mlParentCommentKey = u.OverrideBlank(QS("ParentCommentKey", False), 0, "")
            ' When absent, defaults to five days from now. GenerateURL passes it into the auth
            ' token's expiry.
            expiresTime = u.OverrideBlank(QS("ExpiresTime", False), DateTime.Now.AddDays(5).ToString)
            If mlUserKey = 0 Or mlCompanyKey = 0 Or arrDeliverables.Length = 0 Then
                Exit Sub
            Else
                msMessage = "[MESSAGE]"
                GetData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits the decrypted string on "&amp;", then each pair on "=", keeping only the first two
    ''' parts; for "a=1=2" the value stored is "1". It returns False at the first pair without "=",
    ''' leaving any earlier pairs in qsHash. A repeated name makes Hashtable.Add throw.
    ''' </summary>
    Private Function authenticateQS() As Boolean
        Dim unencrypted_qs = u.Decrypt(Request.QueryString("QS"))
        Dim allPairs As Array = unencrypted_qs.Split("&")
        If allPairs.Length > 0 Then
            For i = 0 To allPairs.Length - 1
                If allPairs(i).split("=").length > 1 Then
                    qsHash.Add(allPairs(i).split("=")(0), allPairs(i).split("=")(1))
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
    ''' Builds msEditLink for one row. The auth token is added only when the step's LoginRequired is
    ''' 0. It is appended after the encrypted part and is made for notifyUserKey, the row's company
    ''' and expiresTime. A "DEVELOPMENT" install points at localhost; any other uses
    ''' PublicSiteAddress.
    ''' </summary>
    Public Sub GenerateURL(ByVal dr As DataRowView)
        Dim sAuthToken As String = ""
        If u.OverrideBlank(dr.Item("LoginRequired"), 0) = 0 Then
            sAuthToken = "&a=" & u.getEncryptedAuthToken(notifyUserKey, u.OverrideBlank(dr.Item("CompanyKey"), 0), u.OverrideBlank(expiresTime, ""), "")
        End If
        Dim sQS As String = u.Encrypt("aid=projects.deliverables.rounds.review&k=" & dr("ReviewRoundKey"), True) & sAuthToken
        If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
            msEditLink = "http://localhost/WJAPP?QS=" & sQS
        Else
            msEditLink = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum/default.aspx?QS=" & sQS
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds allPages from the tReviewRoundFile rows of the row's round. URL files keep FilePath
    ''' as is. Other files get a WebDAV URL built with the WebDAV options of the row's office. Every
    ''' page of a multi-page file repeats the same URL.
    ''' </summary>
    Public Sub GenerateFileURLs(ByVal dr As DataRowView)
        d.RemoveParameters()
        d.AddParameter("@reviewRoundKey", u.OverrideNull(dr("ReviewRoundKey"), 0).ToString)
        Dim arrFiles As Array = u.getArrayFromDataTable(d.ExecuteDataTable(CommandType.Text, "SELECT * FROM tReviewRoundFile (nolock) WHERE ReviewRoundKey = @reviewRoundKey"))
        Dim officeKey As Long = u.OverrideNull(dr("OfficeKey"), 0)
        Dim options As GALTEVIO.Framework.WebDAVServerOptions = bi.GetWebDAVServerOptions(mlCompanyKey, officeKey)
        Dim webdav As New GALTEVIO.Framework.WebDAV(mlUserKey, mlCompanyKey, Server, Nothing, options.optionsString)
        Dim baseFileName As String = u.OverrideNull(dr("Files"))
        Dim iFileNbr As Integer = 1
        allPages = New ASObject
        For Each arRowcomp As ASObject In arrFiles
            If arRowcomp("IsURL") = 1 Then
                allPages.Add(iFileNbr, arRowcomp("FilePath"))
            Else
                allPages.Add(iFileNbr, webdav.getReviewRoundFileURL(dr("ReviewDeliverableKey"), dr("ReviewRoundKey"), arRowcomp("FilePath"), True, False))
            End If

            iFileNbr = iFileNbr + 1
            ' Entries for the pages after the first are added after the file's own entry. A file
            ' with PageCount 3 takes keys 1 to 3, and the next file starts at 4.
            If arRowcomp("PageCount") > 1 Then
                Dim pageCountLooper As Integer = CInt(arRowcomp("PageCount"))
                For i As Integer = 2 To pageCountLooper
                    If arRowcomp("IsURL") = 1 Then
                        allPages.Add(iFileNbr, arRowcomp("FilePath"))
                    Else
                        allPages.Add(iFileNbr, webdav.getReviewRoundFileURL(dr("ReviewDeliverableKey"), dr("ReviewRoundKey"), arRowcomp("FilePath"), True, False))
                    End If
                    iFileNbr = iFileNbr + 1
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Converts StepDueDate into the owner's time zone, using the query's fallback index when the
    ''' owner has none, and formats it with the "f" pattern (long date, short time). A blank due
    ''' date gives an empty string.
    ''' </summary>
    Public Sub GetDueDate(ByVal dr As DataRowView)
        If u.OverrideBlank(dr("StepDueDate")).Length > 0 Then
            Dim dtDue As DateTime = u.ToLocalTime(CDate(dr("StepDueDate")), dr("TimeZoneIndex"))
            dueDate = dtDue.ToString("f")
        Else
            dueDate = ""
        End If
    End Sub

    ''' <summary>
    ''' Looks up the step key for the given entity key, with entity "tReviewRound".
    ''' </summary>
    Public Function GetApprovalStepKey(value As Long) As Long
        Dim oApproval As New GALTEVIO.Framework.Common.ApprovalProcessV2
        Return oApproval.GetApprovalStepKey(value, "tReviewRound")
    End Function

    ''' <summary>
    ''' Each comma-separated round key is inserted as a parameter into a temp table. The select
    ''' joins rounds to their "tReviewRound" approval steps and keeps only those keys. A round with
    ''' no step drops out; a round with two steps yields two rows, which also sets sendBundleEmail.
    ''' </summary>
    Private Sub GetData()
        Dim rrKeys As Array

        rrKeys = qsHash("RoundKeys").Split(",")
        'Populate table with reviewRoundKeys
        d.AutoCloseConnection = False
        Dim msSQL As String = "CREATE TABLE #reviewRoundKeys (ReviewRoundKey int NULL)"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, msSQL, True)
        For Each iNum In rrKeys
            d.RemoveParameters()
            d.AddParameter("@rrKey", u.OverrideBlank(iNum, 0, ""))
            msSQL = " INSERT #reviewRoundKeys (ReviewRoundKey) VALUES (@rrKey)"
            d.ExecNonQuery(CommandType.Text, msSQL, True)
        Next
        d.RemoveParameters()
        d.AddParameter("@assignedUserKey", mlUserKey)
        msSQL = " SELECT d.*, p.ProjectNumber, p.ProjectName, s.Instructions, r.ReviewRoundKey, s.LoginRequired, r.RoundName, r.Files, "
        ' Puts the current user key on every row, so GetComments can read it back from the row.
        msSQL += " p.OfficeKey, s.EnableRouting, s.DueDate As StepDueDate, ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex, AssignedUserKey = @assignedUserKey"
        msSQL += " FROM tReviewDeliverable d (NOLOCK)  "
        msSQL += " INNER JOIN tReviewRound r (NOLOCK) ON r.ReviewDeliverableKey = d.ReviewDeliverableKey  "
        msSQL += " INNER JOIN tApprovalStep s(NOLOCK) on s.EntityKey = r.ReviewRoundKey  "
        msSQL += " LEFT OUTER JOIN tUser u (NOLOCK) on d.OwnerKey = u.UserKey  "
        msSQL += " LEFT OUTER JOIN tProject p (NOLOCK) on p.ProjectKey = d.ProjectKey  "
        msSQL += " INNER JOIN #reviewRoundKeys ON r.ReviewRoundKey = #reviewRoundKeys.ReviewRoundKey"
        msSQL += " AND s.Entity = 'tReviewRound' "


        dv = d.ExecuteDataView(CommandType.Text, msSQL)
        ' On failure the error HTML goes to msErrors and sendBundleEmail stays False.
        If d.Populated = False Then
            msErrors = d.ErrorsHTML
        Else
            If dv.Table.Rows.Count > 1 Then
                sendBundleEmail = True
            End If
        End If
        d.AutoCloseConnection = True
    End Sub

    ''' <summary>
    ''' Runs sptReviewCommentGet for the row's deliverable, round and assigned user. It uses the
    ''' second result table, filtered to one page; page 2 keeps only rows with Page = 2.
    ''' </summary>
    Public Sub GetComments(ByVal dr As DataRowView, ByVal page As Integer)
        d.RemoveParameters()
        d.AddParameter("ReviewDeliverableKey", dr("ReviewDeliverableKey"))
        d.AddParameter("ReviewRoundKey", dr("ReviewRoundKey"))
        d.AddParameter("UserKey", dr("AssignedUserKey"))
        Dim ds As DataSet = d.ExecuteDataset("sptReviewCommentGet")
        comments = ds.Tables(1).DefaultView
        comments.RowFilter = "Page = " & page.ToString
        If d.Populated = False Then msErrors = d.ErrorsHTML
    End Sub

End Class
End Namespace
