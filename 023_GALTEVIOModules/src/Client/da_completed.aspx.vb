#Region " Namespaces "
Imports GALTEVIO.Modules.General
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports System.Web
Imports System.Data.SqlClient
Imports System.Text
#End Region

Namespace Client

    Public Class da_completed
        Inherits GALTEVIO.Framework.Page

#Region " Variables "
        Protected mlApprovalKey As Int64
        Protected miMode As Int16
        Protected msSourceName As String
        Protected msApprovalComments As String
        Protected msProjectName As String
        Protected msSubject As String
        ''' <summary>
        ''' Holds the due date as a String, not a date type, taken from the DueDate column with an
        ''' empty string as the OverrideNull fallback.
        ''' </summary>
        Protected mdteDueDate As String
        Protected msDescription As String
        Protected PageList As GALTEVIO.Framework.Controls.DataGrid
        Protected mlUserKey As Int64
        Protected mlCompanyKey As Int64
        Protected msEditLink As String
        Protected msMessage As String
        Protected miAction As Long
        ''' <summary>
        ''' Set by GetData from the approval's ViewOtherComments column; FormatOtherComments returns
        ''' an empty string unless it is True.
        ''' </summary>
        Protected mbViewOtherComments As Boolean
        Protected mdvReplies As DataView
        ''' <summary>
        ''' Read from ApprovalOrderType in GetData, with 1 as the fallback when the column is null.
        ''' </summary>
        Protected miApprovalOrderType As Int16
        Private bAllSelected As Boolean
        Private bRejected As Boolean
        ''' <summary>
        ''' Project the approval belongs to; used for the header, the breadcrumb and every redirect
        ''' back to da_reviews.aspx.
        ''' </summary>
        Private mlProjectKey As Long
        Protected msProjectNumber As String
#End Region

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


        ''' <summary>
        ''' Order matters here. InitPage runs before the query string is read, msProjectNumber must
        ''' be set before the breadcrumb uses it, and GetData runs before GetList, so a missing
        ''' approval redirects before the reply query. Response.Redirect with its default ends the
        ''' request, so a redirect in GetData or GetList stops the rest of this handler.
        ''' </summary>
        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


            ' Place user code here
            ClientVendorAllowed = True
            InitPage("", "")
            ' Both keys are taken from the query string with 0 passed as the OverrideBlank
            ' fallback; a key that matches no approval leads to the redirect in GetData.
            mlApprovalKey = u.OverrideBlank(QS("ApprovalKey", False), 0, "")
            mlProjectKey = u.OverrideBlank(QS("ProjectKey", False), 0, "")

            msProjectNumber = f.GetProjectNumber(mlProjectKey)
            LoadProjectHeader("project", False, "")

            GetData()
            GetList()

            With ctlFormTabs
                .Theme = CShort(mlTheme)
                .CCSection = CCSection.Client

                .AddCrumb("Project - " & msProjectNumber, "")
                .AddCrumb("Digital Art Reviews", u.BuildLink("da_reviews.aspx", "ProjectKey=" & mlProjectKey, False))
                .AddCrumb("View Comments", "")
                ' The Digital Art Reviews tab is added only when s.Right returns True for
                ' client_daviewprior.
                If s.Right("client_daviewprior") Then .AddSelectedTab("Digital Art Reviews", 80)
            End With

            ' The keys are handed back to the page through AddField, with AttachmentKey fixed at
            ' 0.
            AddField("ApprovalKey", mlApprovalKey)
            AddField("ProjectKey", mlProjectKey)
            AddField("AttachmentKey", 0)



        End Sub


        Private Sub GetData()

            d.RemoveParameters(False)
            d.AddParameter("@ApprovalKey", mlApprovalKey, 0, 0)
            d.AddParameter("@UserKey", DBNull.Value, 0, 0)
            row = d.ExecuteDataRow("sptApprovalGet")

            If d.Populated Then
                ' Joins number and name with " - ", so ProjectNumber P1 and ProjectName Lobby give
                ' "P1 - Lobby".
                msProjectName = u.OverrideNull(row("ProjectNumber"), "") & " - " & u.OverrideNull(row("ProjectName"), "")
                msSubject = u.OverrideNull(row("Subject"), "")
                mdteDueDate = u.OverrideNull(row("DueDate"), "")
                msDescription = u.OverrideNull(row("Description"), "").Trim()
                ' A null ViewOtherComments is replaced by 0 before u.DBBool converts it.
                mbViewOtherComments = u.DBBool(u.OverrideNull(row("ViewOtherComments"), 0))
                miApprovalOrderType = CShort(u.OverrideNull(row("ApprovalOrderType"), 1))
            Else
                ' With no header row the page cannot be filled, so the user goes back to the
                ' project's review list. The redirect ends the request, so GetList is not reached.
                Response.Redirect(u.BuildLink("da_reviews.aspx", "ProjectKey=" & mlProjectKey, False))
            End If

        End Sub

        ''' <summary>
        ''' Binds the replies from sptApprovalGetReply for this approval and s.UserKey to PageList.
        ''' s and the theme are assigned before DataBind so they are in place while binding runs.
        ''' </summary>
        Private Sub GetList()

            d.RemoveParameters(False)
            d.AddParameter("@ApprovalKey", mlApprovalKey, 0, 0)
            d.AddParameter("@UserKey", s.UserKey, 0, 0)
            PageList.s = s
            PageList.Theme = mlTheme
            PageList.DataSource = d.ExecuteDataView("sptApprovalGetReply")
            ' An empty reply list also redirects to da_reviews.aspx; DataBind runs only when rows
            ' came back.
            If Not d.Populated Then Response.Redirect(u.BuildLink("da_reviews.aspx", "ProjectKey=" & mlProjectKey, False))
            PageList.DataBind()

        End Sub

        ''' <summary>
        ''' Returns a table row with the description, or an empty string when it is empty so no
        ''' blank row is emitted. Encoding happens before the newline swap, and HtmlEncode leaves
        ''' line breaks untouched, so the inserted tags survive: "A&lt;B", a newline, then "C"
        ''' becomes "A&amp;lt;B&lt;br&gt;C".
        ''' </summary>
        Protected Function FormatDescription(ByVal row As DataRowView) As String

            If u.OverrideNull(row("Description")).Length > 0 Then
                Return "<tr><td class=""formlabel"">" & Replace(HtmlText(row("Description")), vbNewLine, "<br>") & _
                    "</td></tr>"
            Else
                Return ""
            End If

        End Function

        ''' <summary>
        ''' Builds the link rows for one reply's item, choosing the layout by file type. A non-empty
        ''' URL forces type 1; otherwise FileType is used with 2 as its fallback. Types outside 1 to
        ''' 5 match no case and give an empty string. Window height and width come from the row with
        ''' 0 as fallback and feed the OpenWindow popups. URL links always open at 600 by 800
        ''' instead.
        ''' </summary>
        Protected Function FormatLink(ByVal row As DataRowView) As String

            Dim iFileType As Integer = 2,
            sRow As String = ""

            If u.OverrideNull(row("URL")).Length > 0 Then
                iFileType = 1
            Else
                iFileType = u.OverrideNull(row("FileType"), 2)
            End If

            Dim lWindowHeight As Long = u.OverrideNull(row("WindowHeight"), 0),
                lWindowWidth As Long = u.OverrideNull(row("WindowWidth"), 0),
                lFileVersionKey As Long,
                lFileKey As Long

            Select Case iFileType

                Case 1 'url

                    sRow = sRow & "<tr><td  colspan=1  class=""formlabel"" height=30>"

                    If InStr(u.OverrideNull(row("URL")), "://") = 0 OrElse HasScriptScheme(Convert.ToString(u.OverrideNull(row("URL")))) Then
                        sRow = sRow & "<a href=""javascript:OpenWindow(600, 800, 'http://"
                    Else
                        sRow = sRow & "<a href=""javascript:OpenWindow(600, 800, '"
                    End If

                    ' ScriptArgument escapes the URL both for the JavaScript string literal and
                    ' for the href attribute that contains it.
                    sRow = sRow & ScriptArgument(Convert.ToString(u.OverrideNull(row("URL")))) & "');"">" & _
                        "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HtmlText(row("URLName")) & "</a>"
                    sRow = sRow & "</td></tr>"

                ' Type 2 has two sources. A positive AttachmentKey means an attachment served from
                ' commonpages; otherwise the item is a digital asset file looked up by version.
                Case 2
                    'file
                    If u.OverrideBlank(row("AttachmentKey"), 0, "") > 0 Then

                        '--- include thumbnail

                        Select Case UCase(u.FileExtension(row("FileName")))

                            ' Image extensions get a thumbnail row plus a view link row. Any other
                            ' extension gets a single plain download link with no popup.
                            Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"

                                ' Add additional lines

                                sRow = sRow & "<tr><td colspan=2 class=""formlabel"">"
                                sRow = sRow & "<a href=""javascript:OpenWindow(" & lWindowHeight & ", " & lWindowWidth & ", '" & u.BuildLink("../projectreview/view_item.aspx", "ApprovalItemKey=" & row("ApprovalItemKey"), False) & "');"">"
                                sRow = sRow & "<img border=0 src=""" & u.BuildLink("../commonpages/attachment_thumbnail.aspx", "AttachmentKey=" & row("AttachmentKey"), False) & """></a>"
                                sRow = sRow & "</td></tr>"

                                sRow = sRow & "<tr><td  colspan=2 class=""formlabel"" height=30>"
                                sRow = sRow & "<a href=""javascript:OpenWindow(" & lWindowHeight & ", " & lWindowWidth & ", '" & u.BuildLink("../projectreview/view_item.aspx", "ApprovalItemKey=" & row("ApprovalItemKey"), False) & "');"">"
                                sRow = sRow & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HtmlText(row("FileName")) & "&nbsp;&nbsp;&nbsp;" & HtmlText(row("ItemName")) & "</a>"
                                sRow = sRow & "</td></tr>"

                            Case Else
                                sRow = sRow & "<tr><td  colspan=1 class=""formlabel"" height=30>"
                                sRow = sRow & "<a href=""" & u.BuildLink("../commonpages/attachment_download.aspx", "AttachmentKey=" & row("AttachmentKey"), False) & """>"
                                sRow = sRow & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HtmlText(row("FileName")) & "&nbsp;&nbsp;&nbsp;" & HtmlText(row("ItemName")) & "</a>"
                                sRow = sRow & "</td></tr>"

                        End Select
                    Else
                        'file
                        Dim f As New GALTEVIO.Modules.DigitalAssets.File(s)
                        ' The local f hides the page-level f for the rest of this branch.
                        ' FileVersionKey and FileKey fall back to 0 when null.
                        lFileVersionKey = u.OverrideNull(row("FileVersionKey"), 0)
                        lFileKey = u.OverrideNull(row("FileKey"), 0)

                        f.GetFileVersion(lFileVersionKey, s.UserKey)
                        ' When the version stored on the reply is no longer the file's current
                        ' version, the links carry that exact FileVersionKey. When it is still
                        ' current they carry FileKey instead. For example, reply version 12 with
                        ' current version 15 gives FileVersionKey=12 links.
                        If f.CurrentVersionKey <> lFileVersionKey Then
                            ' Show a thumbnail if it is not current
                            Select Case UCase(u.FileExtension(row("FileName")))

                                Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"

                                    ' Add additional lines
                                    sRow = sRow & "<tr><td colspan=2 class=""formlabel"">"
                                    sRow = sRow & "<a href=""javascript:OpenWindow(" & lWindowHeight & ", " & lWindowWidth & ", '" & u.BuildLink("../da/file_view.aspx", "FileVersionKey=" & lFileVersionKey & "&ApprovalItemKey=" & row("ApprovalItemKey"), False) & "');"">"
                                    sRow = sRow & "<img border=0 src=""" & u.BuildLink("../da/file_thumbnail.aspx", "FileVersionKey=" & lFileVersionKey, False) & """></a>"
                                    sRow = sRow & "</td></tr>"

                                    sRow = sRow & "<tr><td  colspan=2 class=""formlabel"" height=30>"
                                    ' In this branch the name link opens file_download.aspx inside
                                    ' an OpenWindow popup, while the attachment branch points the
                                    ' same row at view_item.aspx.
                                    sRow = sRow & "<a href=""javascript:OpenWindow(" & lWindowHeight & ", " & lWindowWidth & ", '" & u.BuildLink("../da/file_download.aspx", "FileVersionKey=" & lFileVersionKey, False) & "');"">"
                                    sRow = sRow & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HtmlText(row("FileName")) & "&nbsp;&nbsp;&nbsp;" & HtmlText(row("ItemName")) & "</a>"
                                    sRow = sRow & "</td></tr>"

                                Case Else

                                    sRow = sRow & "<tr><td  colspan=2 class=""formlabel"" height=30>"
                                    sRow = sRow & "<a href=""javascript:OpenWindow(" & lWindowHeight & ", " & lWindowWidth & ", '" & u.BuildLink("../da/file_download.aspx", "FileVersionKey=" & lFileVersionKey, False) & "');"">"
                                    sRow = sRow & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HtmlText(row("FileName")) & "&nbsp;&nbsp;&nbsp;" & HtmlText(row("ItemName")) & "</a>"
                                    sRow = sRow & "</td></tr>"

                            End Select
                        Else
                            ' Show a thumbnail if this Approval Item displays this item and it is current
                            Select Case UCase(u.FileExtension(row("FileName")))

                                Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"

                                    ' Add additional lines
                                    sRow = sRow & "<tr><td colspan=2 class=""formlabel"">"
                                    sRow = sRow & "<a href=""javascript:OpenWindow(" & lWindowHeight & ", " & lWindowWidth & ", '" & u.BuildLink("../da/file_view.aspx", "FileKey=" & lFileKey & "&ApprovalItemKey=" & row("ApprovalItemKey"), False) & "');"">"
                                    sRow = sRow & "<img border=0 src=""" & u.BuildLink("../da/file_thumbnail.aspx", "FileKey=" & lFileKey, False) & """></a>"
                                    sRow = sRow & "</td></tr>"

                                    sRow = sRow & "<tr><td  colspan=2 class=""formlabel"" height=30>"
                                    sRow = sRow & "<a href=""javascript:OpenWindow(" & lWindowHeight & ", " & lWindowWidth & ", '" & u.BuildLink("../da/file_download.aspx", "FileKey=" & lFileKey, False) & "');"">"
                                    sRow = sRow & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HtmlText(row("FileName")) & "&nbsp;&nbsp;&nbsp;" & HtmlText(row("ItemName")) & "</a>"
                                    sRow = sRow & "</td></tr>"

                                Case Else

                                    sRow = sRow & "<tr><td  colspan=2 class=""formlabel"" height=30>"
                                    sRow = sRow & "<a href=""javascript:OpenWindow(" & lWindowHeight & ", " & lWindowWidth & ", '" & u.BuildLink("../da/file_download.aspx", "FileKey=" & lFileKey, False) & "');"">"
                                    sRow = sRow & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HtmlText(row("FileName")) & "&nbsp;&nbsp;&nbsp;" & HtmlText(row("ItemName")) & "</a>"
                                    sRow = sRow & "</td></tr>"

                            End Select
                        End If
                    End If

                ' Type 3 adds the attachment thumbnail only for image extensions, then always adds
                ' the view_item.aspx link row.
                Case 3

                    Select Case UCase(u.FileExtension(row("FileName")))

                        Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"

                            ' Add additional lines
                            sRow = sRow & "<tr><td colspan=2 class=""formlabel"">"
                            sRow = sRow & "<a href=""javascript:OpenWindow(" & lWindowHeight & ", " & lWindowWidth & ", '" & u.BuildLink("../projectreview/view_item.aspx", "ApprovalItemKey=" & row("ApprovalItemKey"), False) & "');"">"
                            sRow = sRow & "<img border=0 src=""" & u.BuildLink("../commonpages/attachment_thumbnail.aspx", "AttachmentKey=" & row("AttachmentKey"), False) & """></a>"
                            sRow = sRow & "</td></tr>"
                    End Select

                    sRow = sRow & "<tr><td  colspan=2 class=""formlabel"" height=30>"
                    sRow = sRow & "<a href=""javascript:OpenWindow(" & lWindowHeight & ", " & lWindowWidth & ", '" & u.BuildLink("../projectreview/view_item.aspx", "ApprovalItemKey=" & row("ApprovalItemKey"), False) & "');"">"
                    sRow = sRow & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HtmlText(row("FileName")) & "&nbsp;&nbsp;&nbsp;" & HtmlText(row("ItemName")) & "</a>"
                    sRow = sRow & "</td></tr>"

                ' Type 4 is the only type that opens view_item.aspx through OpenWindowNoScrollbar.
                Case 4

                    sRow = sRow & "<tr><td  colspan=1 class=""formlabel"" height=30>"
                    sRow = sRow & "<a href=""javascript:OpenWindowNoScrollbar(" & lWindowHeight & ", " & lWindowWidth & ", '" & u.BuildLink("../projectreview/view_item.aspx", "ApprovalItemKey=" & row("ApprovalItemKey"), False) & "');"">"
                    sRow = sRow & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HtmlText(row("FileName")) & "&nbsp;&nbsp;&nbsp;" & HtmlText(row("ItemName")) & "</a>"
                    sRow = sRow & "</td></tr>"

                ' Type 5 links straight to attachment_view.aspx with a _new target rather than
                ' through an OpenWindow script.
                Case 5

                    sRow = sRow & "<tr><td  colspan=1 class=""formlabel"" height=30>"
                    sRow = sRow & "<a href=""" & u.BuildLink("../commonpages/attachment_view.aspx", "AttachmentKey=" & row("AttachmentKey"), False) & """ target=""_new"">"
                    sRow = sRow & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HtmlText(row("FileName")) & "&nbsp;&nbsp;&nbsp;" & HtmlText(row("ItemName")) & "</a>"
                    sRow = sRow & "</td></tr>"

            End Select

            Return sRow

        End Function

        ''' <summary>
        ''' When ViewOtherComments is set, lists replies on this item from users other than
        ''' s.UserKey, running sptApprovalItemReplyGetList once per call. Each listed reply shows
        ''' the user name with its status text, then its comments, then its attachments.
        ''' </summary>
        Protected Function FormatOtherComments(ByVal row As DataRowView) As String

            Dim sMessages As StringBuilder

            If mbViewOtherComments Then
                sMessages = New StringBuilder
                d.RemoveParameters(False)
                d.AddParameter("@ApprovalItemKey", row("ApprovalItemKey"), 0, 0)
                Dim dv As DataView = d.ExecuteDataView("sptApprovalItemReplyGetList")
                If d.Populated Then
                    ' The filter drops rows whose UserKey equals s.UserKey; for s.UserKey 42 the
                    ' filter string is "UserKey <> 42".
                    dv.RowFilter = "UserKey <> " & s.UserKey
                    For Each drv As DataRowView In dv
                        ' A reply is listed when it has comments or a Status above 0, so a row
                        ' with no comments and Status 0 is skipped.
                        If u.OverrideNull(drv("Comments")).Length > 0 Or drv("Status") > 0 Then
                            ' The two breaks go only before the second and later entries, so the
                            ' text never starts with a separator.
                            If sMessages.Length > 0 Then sMessages.Append("<BR><BR>")
                            sMessages.Append("<b>" & HtmlText(drv("UserName")) & " (" & ReplyStatusName(CLng(drv("Status"))) & ")</b>")
                            If u.OverrideNull(drv("Comments")).Length > 0 Then
                                sMessages.Append("<br>" & u.ToHTML(drv("Comments"), Nothing))
                            End If
                            ' Runs one more attachment query for each listed reply.
                            sMessages.Append(FormatClientAttachments(CLng(drv("ApprovalItemReplyKey"))))

                        End If
                    Next

                    If sMessages.Length > 0 Then
                        Return "<tr><td class='formsubsectionheader' height='20'>Comments From Others</td></tr>" & _
                            "<tr><td class=""formlabel"">" & sMessages.ToString & "</td></tr>"
                    End If
                Else
                    Return ""
                End If
            Else
                Return ""
            End If

        End Function

        ''' <summary>
        ''' Returns download links for the attachments of one reply, found by
        ''' sptAttachmentGetEntityList with entity type ApprovalItemReply, each preceded by a break.
        ''' With no attachments it returns an empty string. Unlike FormatAttachments, it adds no
        ''' table row and no new-window target.
        ''' </summary>
        Protected Function FormatClientAttachments(ByVal lApprovalItemReplyKey As Long) As String

            Dim sb As New StringBuilder
            d.RemoveParameters(False)
            d.AddParameter("@AssociatedEntity", "ApprovalItemReply", 0, 0)
            d.AddParameter("@EntityKey", lApprovalItemReplyKey, 0, 0)
            Dim dv As DataView = d.ExecuteDataView("sptAttachmentGetEntityList")
            If d.Populated Then

                For Each drv As DataRowView In dv

                    sb.Append("<BR>")
                    sb.Append("<a href=""" & u.BuildLink("../commonpages/attachment_download.aspx", "AttachmentKey=" & drv("AttachmentKey"), False) & """>")
                    sb.Append("<img src=""../images/" & mlTheme & "/da_list_download.gif"" border=0 align=absmiddle></a>&nbsp;&nbsp;" & HtmlText(drv("FileName")))

                Next

            End If
            Return sb.ToString

        End Function

        ''' <summary>
        ''' Uses the same attachment query, keyed by the grid row's ApprovalItemReplyKey. Here the
        ''' links open with a _new target, and the output is always wrapped in a table row.
        ''' </summary>
        Protected Function FormatAttachments(ByVal row As DataRowView) As String

            Dim sb As New StringBuilder

            d.RemoveParameters(False)
            d.AddParameter("@AssociatedEntity", "ApprovalItemReply", 0, 0)
            d.AddParameter("@EntityKey", row("ApprovalItemReplyKey"), 0, 0)
            Dim dv As DataView = d.ExecuteDataView("sptAttachmentGetEntityList")
            If d.Populated Then

                sb.Append("<BR>")
                For Each drv As DataRowView In dv

                    sb.Append("<BR>")
                    sb.Append("<a href=""" & u.BuildLink("../commonpages/attachment_download.aspx", "AttachmentKey=" & drv("AttachmentKey"), False) & """ target=""_new"">")
                    sb.Append("<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HtmlText(drv("FileName")) & "</a>")

                Next

            End If

            ' The row is returned even when no attachments were found, which gives an empty cell.
            Return "<tr><td class=""formlabel"">" & sb.ToString & "</td></tr>"


        End Function

        ''' <summary>
        ''' Maps an ApprovalItemStatusEnum value to its display text; both FormatOtherComments and
        ''' ReplyDisplayName use it.
        ''' </summary>
        Public Function ReplyStatusName(ByVal lStatusFlag As Long) As String

            Select Case lStatusFlag

                Case GALTEVIO.Modules.Project.ApprovalItemStatusEnum.AwaitingResponse
                    Return "Awaiting Response"

                Case GALTEVIO.Modules.Project.ApprovalItemStatusEnum.ApprovedAsIs
                    Return "Approved As Is"

                Case GALTEVIO.Modules.Project.ApprovalItemStatusEnum.ApprovedWithComments
                    Return "Approved With Comments"

                Case GALTEVIO.Modules.Project.ApprovalItemStatusEnum.SeeCommentsAndResubmit
                    Return "See Comments and Resubmit"

                Case GALTEVIO.Modules.Project.ApprovalItemStatusEnum.Rejected
                    Return "Rejected"

            End Select

        End Function

        Public Function ReplyDisplayName(ByVal row As DataRowView) As String

            ' ReplyStatus falls back to the string "0", which is converted to Integer here and
            ' widened to Long for ReplyStatusName.
            Dim lStatusFlag As Integer = u.OverrideNull(row("ReplyStatus"), "0")
            Return ReplyStatusName(lStatusFlag)

        End Function

        Private Function HtmlText(ByVal value As Object) As String
            ' Convert.ToString turns DBNull and Nothing into an empty string, so null columns
            ' render as nothing, and any other value is HTML-encoded.
            Return HttpUtility.HtmlEncode(Convert.ToString(value))
        End Function

        ''' <summary>
        ''' Prepares a value for a single-quoted JavaScript string inside a javascript: href.
        ''' JavaScriptStringEncode escapes quotes and backslashes. Each % becomes %25 because the
        ''' browser percent-decodes a javascript: URL before running it. HtmlAttributeEncode then
        ''' covers the surrounding attribute. For 50%off the output is 50%25off, which the browser
        ''' decodes back to 50%off.
        ''' </summary>
        Private Function ScriptArgument(ByVal sValue As String) As String
            Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(sValue).Replace("%", "%25"))
        End Function

        ''' <summary>
        ''' Takes the text before the first colon, keeps only its letters and lowers them, then
        ''' compares the result with javascript, vbscript and data. Because non-letters are dropped,
        ''' " Java Script:" still reduces to javascript. A URL with no colon, or one at position 0,
        ''' returns False.
        ''' </summary>
        Private Function HasScriptScheme(ByVal sUrl As String) As Boolean
            Dim iColon As Integer = sUrl.IndexOf(":"c)
            If iColon <= 0 Then Return False
            Dim sb As New StringBuilder
            For Each c As Char In sUrl.Substring(0, iColon)
                If Char.IsLetter(c) Then sb.Append(Char.ToLowerInvariant(c))
            Next
            Dim sScheme As String = sb.ToString
            Return sScheme = "javascript" OrElse sScheme = "vbscript" OrElse sScheme = "data"
        End Function

    End Class

End Namespace
