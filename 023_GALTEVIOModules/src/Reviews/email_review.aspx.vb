' Builds the data behind a review-notification email from an encrypted query string.
' authenticateQS decrypts the "QS" parameter into qsHash, and Page_Load then reads the keys and
' sets the status label and message for the message type. GetData loads one or more
' deliverable/round rows into dv. The page's per-row helpers (GenerateURL, GenerateFileURLs,
' GetDueDate, GetComments, GetReviewers) write shared fields such as msEditLink, warningMessage,
' allPages and comments, or return HTML table-row fragments for that row, so each fills its fields
' just before they are read.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common
Imports GALTEVIO.Framework.Common.Validate
Imports GALTEVIO
Imports GALTEVIO.Framework.Controls
Imports System.Web.UI
Imports System.Web
Imports com.TheSilentGroup.Fluorine


Namespace Reviews
Partial Class email_review : Inherits GALTEVIO.Framework.Page

    Protected mlRequestKey As Long
    Protected mlCompanyKey As Long
    Protected msRequestID As String
    Protected msSubject As String
    Protected msMessageType As String
    Private rStep As DataRowView
    ''' <summary>
    ''' Round keys from the "RoundKeys" entry of qsHash, split on "|" with empty entries dropped; if
    ''' none remain, Page_Load stops before any data is loaded.
    ''' </summary>
    Private arrDeliverables As Array
    Protected mlApprovalStepKey As Long
    Protected mlUserKey As Long
    Protected msEditLink As String = ""
    Protected msMessage As String
    Protected msCancelMessage As String
    Protected mbCancel As Boolean = False
    Protected dr As DataRowView
    Protected dv, comments As DataView
    ''' <summary>
    ''' Name/value pairs decrypted from the "QS" parameter by authenticateQS; GetData reads
    ''' "RoundKeys" and "UserKey" from it directly.
    ''' </summary>
    Private qsHash As New Hashtable
    Protected msRoundStatus As String = ""
    ''' <summary>
    ''' Filled by GenerateFileURLs with file URLs keyed by their 1-based file position.
    ''' </summary>
    Protected allPages As ASObject
    Protected moveStatus As Long = 0
    Protected warningMessage As String = ""
    ''' <summary>
    ''' A 1-based file position that limits GenerateFileURLs to that single file; 0 means every
    ''' file.
    ''' </summary>
    Protected commentPage As Integer = 0
    Protected iteration As Integer = 0
    ''' <summary>
    ''' Set by GetData when the query returns more than one row, so the email covers several rounds
    ''' at once.
    ''' </summary>
    Protected sendBundleEmail As Boolean = False
    ''' <summary>
    ''' Used in place of the assigned user as the auth-token owner when the message type is
    ''' "comment".
    ''' </summary>
    Protected notifyUserKey As Long

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.authenticateQS Then
            mlUserKey = u.OverrideBlank(Me.QS("UserKey", False), 0, "")
            mlCompanyKey = u.OverrideBlank(Me.QS("CompanyKey", False), 0, "")
            mlRequestKey = u.OverrideBlank(Me.QS("ReviewRoundKey", False), 0, "")
            mbCancel = u.OverrideBlank(Me.QS("Cancel", False), False, "")
            msMessageType = u.OverrideBlank(Me.QS("MessageType", False))
            ' Example: "12||7|" gives two keys, "12" and "7".
            arrDeliverables = u.OverrideBlank(qsHash("RoundKeys")).Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
            mlApprovalStepKey = u.OverrideBlank(Me.QS("ApprovalStepKey", False), 0, "")
            moveStatus = CLng(u.OverrideBlank(Me.QS("MoveStatus", False), False, ""))
            commentPage = CInt(u.OverrideBlank(Me.QS("Page", False), CLng(0), ""))
            notifyUserKey = u.OverrideBlank(Me.QS("NotifyUserKey", False), 0, "")
            ' On this early exit GetData never runs, so dv stays unset.
            If mlUserKey = 0 Or mlCompanyKey = 0 Or arrDeliverables.Length = 0 Then Exit Sub

            Select Case msMessageType
                Case "approve"
                    msRoundStatus = "(APPROVED)"
                    msMessage = f.GetUserName(mlUserKey) & " approved the step."
                    ' The 'changes needed' note is appended only when MoveStatus is 6.
                    If moveStatus = 6 Then msMessage += "<br/><br/>This step has been marked as 'changes needed' but is still open for comments."
                Case "cancel"
                    msRoundStatus = "(CANCELLED)"
                    msMessage = f.GetUserName(mlUserKey) & " cancelled the round. "
                    ' A table row whose paragraph holds the literal "[MESSAGE]" token.
                    msCancelMessage = "<tr><td colspan=""2""><p style=""font-family:Tahoma;font-size:12pt;margin-bottom:20px;margin-top:0px;"">[MESSAGE]</p></td></tr>"
                Case "complete"
                    msRoundStatus = "(COMPLETE)"
                    msMessage = "This round has been completed"
                Case "newStep"
                    msRoundStatus = "(STEP COMPLETE)"
                    msMessage = "This step has been completed"
                Case "reject"
                    msRoundStatus = "(CHANGES NEEDED)"
                    msMessage = f.GetUserName(mlUserKey) & " set this step to 'changes needed'."
                ' The "invite" and "comment" types, and any unknown type, get only the literal
                ' "[MESSAGE]" token as their message.
                Case "invite", "comment"
                    msMessage = "[MESSAGE]"
                Case Else
                    msMessage = "[MESSAGE]"
            End Select

            GetData()

        End If

    End Sub

    Private Function authenticateQS() As Boolean
        Dim vHash As Array
        ' The decrypted text is split into "&"-separated pairs, each of which must contain "=".
        vHash = u.Decrypt(Request.QueryString("QS"), True, False).Split("&")
        If vHash.Length > 0 Then
            For i As Integer = 0 To vHash.Length - 1
                ' Only the text before the first "=" and between the first and second "=" is kept,
                ' so a value with a second "=" is cut short there. A segment with no "=", such as
                ' one left by a trailing "&", fails the whole check. Hashtable.Add throws on a
                ' repeated name.
                If vHash(i).split("=").length > 1 Then
                    Me.qsHash.Add(vHash(i).split("=")(0), vHash(i).split("=")(1))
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
        Dim s As String = ""
        ' An auto-login token goes into the link only when the step needs no login and the message
        ' is not an invite; the warning row is set only in that case.
        If u.OverrideBlank(dr("LoginRequired"), 0, "") = 0 And msMessageType <> "invite" Then
            If msMessageType = "comment" Then
                ' Comment notifications carry a token for notifyUserKey; other types use the row's
                ' assigned user. The same arguments 5 and "" are passed in both calls.
                s = "&a=" & u.getEncryptedAuthToken(notifyUserKey, u.OverrideBlank(dr("CompanyKey"), 0, ""), 5, "")
            Else
                s = "&a=" & u.getEncryptedAuthToken(u.OverrideBlank(dr("AssignedUserKey"), 0, ""), u.OverrideBlank(dr("CompanyKey"), 0, ""), 5, "")
            End If
            warningMessage = "<tr><td colspan=""2""><span style=""font-family:Tahoma;font-size:8pt;margin-bottom:20px;margin-top:0px;color:#ccc;display:block;""><b>WARNING:</b>   This email contains a private token for you only.  Use the ""Invite Others"" option within the review application if you wish to forward this email. If you forward this email to another person, that person can click this email link and log into Evrebex as you.</span></td></tr>"
        End If
        If msMessageType = "invite" Then
            ' For invites, s is replaced by an encrypted "-1|CompanyKey" value and appended after
            ' the stepKey value as is.
            s = u.Encrypt("-1|" & u.OverrideBlank(dr("CompanyKey"), 0, ""), True, False, False)
        End If

        ' The stepKey value comes from GetApprovalStepKey for the row's round, not from the
        ' ApprovalStepKey column.
        msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "reviews/roundReview.aspx", "reviewRoundKey=" & dr("ReviewRoundKey") & "&stepKey=" & GetApprovalStepKey(dr("ReviewRoundKey")) & s, False)

        If Not msEditLink.StartsWith("http") Then
            msEditLink = "http://" & msEditLink
        End If
    End Sub


    Public Function GenerateFileURLs(ByVal dr As DataRowView) As String
        Dim lmyString As String
        Dim lmlOfficeKey As Long = u.OverrideNull(dr("OfficeKey"), 0)
        Dim lmoWebDAVServerOptions As WebDAVServerOptions = f.GetWebDAVServerOptions(mlCompanyKey, lmlOfficeKey)
        Dim lmoWebDav As New GALTEVIO.Framework.WebDAV(mlUserKey, mlCompanyKey, Server, Nothing, lmoWebDAVServerOptions.optionsString)
        Dim lms, laFiles() As String
        Dim lmi As Integer

        lms = u.OverrideNull(dr("Files"))
        laFiles = lms.Split("|")
        ' The counter rises only for non-empty names, so empty segments do not shift numbering.
        ' Each file's name passed to WebDAV is its position, a dot, then the stored name, e.g.
        ' "2.cover.pdf".
        lmi = 1

        allPages = New ASObject

        For Each s As String In laFiles
            If s.Length > 0 Then
                If lmi = commentPage Or commentPage = 0 Then
                    allPages.Add(lmi, lmoWebDav.getReviewRoundFileURL(dr("ReviewDeliverableKey"), dr("ReviewRoundKey"), lmi.ToString() & "." & s, False, True, Nothing))
                End If
                lmi += 1
            End If
        Next
        Return lmyString
    End Function

    Function GetDueDate(ByVal dr As DataRowView) As String

        ' Only the "send" type with a non-blank step due date produces a row; everything else
        ' returns an empty string.
        If msMessageType = "send" Then
            If u.OverrideBlank(dr("StepDueDate")).Length > 0 Then

                Dim ldtDueDate As DateTime
                Dim lmsDueDate As String


                ' When routing is off the step-wide due date is used; otherwise the assigned
                ' user's own due date (StepUserDueDate) is used.
                If u.OverrideBlank(dr("EnableRouting"), 0, "") = 0 Then
                    ldtDueDate = u.ToLocalTime(CDate(dr("StepDueDate")), dr("TimeZoneIndex"), -1, #1/1/1900#, False)
                    ' A value at exactly 00:00 is treated as a date-only due date and shown
                    ' unconverted in long-date form. Any other time is converted to the user's
                    ' time zone and shown with date and time, e.g. 14:30 stored becomes the local
                    ' equivalent.
                    If CDate(dr("StepDueDate")).Hour = 0 And CDate(dr("StepDueDate")).Minute = 0 Then
                        lmsDueDate = CDate(dr("StepDueDate")).ToString("D")
                    Else
                        lmsDueDate = ldtDueDate.ToString("f")
                    End If
                Else
                    ldtDueDate = u.ToLocalTime(CDate(dr("StepUserDueDate")), dr("TimeZoneIndex"), -1, #1/1/1900#, False)
                    If CDate(dr("StepUserDueDate")).Hour = 0 And CDate(dr("StepUserDueDate")).Minute = 0 Then
                        lmsDueDate = CDate(dr("StepUserDueDate")).ToString("D")
                    Else
                        lmsDueDate = ldtDueDate.ToString("f")
                    End If
                End If
                Return "<tr><td colspan=""2""><span style=""font-family:Tahoma;font-size:14pt;margin-bottom:5px;margin-top:5px"">Decision due by " & lmsDueDate & "</span></td></tr>"
            End If
        End If
        Return ""
    End Function

    Function GetApprovalStepKey(ByVal value As Long) As Long
        Dim lmoApproval As New ApprovalProcessV2
        Return lmoApproval.GetApprovalStepKey(value, "tReviewRound")
    End Function

    ''' <summary>
    ''' Keeps only parts that parse as Long and joins them with commas, e.g. "12|x|7" becomes
    ''' "12,7"; only digits from the query string reach the SQL text.
    ''' </summary>
    Private Function SqlKeyList(ByVal value As Object) As String
        Dim lsKeys As New List(Of String)
        Dim llKey As Long
        For Each lsKey As String In CStr(value).Split("|"c)
            If Long.TryParse(lsKey, llKey) Then lsKeys.Add(llKey.ToString())
        Next
        Return String.Join(",", lsKeys)
    End Function

    Private Sub GetData()
        Dim lsSQL As String = ""

        ' Comment and invite messages take a single row (TOP 1) with no per-user step join.
        ' AssignedUserKey is filled in with mlUserKey, and no StepUserDueDate column is returned.
        If msMessageType = "comment" Or msMessageType = "invite" Then

            lsSQL = " SELECT TOP 1 d.*, p.ProjectNumber, p.ProjectName, s.Instructions, r.ReviewRoundKey, s.LoginRequired, r.RoundName, r.Files, " &
                        " p.OfficeKey, s.EnableRouting, s.DueDate As StepDueDate, ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex, AssignedUserKey = " & CStr(mlUserKey)

            lsSQL &= " FROM tReviewDeliverable d (NOLOCK)  " &
                    " INNER JOIN tReviewRound r (NOLOCK) ON r.ReviewDeliverableKey = d.ReviewDeliverableKey  " &
                    " INNER JOIN tApprovalStep s(NOLOCK) on s.EntityKey = r.ReviewRoundKey  " &
                    " LEFT OUTER JOIN tUser u (NOLOCK) on d.OwnerKey = u.UserKey  " &
                    " LEFT OUTER JOIN tProject p (NOLOCK) on p.ProjectKey = d.ProjectKey  "

            lsSQL &= " WHERE r.ReviewRoundKey IN (" & SqlKeyList(qsHash("RoundKeys")) & ")  " &
                          " AND s.Entity = 'tReviewRound' "

        Else

            ' Other message types return one row per step assignment of the user on each listed
            ' round, each with its user due date and time zone.
            lsSQL = "  SELECT d.*, p.ProjectNumber, p.ProjectName, s.Instructions, r.ReviewRoundKey, su.AssignedUserKey, " &
                         " s.LoginRequired, r.RoundName, r.Files, p.OfficeKey, s.EnableRouting, s.DueDate As StepDueDate, su.DueDate As StepUserDueDate , ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex, s.ApprovalStepKey "

            lsSQL &= " FROM tReviewDeliverable d (NOLOCK) " &
                    " INNER JOIN tReviewRound r (NOLOCK) ON r.ReviewDeliverableKey = d.ReviewDeliverableKey " &
                    " INNER JOIN tApprovalStep s(NOLOCK) on s.EntityKey = r.ReviewRoundKey " &
                    " INNER JOIN tApprovalStepUser su (NOLOCK) on su.ApprovalStepKey = s.ApprovalStepKey " &
                    " LEFT OUTER JOIN tUser u (NOLOCK) on su.AssignedUserKey = u.UserKey " &
                    " LEFT OUTER JOIN tProject p (NOLOCK) on p.ProjectKey = d.ProjectKey "

            lsSQL &= " WHERE r.ReviewRoundKey IN (" & SqlKeyList(qsHash("RoundKeys")) & ") " &
                          " AND s.Entity = 'tReviewRound'"


            ' Written as "=", so this holds only when UserKey contains a single numeric key.
            lsSQL &= " AND su.AssignedUserKey = " & SqlKeyList(qsHash("UserKey"))

        End If


        d.RemoveParameters(False)
        dv = d.ExecuteDataView(CommandType.Text, lsSQL)
        If Not d.Populated Then
            msErrors = d.ErrorsHTML()
        Else
            ' More than one row means several rounds or steps matched, so the bundled email layout
            ' is flagged.
            If dv.Table.Rows.Count > 1 Then sendBundleEmail = True
        End If

    End Sub

    Public Sub GetComments(ByVal dr As DataRowView)

        Dim ds As DataSet
        d.RemoveParameters(False)
        d.AddParameter("ReviewDeliverableKey", dr("ReviewDeliverableKey"), 0, 0)
        d.AddParameter("ReviewRoundKey", dr("ReviewRoundKey"), 0, 0)
        d.AddParameter("UserKey", dr("AssignedUserKey"), 0, 0)

        ds = d.ExecuteDataset("sptReviewCommentGet")

        ' The comment rows are read from the second result table of the procedure.
        comments = ds.Tables(1).DefaultView
        ' Approve and reject emails show only the acting user's comments; other types keep every
        ' row the procedure returned.
        If msMessageType = "reject" Or msMessageType = "approve" Then
            comments.RowFilter = "UserKey = " & dr("AssignedUserKey")
        End If
        If Not d.Populated Then
            msErrors = d.ErrorsHTML()
        End If

    End Sub

    Public Function GetReviewers(ByVal dr As DataRowView) As String
        Dim ds As DataSet
        Dim ldr As DataRow
        Dim lmlStepKeyTest As Long
        Dim s As String = ""

        d.RemoveParameters(False)
        d.AddParameter("ReviewRoundKey", dr("ReviewRoundKey"), 0, 0)

        ds = d.ExecuteDataset("sptReviewRoundGetReviewers")
        ' Rows are expected grouped by ApprovalStepKey. A step heading with subject and
        ' instructions is written when the key differs from the previous row's.
        For Each ldr In ds.Tables(0).Rows

            ' A zero mlApprovalStepKey lists reviewers of every step; otherwise only rows of that
            ' step are listed.
            If mlApprovalStepKey = ldr("ApprovalStepKey") Or mlApprovalStepKey = 0 Then

                If lmlStepKeyTest <> ldr("ApprovalStepKey") Then
                    s &= "<tr><td colspan=""2""><span style=""font-family:Tahoma;font-size:16pt;margin-bottom:2px;margin-top:15px;display:block;"">" & HttpUtility.HtmlEncode(Convert.ToString(ldr("Subject"))) & "</span></td></tr>"
                    s &= "<tr><td colspan=""2""><span style=""font-family:Tahoma;font-size:12pt;margin-bottom:15px;margin-top:3px;"">" & HttpUtility.HtmlEncode(Convert.ToString(ldr("Instructions"))) & "</span></td></tr>"
                End If

                ' Action 1 shows the description plainly, 2 in bold, and any other value in gray.
                Select Case u.OverrideBlank(ldr("Action"), 0, "")
                    Case 1
                        s += "<tr><td style=""width:350px""><span style=""font-family:Tahoma;font-size:12pt;width:350px;margin-left:60px;margin-top:3px;margin-bottom:2px;"">" & HttpUtility.HtmlEncode(Convert.ToString(ldr("UserName"))) & "</span></td><td style=""font-family:Tahoma;font-size:12pt;margin-top:3px;margin-bottom:2px;"">" & ldr("ActionDescription") & "</td></tr>"
                    Case 2
                        s += "<tr><td style=""width:350px""><span style=""font-family:Tahoma;font-size:12pt;width:350px;margin-left:60px;margin-top:3px;;margin-bottom:2px;"">" & HttpUtility.HtmlEncode(Convert.ToString(ldr("UserName"))) & "</span></td><td style=""font-family:Tahoma;font-size:12pt;margin-top:3px;margin-bottom:2px;""><b>" & ldr("ActionDescription") & "</b></td></tr>"
                    Case Else
                        s += "<tr><td style=""width:350px""><span style=""font-family:Tahoma;font-size:12pt;width:350px;margin-left:60px;margin-top:3px;;margin-bottom:2px;"">" & HttpUtility.HtmlEncode(Convert.ToString(ldr("UserName"))) & "</span></td><td style=""font-family:Tahoma;font-size:12pt;color:Gray;margin-top:3px;margin-bottom:2px;"">" & ldr("ActionDescription") & "</td></tr>"
                End Select

            End If
            ' Recorded even for rows skipped by the step filter, so the heading check always
            ' compares against the row just before.
            lmlStepKeyTest = ldr("ApprovalStepKey")
        Next
        Return s
    End Function
End Class
End Namespace
