' Shows a project's client-visible notes as threads with Edit, Reply and attachment download
' links. Page_Load sends the user back to the project list when the query string has no
' ProjectKey. It then fills two DataViews through BindList and GetData and binds only top-level
' notes to the grid. FormatThread takes a top-level row and renders its replies depth-first
' through GetThread and GetChildNotes, formatting each reply with FormatNote and FormatAttachment.
' The two views are filled before DataBind and disposed at the end of Page_Load, so the formatting
' functions can use them only during binding. mIsAlternateRow alternates the List1/List2 styles
' from one thread to the next.
Namespace Client
Public Class notes
    Inherits GALTEVIO.Framework.ReportPage

    Protected PageList As GALTEVIO.Framework.Controls.DataGrid
    ''' <summary>
    ''' Holds every note of the project. BindList filters it for the grid, and GetChildNotes
    ''' searches copies of its table for replies.
    ''' </summary>
    Private mdvNotes As DataView
    ''' <summary>
    ''' Holds the attachments of all the project's notes; FormatAttachment narrows it to one note by
    ''' EntityKey.
    ''' </summary>
    Private mdvAttachments As DataView
    Protected mbCanEdit As Boolean
    ''' <summary>
    ''' When True, GetChildNotes uses the List2 style and List1 otherwise; GetThread flips it once
    ''' per thread.
    ''' </summary>
    Protected mIsAlternateRow As Boolean
    Protected msProjectNumber As String
    Protected msProjectName As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here


        ClientVendorAllowed = True
        InitPage("client_notes")

        glProjectKey = u.OverrideBlank(QS("ProjectKey", False), 0L)
        If glProjectKey = 0 Then Response.Redirect("project_list.aspx")
        msProjectNumber = f.GetProjectNumber(glProjectKey)
        msProjectName = f.GetProjectName(glProjectKey)

        AddField("ProjectKey", glProjectKey)

        InitPage("client_notes")
        ' The same right controls the New Note button and every Reply link.
        mbCanEdit = s.Right("client_notes")

        If IsPostBack = True Then
            GetButton("Save")

            Select Case msCommandButton
                Case "New Note"
                    ' A new note opens the detail page scoped to this project, with no parent
                    ' note.
                    Response.Redirect(u.BuildLink("note_detail.aspx", "ProjectKey=" & glProjectKey))


                Case Else

            End Select

        End If

        BindList()

        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = Framework.Controls.CCSection.Client
            .AddCrumb("Project - " & msProjectNumber)
        End With

        If mbCanEdit = True Then
            ctlFormButtons.AddButton("New Note")
            AddSecondButton()
        End If

        ' These are disposed only after BindList's DataBind has finished rendering rows that read
        ' them.
        mdvNotes.Dispose()
        mdvAttachments.Dispose()

    End Sub

    Private Sub GetData()

        d.RemoveParameters()
        ' @ProjectKey is added once, before both stored procedures below are run.
        d.AddParameter("@ProjectKey", SqlDbType.Int, glProjectKey)

        mdvNotes = d.ExecuteDataView("sptProjectNoteGetProjectList")
        mdvAttachments = d.ExecuteDataView("sptProjectNoteGetAttachments")

    End Sub

    Private Sub BindList()

        mdvNotes = Nothing
        GetData()

        'apply filters
        mdvNotes.RowFilter = "ParentNoteKey = 0 AND VisibleToClient = 1 "

        ' Only top-level client-visible notes reach the grid, newest first, and replies are drawn
        ' inside each row.
        mdvNotes.Sort = "DateAdded DESC"

        PageList.s = s
        PageList.Theme = mlTheme
        PageList.DataSource = mdvNotes
        PageList.DataBind()

    End Sub

    Protected Function FormatThread(ByVal row As DataRowView) As String

        Dim lParentNoteKey As Long

        ' The row's own key is the parent key for its replies.
        lParentNoteKey = CType(row("ProjectNoteKey"), Long)

        Return GetThread(lParentNoteKey)


    End Function

    Protected Function GetThread(ByVal lParentNoteKey As Long) As String

        Dim sb As New System.Text.StringBuilder
        Dim iLevel As Integer
        Dim sThread As String

        iLevel = 0
        ' Level starts at 0, and GetChildNotes adds 1 before indenting, so direct replies sit at
        ' 20px and their replies at 40px.
        sThread = GetChildNotes(lParentNoteKey, iLevel)
        ' A note without replies gives an empty string, so no table is emitted.
        If sThread.Length > 0 Then
            sb.Append("<table border='0' cellpadding='0' cellspacing='0'>" & sThread & "</table>")
        End If

        If mIsAlternateRow = True Then
            mIsAlternateRow = False
        Else
            mIsAlternateRow = True
        End If

        Return sb.ToString()

    End Function

    Protected Function GetChildNotes(ByVal lParentNoteKey As Long, ByVal iLevel As Integer) As String

        Dim sb As New System.Text.StringBuilder
        Dim vw As DataView
        Dim drv As DataRowView
        Dim sListClass As String


        ' iLevel is passed by value, so sibling replies share one indent while each deeper call
        ' adds 1.
        iLevel += 1

        If mIsAlternateRow = True Then
            sListClass = "List2"
        Else
            sListClass = "List1"
        End If

        ' A copy is filtered so this RowFilter leaves the grid's view and the outer calls' views
        ' untouched.
        vw = mdvNotes.Table.Copy.DefaultView
        ' Recursion follows only visible rows, so a reply hidden from the client also hides all
        ' replies beneath it.
        vw.RowFilter = "ParentNoteKey = " & lParentNoteKey & " AND VisibleToClient = 1 "
        For Each drv In vw

            sb.Append("<tr align='left' height='10'><td class='" & sListClass & "' height=20>")
            sb.Append("<div style=""margin-left:" & (20 * iLevel) & "px"">")
            sb.Append(FormatNote(drv))
            sb.Append("</div></td></tr>")
            ' Depth-first: each reply is followed at once by its own replies.
            sb.Append(GetChildNotes(CType(drv("ProjectNoteKey"), Long), iLevel))

        Next

        vw.Dispose()

        Return sb.ToString

    End Function


    Protected Function FormatNote(ByVal row As DataRowView) As String

        Dim sb As New System.Text.StringBuilder
        Dim sLine As String


        sb.Append("<b>" & Server.HtmlEncode(u.OverrideNull(row("AddedByName"), "Unknown")) & " on ")
        sb.Append(u.ToLocalDate(row("DateAdded")) & "</b>&nbsp;")


        ' The Edit link appears only on notes the current user added.
        If row("AddedByKey") = s.UserKey Then
            sLine = "<a href='" & u.BuildLink("note_detail.aspx", "ProjectKey=" & glProjectKey & "&ProjectNoteKey=" & row("ProjectNoteKey")) & "'>( Edit )</a>"
            sb.Append(sLine)
        End If

        If mbCanEdit = True Then
            sLine = "<a href='" & u.BuildLink("note_detail.aspx", "ProjectKey=" & glProjectKey & "&ParentNoteKey=" & row("ProjectNoteKey")) & "' >( Reply )</a>"
            sb.Append(sLine & "&nbsp;")
        End If


        sb.Append("<br>")

        sb.Append(u.ToHTML(u.OverrideNull(row("Note"))))
        sb.Append("<br>")

        ' Attachments are looked up only for notes whose HasAttachments is above 0.
        If u.OverrideNull(row("HasAttachments"), 0L) > 0 Then
            sb.Append(FormatAttachment(CType(row("ProjectNoteKey"), Long)))
            sb.Append("<br>")
        End If

        Return sb.ToString

    End Function

    Protected Function FormatAttachment(ByVal lProjectNoteKey As Long) As String

        Dim sb As New System.Text.StringBuilder
        Dim row As DataRowView
        Dim sLine As String

        ' The shared view's filter is reset for each note, replacing the previous one.
        mdvAttachments.RowFilter = "EntityKey = " & lProjectNoteKey
        If mdvAttachments.Count = 0 Then
            ' Nothing appends no text to the caller's builder.
            Return Nothing
        End If

        sb.Append("<b>Attachments</b><br>")
        For Each row In mdvAttachments
            ' The file name is HTML-encoded, and the download link carries only the AttachmentKey.
            sLine = Server.HtmlEncode(u.OverrideNull(row("FileName"))) & "&nbsp;<a href='" & u.BuildLink("../commonpages/attachment_download.aspx", "AttachmentKey=" & row("AttachmentKey"))
            sLine &= "' class=ul>( Download )</a>"
            sb.Append(sLine & "<br>")

        Next

        Return sb.ToString

    End Function



End Class
End Namespace
