' Code-behind for a page that creates, edits and deletes one media estimate. On the first request
' the query-string key picks the mode: a key of 0 clears the form for a new record, and any other
' key loads the record through sptMediaEstimateGet. On a postback, ReadForm refills the protected
' fields from the posted form before the posted command is dispatched. Saves pass through
' ValidateForm, which turns the typed IDs into keys that Insert and Update then send to their
' stored procedures. Page_Load then builds tabs, buttons and posted fields, and the markup calls
' the dropdown functions to render selects for the current field values.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports System.Diagnostics

Namespace Media
Partial Public Class mediaestimate_detail
  Inherits GALTEVIO.Framework.Page

  ''' <summary>
  ''' Key of the estimate being edited; 0 while a new estimate has not been inserted yet, and Insert
  ''' fills it from the identity output.
  ''' </summary>
  Protected mlMediaEstimateKey As Long
  Protected mlCompanyKey As Long
  Protected msLinkID As String
  Protected mlClientKey As Long
  Protected msEstimateID As String
  Protected msEstimateName As String
  Protected mlProjectKey As Long
  Protected mlTaskKey As Long
  Protected mlClientDivisionKey As Long
  Protected mlClientProductKey As Long
  Protected msDescription As String
  ''' <summary>
  ''' Flight dates are kept as strings, not Date values, both when read from the form and when
  ''' loaded from the row, and are checked only in ValidateForm.
  ''' </summary>
  Protected mdteFlightStartDate As String
  Protected mdteFlightEndDate As String
  ''' <summary>
  ''' Flight interval option value: 1 Daily, 2 Weekly, 3 Summary; ClearForm and ReadForm default it
  ''' to 3.
  ''' </summary>
  Protected miFlightInterval As Integer
  Protected miActive As Integer
  Protected msClientID As String
  Protected msClientName As String
  Protected msProjectNumber As String
  Protected msTaskID As String
  ''' <summary>
  ''' Display mode option values are 2 Gross Only, 1 Net Only and 3 Gross and Net, so the default of
  ''' 1 is Net Only.
  ''' </summary>
  Protected miIOOrderDisplayMode As Short
  Protected miBCOrderDisplayMode As Short
  ''' <summary>
  ''' Defaults filled only by GetCompanyDefaults and copied in ReadForm when the display-mode fields
  ''' are missing from the post.
  ''' </summary>
  Protected miDefaultIOOrderDisplayMode As Short
  Protected miDefaultBCOrderDisplayMode As Short
  Protected mlImageFolderKey As Long
  ''' <summary>
  ''' Resolved from msCampaignID only inside ValidateForm, so it is 0 unless validation ran in the
  ''' same request.
  ''' </summary>
  Protected mlCampaignKey As Long
  Protected msCampaignID As String
  Protected msClassID As String
  Protected mlClassKey As Long
  Protected mlGLCompanyKey As Long
  Protected msGLCompanyName As String
  ''' <summary>
  ''' When True, the GL company key is emitted as a page field; it turns True for a project, a
  ''' project number or existing lines.
  ''' </summary>
  Protected mbLockCompany As Boolean
  Protected mlOfficeKey As Long
  Protected msOfficeName As String
  ''' <summary>
  ''' Number of lines on the estimate as loaded by GetData; a value above 0 locks the company and
  ''' makes ProjectLocked return True.
  ''' </summary>
  Protected mlLineCount As Long
  ''' <summary>
  ''' Office of the selected project; kept apart from mlOfficeKey so a project only fills the office
  ''' when none has been chosen.
  ''' </summary>
  Protected mlProjectOfficeKey As Long
  ''' <summary>
  ''' Bill-at option values: 0 Gross, 1 Net, 2 Commission Only.
  ''' </summary>
  Protected miIOBillAt As Short
  Protected miBCBillAt As Short
  Protected miDefaultIOBillAt As Short
  Protected miDefaultBCBillAt As Short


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
    UsingCalendar = True
    DualModeQS = True
    InitPage("", "")
    ' Restricts task lookups to active and future tasks; ValidateForm passes this value to
    ' ValidTask when checking msTaskID.
    miTaskLookupRestrict = TaskRestriction.ActiveAndFuture
    msListingPage = "mediaestimate.aspx"

    If Not IsPostBack Then
      ' A key of 0 means add mode; any other key loads that estimate.
      mlMediaEstimateKey = u.OverrideBlank(QS("MediaEstimateKey", False), 0, "")

      If mlMediaEstimateKey = 0 Then
        ClearForm()
        mbLockCompany = False
        mbAddMode = True
      Else
        mbAddMode = False
        GetData()
      End If
    Else
      ' Form values are read before the command dispatch so every handler below works on what was
      ' posted, not on stale defaults.
      ReadForm()

      Select Case msCommandButton
        Case "Save"
          ' AddMode comes back from the page field written at the end of Page_Load, so the save
          ' chooses Insert or Update from the previous request's mode.
          If mbAddMode Then
            Insert()
          Else
            Update()
          End If
        Case "New"
          ClearForm()
          mbAddMode = True
        Case "Cancel"
          Cancel()
        Case "Delete"
          Delete()
        Case "UpdateOrders"
          UpdateOrders()
          ' The status message shows only when neither error count is above 0 after UpdateOrders.
          If u.ErrorCount = 0 And d.ErrorCount = 0 Then ctlFormButtons.StatusMsg = "( Orders Updated )"
        Case "ChangeClient"
          ' The client ID is read again here even though ReadForm already read it, and a valid
          ' client refreshes the bill-at values from the client's row.
          msClientID = u.OverrideBlank(Request.Form("ClientID"))
          If msClientID.Length > 0 Then
            mlClientKey = f.ValidClient(s.CompanyKey, msClientID, 1, -1)
            If mlClientKey = 0 Then
              u.ErrorAdd("You have entered an invalid client ID")
              AddScript("client", "ClientLookup();")
            Else
              GetClientDefaults()
            End If
          Else
            u.ErrorAdd("A " & s.LangS("Client") & " ID is required")
            AddScript("client", "ClientLookup();")
          End If
          ' Any client change marks the estimate active again, whether or not the ID was valid.
          miActive = 1
        Case "ChangeClientDivision"
          mlClientKey = f.ValidClient(s.CompanyKey, msClientID, False, -1)
        Case "ProjectSelected"
          ' Choosing a project copies its GL company, office name and default class ID; the office
          ' key is filled only when empty, so with project office 7 and office 0 it becomes 7, but
          ' an office of 4 stays 4.
          If msProjectNumber.Length > 0 Then
            mbLockCompany = True
            mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, s.UserKey, ProjectActiveStatus.All, -1, 1, 0)
            If mlProjectKey = 0 Then
              u.ErrorAdd("The Project Number is not valid")
            Else
              row = f.GetProjectRow(mlProjectKey)
              mlGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
              msGLCompanyName = u.OverrideNull(row("GLCompanyName"), "")
              mlProjectOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
              msOfficeName = u.OverrideNull(row("OfficeName"), "")
              msClassID = f.DefaultClassID(s.CompanyKey, mlProjectKey)
              If mlProjectOfficeKey > 0 And mlOfficeKey = 0 Then mlOfficeKey = mlProjectOfficeKey
            End If
          End If
        ' Any other command, including an unrecognized one, goes through Update, which still
        ' validates first.
        Case Else
          Update()
      End Select

    End If

    With ctlFormTabs
      .Theme = mlTheme
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Media
      .AddCrumb("Edit Estimate", "")

      ' The Update Orders action and the Orders tab are only offered once the estimate exists,
      ' because both need its key.
      If Not mbAddMode Then
        .AddAction("Update Orders", "Submit('UpdateOrders');", "#")
        .AddSelectedTab("Estimate", 80)
        If Not mbAddMode Then
          .AddTab("Orders", u.BuildLink("mediaestimate_orders.aspx", "MediaEstimateKey=" & mlMediaEstimateKey, False), 80, False)
        End If
      End If

    End With


    ' The company is locked whenever the estimate has a project or already has lines, whichever
    ' command ran above.
    If mlProjectKey > 0 Or msProjectNumber <> "" Or mlLineCount > 0 Then mbLockCompany = True

    ' Save and the other standard buttons appear only after a client is set, so a new estimate
    ' must have a client before it can be saved.
    If mlClientKey > 0 Then
      ctlFormButtons.AddStandardButtons(mbAddMode, False)
      AddSecondButton()
    End If


    If mbLockCompany Then
      AddField("GLCompanyKey", mlGLCompanyKey)
    End If

    ' These fields carry the mode, key, client and line count into the next post, where ReadForm
    ' reads them back by the same names.
    AddField("LineCount", mlLineCount)
    AddField("AddMode", mbAddMode)
    AddField("MediaEstimateKey", mlMediaEstimateKey)
    AddField("ClientKey", mlClientKey)
    If mlClientKey > 0 Then
      AddField("ClientID", msClientID)
      AddField("LinkID", msLinkID)
    End If

  End Sub

  ''' <summary>
  ''' Resets every field to new-estimate defaults: active, Summary interval, Net Only display, Gross
  ''' billing, and the session's default class ID.
  ''' </summary>
  Private Sub ClearForm()
    mlMediaEstimateKey = 0
    mlCompanyKey = s.CompanyKey
    msLinkID = Nothing
    mlClientKey = 0
    msClientID = ""
    msEstimateID = Nothing
    msEstimateName = Nothing
    msProjectNumber = ""
    msTaskID = ""
    mlClientProductKey = 0
    mlClientDivisionKey = 0
    msDescription = ""
    mdteFlightStartDate = ""
    mdteFlightEndDate = ""
    miFlightInterval = 3
    miActive = 1
    miIOOrderDisplayMode = 1
    miBCOrderDisplayMode = 1
    miIOBillAt = 0
    miBCBillAt = 0
    msClassID = s.Session("GL_DefaultClassID")
    mlGLCompanyKey = 0
    msGLCompanyName = Nothing
    mlOfficeKey = 0
    msOfficeName = Nothing
    mlLineCount = 0
  End Sub

  ''' <summary>
  ''' Rebuilds page state from the posted form; hidden fields written by Page_Load supply AddMode,
  ''' the keys and LineCount.
  ''' </summary>
  Private Sub ReadForm()

    GetButton("Save", "CommandButton")

    mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
    mlMediaEstimateKey = u.OverrideBlank(Request.Form("MediaEstimateKey"), 0, "")
    mlCompanyKey = u.OverrideBlank(Request.Form("CompanyKey"), 0, "")
    msLinkID = u.OverrideBlank(Request.Form("LinkID"), "")
    mlClientKey = u.OverrideBlank(Request.Form("ClientKey"), 0, "")
    msClientID = u.OverrideBlank(Request.Form("ClientID"))
    msEstimateID = u.OverrideBlank(Request.Form("EstimateID"), "")
    msEstimateName = u.OverrideBlank(Request.Form("EstimateName"), "")
    msCampaignID = u.OverrideBlank(Request.Form("CampaignID"))
    mlImageFolderKey = u.OverrideBlank(Request.Form("ImageFolderKey"), 0, "")
    msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
    msTaskID = u.OverrideBlank(Request.Form("TaskID"))
    msClassID = u.OverrideBlank(Request.Form("ClassID"))
    mlClientDivisionKey = u.OverrideBlank(Request.Form("ClientDivisionKey"), 0, "")
    mlClientProductKey = u.OverrideBlank(Request.Form("ClientProductKey"), 0, "")
    msDescription = u.OverrideBlank(Request.Form("Description"), "")
    ' Both flight dates are converted from the posted text here; ValidateForm later checks their
    ' format.
    mdteFlightStartDate = u.ToSystemDate(Request.Form("FlightStartDate"), "", -1)
    mdteFlightEndDate = u.ToSystemDate(Request.Form("FlightEndDate"), "", -1)
    miFlightInterval = u.OverrideBlank(Request.Form("FlightInterval"), 3, "")
    miActive = u.CheckBoxDBVal(Request.Form("Active"))
    mlLineCount = u.OverrideBlank(Request.Form("LineCount"), 0, "")

    If Not mbLockCompany Then
      mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0, "")
      msGLCompanyName = u.OverrideBlank(Request.Form("GLCompanyName"))
    End If

    mlOfficeKey = u.OverrideBlank(Request.Form("OfficeKey"), 0, "")
    msOfficeName = u.OverrideBlank(Request.Form("OfficeName"))

    ' If the display-mode field was not posted at all, the company preferences supply the display
    ' modes and billing is reset to Gross; a field that is posted but blank falls back to 1 and 0
    ' instead.
    If IsNothing(Request.Form("IOOrderDisplayMode")) Then
      GetCompanyDefaults()
      miIOOrderDisplayMode = miDefaultIOOrderDisplayMode
      miBCOrderDisplayMode = miDefaultBCOrderDisplayMode
      miIOBillAt = miDefaultIOBillAt
      miBCBillAt = miDefaultBCBillAt
    Else
      miIOOrderDisplayMode = u.OverrideBlank(Request.Form("IOOrderDisplayMode"), 1, "")
      miBCOrderDisplayMode = u.OverrideBlank(Request.Form("BCOrderDisplayMode"), 1, "")
      miIOBillAt = u.OverrideBlank(Request.Form("IOBillAt"), 0, "")
      miBCBillAt = u.OverrideBlank(Request.Form("BCBillAt"), 0, "")
    End If

  End Sub

  ''' <summary>
  ''' Collects every validation error instead of stopping at the first, and resolves campaign,
  ''' project, task and class keys as side effects; Insert and Update rely on this, since these keys
  ''' are set nowhere else.
  ''' </summary>
  Private Function ValidateForm() As Boolean

    u.Required(msEstimateID, "An Estimate ID is required")
    u.Required(msEstimateName, "An Estimate Name is required")

    'Campaign
    If msCampaignID.Length > 0 Then
      If mlClientKey = 0 Then
        u.ErrorAdd("You must specify a valid client for a campaign")
      Else
        mlCampaignKey = f.ValidCampaign(s.CompanyKey, mlClientKey, msCampaignID, 0, -1)
        If mlCampaignKey = 0 Then u.ErrorAdd("The campaign ID specified is invalid")
      End If
    End If

    ' A valid project overrides the GL company and office name with the project's values; its
    ' office key goes only to mlProjectOfficeKey here, not to mlOfficeKey.
    If msProjectNumber.Length > 0 Then
      mbLockCompany = True
      mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, s.UserKey, ProjectActiveStatus.All, -1, 1, 0)
      If mlProjectKey = 0 Then
        u.ErrorAdd("The selected project number is invalid")
      Else
        If msTaskID.Length > 0 Then
          mlTaskKey = f.ValidTask(mlProjectKey, msTaskID, miTaskLookupRestrict, -1)
          If mlTaskKey = 0 Then u.ErrorAdd("The Task ID entered is invalid")
        Else
          ' A missing task is an error only when the session requires tasks.
          If s.RequireTasks Then u.ErrorAdd("A Task ID is required when a Project Number is specified")
        End If

        row = f.GetProjectRow(mlProjectKey)
        mlGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
        msGLCompanyName = u.OverrideNull(row("GLCompanyName"))
        mlProjectOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
        msOfficeName = u.OverrideNull(row("OfficeName"), "")


      End If
    Else
      ' Without a project number any task ID is dropped, so no task is saved for an estimate with
      ' no project.
      msTaskID = ""
    End If

    If msClassID.Length > 0 Then
      mlClassKey = f.ValidClassID(s.CompanyKey, msClassID, -1)
      If mlClassKey = 0 Then u.ErrorAdd("The Class ID is invalid")
    Else
      If s.RequireClasses Then u.ErrorAdd("A Class is required")
    End If

    ' Company and office are required only when the session settings say so.
    If s.RequireGLCompanies And mlGLCompanyKey = 0 Then u.ErrorAdd("A Company is required")
    If s.RequireOffices And mlOfficeKey = 0 Then u.ErrorAdd("An Office is required")
    u.ValidateDate(mdteFlightStartDate, "The flight start date is an invalid date format")
    u.ValidateDate(mdteFlightEndDate, "The flight end date is an invalid date format")

    If u.ErrorCount > 0 Then Return False

    Return True

  End Function

  ''' <summary>
  ''' Cancel discards posted edits by reloading the stored record.
  ''' </summary>
  Private Sub Cancel()

    GetData()

  End Sub

  ''' <summary>
  ''' Loads the estimate by mlMediaEstimateKey into the fields; if no row comes back, ClearForm
  ''' resets the page to new-estimate defaults.
  ''' </summary>
  Private Sub GetData()

    d.RemoveParameters(False)
    d.AddParameter("@MediaEstimateKey", SqlDbType.Int, 16, mlMediaEstimateKey, 0, 0)
    row = d.ExecuteDataRow("sptMediaEstimateGet")
    If d.Populated Then
      mlMediaEstimateKey = u.OverrideNull(row("MediaEstimateKey"), 0)
      mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
      msLinkID = u.OverrideNull(row("LinkID"), "")
      mlClientKey = u.OverrideNull(row("ClientKey"), 0)
      msEstimateID = u.OverrideNull(row("EstimateID"), "")
      msEstimateName = u.OverrideNull(row("EstimateName"), "")
      msCampaignID = u.OverrideNull(row("CampaignID"))
      msProjectNumber = u.OverrideNull(row("ProjectNumber"))
      msTaskID = u.OverrideNull(row("TaskID"))
      msClassID = u.OverrideNull(row("ClassID"))
      mlClientDivisionKey = u.OverrideNull(row("ClientDivisionKey"), 0)
      mlClientProductKey = u.OverrideNull(row("ClientProductKey"), 0)
      msDescription = u.OverrideNull(row("Description"), "")
      mdteFlightStartDate = u.OverrideNull(row("FlightStartDate"), "")
      mdteFlightEndDate = u.OverrideNull(row("FlightEndDate"), "")
      miFlightInterval = u.OverrideNull(row("FlightInterval"), 3)
      miActive = u.OverrideNull(row("Active"), 0)
      msClientID = u.OverrideNull(row("ClientID"))
      miIOOrderDisplayMode = u.OverrideNull(row("IOOrderDisplayMode"), 1)
      miBCOrderDisplayMode = u.OverrideNull(row("BCOrderDisplayMode"), 1)
      mlGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
      msGLCompanyName = u.OverrideNull(row("GLCompanyName"), "")
      mlOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
      msOfficeName = u.OverrideNull(row("OfficeName"), "")
      mlLineCount = u.OverrideNull(row("LineCount"), 0)
      miIOBillAt = u.OverrideNull(row("IOBillAt"), 0)
      miBCBillAt = u.OverrideNull(row("BCBillAt"), 0)
    Else
      ClearForm()
    End If

  End Sub

  ''' <summary>
  ''' Saves an existing estimate only after ValidateForm passes; on success it leaves add mode and
  ''' reloads, so the page shows stored values.
  ''' </summary>
  Private Sub Update()

    If ValidateForm() Then

      d.RemoveParameters(False)
      d.AddParameter("@MediaEstimateKey", SqlDbType.Int, 16, mlMediaEstimateKey, 0, 0)
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
      d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(mlClientKey), 0, 0)
      d.AddParameter("@EstimateID", SqlDbType.VarChar, 50, u.DBValue(msEstimateID), 0, 0)
      d.AddParameter("@EstimateName", SqlDbType.VarChar, 200, u.DBValue(msEstimateName), 0, 0)
      d.AddParameter("@CampaignKey", SqlDbType.Int, u.DBValue(mlCampaignKey, 0))
      d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey, 0), 0, 0)
      d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(mlTaskKey, 0), 0, 0)
      d.AddParameter("@ClientDivisionKey", SqlDbType.Int, u.DBValue(mlClientDivisionKey, 0))
      d.AddParameter("@ClientProductKey", SqlDbType.Int, u.DBValue(mlClientProductKey, 0))
      d.AddParameter("@Description", SqlDbType.Text, 2147483647, u.DBValue(msDescription), 0, 0)
      d.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteFlightStartDate), 0, 0)
      d.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteFlightEndDate), 0, 0)
      d.AddParameter("@FlightInterval", SqlDbType.TinyInt, 16, u.DBValue(miFlightInterval), 0, 0)
      d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive), 0, 0)
      d.AddParameter("@IOOrderDisplayMode", SqlDbType.SmallInt, 16, miIOOrderDisplayMode, 0, 0)
      d.AddParameter("@BCOrderDisplayMode", SqlDbType.SmallInt, 16, miBCOrderDisplayMode, 0, 0)
      d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0), 0, 0)
      d.AddParameter("@GLCompanyKey", SqlDbType.Int, u.DBValue(mlGLCompanyKey, 0))
      d.AddParameter("@OfficeKey", SqlDbType.Int, u.DBValue(mlOfficeKey, 0))
      d.AddParameter("@IOBillAt", SqlDbType.SmallInt, 16, miIOBillAt, 0, 0)
      d.AddParameter("@BCBillAt", SqlDbType.SmallInt, 16, miBCBillAt, 0, 0)
      d.ExecNonQuery("sptMediaEstimateUpdate")

      If d.ErrorCount = 0 Then
        ' A return value of -1 means a duplicate estimate ID; other negative values add no message
        ' here.
        If d.ReturnValue() < 0 Then
          If d.ReturnValue() = -1 Then
            u.ErrorAdd("An estimate with this ID already exists")
          End If
        Else
          mbAddMode = False
          ctlFormButtons.Updated()
          GetData()
        End If
      End If
    End If

  End Sub

  Private Sub Insert()

    If ValidateForm() Then

      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
      d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(mlClientKey), 0, 0)
      d.AddParameter("@EstimateID", SqlDbType.VarChar, 50, u.DBValue(msEstimateID), 0, 0)
      d.AddParameter("@EstimateName", SqlDbType.VarChar, 200, u.DBValue(msEstimateName), 0, 0)
      d.AddParameter("@CampaignKey", SqlDbType.Int, u.DBValue(mlCampaignKey, 0))
      d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey, 0), 0, 0)
      d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(mlTaskKey, 0), 0, 0)
      d.AddParameter("@ClientDivisionKey", SqlDbType.Int, u.DBValue(mlClientDivisionKey, 0))
      d.AddParameter("@ClientProductKey", SqlDbType.Int, u.DBValue(mlClientProductKey, 0))
      d.AddParameter("@Description", SqlDbType.Text, 2147483647, u.DBValue(msDescription), 0, 0)
      d.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteFlightStartDate), 0, 0)
      d.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteFlightEndDate), 0, 0)
      d.AddParameter("@FlightInterval", SqlDbType.TinyInt, 16, u.DBValue(miFlightInterval), 0, 0)
      d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive), 0, 0)
      d.AddParameter("@IOOrderDisplayMode", SqlDbType.SmallInt, 16, miIOOrderDisplayMode, 0, 0)
      d.AddParameter("@BCOrderDisplayMode", SqlDbType.SmallInt, 16, miBCOrderDisplayMode, 0, 0)
      d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0), 0, 0)
      d.AddParameter("@GLCompanyKey", SqlDbType.Int, u.DBValue(mlGLCompanyKey, 0))
      d.AddParameter("@OfficeKey", SqlDbType.Int, u.DBValue(mlOfficeKey, 0))
      d.AddParameter("@IOBillAt", SqlDbType.SmallInt, 16, miIOBillAt, 0, 0)
      d.AddParameter("@BCBillAt", SqlDbType.SmallInt, 16, miBCBillAt, 0, 0)
      d.AddIdentity("@oIdentity")
      d.ExecNonQuery("sptMediaEstimateInsert")

      If d.ErrorCount = 0 Then
        If d.ReturnValue() < 0 Then
          If d.ReturnValue() = -1 Then
            u.ErrorAdd("An estimate with this ID already exists")
          End If
          ' A failed insert stays in add mode, so the next Save tries Insert again.
          mbAddMode = True
        Else
          mlMediaEstimateKey = d.GetIdentity("@oIdentity")
          mbAddMode = False
          ctlFormButtons.Added()
          GetData()
        End If
      End If

    End If

  End Sub

  ''' <summary>
  ''' True once the estimate has lines: LineCount 0 gives False, LineCount 3 gives True.
  ''' </summary>
  Protected Function ProjectLocked() As Boolean

    ProjectLocked = False

    If mlLineCount > 0 Then ProjectLocked = True

  End Function

  ''' <summary>
  ''' Deletes by key; on success the close script runs, and a return value of -1 reports that the
  ''' estimate could not be deleted.
  ''' </summary>
  Private Sub Delete()

    d.RemoveParameters(False)
    d.AddParameter("@MediaEstimateKey", SqlDbType.Int, 16, mlMediaEstimateKey, 0, 0)
    d.ExecNonQuery("sptMediaEstimateDelete")

    If d.ErrorCount = 0 Then
      If d.ReturnValue() < 0 Then
        If d.ReturnValue() = -1 Then
          u.ErrorAdd("This value could not be deleted")
        End If
        mbAddMode = False
      Else
        AddCloseScript()
      End If
    End If

  End Sub

  ''' <summary>
  ''' Pushes the estimate's settings to its orders; a return value of -1 means some orders fall
  ''' outside the flight dates.
  ''' </summary>
  Private Sub UpdateOrders()

    d.RemoveParameters(False)
    d.AddParameter("@MediaEstimateKey", SqlDbType.Int, 16, mlMediaEstimateKey, 0, 0)
    d.ExecNonQuery("sptMediaEstimateUpdateOrders")

    If d.ErrorCount = 0 Then
      If d.ReturnValue() < 0 Then
        If d.ReturnValue() = -1 Then
          u.ErrorAdd("The orders could not be updated.  There are orders for this estimate that are before or after the flight dates specified.")
        End If
      End If
    End If

  End Sub

  ''' <summary>
  ''' Display modes come from the company preference row and fall back to 1 (Net Only); both bill-at
  ''' defaults are always 0 (Gross).
  ''' </summary>
  Private Sub GetCompanyDefaults()

    Dim drPref As DataRow
    drPref = f.GetPreferenceRow(s.CompanyKey)
    miDefaultIOOrderDisplayMode = u.OverrideNull(drPref("IOOrderDisplayMode"), 1)
    miDefaultBCOrderDisplayMode = u.OverrideNull(drPref("BCOrderDisplayMode"), 1)

    miDefaultIOBillAt = 0
    miDefaultBCBillAt = 0

  End Sub

  ''' <summary>
  ''' Looks up the client's row by mlClientKey; if none is found, the current bill-at values are
  ''' left unchanged.
  ''' </summary>
  Private Sub GetClientDefaults()

    Dim drClient As DataRow
    drClient = f.GetCompanyRow(mlClientKey)
    If drClient IsNot Nothing Then

      miIOBillAt = u.OverrideNull(drClient("IOBillAt"), 0)
      miBCBillAt = u.OverrideNull(drClient("BCBillAt"), 0)

    End If

  End Sub

  Protected Function GLCompanyDD() As String
    Return f.GetGLCompanyDD(s, 1, "", mlGLCompanyKey, False)
  End Function

  ''' <summary>
  ''' Builds the office list and marks mlOfficeKey as selected.
  ''' </summary>
  Protected Function OfficeDD() As String

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@OfficeKey", mlOfficeKey, 0, 0)
    Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptOfficeGetList"), "OfficeName", "OfficeKey", ""), mlOfficeKey)

  End Function

  ''' <summary>
  ''' Lists the active divisions of the current client, with mlClientDivisionKey selected.
  ''' </summary>
  Protected Function ClientDivisionDD() As String

    d.RemoveParameters(False)
    d.AddParameter("@ClientKey", SqlDbType.Int, mlClientKey)
    d.AddParameter("@ClientDivisionKey", mlClientDivisionKey, 0, 0)
    Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptClientDivisionGetActiveList"), "DivisionName", "ClientDivisionKey", ""), mlClientDivisionKey)

  End Function

  ''' <summary>
  ''' Products are filtered by client and division; mlClientDivisionKey is passed through DBValue
  ''' with 0, as the other optional keys are.
  ''' </summary>
  Protected Function ClientProductDD() As String

    d.RemoveParameters(False)
    d.AddParameter("@ClientKey", SqlDbType.Int, mlClientKey)
    d.AddParameter("@ClientDivisionKey", SqlDbType.Int, u.DBValue(mlClientDivisionKey, 0))
    Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptClientProductGetDivisonList"), "ProductName", "ClientProductKey", ""), mlClientProductKey)

  End Function

  ''' <summary>
  ''' Option order differs from value order: Net Only has value 1, which is the default.
  ''' </summary>
  Protected Function IOOrderDisplayModeDD() As String

    Dim sHTML = "<option value='2'>Gross Only</option>" & _
                "<option value='1'>Net Only</option>" & _
                "<option value='3'>Gross and Net</option>"

    Return u.DDSetSelected(sHTML, miIOOrderDisplayMode)

  End Function

  Protected Function BCOrderDisplayModeDD() As String

    Dim sHTML = "<option value='2'>Gross Only</option>" & _
                "<option value='1'>Net Only</option>" & _
                "<option value='3'>Gross and Net</option>"

    Return u.DDSetSelected(sHTML, miBCOrderDisplayMode)

  End Function

  ''' <summary>
  ''' Value 3, Summary, is the default set by ClearForm and ReadForm.
  ''' </summary>
  Protected Function FlightIntervalDD() As String

    Dim sHTML = "<option value='1'>Daily</option>"
    sHTML &= "<option value='2'>Weekly</option>"
    sHTML &= "<option value='3'>Summary</option>"

    Return u.DDSetSelected(sHTML, miFlightInterval)

  End Function

  ''' <summary>
  ''' Value 0, Gross, is the default bill-at for new estimates and for missing company defaults.
  ''' </summary>
  Protected Function IOBillAtDD() As String

    Dim sHTML = "<option value='0'>Gross</option>" & "<option value='1'>Net</option>" & "<option value='2'>Commission Only</option>"
    Return u.DDSetSelected(sHTML, miIOBillAt)

  End Function

  ''' <summary>
  ''' Same options as IOBillAtDD, selected from the broadcast value miBCBillAt.
  ''' </summary>
  Protected Function BCBillAtDD() As String

    Dim sHTML = "<option value='0'>Gross</option>" & "<option value='1'>Net</option>" & "<option value='2'>Commission Only</option>"
    Return u.DDSetSelected(sHTML, miBCBillAt)

  End Function

End Class
End Namespace
