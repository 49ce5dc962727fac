' Shows, adds, edits, deletes and replies to a project's diary notes, and can list and delete a
' note's attachments and email the note thread to chosen users. Page_Load reads keys from the
' query string on the first request. On a postback it reads them back from the hidden fields it
' wrote at the end of the previous request, then acts on the pressed command button. It then
' reloads the parent note, the attachments and the notify list, and draws the tabs and buttons.
' Every database call shares the helper d, so each one clears its parameters first. After a
' successful save, SaveNotify stores the chosen recipients, and NotifyUsers mails the whole
' thread, which GetThread and GetChildNotes build from mdvNotes.
Imports System.Text
Imports GALTEVIO.Framework.Controls

Namespace Client
Public Class note_detail
  Inherits GALTEVIO.Framework.Page
  ''' <summary>
  ''' Zero means the note has not been saved yet; ClearForm sets it to zero, and Page_Load then
  ''' treats the request as add mode.
  ''' </summary>
  Protected mlProjectNoteKey As Long
  ''' <summary>
  ''' Non-zero when this note is a reply; it comes from the Reply redirect or from the stored note.
  ''' </summary>
  Protected mlParentNoteKey As Long
  Protected msAddedByName As String
  Protected mlAddedByKey As Long
  ''' <summary>
  ''' The date fields are held as strings, filled from ToShortDateString, from the database row or
  ''' from ToSystemDate on postback.
  ''' </summary>
  Protected mdteDateAdded As String
  Protected mdteDateUpdated As String
  Protected msNote As String
  ''' <summary>
  ''' Defaults to 1 in ClearForm and whenever the posted or stored value is blank or null.
  ''' </summary>
  Protected miVisibleToClient As Short
  Protected msParentAddedByName As String
  Protected mdteParentDateAdded As String
  Protected mdteParentDateUpdated As String
  Protected msParentNote As String
  Protected miParentVisibleToClient As Short
  Protected mbHasAttachments As Boolean = False
  ''' <summary>
  ''' Set from the user's right at first, but Page_Load later replaces it with whether the current
  ''' user added the note.
  ''' </summary>
  Protected mbCanEdit As Boolean
  Protected msProjectNumber As String
  ''' <summary>
  ''' Filled with every note of the project in NotifyUsers before GetThread runs; GetThread and
  ''' GetChildNotes read only copies of its table.
  ''' </summary>
  Private mdvNotes As DataView
  Private mdvAttachments As DataView
  ''' <summary>
  ''' Set only by DeleteAttachment, then written back out as a hidden field.
  ''' </summary>
  Private mlAttachmentKey As Long
  Private mlActivityKey As Long

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This call is required by the ASP.NET Web Form Designer.
    InitializeComponent()
  End Sub

  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    UsingCalendar = True
    ClientVendorAllowed = True
    InitPage("client_notes", "")
    ' A missing or blank ProjectKey becomes 0, which sends the user back to the project list.
    glProjectKey = u.OverrideBlank(QS("ProjectKey", False), 0L, "")
    If glProjectKey = 0 Then Response.Redirect("project_list.aspx")
    msProjectNumber = f.GetProjectNumber(glProjectKey)

    AddField("ProjectKey", CStr(glProjectKey))

    InitPage("client_notes", "")

    ' This value is overwritten further down, once the note's owner key is known.
    mbCanEdit = s.Right("client_notes")

    ' Cancel and the Delete paths redirect to this address.
    msListingPage = u.BuildLink("Notes.aspx", "ProjectKey=" & glProjectKey, False)
    'Now our action code
    If Not IsPostBack Then
      ' On the first request the keys come from the query string; a Reply redirect supplies
      ' ParentNoteKey without a ProjectNoteKey, so the page opens in add mode as a reply.
      mlProjectNoteKey = u.OverrideBlank(QS("ProjectNoteKey", False), 0L, "")
      mlParentNoteKey = u.OverrideBlank(QS("ParentNoteKey", False), 0L, "")
      mlActivityKey = u.OverrideBlank(QS("ActivityKey", False), 0L, "")

      If mlProjectNoteKey = 0 Then
        'Initial Add Mode
        ClearForm()
        mbAddMode = True
      Else
        'Initial Edit Mode
        GetData()
        mbAddMode = False
      End If
    Else
      ' Hidden fields restore the state, so AddMode, the keys and the owner all come from the
      ' previous render.
      ReadForm()
      Select Case msCommandButton
        Case Is = "Save"
          ' Edits check the owner stored in the database through NoteOwnerKey, not the posted
          ' AddedByKey, so changing the hidden field does not grant edit rights.
          If mbAddMode Then
            Insert()
          ElseIf NoteOwnerKey(mlProjectNoteKey) = s.UserKey Then
            Update()
          Else
            u.ErrorAdd("You do not have permission to edit this note")
          End If

          ' Only top-level notes store their own recipient list; replies notify the list of their
          ' thread's root note.
          If u.ErrorCount = 0 Then
            If mlParentNoteKey = 0 Then SaveNotify()
            NotifyUsers()
          End If
        Case Is = "New"
          ClearForm()
          mbAddMode = True
        Case Is = "Cancel"
          Cancel()
        Case Is = "Delete"
          ' Deleting needs the same ownership check as editing.
          If NoteOwnerKey(mlProjectNoteKey) = s.UserKey Then
            Delete()
          Else
            u.ErrorAdd("You do not have permission to delete this note")
          End If
          If u.ErrorCount = 0 Then
            Response.Redirect(msListingPage)
          End If
        Case Is = "DeleteAttachment"
          DeleteAttachment()
        Case Is = "Reply"
          ' Passes the current note as ParentNoteKey and no ProjectNoteKey, so the new request
          ' starts a reply in add mode.
          Response.Redirect(u.BuildLink("note_detail.aspx", "ProjectKey=" & glProjectKey & "&ParentNoteKey=" & mlProjectNoteKey, False))
      End Select
    End If

    ' Replies show the parent note above the edit form.
    If mlParentNoteKey > 0 Then GetParent()
    ' Attachments are keyed by the note, so a note that is not yet saved has none to list.
    If Not mbAddMode Then GetAttachments()
    If mlParentNoteKey = 0 Then BuildNotifyList()

    ' In add mode ClearForm sets mlAddedByKey to the current user, so a new note is always
    ' editable by its author.
    If mlAddedByKey = s.UserKey Then
      mbCanEdit = True
    Else
      mbCanEdit = False
    End If

    ' Draw the form tabs
    With ctlFormTabs
      .Theme = CShort(mlTheme)
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Client
      .AddCrumb("Project - " & msProjectNumber, "")
      .AddCrumb("Diary", u.BuildLink("Notes.aspx", "ProjectKey=" & glProjectKey, False))

      ' The crumb reads "Reply to Note" only for a new reply; a new top-level note still shows
      ' "Edit Note".
      If mbAddMode And mlParentNoteKey > 0 Then
        .AddCrumb("Reply to Note", "")
      Else
        .AddCrumb("Edit Note", "")
      End If

      If Not mbAddMode And mbCanEdit Then .AddAction("Add Attachment", "AddAttachment();", "#")
    End With

    ' Draw the form buttons
    With ctlFormButtons
      If mbCanEdit Then .AddButton(" Save ")

      .AddButton("Cancel")

      If Not mbAddMode Then

        If mbCanEdit Then .AddButton("Delete")
        .AddButton(" New ")
        .AddButton("Reply")

      End If
    End With

    AddSecondButton()

    ' ReadForm reads these fields back on the next postback; a key missing here would reset to its
    ' default.
    AddField("AddMode", CStr(mbAddMode))
    AddField("ProjectNoteKey", CStr(mlProjectNoteKey))
    AddField("ParentNoteKey", CStr(mlParentNoteKey))
    AddField("AttachmentKey", CStr(mlAttachmentKey))
    AddField("AddedByKey", CStr(mlAddedByKey))
    AddField("AddedByName", msAddedByName)
    AddField("DateAdded", mdteDateAdded)
    AddField("DateUpdated", mdteDateUpdated)
    AddField("ActivityKey", CStr(mlActivityKey))

  End Sub

  ''' <summary>
  ''' Resets the form to a new note owned by the current user, dated today and visible to the
  ''' client.
  ''' </summary>
  Private Sub ClearForm()
    mlProjectNoteKey = 0
    mlAddedByKey = s.UserKey
    msAddedByName = s.UserName
    mdteDateAdded = Now.ToShortDateString
    mdteDateUpdated = Nothing
    msNote = Nothing
    miVisibleToClient = 1
  End Sub

  Private Sub ReadForm()
    GetButton("Save", "CommandButton")
    ' The field holds CStr of a Boolean ("True" or "False"); a blank value means False.
    mbAddMode = CBool(u.OverrideBlank(Request.Form("AddMode"), False, ""))
    mlProjectNoteKey = u.OverrideBlank(Request.Form("ProjectNoteKey"), 0L, "")
    mlParentNoteKey = u.OverrideBlank(Request.Form("ParentNoteKey"), 0L, "")
    mlAddedByKey = u.OverrideBlank(Request.Form("AddedByKey"), 0L, "")
    msAddedByName = u.OverrideBlank(Request.Form("AddedByName"), "")
    mdteDateAdded = u.ToSystemDate(Request.Form("DateAdded"), "", -1)
    mdteDateUpdated = u.ToSystemDate(Request.Form("DateUpdated"), "", -1)

    mlActivityKey = u.OverrideBlank(Request.Form("ActivityKey"), 0L, "")

    msNote = u.OverrideBlank(Request.Form("Note"), "")
    ' A blank value defaults to 1, the same default as ClearForm.
    miVisibleToClient = CShort(u.OverrideBlank(Request.Form("VisibleToClient"), 1L, ""))
  End Sub

  ''' <summary>
  ''' Fails when any error is recorded, not only the required-note error, because it checks the
  ''' total error count.
  ''' </summary>
  Private Function ValidateForm() As Boolean

    ' Check required fields
    u.Required(msNote, "A Note is required")

    ' Validates were field specific, on to validate overall form 
    If u.ErrorCount > 0 Then Return False

    ' Form is valid
    Return True

  End Function

  Private Sub Cancel()

    Response.Redirect(msListingPage)

  End Sub

  ''' <summary>
  ''' Returns the stored AddedByKey, or 0 when no note matches the key.
  ''' </summary>
  Private Function NoteOwnerKey(ByVal lProjectNoteKey As Long) As Long

    d.RemoveParameters(False)
    d.AddParameter("@ProjectNoteKey", SqlDbType.Int, 16, lProjectNoteKey, 0S, 0S)
    row = d.ExecuteDataRow("sptProjectNoteGet")

    If d.Populated Then Return u.OverrideNull(row("AddedByKey"), CLng(0))
    Return 0

  End Function

  ''' <summary>
  ''' Also replaces glProjectKey with the note's own project; when the note is not found, the form
  ''' falls back to new-note defaults.
  ''' </summary>
  Private Sub GetData()

    d.RemoveParameters(False)
    d.AddParameter("@ProjectNoteKey", SqlDbType.Int, 16, mlProjectNoteKey, 0S, 0S)
    row = d.ExecuteDataRow("sptProjectNoteGet")

    If d.Populated Then
      mlActivityKey = u.OverrideBlank(row("ActivityKey"), 0L, "")
      mlProjectNoteKey = u.OverrideNull(row("ProjectNoteKey"), CLng(0))
      glProjectKey = u.OverrideNull(row("ProjectKey"), CLng(0))
      mlParentNoteKey = u.OverrideNull(row("ParentNoteKey"), CLng(0))
      mlAddedByKey = u.OverrideNull(row("AddedByKey"), CLng(0))
      msAddedByName = u.OverrideNull(row("AddedByName"), "")
      mdteDateAdded = u.OverrideNull(row("DateAdded"), "")
      mdteDateUpdated = u.OverrideNull(row("DateUpdated"), "")
      miVisibleToClient = CShort(u.OverrideNull(row("VisibleToClient"), 1L))
      msNote = u.OverrideNull(row("Note"), "")
    Else
      ClearForm()
    End If

  End Sub

  Private Sub GetParent()

    d.RemoveParameters(False)
    d.AddParameter("@ProjectNoteKey", SqlDbType.Int, 16, mlParentNoteKey, 0S, 0S)
    row = d.ExecuteDataRow("sptProjectNoteGet")

    If d.Populated Then
      msParentAddedByName = u.OverrideNull(row("AddedByName"), "")
      mdteParentDateAdded = u.OverrideNull(row("DateAdded"), "")
      mdteParentDateUpdated = u.OverrideNull(row("DateUpdated"), "")
      ' The parent note is converted to HTML before display, unlike msNote, which stays raw for
      ' editing.
      msParentNote = u.ToHTML(u.OverrideNull(row("Note"), ""), Nothing)
      miParentVisibleToClient = CShort(u.OverrideNull(row("VisibleToClient"), 1L))
    End If

  End Sub

  ''' <summary>
  ''' Reloads the note after a successful update, so the page shows the stored values, such as
  ''' DateUpdated.
  ''' </summary>
  Private Sub Update()

    If ValidateForm() Then

      d.RemoveParameters(False)
      d.AddParameter("@ProjectNoteKey", SqlDbType.Int, 16, u.DBValue(mlProjectNoteKey), 0S, 0S)
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0S, 0S)
      d.AddParameter("@Entity", SqlDbType.VarChar, 50, "tProject", 0S, 0S)
      d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(glProjectKey), 0S, 0S)
      d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(glProjectKey), 0S, 0S)
      d.AddParameter("@ParentNoteKey", SqlDbType.Int, 16, u.DBValue(mlParentNoteKey), 0S, 0S)
      ' msNote is never Nothing here because ReadForm defaults it to an empty string, so its
      ' Length is safe to read.
      d.AddParameter("@Note", SqlDbType.Text, msNote.Length, msNote, 0S, 0S)
      d.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 16, u.DBValue(miVisibleToClient), 0S, 0S)
      d.ExecNonQuery("sptProjectNoteUpdate")

      If d.ReturnValue < 0 Then
        u.ErrorAdd("This value could not be updated")
      Else
        mbAddMode = False
        'tell our custom control that the update has been made
        ctlFormButtons.Updated()

        GetData()

      End If
    End If

  End Sub

  Private Sub Insert()

    If Not ValidateForm() Then Return

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0S, 0S)
    d.AddParameter("@Entity", SqlDbType.VarChar, 50, "tProject", 0S, 0S)
    d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(glProjectKey), 0S, 0S)
    d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(glProjectKey), 0S, 0S)
    d.AddParameter("@ParentNoteKey", SqlDbType.Int, 16, u.DBValue(mlParentNoteKey), 0S, 0S)
    d.AddParameter("@AddedByKey", SqlDbType.Int, 16, s.UserKey, 0S, 0S)
    d.AddParameter("@Note", SqlDbType.Text, msNote.Length, msNote, 0S, 0S)
    d.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 16, u.DBValue(miVisibleToClient), 0S, 0S)
    ' The author is given by AddedByKey, so no email is sent for the author.
    d.AddParameter("@AddedByEmail", SqlDbType.VarChar, 300, System.DBNull.Value, 0S, 0S)
    d.AddIdentity("@oIdentity")
    d.ExecNonQuery("sptProjectNoteInsert")

    ' Errors arrive in two ways: data-layer errors in d.ErrorCount, and a negative return code.
    ' Only -1 adds a message; other negative codes keep add mode without one.
    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be added")
        mbAddMode = True
      Else
        ' The new key must be set before GetData, SaveNotify and NotifyUsers run, because all of
        ' them look up the note by mlProjectNoteKey.
        mlProjectNoteKey = d.GetIdentity("@oIdentity")
        mbAddMode = False
        ctlFormButtons.Added()
        GetData()
      End If
    Else
      u.ErrorAdd(d.ErrorsHTML)
      mbAddMode = True
    End If

  End Sub

  Private Sub Delete()

    ' The log entry is written before the delete is tried, so it exists even when the delete is
    ' refused.
    f.LogEvent(s.UserKey, "Activity", mlProjectNoteKey, "Delete Activity", 0, "client note_detail.aspx.vb Delete. Subject: " & msNote, "", "", 0)

    d.RemoveParameters(False)
    d.AddParameter("@ProjectNoteKey", SqlDbType.Int, 16, mlProjectNoteKey, 0S, 0S)
    d.ExecNonQuery("sptProjectNoteDelete")

    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        ' A return code of -1 means replies still point at this note.
        If d.ReturnValue = -1 Then
          u.ErrorAdd("This note could not be deleted because it has been replied to")
        Else
          u.ErrorAdd("This note could not be deleted")
        End If
        mbAddMode = False
      Else
        ' Now delete attachments
        f.DeleteAttachments("ProjectNote", mlProjectNoteKey, s.CompanyKey, s.UserKey)
        Response.Redirect(msListingPage)
      End If
    Else
      u.ErrorAdd(d.ErrorsHTML)
      mbAddMode = False
    End If

  End Sub

  ''' <summary>
  ''' Binds the note's attachments to AttList and sets mbHasAttachments when any rows came back.
  ''' </summary>
  Private Sub GetAttachments()
    d.RemoveParameters(False)
    d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, "ProjectNote", 0S, 0S)
    d.AddParameter("@EntityKey", SqlDbType.Int, 16, mlProjectNoteKey, 0S, 0S)
    AttList.Theme = mlTheme
    AttList.DataSource = d.ExecuteDataView("sptAttachmentGetEntityList")
    AttList.DataBind()
    If d.Populated Then mbHasAttachments = True

  End Sub

  ''' <summary>
  ''' Builds a delete icon that calls the page script DeleteAttachment with the project, entity and
  ''' attachment keys of the row.
  ''' </summary>
  Protected Function FormatDeleteAttachmentLink(ByVal row As DataRowView) As String
    Return "<a href=""javascript:DeleteAttachment(" & glProjectKey & "," & row("EntityKey") & "," & row("AttachmentKey") & ");"">" & "<img src=""../images/" & mlTheme & "/icon_delete.gif"" border=0 align=absmiddle>" & "</a>"
  End Function

  Private Function DeleteAttachment() As Boolean

    mlAttachmentKey = u.OverrideBlank(Request.Form("AttachmentKey"), 0L, "")
    f.DeleteAttachment(mlAttachmentKey, s.CompanyKey, s.UserKey)

  End Function

  ''' <summary>
  ''' Lists the project's users who have an email address, assigned users first and then by last
  ''' name.
  ''' </summary>
  Protected Sub BuildNotifyList()


    d.RemoveParameters(False)
    d.AddParameter("@ProjectKey", glProjectKey, 0S, 0S)
    d.AddParameter("@ActivityKey", mlActivityKey, 0S, 0S)
    NotifyList.Sort = "Assigned DESC, LastName"
    NotifyList.RowFilter = "Email is not null"
    NotifyList.DataSource = d.ExecuteDataView("sptProjectGetNotifyList")
    NotifyList.DataBind()

  End Sub

  ''' <summary>
  ''' Builds the two note-type options and marks value 1 as selected.
  ''' </summary>
  Protected Function NoteTypeDD() As String

    Dim sHTML As String

    sHTML = "<option value='1'>" & "Summary" & "</option>" &
            "<option value='2'>" & "Tracking" & "</option>" & """"

    Return u.DDSetSelected(sHTML, CStr(1))

  End Function

  ''' <summary>
  ''' Replaces the note's whole recipient set. It deletes every existing link, then inserts one row
  ''' for each listed user whose posted field "User" plus UserKey is non-empty. For example, with
  ''' users 5 and 9 listed and only User5 posted, only user 5 stays linked.
  ''' </summary>
  Private Sub SaveNotify()

    Dim dv As DataView
    Dim row As DataRowView

    d.RemoveParameters(False)
    d.AddParameter("@ProjectKey", glProjectKey, 0S, 0S)
    d.AddParameter("@ProjectNoteKey", mlProjectNoteKey, 0S, 0S)
    dv = d.ExecuteDataView("sptProjectGetNotifyList")

    d.RemoveParameters(False)
    d.AddParameter("@ProjectNoteKey", mlProjectNoteKey, 0S, 0S)
    d.ExecNonQuery("sptProjectNoteUserDelete")

    For Each row In dv
      If u.OverrideBlank(Request.Form("User" & row("UserKey"))).Length > 0 Then
        d.RemoveParameters(False)
        d.AddParameter("@ProjectNoteKey", mlProjectNoteKey, 0S, 0S)
        d.AddParameter("@UserKey", row("UserKey"), 0S, 0S)
        d.ExecNonQuery("sptProjectNoteUserInsert")
      End If
    Next

  End Sub

  Protected Sub NotifyUsers()

    Dim dv As DataView
    Dim sBody As String
    Dim row As DataRowView
    Dim oSmtp As GALTEVIO.Framework.SMTP
    Dim lTopParentNoteKey As Long

    ' For a top-level note the thread root is the note itself; for a reply the stored procedure
    ' returns the root key.
    If mlParentNoteKey = 0 Then
      lTopParentNoteKey = mlProjectNoteKey
    Else
      d.RemoveParameters(False)
      d.AddParameter("@ProjectNoteKey", mlProjectNoteKey, 0S, 0S)
      d.AddParameter("@oParentNoteKey", SqlDbType.Int, ParameterDirection.Output, 16)
      d.ExecNonQuery("sptProjectNoteGetTopParent")
      lTopParentNoteKey = d.GetParameterValue("@oParentNoteKey")
    End If


    d.RemoveParameters(False)
    d.AddParameter("@ProjectKey", glProjectKey, 0S, 0S)
    d.AddParameter("@ProjectNoteKey", lTopParentNoteKey, 0S, 0S)
    dv = d.ExecuteDataView("sptProjectGetNotifyList")

    ' No mail is sent when the root note's list is empty or no user in it is flagged Assigned.
    If Not d.Populated Then Exit Sub

    dv.RowFilter = "Assigned = 1"
    If dv.Count = 0 Then Exit Sub


    d.RemoveParameters(False)
    d.AddParameter("@ProjectKey", SqlDbType.Int, glProjectKey)
    ' Loads all of the project's notes at once, so the thread can be walked in memory without
    ' further queries.
    mdvNotes = d.ExecuteDataView("sptProjectNoteGetProjectList")

    ' Build the email body
    sBody = "<html><head><STYLE>"
    sBody &= ".formedit { BACKGROUND: #ffffff; FONT: 11px Geneva, Arial, Helvetica, sans-serif; TEXT-DECORATION: none }"
    sBody &= ".formlabel { BACKGROUND: #ffffff; FONT: 11px Geneva, Arial, Helvetica, sans-serif; PADDING-LEFT: 5px }"
    sBody &= ".listborder { BACKGROUND: #3366cc; COLOR: #ffffff; FONT: bold 11px Geneva, Arial, Helvetica, sans-serif; MARGIN: 0px; PADDING-LEFT: 5px }" &
            ".listheader { COLOR: #ff9933; FONT: bold 12px Geneva, Arial, Helvetica, sans-serif; TEXT-DECORATION: none }"
    sBody &= "</STYLE></head><body><table border=0 cellspacing=3 cellpadding=0 width=100%>"
    sBody &= "<tr><td class='listheader'>Project:" & msProjectNumber & "</td></tr>"
    sBody &= GetThread()
    sBody &= "</table></body></html>"
    oSmtp = New GALTEVIO.Framework.SMTP(s, Nothing)
    oSmtp.SendIndividual = True
    ' Mail is sent from the user's own address, or from the system address when the user has none.
    oSmtp.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
    oSmtp.Subject = "A Project Note has been Updated for " & gsProjectNumber & " - " & gsProjectName
    oSmtp.SetHTMLBody(sBody)
    ' Every row still in the view after the Assigned filter becomes one recipient.
    For Each row In dv
      oSmtp.AddTo(CStr(row("Email")), CStr(row("UserName")))
    Next
    oSmtp.SendMail("", "", 0)

  End Sub

  Protected Function GetThread() As String

    Dim iLevel As Integer
    Dim lTopParentNoteKey As Long
    Dim sb As New StringBuilder
    Dim sBody As String
    Dim sHTML As String
    Dim dv As DataView

    If mlParentNoteKey = 0 Then
      lTopParentNoteKey = mlProjectNoteKey
    Else
      d.RemoveParameters(False)
      d.AddParameter("@ProjectNoteKey", mlProjectNoteKey, 0S, 0S)
      d.AddParameter("@oParentNoteKey", SqlDbType.Int, ParameterDirection.Output, 16)
      d.ExecNonQuery("sptProjectNoteGetTopParent")
      lTopParentNoteKey = d.GetParameterValue("@oParentNoteKey")
    End If

    ' The filter is applied to a copy of the table, so mdvNotes keeps its own view. dv(0) expects
    ' the root note to be among the loaded project notes.
    dv = mdvNotes.Table.Copy.DefaultView
    dv.RowFilter = "ProjectNoteKey = " & lTopParentNoteKey
    ' The root note is rendered with no indent; GetChildNotes adds the replies below it.
    sHTML = "<tr align='left' height='10'><td class='formlabel' height=20>" & FormatNote(dv(0)) & "</td></tr>"

    iLevel = 0
    sBody = GetChildNotes(lTopParentNoteKey, iLevel)

    If sBody.Length > 0 Then sb.Append(sBody)

    Return sHTML & sb.ToString

  End Function

  ''' <summary>
  ''' Walks the reply tree depth first: each reply is written, then its own replies. Because iLevel
  ''' is passed ByVal, siblings share a level. Each level indents 20 px more, so a reply to the root
  ''' is at 20 px and a reply to that reply at 40 px.
  ''' </summary>
  Protected Function GetChildNotes(ByVal lParentNoteKey As Long, ByVal iLevel As Integer) As String

    Dim sb As New StringBuilder
    Dim dv As DataView
    Dim row As DataRowView
    Dim sHTML As String

    iLevel += 1

    ' A fresh copy is taken at each depth, because a shared view re-filtered by a nested call
    ' would change the rows of the loop that is still running.
    dv = mdvNotes.Table.Copy.DefaultView
    dv.RowFilter = "ParentNoteKey = " & lParentNoteKey
    For Each row In dv
      sb.Append("<tr align='left' height='10'><td class='formlabel' height=20>")
      sb.Append("<div style=""margin-left:" & 20 * iLevel & "px"">")
      sb.Append(FormatNote(row))
      sb.Append("</div></td></tr>")
      sb.Append(GetChildNotes(CLng(row("ProjectNoteKey")), iLevel))
    Next
    dv.Dispose()

    Return sb.ToString

  End Function

  ''' <summary>
  ''' Writes a bold header with the author (or "Unknown") and the MM/dd/yyyy date added, followed by
  ''' the note text converted to HTML.
  ''' </summary>
  Protected Function FormatNote(row As DataRowView) As String

    Dim sb As New StringBuilder
    sb.Append("<b>" & u.OverrideNull(row("AddedByName"), "Unknown") & " on ")
    sb.Append(u.ShortDate(row("DateAdded"), "MM/dd/yyyy") & "</b>&nbsp;")

    sb.Append("<br>")
    sb.Append(u.ToHTML(u.OverrideNull(row("Note")), Nothing))
    Return sb.ToString

  End Function

  ''' <summary>
  ''' Returns Nothing when the note has no attachments; otherwise returns each file name with a
  ''' download link built from the PublicSiteAddress app setting.
  ''' </summary>
  Protected Function FormatAttachment(lProjectNoteKey As Long) As String

    Dim row As DataRowView
    Dim str As String
    Dim sb As New StringBuilder

    ' Filtering the shared view in place changes which rows any later reader of mdvAttachments
    ' sees.
    mdvAttachments.RowFilter = "EntityKey = " & lProjectNoteKey

    If mdvAttachments.Count = 0 Then Return Nothing

    sb.Append("<b>Attachments</b><br>")
    For Each row In mdvAttachments
      str = row("FileName") & "&nbsp;" &
              "<a href='" & u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "default.aspx", "actionid=commonAttachmentDownload&actionkey=" & row("AttachmentKey"), False) & "'>( Download )</a>"
      sb.Append(str & "<br>")
    Next

    Return sb.ToString

  End Function

End Class
End Namespace
