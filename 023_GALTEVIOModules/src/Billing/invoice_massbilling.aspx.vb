' Renders and processes a production mass-billing page that lists a company's unbilled projects
' and creates invoices for the ones the user checks. Page_Load reads and validates the posted
' filters on each postback. On a "Generate Invoices" post with no errors, BillAll either bills
' each checked project on its own or groups them by client or parent client and bills each group.
' GetList then fills a session temp table through a stored procedure, binds it to the grid, and
' writes the pipe-joined project keys that the next billing post reads back. The dropdown
' functions read the same page fields to mark the current selection.
Imports System.Web
Imports GALTEVIO.Framework
Imports System.Web.Mail
Imports GALTEVIO.Framework.Controls

Namespace Billing
Public Class invoice_massbilling
  Inherits GALTEVIO.Framework.Page

  ''' <summary>
  ''' The date fields of this page hold date strings, not Date values; they come from the form on
  ''' postback or default to today on first load.
  ''' </summary>
  Protected mdteEndDate, msCampaignID As String
  Protected mlProjectBillingStatusKey, mlProjectStatusKey, mlNewBillingStatusKey As Long
  Protected mbUseTasks As Boolean
  Protected msProjects As String
  Protected miRollup As Short
  Protected mbHasList As Boolean
  ''' <summary>
  ''' Percentage of actual to bill; 100 bills the full actual amount and is divided by 100 before it
  ''' is sent to the procedures.
  ''' </summary>
  Protected mdBillPercent As Double = 100
  Protected msClientID As String
  ''' <summary>
  ''' Declared as a string but compared and passed as a number; it stays "0" unless a client ID on
  ''' the form validates.
  ''' </summary>
  Protected mlClientKey As String = 0
  Protected msSort As String = "Description"
  Protected PageList As GALTEVIO.Framework.Controls.DataGrid
  Protected miTime As Short = 1
  ''' <summary>
  ''' Time and expense inclusion flags start at 1 so both boxes start checked; PO, IO and BC flags
  ''' start at 0.
  ''' </summary>
  Protected miExpense As Short = 1
  Protected miPO As Short = 0, mdtePOBeginDate As String, mdtePOEndDate As String
  Protected miIO As Short = 0, mdteIOBeginDate As String, mdteIOEndDate As String
  Protected miBC As Short = 0, mdteBCBeginDate As String, mdteBCEndDate As String
  Protected miDefaultARLineFormat As Short = 0
  Protected msInvoiceDate As String = Now.ToShortDateString
  Protected msPostingDate As String = Now.ToShortDateString
  ''' <summary>
  ''' 0 invoices each project on its own, 1 groups projects by client, and 2 groups them by parent
  ''' client.
  ''' </summary>
  Protected miInvoiceBy As Short = 0
  Protected mlCampaignKey As Long
  Protected msClassID As String
  Protected mlClassKey As Long
  Protected mlGLCompanyKey As Long = -1
  Protected mlOfficeKey As Long = -1
  Protected miGroupByProjectTypeProject As Short = 0
  Protected miCreateAsApproved As Short = 0
  Protected mbHasLabNewLayoutDesign As Boolean
  Protected mlLayoutKey As Long
  ''' <summary>
  ''' Holds "block" or "none", which Page_Load chooses from the lab flag, invoice grouping and line
  ''' format.
  ''' </summary>
  Protected msShowLayout As String = "none"
  Protected miOpenOrdersOnly As Short = 1
  Protected msParentClientID As String
  ''' <summary>
  ''' Set to the validated key when a parent client ID is posted; GetList passes it on as a list
  ''' filter.
  ''' </summary>
  Protected mlParentClientKey As String = 0
  Protected mbUseBillingTitles As Boolean = False
#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'Put user code to initialize the page here
    InitializeComponent()
  End Sub

#End Region

  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    UsingCalendar = True

    InitPage("billingeditinvoice", "")

    mbHasLabNewLayoutDesign = hasLab("NewLayoutDesign")
    ' 1200 seconds, the same length as the command timeout that BillClient and GetList set for
    ' their long procedures.
    Server.ScriptTimeout = 1200

    mbUseBillingTitles = s.Session("UseBillingTitles", False)

    If IsPostBack = True Then

      ' Sets msCommandButton, which decides below whether invoices are generated or the list is
      ' only refreshed.
      GetButton("Save", "CommandButton")
      mlNewBillingStatusKey = u.OverrideBlank(Request.Form("NewBillingStatusKey"), 0, "")
      mlProjectStatusKey = u.OverrideBlank(Request.Form("ProjectStatusKey"), 0, "")
      mlProjectBillingStatusKey = u.OverrideBlank(Request.Form("ProjectBillingStatusKey"), 0, "")

      mdteEndDate = u.ToSystemDate(Request.Form("EndDate"), "", -1)
      miInvoiceBy = u.OverrideBlank(Request.Form("InvoiceBy"), 0, "")
      miRollup = u.OverrideBlank(Request.Form("Rollup"), 0, "")
      miGroupByProjectTypeProject = u.CheckBoxDBVal(Request.Form("GroupByProjectTypeProject"))
      miCreateAsApproved = u.CheckBoxDBVal(Request.Form("CreateAsApproved"))

      ' Grouping by project type only applies when invoicing by client, so project-level invoicing
      ' clears it; with grouping on, the line format is forced to 7 whatever was posted.
      If miInvoiceBy = 0 Then
        miGroupByProjectTypeProject = 0
      ElseIf miGroupByProjectTypeProject = 1 Then
        miRollup = 7
      End If
      msClientID = u.OverrideBlank(Request.Form("ClientID"))
      msSort = u.OverrideBlank(Request.Form("_sort"), "Description")
      msClassID = u.OverrideBlank(Request.Form("ClassID"), "")

      mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), -1, "")
      mlOfficeKey = u.OverrideBlank(Request.Form("OfficeKey"), -1, "")
      msParentClientID = u.OverrideBlank(Request.Form("ParentClientID"))


      miTime = u.CheckBoxDBVal(Request.Form("Time"))
      miExpense = u.CheckBoxDBVal(Request.Form("Expense"))
      miPO = u.CheckBoxDBVal(Request.Form("PO"))
      mdtePOBeginDate = u.ToSystemDate(Request.Form("POBeginDate"), "", -1)
      mdtePOEndDate = u.ToSystemDate(Request.Form("POEndDate"), "", -1)
      miIO = u.CheckBoxDBVal(Request.Form("IO"))
      mdteIOBeginDate = u.ToSystemDate(Request.Form("IOBeginDate"), "", -1)
      mdteIOEndDate = u.ToSystemDate(Request.Form("IOEndDate"), "", -1)
      miBC = u.CheckBoxDBVal(Request.Form("BC"))
      mdteBCBeginDate = u.ToSystemDate(Request.Form("BCBeginDate"), "", -1)
      mdteBCEndDate = u.ToSystemDate(Request.Form("BCEndDate"), "", -1)
      miOpenOrdersOnly = u.CheckBoxDBVal(Request.Form("OpenOrdersOnly"))

      msInvoiceDate = u.ToSystemDate(Request.Form("InvoiceDate"), "", -1)
      msPostingDate = u.ToSystemDate(Request.Form("PostingDate"), "", -1)
      msCampaignID = u.OverrideBlank(Request.Form("CampaignID"))

      ' A client ID that fails validation leaves the key at 0 and adds an error, which blocks both
      ' billing and the list below.
      If Len(msClientID) > 0 Then
        mlClientKey = f.ValidClient(s.CompanyKey, msClientID, 1, -1)
        If mlClientKey = 0 Then
          u.ErrorAdd("The " & s.LangS("Client") & " ID you selected is invalid")
        End If
      End If

      If Len(msParentClientID) > 0 Then
        mlParentClientKey = f.ValidClient(s.CompanyKey, msParentClientID, 1, -1)
        If mlParentClientKey = 0 Then
          u.ErrorAdd("The Parent " & s.LangS("Client") & " ID you selected is invalid")
        End If
      End If

      If Len(msCampaignID) > 0 Then
        ' The campaign is validated against the client key, which is still 0 when no client ID was
        ' posted.
        mlCampaignKey = f.ValidCampaign(s.CompanyKey, mlClientKey, msCampaignID, 0, -1)
        If mlCampaignKey = 0 Then
          u.ErrorAdd("The Campaign ID you selected is invalid")
        End If
      End If

      If mdteIOBeginDate.Length > 0 Then
        u.ValidateDate(mdteIOBeginDate, "The IO Begin Date is not a valid date")
      End If
      If mdteIOEndDate.Length > 0 Then
        u.ValidateDate(mdteIOEndDate, "The IO End Date is not a valid date")
      End If

      If mdteBCBeginDate.Length > 0 Then
        u.ValidateDate(mdteBCBeginDate, "The BC Begin Date is not a valid date")
      End If
      If mdteBCEndDate.Length > 0 Then
        u.ValidateDate(mdteBCEndDate, "The BC End Date is not a valid date")
      End If

      If mdtePOBeginDate.Length > 0 Then
        u.ValidateDate(mdtePOBeginDate, "The PO Begin Date is not a valid date")
      End If
      If mdtePOEndDate.Length > 0 Then
        u.ValidateDate(mdtePOEndDate, "The PO End Date is not a valid date")
      End If

      ' The through date is required on every postback, including a plain search, because GetList
      ' and both billing procedures filter on it.
      If u.Required(mdteEndDate, "A through date is required") Then
        u.ValidateDate(mdteEndDate, "The through date is not a valid date")
      End If

      mlLayoutKey = u.OverrideBlank(Request.Form("LayoutKey"), 0, "")

      ' Invoice date, posting date and class are checked only when generating, since a search does
      ' not use them.
      If msCommandButton = "Generate Invoices" Then

        If u.Required(msInvoiceDate, "An invoice date is required") Then
          u.ValidateDate(msInvoiceDate, "The invoice date is not a valid date")
        End If

        If u.Required(msPostingDate, "A posting date is required") Then
          u.ValidateDate(msPostingDate, "The posting date is not a valid date")
        End If

        If Len(msClassID) > 0 Then
          mlClassKey = f.ValidClassID(s.Session("LoggedCompanyKey"), msClassID, -1)
          If mlClassKey = 0 Then
            u.ErrorAdd("You have selected an invalid class")
          End If
        Else
          mlClassKey = 0
          ' Leaving the class blank is allowed, with key 0, unless the company setting requires
          ' classes.
          If s.RequireClasses Then
            u.ErrorAdd("A Class is required")
          End If
        End If
      End If

      ' Any validation error skips both billing and the list refresh, so the page comes back with
      ' no grid.
      If u.ErrorCount = 0 Then

        If msCommandButton = "Generate Invoices" Then

          ' The posted percentage is kept only within the open range 0 to 999999; 50 means half of
          ' actual and is sent as 0.5.
          mdBillPercent = u.OverrideBlank(Request.Form("BillPercent"), 100, "The percentage of actual is not a valid number", 2)
          If mdBillPercent <= 0 Then
            u.ErrorAdd("The percentage of actual must be greater than 0")
          End If
          If mdBillPercent >= 999999 Then
            u.ErrorAdd("The percentage of actual must be less than 999,999")
          End If

          'They have selected to bill the projects
          If u.ErrorCount = 0 Then
            BillAll()
          End If
        End If

        ' Runs after BillAll even when some invoices failed, so the grid shows what is still
        ' unbilled after the run.
        GetList()

      End If

    Else
      ' On first load no client has been read yet, so the line format comes from the company
      ' preference.
      GetDefaultARLineFormat()
      miRollup = miDefaultARLineFormat

      mdteIOEndDate = Today.ToShortDateString
      mdteBCEndDate = Today.ToShortDateString
      mdtePOEndDate = Today.ToShortDateString
      mdteEndDate = Today.ToShortDateString
      msClassID = s.Session("GL_DefaultClassID")

    End If

    ' The layout picker is shown only with the lab on, client or parent-client invoicing, and
    ' format 9, which ARLineFormatDD offers only in those two modes.
    If mbHasLabNewLayoutDesign Then
      If miInvoiceBy > 0 And miRollup = 9 Then
        msShowLayout = "block"
      Else
        msShowLayout = "none"
      End If
    Else
      msShowLayout = "none"
    End If

    ' Production billing is the selected tab; the other two tabs link to the media and retainer
    ' mass-billing pages.
    With ctlFormTabs
      .Theme = mlTheme
      .AddCrumb("Mass Billing / Production Billing", "")
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Billing
      .AddSelectedTab("Production Billing", 80)
      .AddTab("Media Billing", "media_massbilling.aspx", 80, False)
      .AddTab("Retainer Billing", "retainer_massbilling.aspx", 80, False)
    End With

    ' Writes the sort back out so the next postback reads it again from "_sort".
    AddField("_sort", msSort)

    ' GetList sets mbHasList only when rows came back, so these values are written out here only
    ' when no grid was built.
    If Not mbHasList Then
      AddField("InvoiceDate", u.ToLocalDate(msInvoiceDate, -1))
      AddField("PostingDate", u.ToLocalDate(msPostingDate, -1))
      AddField("ClassID", msClassID)
      AddField("Rollup", miRollup)
    End If


    ctlFormButtons.AddButton(" Search ")
  End Sub

  ''' <summary>
  ''' Looks up the default invoice line format from the selected client's company record, then from
  ''' the company preference, ending at 0 when neither has a value.
  ''' </summary>
  Private Sub GetDefaultARLineFormat()
    Dim sSQL As String

    ' -1 marks "not found" so the preference query runs when there is no client or the client's
    ' value is null.
    miDefaultARLineFormat = -1

    If mlClientKey > 0 Then
      sSQL = "SELECT DefaultARLineFormat FROM tCompany (NOLOCK) WHERE CompanyKey = " & mlClientKey
      d.RemoveParameters(False)
      miDefaultARLineFormat = u.OverrideNull(d.ExecScalar(CommandType.Text, sSQL), -1)
    End If

    If miDefaultARLineFormat = -1 Then
      sSQL = "SELECT DefaultARLineFormat FROM tPreference (NOLOCK) WHERE CompanyKey = " & s.CompanyKey
      d.RemoveParameters(False)
      miDefaultARLineFormat = u.OverrideNull(d.ExecScalar(CommandType.Text, sSQL), 0)
    End If

  End Sub

  ''' <summary>
  ''' Bills each checked project, or hands the whole selection to BillAllByClient when invoicing by
  ''' client or parent client.
  ''' </summary>
  Private Sub BillAll()

    If miInvoiceBy > 0 Then

      BillAllByClient()
      Exit Sub

    End If

    Dim saTemp() As String

    ' ProjectKeys is the pipe-joined list written by GetList; splitting an empty value yields one
    ' empty element, which the next check treats as no projects.
    saTemp = Split(u.OverrideBlank(Request.Form("ProjectKeys")), "|")

    ' None found
    If saTemp(0).Length = 0 Then
      Exit Sub
    End If

    Dim iLoopCount As Long
    'bill each project
    For iLoopCount = 0 To saTemp.Length - 1
      ' Each project's checkbox is posted as "PROJ" plus its key; with ProjectKeys "12|15" and
      ' only PROJ15 checked, Bill is called once, for 15.
      If u.CheckBoxBoolVal(Request.Form("PROJ" & saTemp(iLoopCount))) = True Then
        Bill(CLng(saTemp(iLoopCount)))
      End If
    Next iLoopCount

  End Sub

  ''' <summary>
  ''' Creates an invoice for one project through spMassBillingBill with the page's filters; a
  ''' failure adds an error and lets the caller go on to the next project.
  ''' </summary>
  Private Sub Bill(ByVal lProjectKey As Long)

    Dim sProc As String
    Dim sErrMsg As String = ""

    sProc = "spMassBillingBill"
    d.RemoveParameters(False)
    d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
    d.AddParameter("@Rollup", miRollup, 0, 0)
    d.AddParameter("@UserKey", s.UserKey, 0, 0)
    d.AddParameter("@ThruDate", mdteEndDate, 0, 0)
    d.AddParameter("@BillingStatusKey", u.DBValue(mlNewBillingStatusKey, 0), 0, 0)
    ' Sent as a decimal with precision 15 and scale 8, so 100 percent goes as 1 and 12.5 percent
    ' as 0.125.
    d.AddParameter("@PercentOfActual", SqlDbType.Decimal, ParameterDirection.Input, 16, mdBillPercent / 100, 15, 8)
    d.AddParameter("@Time", SqlDbType.TinyInt, 16, miTime, 0, 0)
    d.AddParameter("@Expense", SqlDbType.TinyInt, 16, miExpense, 0, 0)
    d.AddParameter("@PO", SqlDbType.TinyInt, 16, miPO, 0, 0)
    d.AddParameter("@POBeginDate", u.DBValue(mdtePOBeginDate), 0, 0)
    d.AddParameter("@POEndDate", u.DBValue(mdtePOEndDate), 0, 0)
    d.AddParameter("@IO", SqlDbType.TinyInt, 16, miIO, 0, 0)
    d.AddParameter("@IOBeginDate", u.DBValue(mdteIOBeginDate), 0, 0)
    d.AddParameter("@IOEndDate", u.DBValue(mdteIOEndDate), 0, 0)
    d.AddParameter("@BC", SqlDbType.TinyInt, 16, miBC, 0, 0)
    d.AddParameter("@BCBeginDate", u.DBValue(mdteBCBeginDate), 0, 0)
    d.AddParameter("@BCEndDate", u.DBValue(mdteBCEndDate), 0, 0)
    d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, msInvoiceDate)
    d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, msPostingDate)
    d.AddParameter("@DefaultClassKey", u.DBValue(mlClassKey, 0), 0, 0)
    d.AddParameter("@CreateAsApproved", miCreateAsApproved, 0, 0)
    d.AddParameter("@OpenOrdersOnly", miOpenOrdersOnly, 0, 0)

    d.ExecNonQuery(sProc)

    ' A negative return value is a failure code; GetErrorMessage turns the known codes into a
    ' suffix for the message.
    If d.ReturnValue < 0 Then
      sErrMsg = GetErrorMessage(d.ReturnValue)
      u.ErrorAdd("An invoice could not be created" & sErrMsg)
    End If

  End Sub

  ''' <summary>
  ''' Collects the checked project keys, finds the distinct client or parent-client keys behind
  ''' them, and calls BillClient once for each, passing the same full key list each time.
  ''' </summary>
  Private Sub BillAllByClient()

    Dim sKeys As String = ""
    Dim sSQL As String
    Dim saTemp() As String
    Dim iLoopCount As Long
    Dim lKey As Long
    Dim dv As DataView
    Dim rowView As DataRowView

    saTemp = Split(u.OverrideBlank(Request.Form("ProjectKeys")), "|")

    ' None found
    If saTemp(0).Length = 0 Then
      Exit Sub
    End If

    'bill each project
    For iLoopCount = 0 To saTemp.Length - 1

      If u.CheckBoxBoolVal(Request.Form("PROJ" & saTemp(iLoopCount))) = True Then
        ' Only numeric keys are kept, and once the joined string reaches 7985 characters no more
        ' are added, so the list stays within the 8000-character parameter used in BillClient.
        If sKeys.Length < 7985 And Long.TryParse(saTemp(iLoopCount), lKey) Then
          sKeys = sKeys & saTemp(iLoopCount) & "|"
        End If
      End If
    Next iLoopCount

    If sKeys.Length > 0 Then
      ' Drops the trailing pipe; if no checked key survived, nothing is billed.
      sKeys = Left(sKeys, sKeys.Length - 1)
    Else
      Exit Sub
    End If


    ' Turns "12|15" into "(12,15)", which is used as the IN list in the query below and is also
    ' passed unchanged to each BillClient call.
    sKeys = "(" & u.Replace(sKeys, "|", ",") & ")"

    If miInvoiceBy = 1 Then
      sSQL = "SELECT DISTINCT ISNULL(ClientKey, 0) AS ClientKey " &
        " FROM tProject (NOLOCK) " &
        " WHERE CompanyKey = " & s.CompanyKey &
        " AND ProjectKey IN " & sKeys
    End If

    If miInvoiceBy = 2 Then
      ' A client with no parent, or parent key 0, stands for itself; otherwise its parent company
      ' becomes the invoice client.
      sSQL = "  SELECT DISTINCT" &
        " CASE " &
        " WHEN  client.ParentCompanyKey IS NULL THEN client.CompanyKey " &
        " WHEN  client.ParentCompanyKey = 0     THEN client.CompanyKey " &
        " ELSE  client.ParentCompanyKey " &
        " END  AS ClientKey " &
        " FROM  tProject p (NOLOCK) " &
        " INNER JOIN tCompany client (NOLOCK) ON p.ClientKey = client.CompanyKey " &
        " WHERE p.CompanyKey = " & s.CompanyKey &
        " AND ProjectKey IN " & sKeys

    End If

    d.RemoveParameters(False)

    dv = d.ExecuteDataView(CommandType.Text, sSQL)

    ' Rows with client key 0, from projects without a client in the first query, are filtered out;
    ' if none remain, an error is added and no client is billed.
    dv.RowFilter = " ClientKey > 0 "
    If dv.Count = 0 Then
      u.ErrorAdd("There was no client for the projects selected")
    End If

    For Each rowView In dv

      BillClient(CLng(rowView("ClientKey")), sKeys)

    Next
  End Sub


  ''' <summary>
  ''' Creates the invoice or invoices for one client from the selected projects through
  ''' spMassBillingBillClient, using the same filters as Bill plus grouping, office and layout.
  ''' </summary>
  Private Sub BillClient(ByVal lClientKey As Long, ByVal sProjectKeys As String)

    Dim sProc As String
    Dim sErrMsg As String = ""

    ' 20 minutes in seconds, because one call may cover many projects.
    d.CommandTimeOut = 20 * 60

    sProc = "spMassBillingBillClient"
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
    d.AddParameter("@ClientKey", lClientKey, 0, 0)
    d.AddParameter("@ProjectKeys", SqlDbType.VarChar, 8000, sProjectKeys, 0, 0)

    d.AddParameter("@InvoiceBy", miInvoiceBy, 0, 0)
    d.AddParameter("@Rollup", miRollup, 0, 0)
    d.AddParameter("@UserKey", s.UserKey, 0, 0)
    d.AddParameter("@ThruDate", mdteEndDate, 0, 0)
    d.AddParameter("@BillingStatusKey", u.DBValue(mlNewBillingStatusKey, 0), 0, 0)
    d.AddParameter("@PercentOfActual", SqlDbType.Decimal, ParameterDirection.Input, 16, mdBillPercent / 100, 15, 8)
    d.AddParameter("@Time", SqlDbType.TinyInt, 16, miTime, 0, 0)
    d.AddParameter("@Expense", SqlDbType.TinyInt, 16, miExpense, 0, 0)
    d.AddParameter("@PO", SqlDbType.TinyInt, 16, miPO, 0, 0)
    d.AddParameter("@POBeginDate", u.DBValue(mdtePOBeginDate), 0, 0)
    d.AddParameter("@POEndDate", u.DBValue(mdtePOEndDate), 0, 0)
    d.AddParameter("@IO", SqlDbType.TinyInt, 16, miIO, 0, 0)
    d.AddParameter("@IOBeginDate", u.DBValue(mdteIOBeginDate), 0, 0)
    d.AddParameter("@IOEndDate", u.DBValue(mdteIOEndDate), 0, 0)
    d.AddParameter("@BC", SqlDbType.TinyInt, 16, miBC, 0, 0)
    d.AddParameter("@BCBeginDate", u.DBValue(mdteBCBeginDate), 0, 0)
    d.AddParameter("@BCEndDate", u.DBValue(mdteBCEndDate), 0, 0)
    d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, msInvoiceDate)
    d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, msPostingDate)
    d.AddParameter("@DefaultClassKey", u.DBValue(mlClassKey, 0), 0, 0)
    ' An office key of -1, meaning All, or 0 is sent as a database null.
    If mlOfficeKey > 0 Then
      d.AddParameter("@DefaultOfficeKey", u.DBValue(mlOfficeKey, 0), 0, 0)
    Else
      d.AddParameter("@DefaultOfficeKey", System.DBNull.Value, 0, 0)
    End If
    d.AddParameter("@CreateAsApproved", miCreateAsApproved, 0, 0)
    d.AddParameter("@UILayoutKey", mlLayoutKey, 0, 0)
    d.AddParameter("@OpenOrdersOnly", miOpenOrdersOnly, 0, 0)

    d.ExecNonQuery(sProc)

    If d.ReturnValue < 0 Then
      sErrMsg = GetErrorMessage(d.ReturnValue)
      u.ErrorAdd("An invoice could not be created" & sErrMsg)
    End If

  End Sub

  ''' <summary>
  ''' Builds the list of billable projects: it creates a temp table, lets spMassBillingGet fill it,
  ''' reads it back, binds the grid, and drops the table.
  ''' </summary>
  Private Function GetList()
    Dim dv As DataView
    Dim rowView As DataRowView
    Dim sTemp As String = "", sSQL As String

    d.RemoveParameters(False)
    ' The temp table exists only on the connection that created it, so the connection must stay
    ' open across the create, fill, select and drop commands.
    d.AutoCloseConnection = False

    sSQL = "CREATE TABLE #tMassBilling ( " &
      "			ProjectKey			    INT NULL, " &
      "			Description			    VARCHAR(300) NULL, " &
      "			BillingStatusKey    INT NULL, " &
      "			ProductionStatusKey INT NULL, " &
      "			BillingStatus			  VARCHAR(200) NULL, " &
      "			ProductionStatus    VARCHAR(200) NULL, " &
      "			UnbilledAmount      MONEY NULL, " &
      "         GLCompanyKey			INT NULL, " &
      "         OfficeKey			INT NULL, " &
      "			GPFlag              INT   NULL) "
    d.ExecNonQuery(CommandType.Text, sSQL, True)

    d.CommandTimeOut = 20 * 60

    d.AddParameter("@UserKey", s.UserKey, 0, 0)
    d.AddParameter("@ClientKey", mlClientKey, 0, 0)
    d.AddParameter("@CampaignKey", mlCampaignKey, 0, 0)
    d.AddParameter("@ProjectStatusKey", u.DBValue(mlProjectStatusKey, 0), 0, 0)
    d.AddParameter("@BillingStatusKey", u.DBValue(mlProjectBillingStatusKey, 0), 0, 0)
    d.AddParameter("@ThruDate", mdteEndDate, 0, 0)
    d.AddParameter("@Time", SqlDbType.TinyInt, 16, miTime, 0, 0)
    d.AddParameter("@Expense", SqlDbType.TinyInt, 16, miExpense, 0, 0)
    d.AddParameter("@PO", SqlDbType.TinyInt, 16, miPO, 0, 0)
    d.AddParameter("@POBeginDate", u.DBValue(mdtePOBeginDate), 0, 0)
    d.AddParameter("@POEndDate", u.DBValue(mdtePOEndDate), 0, 0)
    d.AddParameter("@IO", SqlDbType.TinyInt, 16, miIO, 0, 0)
    d.AddParameter("@IOBeginDate", u.DBValue(mdteIOBeginDate), 0, 0)
    d.AddParameter("@IOEndDate", u.DBValue(mdteIOEndDate), 0, 0)
    d.AddParameter("@BC", SqlDbType.TinyInt, 16, miBC, 0, 0)
    d.AddParameter("@BCBeginDate", u.DBValue(mdteBCBeginDate), 0, 0)
    d.AddParameter("@BCEndDate", u.DBValue(mdteBCEndDate), 0, 0)
    d.AddParameter("@GLCompanyKey", mlGLCompanyKey, 0, 0)
    d.AddParameter("@OfficeKey", mlOfficeKey, 0, 0)
    d.AddParameter("@OpenOrdersOnly", miOpenOrdersOnly, 0, 0)
    d.AddParameter("@ParentClientKey", mlParentClientKey, 0, 0)

    ' The select after this call reads whatever rows the procedure left in the temp table.
    d.ExecNonQuery("spMassBillingGet")
    d.RemoveParameters(False)
    dv = d.ExecuteDataView(CommandType.Text, "Select * from #tMassBilling")

    ' The keys written here are what BillAll and BillAllByClient split on the next post; with no
    ' rows no ProjectKeys field is written and mbHasList stays false.
    If d.Populated Then
      mbHasList = True

      For Each rowView In dv
        sTemp = sTemp & rowView("ProjectKey") & "|"
      Next

      If sTemp.Length > 0 Then
        sTemp = Left(sTemp, sTemp.Length - 1)
      End If

      AddField("ProjectKeys", sTemp)

    End If

    PageList.DataSource = dv
    ' msSort comes from the posted "_sort" value, defaulting to Description.
    dv.Sort = msSort
    PageList.s = s
    PageList.Theme = mlTheme
    PageList.DataBind()

    ' Dropped here so the next call to this method on the same connection can create the table
    ' again.
    d.ExecNonQuery(CommandType.Text, "Drop Table #tMassBilling", True)

  End Function

  ''' <summary>
  ''' Builds the project status options and marks the posted status filter as selected.
  ''' </summary>
  Public Function ProjectStatusDD() As String
    Dim sProcName As String
    d.RemoveParameters(False)
    sProcName = "sptProjectStatusGetList"
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    Dim dv As DataView = d.ExecuteDataView(sProcName)

    Dim sDD As String
    sDD = u.DDBuildDropDown(dv, "ProjectStatus", "ProjectStatusKey", "")
    Return u.DDSetSelected(sDD, mlProjectStatusKey)
  End Function

  ''' <summary>
  ''' Builds the billing status options for the given key and marks that key selected; the page
  ''' calls it with a key of its choosing.
  ''' </summary>
  Protected Function ProjectBillingStatusDD(ByVal BillingKey As Long) As String
    Dim sProcName As String

    d.RemoveParameters(False)
    sProcName = "sptProjectBillingStatusGetList"
    d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey", 0), 0, 0)
    d.AddParameter("@ProjectBillingStatusKey", BillingKey, 0, 0)

    Dim dv As DataView = d.ExecuteDataView(sProcName)

    Dim sDD As String
    sDD = u.DDBuildDropDown(dv, "DisplayName", "ProjectBillingStatusKey", "")

    Return u.DDSetSelected(sDD, BillingKey)
  End Function

  ''' <summary>
  ''' Offers line formats that depend on the invoice grouping: Task (1) only when invoicing by
  ''' project, and Project (4) and format 9 only when invoicing by client or parent client.
  ''' </summary>
  Protected Function ARLineFormatDD() As String
    Dim sTemp As String

    If miInvoiceBy = 0 Then
      sTemp = "<option value='0'>Invoice</option>" &
      "<option value='1'>Task</option>" &
      "<option value='2'>Service</option>" &
      "<option value='14'>Service/Item</option>" &
      "<option value='3'>Billing Item</option>" &
      "<option value='8'>Billing Item and Item</option>"
    Else
      sTemp = "<option value='0'>Invoice</option>" &
      "<option value='4'>Project</option>" &
      "<option value='2'>Service</option>" &
      "<option value='14'>Service/Item</option>" &
      "<option value='3'>Billing Item</option>" &
      "<option value='8'>Billing Item and Item</option>" &
      "<option value='9'>Project then Billing Item and Item</option>"
    End If
    ' Title-based formats 11 to 13 appear only when the session enables billing titles.
    If (mbUseBillingTitles) Then
      sTemp &= "<option value='11'>Title</option>"
      sTemp &= "<option value='12'>Title and Service</option>"
      sTemp &= "<option value='13'>Service and Title</option>"
    End If
    Return u.DDSetSelected(sTemp, miRollup)

  End Function

  ''' <summary>
  ''' The three values match how miInvoiceBy is used: 0 per project, 1 by client, 2 by parent
  ''' client.
  ''' </summary>
  Protected Function InvoiceByDD() As String
    Dim sTemp As String

    sTemp = "<option value='0'>Project</option>" &
    "<option value='1'>Client</option>" &
    "<option value='2'>Client Parent</option>"

    Return u.DDSetSelected(sTemp, miInvoiceBy)

  End Function

  ''' <summary>
  ''' Puts an "All" option with value -1 first, selected when no office is chosen, which is the page
  ''' default.
  ''' </summary>
  Protected Function OfficeDD() As String
    Dim sOptions As String

    sOptions = f.GetOfficeDD(s, 1, "No Offices", mlOfficeKey)

    If mlOfficeKey = -1 Then
      sOptions = "<option value='-1' Selected>All</option>" & sOptions
    Else
      sOptions = "<option value='-1'>All</option>" & sOptions
    End If

    Return sOptions
  End Function

  Protected Function GLCompanyDD() As String

    Return f.GetGLCompanyDD(s, 1, "No Companies", mlGLCompanyKey, True)
  End Function

  ''' <summary>
  ''' Maps known negative return codes from the billing procedures to a suffix that starts with a
  ''' comma, such as -100 giving "An invoice could not be created, some transactions have been
  ''' billed"; any other code adds nothing.
  ''' </summary>
  Protected Function GetErrorMessage(ByVal iErrNumber As Short) As String
    Dim sReturn As String = ""

    Select Case iErrNumber
      Case -1000
        sReturn = ", a company is required on the project "
      Case -101
        sReturn = ", some transactions are on a billing worksheet"
      Case -100
        sReturn = ", some transactions have been billed"
      Case -25
        sReturn = ", no client was found on the project"
      Case -5
        sReturn = ", the invoice record itself could not be created"
    End Select
    Return sReturn

  End Function
  ''' <summary>
  ''' Lists billing-entity layouts for the company and marks the posted layout key selected; used
  ''' when the layout picker is shown.
  ''' </summary>
  Protected Function LayoutDD() As String

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
    d.AddParameter("@LayoutKey", mlLayoutKey, 0, 0)
    d.AddParameter("@Entity", SqlDbType.VarChar, 50, "billing", 0, 0)
    Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptLayoutGetDDList"), "ShortName", "LayoutKey", "", ""), mlLayoutKey)
  End Function

End Class
End Namespace
