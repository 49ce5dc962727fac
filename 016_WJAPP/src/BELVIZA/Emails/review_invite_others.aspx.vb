' Builds an email inviting reviewers to one or more review rounds. Page_Load first decodes the
' encrypted QS parameter into qsHash through authenticateQS, then reads the plain query values,
' then has GetData load one row per listed round. When more than one row comes back,
' sendBundleEmail marks the email as a bundle. GenerateURL, GenerateFileURLs, GetDueDate and
' GetComments each take a single row and overwrite shared fields, so msEditLink, allPages, dueDate
' and comments reflect the last row passed in.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web.UI.WebControls
Imports System.Collections
Imports com.TheSilentGroup
Imports GALTEVIO.Framework.Common
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Report

Namespace WJAPP.Emails
    Public Class ReviewInviteOthers
        Inherits Framework.MobilePage
        Protected mlRequestKey As Long
        Protected mlCompanyKey As Long
        Protected msRequestID As String
        Protected msSubject As String
        Protected msMessageType As String
        Dim rStep As DataRowView
        Dim arrDeliverables As Array
        Protected allPages As Fluorine.ASObject
        Protected mlApprovalStepKey As Long
        Protected mlUserKey As Long
        Protected msEditLink As String = ""
        Protected msMessage As String
        Protected msCancelMessage As String
        Protected mbCancel As Boolean = False
        Protected dr As DataRowView
        Protected comments As DataView
        ''' <summary>
        ''' Holds the name/value pairs decoded from the encrypted QS parameter; authenticateQS fills
        ''' it, and Page_Load and GetData read RoundKeys from it.
        ''' </summary>
        Dim qsHash As Hashtable = New Hashtable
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
        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
            ' RoundKeys exists only inside the encrypted payload, so decoding must succeed first;
            ' a False result leaves every field at its default.
            If authenticateQS() = True Then
                mlUserKey = u.OverrideBlank(QS("UserKey"), 0)
                mlCompanyKey = u.OverrideBlank(QS("CompanyKey"), 0)
                mlRequestKey = u.OverrideBlank(QS("ReviewRoundKey"), 0)
                mbCancel = u.OverrideBlank(QS("Cancel"), False)
                msMessageType = u.OverrideBlank(QS("MessageType"))
                ' Empty entries are dropped, so an empty or separator-only value gives length 0
                ' and stops the page below; "|5|" yields one entry, "5".
                arrDeliverables = u.OverrideBlank(qsHash.Item("RoundKeys")).Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
                mlApprovalStepKey = u.OverrideBlank(QS("ApprovalStepKey"), 0)
                moveStatus = u.OverrideBlank(QS("MoveStatus"), False)
                commentPage = u.OverrideBlank(QS("Page"), 0)
                notifyUserKey = u.OverrideBlank(QS("NotifyUserKey"), 0)
                expiresTime = u.OverrideBlank(QS("ExpiresTime"), Date.Now.AddDays(5).ToString)

                ' Or evaluates every operand, and any one true condition ends the load before
                ' GetData.
                If mlUserKey = 0 Or mlCompanyKey = 0 Or arrDeliverables.Length = 0 Then
                    Exit Sub
                Else
                    msMessage = "[MESSAGE]"
                    GetData()
                End If
            End If
        End Sub

        Private Function authenticateQS() As Boolean
            ' The decrypted text splits on "&" into name=value pairs. A pair without "=" makes
            ' decoding fail, and a value containing "=" keeps only its first part, so "a=b=c"
            ' stores a -> b. A repeated name makes Hashtable.Add throw.
            Dim tempQuery As Array = u.Decrypt(Request.QueryString("QS")).Split("&")
            If tempQuery.Length > 0 Then
                For iLoop As Integer = 0 To tempQuery.Length - 1
                    If tempQuery(iLoop).split("=").length > 1 Then
                        qsHash.Add(tempQuery(iLoop).split("=")(0), tempQuery(iLoop).split("=")(1))
                    Else
                        Return False
                    End If
                Next
                Return True
            Else
                Return False
            End If
        End Function
        Sub GenerateURL(ByVal dr As DataRowView)
            Dim tempEncryptedLink As String
            Dim tempAuthorizationToken As String

            ' Page_Load defaults expiresTime to five days ahead, so the literal 5 is used only
            ' when this field is still blank. The token carries user key 0 and the row's company.
            If u.OverrideBlank(expiresTime) = "" Then
                tempAuthorizationToken = "&a=" & u.getEncryptedAuthToken(0, u.OverrideBlank(dr.Item("CompanyKey"), 0), 5)
            Else
                tempAuthorizationToken = "&a=" & u.getEncryptedAuthToken(0, u.OverrideBlank(dr.Item("CompanyKey"), 0), expiresTime)
            End If

            ' The route, round key and token are appended unencrypted to default.aspx.
            tempEncryptedLink = "aid=projects.deliverables.rounds.review&k=" & dr.Item("ReviewRoundKey") & tempAuthorizationToken
            If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
                msEditLink = "http://localhost/WJAPP/default.aspx?" & tempEncryptedLink
            Else
                msEditLink = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum/default.aspx?" & tempEncryptedLink
            End If
        End Sub

        Sub GenerateFileURLs(ByVal dr As DataRowView)
            d.RemoveParameters()
            d.AddParameter("@reviewRoundKey", u.OverrideNull(dr.Item("ReviewRoundKey"), 0).ToString)
            ' Each tReviewRoundFile row for the round becomes an ASObject in tempFiles, in the
            ' order the query returns them.
            Dim tempFiles As Array = u.getArrayFromDataTable(d.ExecuteDataTable(CommandType.Text, "SELECT * FROM tReviewRoundFile (nolock) WHERE ReviewRoundKey = @reviewRoundKey"))

            Dim officeKey As Long = u.OverrideNull(dr.Item("OfficeKey"), 0)
            ' WebDAV options are looked up per company and per the row's office; a null office is
            ' passed as 0.
            Dim options As WebDAVServerOptions = bi.GetWebDAVServerOptions(mlCompanyKey, officeKey)
            Dim wb As New WebDAV(mlUserKey, mlCompanyKey, Server, , options.optionsString)
            Dim tempFilesString As String = u.OverrideNull(dr.Item("Files"))
            Dim counter As Integer = 1

            ' allPages is rebuilt on each call and keyed 1, 2, 3 in file order. Rows with IsURL =
            ' 1 keep their stored path, and other files are resolved through WebDAV. Two files,
            ' the first a URL, give {1: stored path, 2: WebDAV URL}.
            allPages = New Fluorine.ASObject

            For Each tempFileObject As Fluorine.ASObject In tempFiles
                If tempFileObject.Item("IsURL") = 1 Then
                    allPages.Add(counter, tempFileObject.Item("FilePath"))
                Else
                    allPages.Add(counter, wb.getReviewRoundFileURL(dr.Item("ReviewDeliverableKey"), dr.Item("ReviewRoundKey"), tempFileObject.Item("FilePath"), True))
                End If
                counter = counter + 1
            Next
        End Sub
        Sub GetDueDate(ByVal dr As DataRowView)
            If u.OverrideBlank(dr.Item("StepDueDate")).Length > 0 Then
                Dim convertedDate As Date
                ' The stored step due date is shifted to the owner's time zone; the query defaults
                ' TimeZoneIndex to 35 when the owner has none. "f" is the current culture's full
                ' date with short time.
                convertedDate = u.ToLocalTime(dr.Item("StepDueDate"), dr.Item("TimeZoneIndex"))
                dueDate = convertedDate.ToString("f")
            Else
                dueDate = ""
            End If
        End Sub
        Function GetApprovalStepKey(ByVal value As Long) As Long
            Dim ap As New GALTEVIO.Framework.Common.ApprovalProcessV2
            ' Resolves the approval step for the given key as a tReviewRound entity.
            Return ap.GetApprovalStepKey(value, "tReviewRound")
        End Function
        Private Sub GetData()
            ' These keys are split on ",", while Page_Load's emptiness check split the same value
            ' on "|".
            Dim arrID As Array = qsHash("RoundKeys").Split(",")

            ' Keeping the connection open lets the session-scoped #reviewRoundKeys table survive
            ' across the create, the inserts and the select; auto-close is restored at the end.
            d.AutoCloseConnection = False
            Dim getKeys As String = "CREATE TABLE #reviewRoundKeys (ReviewRoundKey int NULL)"
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, getKeys, True)

            Dim key As Object
            For Each key In arrID
                d.RemoveParameters()
                ' Each key is inserted as its own row; a blank piece becomes round key 0.
                d.AddParameter("@rrKey", u.OverrideBlank(key, 0))
                getKeys = " INSERT #reviewRoundKeys (ReviewRoundKey) VALUES (@rrKey)"
                d.ExecNonQuery(CommandType.Text, getKeys, True)
            Next

            d.RemoveParameters()
            d.AddParameter("@assignedUserKey", mlUserKey)
            ' AssignedUserKey echoes the requested user so that GetComments can read it from the
            ' row. The query returns a row for each listed round.
            getKeys = " SELECT d.*, p.ProjectNumber, p.ProjectName, s.Instructions, r.ReviewRoundKey, s.LoginRequired, r.RoundName, r.Files, "
            getKeys += " p.OfficeKey, s.EnableRouting, s.DueDate As StepDueDate, ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex, AssignedUserKey = @assignedUserKey"
            getKeys += " FROM tReviewDeliverable d (NOLOCK)  "
            getKeys += " INNER JOIN tReviewRound r (NOLOCK) ON r.ReviewDeliverableKey = d.ReviewDeliverableKey  "
            ' The inner join to tApprovalStep, limited to Entity 'tReviewRound', drops rounds that
            ' have no such step. The left joins keep rows that lack an owner or a project.
            getKeys += " INNER JOIN tApprovalStep s(NOLOCK) on s.EntityKey = r.ReviewRoundKey  "
            getKeys += " LEFT OUTER JOIN tUser u (NOLOCK) on d.OwnerKey = u.UserKey  "
            getKeys += " LEFT OUTER JOIN tProject p (NOLOCK) on p.ProjectKey = d.ProjectKey  "
            getKeys += " INNER JOIN #reviewRoundKeys ON r.ReviewRoundKey = #reviewRoundKeys.ReviewRoundKey"
            getKeys += " AND s.Entity = 'tReviewRound' "
            dv = d.ExecuteDataView(CommandType.Text, getKeys)
            If Not d.Populated Then
                ' A failed or empty query leaves dv without rows and surfaces the data layer's
                ' errors as HTML.
                msErrors = d.ErrorsHTML
            Else
                ' More than one round row switches the email to bundle form.
                If dv.Table.Rows.Count > 1 Then
                    sendBundleEmail = True
                End If
            End If
            d.AutoCloseConnection = True
        End Sub
        Sub GetComments(ByVal dr As DataRowView)
            d.RemoveParameters()
            d.AddParameter("ReviewDeliverableKey", dr.Item("ReviewDeliverableKey"))
            d.AddParameter("ReviewRoundKey", dr.Item("ReviewRoundKey"))
            d.AddParameter("UserKey", dr.Item("AssignedUserKey"))
            ' The procedure's second result set (index 1) holds the comments; parameters are named
            ' without "@".
            Dim ds As DataSet = d.ExecuteDataset("sptReviewCommentGet")
            comments = ds.Tables(1).DefaultView
            If Not d.Populated Then msErrors = d.ErrorsHTML
        End Sub
    End Class

End Namespace
