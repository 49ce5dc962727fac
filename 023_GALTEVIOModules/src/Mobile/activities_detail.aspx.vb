' Runs a mobile page for showing, adding, editing, deleting and following up one activity record,
' with its custom fields, attachments and notification recipients. Page_Load reads keys from the
' query string on the first visit. On a postback it reads the whole form back through ReadForm and
' then dispatches on the clicked command. Saving goes through ValidateForm and Update, then the
' notify list, e-mail notification and custom fields are written, and GetData reloads the record.
' The module-level fields hold the record between these steps. AddField writes them into the page
' so that ReadForm can restore them on the next postback. Edit and delete rights are worked out
' again on every request, from the record's AddedByKey and the session's administrator flag or
' rights.
Imports GALTEVIO.Framework.Controls
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports com.TheSilentGroup

Namespace Mobile
Public Class activities_detail
  Inherits GALTEVIO.Framework.Page
  
  Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
  Protected WithEvents MobileHeader As header
  Protected WithEvents AttList As GALTEVIO.Framework.Controls.DataGrid
  ''' <summary>
  ''' Grid of possible notification recipients, bound in BuildNotifyList; SaveNotify reads its
  ''' posted "User&lt;key&gt;" checkboxes.
  ''' </summary>
  Protected WithEvents NotifyList As GALTEVIO.Framework.Controls.DataGrid

  ' 20.0.8.20
  Protected mlActivityKey As Long
  Protected msAddedByName As String
  Protected mlAddedByKey As Long
  ''' <summary>
  ''' The date and time fields are held as strings, either as read from the record or as built from
  ''' the current date by ClearForm.
  ''' </summary>
  Protected mdteDateAdded As String
  Protected mdteDateUpdated As String
  Protected msNote As String
  Protected miVisibleToClient As Short
  ''' <summary>
  ''' Set to True only by GetAttachments, when the attachment query returns rows.
  ''' </summary>
  Protected mbHasAttachments As Boolean = FALSE
  ''' <summary>
  ''' Recomputed near the end of every Page_Load, after any save or reload, so the buttons reflect
  ''' the record as it now stands.
  ''' </summary>
  Protected mbCanEdit As Boolean
  Protected mbCanDelete As Boolean
  Protected msSubject As String
  Protected mlTaskKey As Long
  Protected msTaskID As String
  ''' <summary>
  ''' Carried through a hidden field so that a postback keeps the page in edit mode until a save
  ''' succeeds.
  ''' </summary>
  Protected mbEditMode As Boolean = FALSE
  Protected mbPrivate As Byte
  Protected msType As String
  Protected msPriority As String
  Protected mlContactCompanyKey As Long
  Protected mlContactKey As Long
  Protected mlUserLeadKey As Long
  Protected mlLeadKey As Long
  Protected mlFolderKey As Long
  Protected msFolderName As String = ""
  Protected mlStandardActivityKey As Long
  Protected mlActivityTypeKey As Long
  Protected msActivityType As String = ""
  Protected mlAssignedUserKey As Long
  Protected msAssignedUserName As String
  Protected mlOriginatorUserKey As Long
  Protected mlProjectKey As Long
  Protected msProjectNumber As String
  Protected msProjectLink As String
  Protected mbOutcome As Byte
  Protected mdteActivityDate As String
  Protected mdteStartTime As String
  Protected mdteEndTime As String
  Protected miReminderMinutes As Integer
  Protected mbCompleted As Byte
  Protected mdteDateCompleted As String
  Protected mlCustomFieldKey As Long
  ''' <summary>
  ''' Root and parent keys chain follow-ups together; a follow-up takes its root key from its parent
  ''' in GetParent.
  ''' </summary>
  Protected mlRootActivityKey As Long
  Protected mlParentActivityKey As Long
  ''' <summary>
  ''' The msParent* and related parent fields are filled only by GetParent, when a follow-up is
  ''' started.
  ''' </summary>
  Protected msParentSubject As String
  Protected msParentNote As String
  Protected msParentAddedByName As String
  Protected mdteParentDateAdded As String
  Protected mdteParentDateUpdated As String
  Protected miParentVisibleToClient As Short
  Protected mlAttachmentKey As Long
  ''' <summary>
  ''' Custom-field helper; Page_Load and LoadCF give it the session before it loads, validates,
  ''' renders or saves anything.
  ''' </summary>
  Dim moCF As New GALTEVIO.Framework.Controls.CustomFields
  Protected msCustomFields As String
  
  ''' <summary>
  ''' Lookup views are filled only by GetData for a saved activity; otherwise they stay Nothing, and
  ''' the dropdown builders then emit just their blank or "(No Folder)" option.
  ''' </summary>
  Dim mdvFolders As Data.DataView
  Dim mdvNotes As Data.DataView
  Dim mdvEmail As Data.DataView
  Dim mdvProjects As Data.DataView
  Dim mdvUser As Data.DataView
  Dim mdvUserLead As Data.DataView
  Dim mdvCompany As Data.DataView
  Dim mdvOpportunity As Data.DataView
  Dim mdvTask As Data.DataView
  Dim mdvProjectFiles As Data.DataView
  Dim mdvActivityType As Data.DataView
  ''' <summary>
  ''' Entity kind of the activity; ClearForm, ReadForm and GetData fall back to "Activity",
  ''' GetParent to an empty string.
  ''' </summary>
  Dim msActivityEntity As String = ""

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
  ''' Order matters here: keys are read first, the record is loaded or cleared, the posted command
  ''' is acted on, and only then are rights, buttons and hidden fields derived from the resulting
  ''' state.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    UsingCalendar = True
    ClientVendorAllowed = True
    InitPage()
    MobileHeader.s = s
    moCF.Session = s
    ' On a postback these query-string values are replaced by the hidden fields that ReadForm
    ' reads.
    mlActivityKey = u.OverrideBlank(QS("ActivityKey"), 0)
    mlParentActivityKey = u.OverrideBlank(QS("ParentActivityKey"), 0)
    msListingPage = u.OverrideBlank(QS("ListingPage"), "activities.aspx")

    f.platinumRedirect(s.CompanyKey, Response, GALTEVIO.Framework.Functions.redirectEntity.Activity, mlActivityKey)

    If Not IsPostBack Then
      If mlActivityKey = 0 Then
        ClearForm()
        mbAddMode = TRUE
      Else
        GetData()
        mbAddMode = FALSE
      End If
      ' LoadCF runs after GetData so that a stored CustomFieldKey selects the record's own field
      ' set rather than the default one.
      LoadCF()
    Else
      ' ReadForm must come first so the keys are known; the field set must be loaded before
      ' moCF.ReadFromForm can pick up the posted values.
      ReadForm()
      LoadCF()
      moCF.ReadFromForm()
      
      Select Case msCommandButton
        Case "Save"
          ' The rights check applies only to existing activities; a new activity (key 0) goes
          ' straight to Update.
          If mlActivityKey > 0 AndAlso Not CanModifyActivity("editOtherActivities") Then
            u.ErrorAdd("You do not have the right to edit this activity")
          Else
            Update()
          End If
          ' The follow-on writes run only when no error was raised, so a failed validation or
          ' rights check leaves the notify list and custom fields untouched. For a new activity
          ' they use the key Update has just assigned.
          If Me.u.ErrorCount = 0 Then
            SaveNotify()
            NotifyUsers()
            UpdateCF()
            GetData()
            mbEditMode = FALSE
          End If
          
        Case "New"
          ' ClearForm runs before the parent key is reset, so its Completed default still sees the
          ' posted parent key.
          ClearForm()
          mlParentActivityKey = 0
          mbAddMode = TRUE
          
        Case "Edit"
          GetData()
          mbEditMode = TRUE
          
        ' Cancel redirects away, so nothing after this point in the request matters.
        Case "Cancel"
          Cancel()
          
        Case "Delete"
          If CanModifyActivity("deleteActivities") Then
            Delete()
          Else
            u.ErrorAdd("You do not have the right to delete this activity")
          End If
          ' Delete already redirects on success; this redirect covers the path where no error was
          ' recorded.
          If Me.u.ErrorCount = 0 Then Response.Redirect(msListingPage)
          
        Case "DeleteAttachment"
          DeleteAttachment()
          
        Case "Follow Up"
          ' The current activity becomes the parent and the page switches to a blank new record.
          ' For example, following up activity 120 sets the parent key to 120 and the activity key
          ' to 0, which makes ClearForm default Completed to 0.
          mlParentActivityKey = mlActivityKey
          mlActivityKey = 0
          ClearForm()
          GetParent()
          ' Points the listing page at the parent's detail page, so Cancel after a follow-up
          ' returns to the activity it came from.
          msListingPage = u.BuildLink("activities_detail.aspx", "ActivityKey=" & mlParentActivityKey)
          mbAddMode = TRUE
        
        Case "FilterUserList"
          SetProject()
          
          
      End Select
    End If

    ' Attachments belong to a saved record, so none are queried in add mode.
    If mbAddMode = FALSE Then GetAttachments()
    
    ' Rebuilt on every request so that the checkbox list matches the current project and activity.
    BuildNotifyList()
        
    ' Editing needs a non client/vendor login and one of three things: the user added the record,
    ' is a logged administrator, or has the editOtherActivities right.
    If ( _
      ( _
        s.ClientVendorLogin = FALSE And _
        ( _
          mlAddedByKey = s.UserKey Or _
          s.Session("LoggedAdministrator", False) = TRUE Or _
          s.Right("editOtherActivities") = TRUE _
        ) _
      ) _
    ) Then
      mbCanEdit = TRUE
    Else
      mbCanEdit = FALSE
    End If

    ' Same rule as editing, except that the right checked is deleteActivities.
    If ( _
      ( _
        s.ClientVendorLogin = FALSE And _
        ( _
          mlAddedByKey = s.UserKey Or _
          s.Session("LoggedAdministrator", False) = TRUE Or _
          s.Right("deleteActivities") = TRUE _
        ) _
      ) _
    ) Then
      mbCanDelete = TRUE
    Else
      mbCanDelete = FALSE
    End If

    'Form buttons
    With ctlFormButtons
      If mbEditMode = TRUE Or mbAddMode = TRUE Then
        .AddButton(" Save ")
      End If
      
      ' VB gives And a higher precedence than Or. Cancel therefore shows for a staff login with
      ' useActivities, or in any add or edit mode, even for a client/vendor login.
      If (s.ClientVendorLogin = FALSE And s.Right("useActivities") = TRUE Or mbAddMode = TRUE Or mbEditMode = TRUE) Then
        .AddButton("Cancel")
      End If
      
      If mbAddMode = FALSE Then
        If mbCanDelete = TRUE Then
          .AddButton("Delete")
        End If
        If mbEditMode = FALSE And mbCanEdit = TRUE Then
          .AddButton("Edit")
        End If
        If s.ClientVendorLogin = FALSE And s.Right("useActivities") = TRUE Then
          .AddButton(" New ")
        End If
        ' Follow Up is offered for every saved activity, without any rights check.
        .AddButton("Follow Up")
      End If
      
      .StatusMsg = msStatus
    End With
    
    If mlProjectKey > 0 Then
      If s.ClientVendorLogin = FALSE Then
        ' The project link is built only for staff logins and points at the public site's project
        ' edit action, opened on its diary section.
        msProjectLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "default.aspx", _
           "actionid=pmProjectEdit" _
           & "&actionkey=" & mlProjectKey _
           & "&initobjectparms=initSection" _
           & "&initobjectvals=diary")
      End If
    End If
    
    ' Custom fields render as inputs while adding or editing and as read-only text otherwise.
    If mbEditMode = TRUE Or mbAddMode = TRUE Then
      msCustomFields = moCF.RenderForInput()
    Else
      msCustomFields = moCF.RenderForDisplay(s)
    End If

    ' These field names match what ReadForm reads back, so the state listed here survives the next
    ' postback.
    AddField("AddMode", mbAddMode)
    AddField("EditMode", mbEditMode)
    AddField("ActivityKey", mlActivityKey)
    AddField("ParentActivityKey", mlParentActivityKey)
    AddField("ListingPage", u.OverrideBlank(msListingPage, "activities.aspx"))
    AddField("AttachmentKey", mlAttachmentKey)
    AddField("AddedByKey", mlAddedByKey)
    AddField("AddedByName", msAddedByName)
    AddField("DateAdded", mdteDateAdded)
    AddField("DateUpdated", mdteDateUpdated)
    AddField("ProjectKey", mlProjectKey)
    AddField("ProjectName", gsProjectName)
    AddField("TaskKey", mlTaskKey)
    AddField("RootActivityKey", mlRootActivityKey)
    AddField("Type", msType)
    AddField("Priority", msPriority)
    AddField("ContactCompanyKey", mlContactCompanyKey)
    AddField("ContactKey", mlContactKey)
    AddField("UserLeadKey", mlUserLeadKey)
    AddField("LeadKey", mlLeadKey)
    AddField("StandardActivityKey", mlStandardActivityKey)
    AddField("OriginatorUserKey", mlOriginatorUserKey)
    AddField("Outcome", mbOutcome)
    AddField("StartTime", mdteStartTime)
    AddField("EndTime", mdteEndTime)
    AddField("ReminderMinutes", miReminderMinutes)
    AddField("DateCompleted", mdteDateCompleted)
    AddField("CustomFieldKey", mlCustomFieldKey)
    AddField("ActivityEntity", msActivityEntity)
  End Sub
  
  ''' <summary>
  ''' Resets every field to the defaults for a new activity. The current user becomes the adder,
  ''' assignee and originator, and the Outcome default is 1.
  ''' </summary>
  Private Sub ClearForm()
    ' Assigning Nothing to a Long gives 0, which the rest of the page treats as an unsaved
    ' activity.
    mlActivityKey = Nothing
    mlAddedByKey = s.UserKey
    msAddedByName = s.UserName
    mdteDateAdded = Now.ToShortDateString
    mdteDateUpdated = Nothing
    msNote = Nothing
    msNote = ""
    mlProjectKey = Nothing
    gsProjectName = Nothing
    msProjectNumber = Nothing
    mlTaskKey = Nothing
    msTaskID = Nothing
    miVisibleToClient = Nothing
    msSubject = Nothing
    mlRootActivityKey = Nothing
    mbPrivate = Nothing
    msType = Nothing
    msPriority = Nothing
    mlContactCompanyKey = Nothing
    mlContactKey = Nothing
    mlUserLeadKey = Nothing
    mlLeadKey = Nothing
    mlFolderKey = Nothing
    msFolderName = Nothing
    mlStandardActivityKey = Nothing
    mlActivityTypeKey = Nothing
    msActivityType = Nothing
    mlAssignedUserKey = s.UserKey
    msAssignedUserName = s.UserName
    mlOriginatorUserKey = s.UserKey
    mbOutcome = 1
    mdteActivityDate = u.ToLocalDate(Now, s.Culture)
    ' Start and end default to 8:00 and 8:30 on today's local date, so a new activity begins as a
    ' half-hour slot.
    mdteStartTime = u.ToLocalDate(Now, s.Culture) & " 8:00:00"
    mdteEndTime = u.ToLocalDate(Now, s.Culture) & " 8:30:00"
    miReminderMinutes = Nothing
    ' A follow-up (parent key above 0) starts as not completed; a stand-alone new activity starts
    ' as completed.
    If mlParentActivityKey > 0 Then
      mbCompleted = 0
    Else
      mbCompleted = 1
    End If
    mdteDateCompleted = u.ToLocalDate(Now, s.Culture)
    msActivityEntity = "Activity"

    mlCustomFieldKey = 0
    ' A field-set key of 0 makes the following moCF.GetData load an empty set rather than another
    ' record's values.
    moCF.ObjectFieldSetKey = 0

    'load CF fields
    moCF.GetData()
  End Sub

  ''' <summary>
  ''' Rebuilds page state from the posted form, including the hidden fields that Page_Load wrote on
  ''' the previous request.
  ''' </summary>
  Private Sub ReadForm()
    GetButton("Save")
    ' The mode flags must be restored here because the command handlers in Page_Load build on
    ' them.
    mbAddMode = u.OverrideBlank(Request.Form("AddMode"), FALSE)
    mbEditMode = u.OverrideBlank(Request.Form("EditMode"), FALSE)
    mlActivityKey = u.OverrideBlank(Request.Form("ActivityKey"), 0)
    mlParentActivityKey = u.OverrideBlank(Request.Form("ParentActivityKey"), 0)
    msListingPage = u.OverrideBlank(Request.Form("ListingPage"), "activities.aspx")
    mlAddedByKey = u.OverrideBlank(Request.Form("AddedByKey"), 0)
    msAddedByName = u.OverrideBlank(Request.Form("AddedByName"), "")
    mdteDateAdded = u.OverrideBlank(Request.Form("DateAdded"), "")
    mdteDateUpdated = u.ToSystemDate(Request.Form("DateUpdated"))
    mdteActivityDate = u.ToSystemDate(Request.Form("ActivityDate"), "Invalid Activity Date")
    mlProjectKey = u.OverrideBlank(Request.Form("ProjectKey"), 0)
    gsProjectName = u.OverrideBlank(Request.Form("ProjectName"), "")
    mlTaskKey = u.OverrideBlank(Request.Form("TaskKey"), 0)
    mlRootActivityKey = u.OverrideBlank(Request.Form("RootActivityKey"), 0)
    mbPrivate = u.OverrideBlank(Request.Form("Private"), 0)
    msType = u.OverrideBlank(Request.Form("Type"), "")
    msPriority = u.OverrideBlank(Request.Form("Priority"), "")
    mlContactCompanyKey = u.OverrideBlank(Request.Form("ContactCompanyKey"), 0)
    mlContactKey = u.OverrideBlank(Request.Form("ContactKey"), 0)
    mlUserLeadKey = u.OverrideBlank(Request.Form("UserLeadKey"), 0)
    mlLeadKey = u.OverrideBlank(Request.Form("LeadKey"), 0)
    mlFolderKey = u.OverrideBlank(Request.Form("FolderKey"), 0)
    mlStandardActivityKey = u.OverrideBlank(Request.Form("StandardActivityKey"), 0)
    mlActivityTypeKey = u.OverrideBlank(Request.Form("ActivityTypeKey"), 0)
    mlAssignedUserKey = u.OverrideBlank(Request.Form("AssignedUserKey"), 0)
    msAssignedUserName = u.OverrideBlank(Request.Form("AssignedUserName"), "")
    mlOriginatorUserKey = u.OverrideBlank(Request.Form("OriginatorUserKey"), 0)
    mbOutcome = u.OverrideBlank(Request.Form("Outcome"), 1)
    mdteStartTime = u.OverrideBlank(Request.Form("StartDate"), "")
    mdteEndTime = u.OverrideBlank(Request.Form("EndTime"), "")
    miReminderMinutes = u.OverrideBlank(Request.Form("ReminderMinutes"), 0)
    mbCompleted = u.OverrideBlank(Request.Form("Completed"), 0)
    ' A completion date is kept only when Completed is 1, with today's short date passed as the
    ' fallback; otherwise it is blanked so Update stores no date.
    If mbCompleted = 1 Then
      mdteDateCompleted = u.OverrideBlank(Request.Form("DateCompleted"), Now.ToShortDateString)
    Else
      mdteDateCompleted = ""
    End If

    msNote = u.OverrideBlank(Request.Form("Notes"))
    msSubject = u.OverrideBlank(Request.Form("Subject"), "")
    miVisibleToClient = u.OverrideBlank(Request.Form("VisibleToClient"), 0)
    msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"), "")
    msTaskID = u.OverrideBlank(Request.Form("TaskID"), "")
    msActivityEntity = u.OverrideBlank(Request.Form("ActivityEntity"), "Activity")
  End Sub

  ''' <summary>
  ''' Rewrites opening font tags as span tags with inline CSS, and closing font tags as closing
  ''' spans. Original tags and their replacements are gathered in a Hashtable first, and all
  ''' replacements are then applied to the whole string.
  ''' </summary>
  Private Function ScrubHTML(ByVal HTML As String)

    'Strip all the unwanted HTML cruft here
    Dim re As New Regex("<([font]+)\s+[^>]*>")
    Dim fontMatch As Match
    Dim replacement As String
    Dim repl As Hashtable = New Hashtable()


    Dim reFace As New Regex("face\s*=\s*['\""][^'\""]+['\""]")
    Dim matchFace As Match
    Dim reColor As New Regex("color\s*=\s*['\""][^'\""]+['\""]")
    Dim matchColor As Match
    Dim reSize As New Regex("size\s*=\s*['\""][^'\""]+['\""]")
    Dim matchSize As Match
    Dim reStyle As New Regex("style\s*=\s*['\""][^'\""]+['\""]")
    Dim matchStyle As Match
    Dim reEquals As New Regex("['\""][^'\""]+['\""]")
    Dim matchEquals As Match
    Dim reSS2FontFamily As New Regex("font-family\s*:\s*\w+;?")
    Dim matchSS2FontFamily As Match
    Dim reSS2Color As New Regex("color\s*:\s*\w+;?")
    Dim matchSS2Color As Match
    Dim reSS2Size As New Regex("size\s*:\s*\w+;?")
    Dim matchSS2Size As Match
    Dim replsize As String
    Dim replstyle As String
    ' Both match sets come from the unmodified input, so the later string replacements cannot
    ' change which tags are found.
    Dim stylematches As MatchCollection = re.Matches(HTML)
    Dim espanmatches As MatchCollection = reStyle.Matches(HTML)

    'clean up existing spans first
    For Each matchStyle In espanmatches
      replacement = ""
      If Not repl.Contains(matchStyle.Value) Then
        replacement = matchStyle.Value

        ' A second colon means more than one declaration; such attributes are left out of the map.
        If replacement.IndexOf(":", replacement.IndexOf(":") + 1) < 0 Then
          replacement = replacement.Replace(": ", ":")
          replacement = replacement.Replace(";""", """")
          repl.Add(matchStyle.Value, replacement)
        End If
      End If
    Next

    ' Second pass converts each matched tag not already mapped. Its color, face and size
    ' attributes become CSS declarations in that order. For example, <font color="red" size="2">
    ' becomes <span style="color:red;font-size:13px;">.
    For Each fontMatch In stylematches
      replacement = ""
      If repl.Contains(fontMatch.Value) = FALSE Then
        matchColor = reColor.Match(fontMatch.Value)
        matchFace = reFace.Match(fontMatch.Value)
        matchSize = reSize.Match(fontMatch.Value)
        matchStyle = reStyle.Match(fontMatch.Value)

        If matchColor.Value.Length > 0 Then
          matchEquals = reEquals.Match(matchColor.Value)
          replacement += "color:" & matchEquals.Value.Replace("""", "") & ";"
        End If

        If matchFace.Value.Length > 0 Then
          matchEquals = reEquals.Match(matchFace.Value)
          replacement += "font-family:" & matchEquals.Value.Replace("""", "") & ";"
        End If

        If matchSize.Value.Length > 0 Then
          matchEquals = reEquals.Match(matchSize.Value)
          replsize = matchEquals.Value.Replace("""", "")

          ' Legacy font sizes 1 to 7 map to pixel sizes; any other value falls back to 16px, the
          ' same as size 3.
          Select Case replsize
            Case "1"
              replsize = "10px"
            Case "2"
              replsize = "13px"
            Case "3"
              replsize = "16px"
            Case "4"
              replsize = "18px"
            Case "5"
              replsize = "24px"
            Case "6"
              replsize = "32px"
            Case "7"
              replsize = "48px"
            Case Else
              replsize = "16px"
          End Select
          replacement += "font-size:" & replsize & ";"
        End If

        If matchStyle.Value.Length > 0 Then
          replstyle = matchStyle.Value

          matchSS2Color = reSS2Color.Match(matchStyle.Value)
          ' A declaration in the tag's existing style is dropped only when the tag also has the
          ' matching font attribute, so the attribute's value wins.
          If matchSS2Color.Value.Length > 0 And matchColor.Value.Length > 0 Then replstyle = replstyle.Replace(matchSS2Color.Value, "")

          matchSS2FontFamily = reSS2FontFamily.Match(matchStyle.Value)
          If matchSS2FontFamily.Value.Length > 0 And matchFace.Value.Length > 0 Then replstyle = replstyle.Replace(matchSS2FontFamily.Value, "")

          matchSS2Size = reSS2Size.Match(matchStyle.Value)
          If matchSS2Size.Value.Length > 0 And matchSize.Value.Length > 0 Then replstyle = replstyle.Replace(matchSS2Size.Value, "")

          ' Keeps only the quoted style value, minus its quotes and spaces, and puts it in front
          ' of the declarations built from the attributes.
          replstyle = reEquals.Match(replstyle).Value.Replace("""", "")
          replstyle = replstyle.Replace(" ", "")

          replacement = "<span style=""" & replstyle & ";" & replacement & """>"
        Else
          replacement = "<span style=""" & replacement & """>"
        End If

        repl.Add(fontMatch.Value, replacement)
      End If
    Next

    For Each key As Object In repl.Keys
      replacement = CStr(repl.Item(key))
      HTML = HTML.Replace(CStr(key), replacement)
      ' The closing-tag swap sits inside the loop, so it happens only when at least one opening
      ' tag was mapped.
      HTML = HTML.Replace("</font>", "</span>")
    Next

    Return HTML

  End Function

  ''' <summary>
  ''' Turns a typed project number and task ID into keys and checks the required date and the custom
  ''' fields. Every problem goes to the shared error list, so all of them can be shown at once.
  ''' </summary>
  Private Function ValidateForm() As Boolean
    If msProjectNumber.Length > 0 Then
      ' The project key is always replaced by the lookup result when a number was typed; 0 back
      ' from the lookup means not found or not allowed for this user.
      mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, s.UserKey, GALTEVIO.Framework.ProjectActiveStatus.Any)
      If mlProjectKey = 0 Then
        u.ErrorAdd("The project number is invalid. Verify that it is active and you are assigned to the project.")
      End If
    End If

    ' A task ID is checked only once a project key exists, because tasks are looked up within that
    ' project.
    If mlProjectKey > 0 Then
      If msTaskID.Length > 0 Then
        mlTaskKey = f.ValidTask(mlProjectKey, msTaskID, miTaskLookupRestrict)
        If mlTaskKey = 0 Then
          u.ErrorAdd("The Task ID is invalid")
        End If
      End If
    End If

    u.Required(mdteActivityDate, "An Activity Date is required")

    If moCF.Validate = FALSE Then
      u.ErrorAdd(moCF.ErrorString)
    End If

    ' Any error counted before this call, not only the ones added here, makes validation fail.
    If u.ErrorCount > 0 Then
      Return FALSE
    else
      Return TRUE
    end if
  End Function

  Private Sub Cancel()
    Response.Redirect(msListingPage)
  End Sub

  ''' <summary>
  ''' Re-reads the stored activity through the sales Activity proxy, so the check uses the saved
  ''' AddedByKey and not the value posted in a hidden field.
  ''' </summary>
  Private Function CanModifyActivity(ByVal sRight As String) As Boolean
    Dim rOR As New GALTEVIO.Framework.RemoteObjectRequest(s.CompanyKey, s.UserKey)
    Dim rProxy As New GALTEVIO.Modules.sales.Activity()
    Dim lAddedByKey As Long = 0
    ' Client/vendor logins can never modify or delete, whatever their rights.
    If s.ClientVendorLogin = TRUE Then Return FALSE
    If mlActivityKey > 0 Then
      rOR.addParam("ActivityKey", mlActivityKey)
      Dim oPackage As Fluorine.ASObject = rProxy.getData(rOR)
      Dim dvActivity As Data.DataView = oPackage("data")("activity").DefaultView
      ' If the record is missing or the key is 0, the adder stays 0, so only the administrator
      ' flag or the named right can pass.
      If dvActivity.Count > 0 Then lAddedByKey = u.OverrideNull(dvActivity(0)("AddedByKey"), 0)
    End If
    ' Overwrites the posted AddedByKey, so the mbCanEdit and mbCanDelete checks later in Page_Load
    ' use the stored value.
    mlAddedByKey = lAddedByKey
    Return (lAddedByKey = s.UserKey OrElse s.Session("LoggedAdministrator", False) = TRUE OrElse s.Right(sRight) = TRUE)
  End Function
  
  ''' <summary>
  ''' Loads a saved activity through the Activity proxy into the module fields, together with its
  ''' linked-entity views and the activity type and folder lookups. It does nothing when the key is
  ''' 0.
  ''' </summary>
  Private Sub GetData()
    Dim rOR As New GALTEVIO.Framework.RemoteObjectRequest(s.CompanyKey, s.UserKey)
    Dim rProxy As New GALTEVIO.Modules.sales.Activity()
    Dim oPackage As New Fluorine.ASObject()

    If mlActivityKey > 0 Then
      rOR.addParam("ActivityKey", mlActivityKey)
      oPackage = rProxy.getData(rOR)

      ' Takes row 0 of the activity table, so a key must refer to an existing record.
      Dim drvActivity As Data.DataRowView = oPackage("data")("activity").DefaultView()(0)
      mlParentActivityKey = u.OverrideNull(drvActivity("ParentActivityKey"), 0)
      mlRootActivityKey = u.OverrideNull(drvActivity("RootActivityKey"), 0)
      mlAddedByKey = u.OverrideNull(drvActivity("AddedByKey"), 0)
      msAddedByName = u.OverrideNull(drvActivity("AddedBy"), "")
      mdteDateAdded = u.OverrideNull(drvActivity("DateAdded"), "")
      mdteDateUpdated = u.OverrideNull(drvActivity("DateUpdated"), "")
      miVisibleToClient = u.OverrideNull(drvActivity("VisibleToClient"), 0)
      msNote = u.OverrideNull(drvActivity("Notes"), "")
      ' Line breaks in the notes are turned into <br> tags for display.
      msNote = Replace(msNote, vbCrLf, "<br>")
      msSubject = u.OverrideNull(drvActivity("Subject"), "")
      mlProjectKey = u.OverrideNull(drvActivity("ProjectKey"), 0)
      gsProjectName = u.OverrideNull(drvActivity("ProjectName"), "")
      msProjectNumber = u.OverrideNull(drvActivity("ProjectNumber"), "")
      mlTaskKey = u.OverrideNull(drvActivity("TaskKey"), 0)
      msTaskID = u.OverrideNull(drvActivity("TaskID"), "")
      mbPrivate = u.OverrideNull(drvActivity("Private"), 0)
      msType = u.OverrideNull(drvActivity("Type"), "")
      msPriority = u.OverrideNull(drvActivity("Priority"), "")
      mlContactCompanyKey = u.OverrideNull(drvActivity("ContactCompanyKey"), 0)
      mlContactKey = u.OverrideNull(drvActivity("ContactKey"), 0)
      mlUserLeadKey = u.OverrideNull(drvActivity("UserLeadKey"), 0)
      mlLeadKey = u.OverrideNull(drvActivity("LeadKey"), 0)
      mlFolderKey = u.OverrideNull(drvActivity("CMFolderKey"), 0)
      mlStandardActivityKey = u.OverrideNull(drvActivity("StandardActivityKey"), 0)
      mlActivityTypeKey = u.OverrideNull(drvActivity("ActivityTypeKey"), 0)
      mlAssignedUserKey = u.OverrideNull(drvActivity("AssignedUserKey"), 0)
      msAssignedUserName = u.OverrideNull(drvActivity("AssignedUserName"), "")
      mlOriginatorUserKey = u.OverrideNull(drvActivity("OriginatorUserKey"), 0)
      mbOutcome = u.OverrideNull(drvActivity("Outcome"), 1)
      mdteActivityDate = u.OverrideNull(drvActivity("ActivityDate"), "")
      mdteStartTime = u.OverrideNull(drvActivity("StartTime"), "")
      mdteEndTime = u.OverrideNull(drvActivity("EndTime"), "")
      miReminderMinutes = u.OverrideNull(drvActivity("ReminderMinutes"), 0)
      mbCompleted = u.OverrideNull(drvActivity("Completed"), 0)
      mdteDateCompleted = u.OverrideNull(drvActivity("DateCompleted"), "")
      mlCustomFieldKey = u.OverrideNull(drvActivity("CustomFieldKey"), 0)
      msActivityEntity = u.OverrideNull(drvActivity("ActivityEntity"), "Activity")

      mdvEmail = oPackage("data")("email").DefaultView
      mdvProjects = oPackage("data")("linksProject").DefaultView
      mdvUser = oPackage("data")("linksUser").DefaultView
      mdvUserLead = oPackage("data")("linksUserLead").DefaultView
      mdvCompany = oPackage("data")("linksCompany").DefaultView
      mdvOpportunity = oPackage("data")("linksOpportunity").DefaultView
      mdvTask = oPackage("data")("linksTask").DefaultView
      mdvProjectFiles = oPackage("data")("linksProjectFile").DefaultView

      d.RemoveParameters()
      d.AddParameter("@List", LIST_tActivityType)
      d.AddParameter("@CheckTime", DBNull.Value)
      d.AddParameter("@CompanyKey", s.CompanyKey)
      d.AddParameter("@UserKey", s.UserKey)
      mdvActivityType = d.ExecuteDataView("spInitLoad")
      
      ' The filter looks up the display name for the current type key, e.g. "ActivityTypeKey = 5".
      ' It is then cleared so that ActivityTypeDD sees the full list. If no row matches,
      ' msActivityType keeps its previous value.
      mdvActivityType.RowFilter = "ActivityTypeKey = " & mlActivityTypeKey
      If mdvActivityType.Count > 0 Then
        msActivityType = u.OverrideBlank(mdvActivityType(0).Row("TypeName"), "")
      End If
      mdvActivityType.RowFilter = ""

      d.RemoveParameters()
      d.AddParameter("@List", LIST_tCMFolderActivity)
      d.AddParameter("@CheckTime", DBNull.Value)
      d.AddParameter("@CompanyKey", s.CompanyKey)
      d.AddParameter("@UserKey", s.UserKey)
      mdvFolders = d.ExecuteDataView("spInitLoad")
      ' Same lookup-then-clear pattern for the folder name; FoldersDD relies on the filter being
      ' empty when it applies its own.
      mdvFolders.RowFilter = "CMFolderKey = " & mlFolderKey
      If mdvFolders.Count > 0 Then
        msFolderName = u.OverrideBlank(mdvFolders(0).Row("FolderName"), "")
      End If
      mdvFolders.RowFilter = ""

    End If
  End Sub

  ''' <summary>
  ''' Loads the parent of a follow-up, keeping its subject, notes and audit details for display and
  ''' inheriting its root key.
  ''' </summary>
  Private Sub GetParent()
    Dim rOR As New GALTEVIO.Framework.RemoteObjectRequest(s.CompanyKey, s.UserKey)
    Dim rProxy As New GALTEVIO.Modules.sales.Activity()
    Dim oPackage As New Fluorine.ASObject()

    If mlParentActivityKey > 0 Then
      rOR.addParam("ActivityKey", mlParentActivityKey)
      oPackage = rProxy.getData(rOR)

      Dim drvActivity As Data.DataRowView = oPackage("data")("activity").DefaultView()(0)
      ' The follow-up joins the parent's chain by taking the parent's root key.
      mlRootActivityKey = u.OverrideNull(drvActivity("RootActivityKey"))
      msParentAddedByName = u.OverrideNull(drvActivity("AddedBy"), "")
      mdteParentDateAdded = u.OverrideNull(drvActivity("DateAdded"), "")
      mdteParentDateUpdated = u.OverrideNull(drvActivity("DateUpdated"), "")
      msParentNote = u.ToHTML(u.OverrideNull(drvActivity("Notes"), ""))
      miParentVisibleToClient = u.OverrideNull(drvActivity("VisibleToClient"), 1)
      msParentSubject = u.ToHTML(u.OverrideNull(drvActivity("Subject"), ""))
      msActivityEntity = u.OverrideNull(drvActivity("ActivityEntity"), "")
      ' Project, task, privacy, type, priority and visibility are copied only onto an unsaved
      ' follow-up, so an existing activity is never overwritten by its parent.
      If mlActivityKey = 0 Then
        mlProjectKey = u.OverrideNull(drvActivity("ProjectKey"), 0)
        gsProjectName = u.OverrideNull(drvActivity("ProjectName"), "")
        msProjectNumber = u.OverrideNull(drvActivity("ProjectNumber"), "")
        mlTaskKey = u.OverrideNull(drvActivity("TaskKey"), 0)
        msTaskID = u.OverrideNull(drvActivity("TaskID"), "")
        mbPrivate = u.OverrideNull(drvActivity("Private"), 0)
        mlActivityTypeKey = u.OverrideNull(drvActivity("ActivityTypeKey"), 0)
        msPriority = u.OverrideNull(drvActivity("Priority"), "")
        miVisibleToClient = u.OverrideNull(drvActivity("VisibleToClient"), 0)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Validates, then saves every field through sptActivityUpdate. It runs for both new and existing
  ''' records, with key 0 standing for a new one.
  ''' </summary>
  Private Sub Update()

    If ValidateForm() Then
      d.RemoveParameters()
      d.AddParameter("@ActivityKey", SqlDbType.Int, 16, mlActivityKey)
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey)
      d.AddParameter("@UserKey", s.UserKey)
      d.AddParameter("@ParentActivityKey", SqlDbType.Int, 16, mlParentActivityKey)
      d.AddParameter("@RootActivityKey", mlRootActivityKey)
      d.AddParameter("@Private", mbPrivate)
      d.AddParameter("@Type", u.DBValue(msType))
      d.AddParameter("@Priority", u.DBValue(msPriority))
      d.AddParameter("@Subject", u.DBValue(msSubject))

      d.AddParameter("@ContactCompanyKey", u.DBValue(mlContactCompanyKey))
      d.AddParameter("@ContactKey", u.DBValue(mlContactKey))
      d.AddParameter("@UserLeadKey", u.DBValue(mlUserLeadKey))
      d.AddParameter("@LeadKey", u.DBValue(mlLeadKey))
      d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey))
      d.AddParameter("@TaskKey", u.DBValue(mlTaskKey))
      d.AddParameter("@CMFolderKey", u.DBValue(mlFolderKey, 0))
      d.AddParameter("@StandardActivityKey", u.DBValue(mlStandardActivityKey))
      d.AddParameter("@ActivityTypeKey", u.DBValue(mlActivityTypeKey))
      d.AddParameter("@AssignedUserKey", u.DBValue(mlAssignedUserKey))
      d.AddParameter("@OriginatorUserKey", u.DBValue(mlOriginatorUserKey))
      d.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 16, u.DBValue(miVisibleToClient))
      d.AddParameter("@Outcome", mbOutcome)
      d.AddParameter("@ActivityDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteActivityDate))
      d.AddParameter("@StartTime", SqlDbType.SmallDateTime, 16, u.DBValue(mdteStartTime))
      d.AddParameter("@EndTime", SqlDbType.SmallDateTime, 16, u.DBValue(mdteEndTime))
      d.AddParameter("@ReminderMinutes", miReminderMinutes)
      d.AddParameter("@Completed", mbCompleted)
      d.AddParameter("@DateCompleted", SqlDbType.SmallDateTime, 16, u.DBValue(mdteDateCompleted))
      d.AddParameter("@Notes", SqlDbType.Text, msNote.Length, u.DBValue(msNote))
      d.AddParameter("@ActivityEntity", u.OverrideNull(msActivityEntity, "Activity"))

      d.ExecNonQuery("sptActivityUpdate")
      ' The value read after the save is the new key when inserting, and a negative value is
      ' treated as failure further down.
      Dim lUpdateResult As Long = d.ReturnValue

      ' A new activity gets link rows to its project and, when there is one, its task; updating an
      ' existing activity does not add links.
      If mlActivityKey = 0 Then
        mlActivityKey = lUpdateResult
        If mlProjectKey > 0 Then
          d.RemoveParameters()
          d.AddParameter("@ActivityKey", mlActivityKey)
          d.AddParameter("@Entity", "tProject")
          d.AddParameter("@EntityKey", mlProjectKey)
          d.AddParameter("@Action", LIST_ITEM_INSERT)
          d.ExecNonQuery("sptActivityLinkUpdate")
        End If

        ' A task link needs a project as well, since the task key was resolved within that project
        ' in ValidateForm.
        If mlProjectKey > 0 And mlTaskKey > 0 Then
          d.RemoveParameters()
          d.AddParameter("@ActivityKey", mlActivityKey)
          d.AddParameter("@Entity", "tTask")
          d.AddParameter("@EntityKey", mlTaskKey)
          d.AddParameter("@Action", LIST_ITEM_INSERT)
          d.ExecNonQuery("sptActivityLinkUpdate")
        End If
      End If

      ' On success the page leaves add mode, flags the form buttons as updated, and reloads so the
      ' fields show the stored values.
      If lUpdateResult < 0 Then
        u.ErrorAdd("This value could not be updated")
      Else
        mbAddMode = False
        ctlFormButtons.Updated()
        GetData()
      End If
    End If

  End Sub

  ''' <summary>
  ''' Deletes the activity through sptProjectNoteDelete, then removes its attachments and returns to
  ''' the listing page.
  ''' </summary>
  Private Sub Delete()
    d.RemoveParameters()
    d.AddParameter("@ActivityKey", SqlDbType.Int, 16, mlActivityKey)
    d.ExecNonQuery("sptProjectNoteDelete")

    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        ' A return of -1 means the activity has replies; any other negative value gets a generic
        ' message. In both cases the page stays in view mode.
        If d.ReturnValue = -1 Then
          u.ErrorAdd("This note could not be deleted because it has been replied to")
        Else
          u.ErrorAdd("This note could not be deleted")
        End If
        mbAddMode = FALSE
      Else
        ' Attachments are removed only after the record delete succeeded, keyed by the tActivity
        ' entity and the activity key.
        f.DeleteAttachments("tActivity", mlActivityKey, s.CompanyKey, s.UserKey)
        Response.Redirect(msListingPage)
      End If
    Else
      u.ErrorAdd(d.ErrorsHTML())
      mbAddMode = FALSE
    End If
  End Sub

  ''' <summary>
  ''' Replaces the activity's notification recipients with the users whose checkboxes were posted.
  ''' </summary>
  Private Sub SaveNotify()
    d.RemoveParameters()
    d.AddParameter("@ProjectKey", mlProjectKey)
    d.AddParameter("@ActivityKey", mlActivityKey)
    Dim row As Data.DataView = d.ExecuteDataView("sptProjectGetNotifyList")

    d.RemoveParameters()
    d.AddParameter("@ActivityKey", mlActivityKey)
    ' Existing recipients are all removed first, so unticking a user drops them on save.
    d.ExecNonQuery("sptProjectNoteUserDelete")

    For Each drv As Data.DataRowView In row
      ' Each candidate's checkbox is named "User" plus its key, e.g. "User42", and any non-blank
      ' posted value counts as ticked.
      If u.OverrideBlank(Request.Form("User" & drv("UserKey"))).Length > 0 Then
        d.RemoveParameters()
        d.AddParameter("@ActivityKey", mlActivityKey)
        d.AddParameter("@UserKey", drv("UserKey"))
        d.ExecNonQuery("sptProjectNoteUserInsert")
      End If
    Next
  End Sub
  
  ''' <summary>
  ''' Resolves the typed project number to a project for the FilterUserList command.
  ''' </summary>
  Private Sub SetProject()
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", s.CompanyKey)
    d.AddParameter("@UserKey", s.UserKey)
    d.AddParameter("@ProjectNumber", msProjectNumber)
    row = d.ExecuteDataRow("sptProjectGetByNumber")
    If d.Populated Then
      mlProjectKey = row("ProjectKey")
      gsProjectName = row("ProjectName")
      ' The task is cleared because a task belongs to the previous project; an unknown number
      ' blanks the typed number instead.
      mlTaskKey = 0
      msTaskID = ""
    Else
      msProjectNumber = ""
    End If
  End Sub

  ''' <summary>
  ''' Picks the custom-field set, the company's default "Activity" set when the record has none, and
  ''' loads its fields.
  ''' </summary>
  Private Sub LoadCF()
    moCF.Session = s
    If mlCustomFieldKey = 0 Then
      'load default field set
      moCF.GetFieldSetKey("Activity", s.CompanyKey)
    Else
      'load predefined field set
      moCF.ObjectFieldSetKey = mlCustomFieldKey
    End If

    'load CF fields
    moCF.GetData()
  End Sub

  ''' <summary>
  ''' Saves custom-field values and records the field-set key on the activity the first time a set
  ''' is stored for it.
  ''' </summary>
  Private Sub UpdateCF()
    Dim insert As Boolean
    If mlCustomFieldKey = 0 Then 'keep track if first time
      insert = True
    End If

    moCF.UpdateDatabase()
    mlCustomFieldKey = moCF.ObjectFieldSetKey

    If insert Then
      d.RemoveParameters()
      ' For example, a key that was 0 and is 17 after saving makes the activity row point at set
      ' 17, so later loads use that set.
      d.ExecNonQuery(CommandType.Text, "Update tActivity Set CustomFieldKey = " & mlCustomFieldKey & " Where ActivityKey = " & mlActivityKey, TRUE)
    End If
  End Sub

  ''' <summary>
  ''' Binds the activity's attachments to AttList using the page theme.
  ''' </summary>
  Private Sub GetAttachments()
    d.RemoveParameters()
    d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, "tActivity")
    d.AddParameter("@EntityKey", SqlDbType.Int, 16, mlActivityKey)
    AttList.Theme = mlTheme
    AttList.DataSource = d.ExecuteDataView("sptAttachmentGetEntityList")
    AttList.DataBind()
    If d.Populated Then mbHasAttachments = TRUE
  End Sub

  ''' <summary>
  ''' Builds the delete icon link for one attachment row. It calls the client-side DeleteAttachment
  ''' function with the project key, the row's entity key and its attachment key.
  ''' </summary>
  Protected Function FormatDeleteAttachmentLink(ByVal row As DataRowView) As String
    return "<a href=""javascript:DeleteAttachment(" & mlProjectKey & "," & _
                        row("EntityKey")  & "," & _
                        row("AttachmentKey") & ");"">" & _
                        "<img src=""../images/" & mlTheme & "/icon_delete.gif"" border=0 align=absmiddle>" & _
                        "</a>"
  End Function
  
  ''' <summary>
  ''' Deletes the attachment whose key was posted in the AttachmentKey field.
  ''' </summary>
  Private Function DeleteAttachment() As Boolean
    mlAttachmentKey = u.OverrideBlank(Request.Form("AttachmentKey"), 0)
    f.DeleteAttachment(mlAttachmentKey, s.CompanyKey, s.UserKey)
  End Function
  
  ''' <summary>
  ''' Fills the notify grid for the current project and activity, or for the parent while an unsaved
  ''' follow-up is being created.
  ''' </summary>
  protected Sub BuildNotifyList()
    Dim lid As Long
    Dim ParentGrab As Boolean = False
    
    ' With no saved key but a parent, the parent's recipients are shown so the follow-up starts
    ' from them.
    If mlActivityKey = 0 And mlParentActivityKey > 0 Then
      lid = mlParentActivityKey
      ParentGrab = True
    Else
      lid = mlActivityKey
    End If
    
    d.RemoveParameters()
    d.AddParameter("@ProjectKey", mlProjectKey)
    d.AddParameter("@ActivityKey", lid)
    d.AddParameter("@CompanyKey", s.CompanyKey)
    
    Dim dv As DataView = d.ExecuteDataView("sptProjectGetNotifyList")
    If ParentGrab = True Then
      ' Only the first row flagged as Originator is marked Assigned, so the parent's originator
      ' appears ticked and sorts to the top.
      For Each dr As DataRow In dv.Table.Rows
        If u.OverrideBlank(dr("Originator"), 0, "") = 1 Then
          dr("Assigned") = 1
          Exit For
        End If
      Next
    End If
    
    ' Assigned users come first, then rows are sorted by last name; rows without an e-mail address
    ' are hidden because they cannot be notified.
    NotifyList.Sort = "Assigned DESC, LastName"
    NotifyList.RowFilter = "Email is not null"
    NotifyList.DataSource = dv
    NotifyList.DataBind()    
  End Sub

  ''' <summary>
  ''' Returns the option markup for the assignee dropdown: a blank 0 option, then the company's
  ''' users, with the current assignee selected.
  ''' </summary>
  Protected Function AssignedToDD() As String

    Dim itemstring As String = "<option value='0'></option>"

    Dim dv As Data.DataView
    d.RemoveParameters()
    d.AddParameter("@List", LIST_tUser)
    d.AddParameter("@CheckTime", DBNull.Value)
    d.AddParameter("@CompanyKey", s.CompanyKey)
    d.AddParameter("@UserKey", s.UserKey)
    dv = d.ExecuteDataView("spInitLoad")

    itemstring = itemstring & u.DDBuildDropDown(dv, "UserName", "UserKey", TRUE)
    itemstring = u.DDSetSelected(itemstring, mlAssignedUserKey)
    Return itemstring
            
    End Function
  
  ''' <summary>
  ''' Returns the folder dropdown options with the current folder selected, limited for
  ''' non-administrators to folders they may use.
  ''' </summary>
  Protected Function FoldersDD() As String

    Dim itemstring As String = "<option value='0'>(No Folder)</option>"
    Dim folderFilter As String
    Dim foundRows() As Data.DataRowView
    Dim drv As Data.DataRowView
    
    If Not mdvFolders Is Nothing Then
      ' Sorting by CMFolderKey is needed for FindRows to look up the current folder's row.
      mdvFolders.Sort = "CMFolderKey"
      foundRows = mdvFolders.FindRows(mlFolderKey)
      If foundRows.Length > 0 Then
        drv = foundRows(0)
      End If

      If s.Session("LoggedAdministrator", 0) <> 1 Then
        ' Non-administrators see folders they can both view and add to, plus the current folder so
        ' the selection does not disappear. For folder 12 the filter is "((CanView = 1 AND CanAdd
        ' = 1) OR CMFolderKey = 12)".
        folderFilter = "((CanView = 1 AND CanAdd = 1) OR CMFolderKey = " & mlFolderKey & ")"
        If Not drv Is Nothing Then
          ' If the current folder has UserKey 0 and the user lacks moveFoldersActivities, the list
          ' is narrowed further to UserKey 0 folders and the current one.
          If drv("UserKey") = 0 And s.Right("moveFoldersActivities") = False Then
            folderFilter &= "AND (UserKey = 0 OR CMFolderKey = " & mlFolderKey & ")"
          End If
        End If
        mdvFolders.RowFilter = folderFilter
      End If

      itemstring &= u.DDBuildDropDown(mdvFolders, "FolderName", "CMFolderKey"  , TRUE)
    End If
    Return u.DDSetSelected(itemstring, mlFolderKey)
  End Function
  
  ''' <summary>
  ''' Returns the activity type options: a blank 0 option, then the types loaded by GetData, with
  ''' the current type selected.
  ''' </summary>
  Protected Function ActivityTypeDD() As String
    Dim itemstring As String = "<option value='0'></option>"
    If Not mdvActivityType Is Nothing Then
      itemstring &= u.DDBuildDropDown(mdvActivityType, "TypeName", "ActivityTypeKey"  , TRUE)
    End If
    Return u.DDSetSelected(itemstring, mlActivityTypeKey)
  End Function
    
  ''' <summary>
  ''' Sends an e-mail notification through the Activity proxy, only for a saved activity; the
  ''' returned package is not read.
  ''' </summary>
  protected Sub NotifyUsers()
     Dim rOR As New GALTEVIO.Framework.RemoteObjectRequest(s.CompanyKey, s.UserKey)
     Dim rProxy As New GALTEVIO.Modules.sales.Activity()
     Dim oPackage As New Fluorine.ASObject()
     If mlActivityKey > 0 Then
         rOR.addParam("activityKey",mlActivityKey)
         
         oPackage = rProxy.sendEmailNotification(rOR)
         
     End If 
  End Sub
End Class
End Namespace
